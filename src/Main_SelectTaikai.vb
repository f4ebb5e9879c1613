' Lets the user pick a tournament from the database and returns its number to the caller. On load
' it tests the saved server name and, if that fails, opens the server selection dialog first; the
' list is then loaded from 大会設定 whatever that dialog returned. A double-click on a row, or
' Button3, stores the first cell in TaikaiNo, sets DialogResult to OK and closes the form. Button2
' reopens server selection and reloads the list only when that dialog ends with OK.
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient

Public Class Main_SelectTaikai

    ''' <summary>
    ''' Stays 0 unless a numeric first cell was chosen, so callers should check for DialogResult OK
    ''' before reading it.
    ''' </summary>
    Public Property TaikaiNo As Integer = 0

    Private Sub Main_SelectTaikai_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' サーバー接続確認
        If Not CheckServerConnection(My.Settings.V6Servername) Then
            Dim frm As New Main_ServerSelect
            frm.ShowDialog()
            frm.Dispose()
        End If

        RefleshTaikai()
    End Sub


    '大会一覧の再表示
    Private Sub RefleshTaikai()
        Try
            ' Each refresh opens its own connection from the shared connection string, and the
            ' Using block disposes it.
            Using cn As New SqlConnection(Module_Sub.cn.ConnectionString)
                cn.Open()
                Using cmd As SqlCommand = cn.CreateCommand()
                    '大会選択画面では、複数競技指定サブシステムの大会は表示しない
                    cmd.CommandText =
                    "SELECT 大会番号 AS No, 大会名１ AS 大会名, " +
                    "(CASE WHEN TRY_CONVERT(datetime, 始期間) = TRY_CONVERT(datetime, 終期間) THEN " +
                    " FORMAT(TRY_CONVERT(datetime, 始期間), 'yyyy年MM月dd日', 'ja-JP') " +
                    " ELSE " +
                    " FORMAT(TRY_CONVERT(datetime, 始期間), 'yyyy年MM月dd日', 'ja-JP') + '～' + " +
                    "FORMAT(TRY_CONVERT(datetime, 終期間), 'MM月dd日', 'ja-JP') " +
                    " END) AS 期間 " +
                    "FROM 大会設定 WHERE 大会番号 > 0"
                    ' The query's 期間 column shows one date when both ends convert to the same
                    ' datetime; otherwise it shows the full start date, "～", and only the end
                    ' date's month and day.
                    Dim dt = New DataTable
                    Using adapter As New SqlDataAdapter(cmd)
                        adapter.Fill(dt)
                    End Using
                    dgvTaikai.DataSource = dt
                End Using
            End Using

            ' Columns 0 to 2 follow the SELECT order No, 大会名, 期間. The name column fills whatever
            ' width the other two leave.
            With dgvTaikai
                'サイズの設定
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                .Columns(0).Width = 40
                .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns(2).Width = 250
                ' Alignment の設定
                .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            End With
        Catch ex As Exception
            ' On failure the grid keeps its earlier data source, and the user is sent to the
            ' connection settings.
            Module_Sub.LogError("RefleshTaikai: 大会一覧の取得に失敗しました。", ex)
            MessageBox.Show("大会一覧の取得に失敗しました。" & vbCrLf &
                            "原因: " & ex.Message & vbCrLf &
                            vbCrLf & "サーバー接続設定を確認してください。",
                            "接続エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    '選択せずに終了
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    '大会リストに変更が入った時の処理
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Hides this form while the modal server dialog is open and shows it again afterwards.
        Me.Visible = False
        Dim frm As New Main_ServerSelect
        frm.ShowDialog()
        Me.Visible = True
        ' The result is read before Dispose, because it is needed after the dialog is released.
        Dim result As DialogResult = frm.DialogResult
        frm.Dispose()
        If result = DialogResult.OK Then
            RefleshTaikai()
        End If
    End Sub

    '選択終了
    Private Sub DgvTaikai_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgvTaikai.MouseDoubleClick
        ' Only a double-click on a row chooses; the header and the empty area below do not.
        If dgvTaikai.HitTest(e.X, e.Y).RowIndex >= 0 Then AfterTaikaiSelect()
    End Sub

    '選択された大会を記録してフォームを閉じる。
    Private Sub AfterTaikaiSelect()
        Try
            ' With an empty grid CurrentRow is Nothing, and the exception is caught, so nothing
            ' happens.
            If IsNumeric(dgvTaikai.CurrentRow.Cells(0).Value) Then
                TaikaiNo = CInt(dgvTaikai.CurrentRow.Cells(0).Value)
                ' Setting DialogResult on a modal form also ends ShowDialog for the caller.
                DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    '選択された大会を記録してフォームを閉じる。
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        AfterTaikaiSelect()
    End Sub

End Class
