' Finds an SQL Server instance the program can reach and saves it as the program's server setting.
' Button1 tests the name in the text box if it is visible, or else the combo box entry. Only a
' successful test enables Button2, which closes the dialog with OK. When shown, the form tests any
' saved name at once. BtnGetServer fills the combo box from the network, tests the first entry
' found, and falls back to typed input when it finds none.
Imports System
Imports System.Data
Imports Microsoft.Data.SqlClient

Public Class Main_ServerSelect


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Disabled before every test, so OK stays possible only after the latest test succeeds.
        Button2.Enabled = False
        tbxMessage.Visible = False

        Dim ConnectServerName As String
        If TbxServerName.Visible Then
            ConnectServerName = TbxServerName.Text
        Else
            ConnectServerName = CmbServer.SelectedItem
        End If
        '末尾にインスタンス名が入っていなければ追加
        If Not ConnectServerName.Contains("\") Then
            ConnectServerName += "\SQLEXPRESS"
        End If

        If CheckServerConnection(ConnectServerName) Then
            SuccessConnection(ConnectServerName)
        Else
            tbxMessage.Text = "Server Name = " & ConnectServerName & vbCrLf & "サーバーに接続できません！！！"
            tbxMessage.BackColor = Color.OrangeRed
            tbxMessage.Visible = True
        End If

    End Sub


    Private Sub SuccessConnection(ServerName As String)
        tbxMessage.Text = "Server Name = " & ServerName & vbCrLf & "サーバーとの接続に成功しました。"
        tbxMessage.BackColor = Color.LightSkyBlue
        tbxMessage.Visible = True
        Button2.Enabled = True
        '設定を更新
        My.Settings.V6Servername = ServerName
        My.Settings.Save()
    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    ''' <summary>
    ''' A saved name is tested at once, letting the user confirm it directly. This runs on Shown, as
    ''' during Load the controls report themselves invisible.
    ''' </summary>
    Private Sub ServerSelect_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If My.Settings.V6Servername.Length > 0 Then
            TbxServerName.Text = My.Settings.V6Servername
            Button1_Click(sender, e)
        End If
    End Sub

    Private Sub BtnGetServer_Click(sender As Object, e As EventArgs) Handles BtnGetServer.Click

        TbxServerName.Visible = False

        Label1.Text = "サーバーの一覧を取得しています。少々時間がかかります。"
        ' Repaints now so the waiting message appears before the blocking network search.
        Me.Refresh()
        '------------------------
        '現在ネットワークにあるSQL Serverを取得する
        Dim table As DataTable = Microsoft.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources()
        CmbServer.Items.Clear()
        For Each row As DataRow In table.Rows
            ' Rows missing either value are left out, so only names of the form server\instance
            ' are listed.
            If row("ServerName") IsNot DBNull.Value AndAlso
                row("InstanceName") IsNot DBNull.Value Then
                CmbServer.Items.Add(row("ServerName").ToString() & "\" & row("InstanceName").ToString())
            End If
        Next
        Label1.Text = "接続するサーバーを選択してください。"
        If CmbServer.Items.Count > 0 Then
            CmbServer.Visible = True
            CmbServer.SelectedIndex = 0
            ' Tests the first found instance right away, as if Button1 had been pressed.
            Button1_Click(sender, e)
        Else
            MessageBox.Show("サーバーの一覧が取得できません。" & vbCrLf & "直接サーバー名を入力してください。")
            TbxServerName.Visible = True
        End If

    End Sub
End Class
