-- データベース Sw の 大会設定 (大会選択画面が読む列)
CREATE TABLE 大会設定 (
    大会番号 INT NOT NULL PRIMARY KEY,
    大会名１ NVARCHAR(100),
    始期間 NVARCHAR(20),
    終期間 NVARCHAR(20)
);
