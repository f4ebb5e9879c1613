Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The server dialog's and the meet list's work, through the forms as the program joins them, under
' Xvfb, against the SQL Server stand-in loaded with src/Sw.sql and stubs/SqlServer/meets.sql
' (tests/run starts it).
Public Class FormTests
    ''' <summary>
    ''' The dialog is expected to add \SQLEXPRESS to a bare host name, so typing "localhost" below
    ''' ends with this value shown and saved.
    ''' </summary>
    Const Server = "localhost\SQLEXPRESS"

    Sub New()
        ' xUnit makes a new instance for each test, so every test starts with no saved server; the
        ' start-up test depends on it, and Save makes it hold for tests that call Reload.
        LanveVik.My.MySettings.Default.V6Servername = ""
        LanveVik.My.MySettings.Default.Save()
    End Sub

    ' Acts on the server dialog that the caller's code opens modally.
    Sub WhenDialogOpens(action As Action(Of Main_ServerSelect))
        ' A Windows Forms timer ticks on the UI message loop, which keeps running inside a modal
        ' ShowDialog, so the action reaches the dialog while the caller is still blocked opening
        ' it; stopping at the first visible dialog makes the action run once.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of Main_ServerSelect).LastOrDefault()
                                   If dialog IsNot Nothing AndAlso dialog.Visible Then
                                       timer.Stop()
                                       action(dialog)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Function OpenMeetList() As Main_SelectTaikai
        LanveVik.My.MySettings.Default.V6Servername = Server
        Dim list As New Main_SelectTaikai
        list.Show()
        Return list
    End Function

    <Fact>
    Sub Start_OpensServerSelectWhenNoServerIsSaved_ThenListsMeets()
        Dim app As New LanveVik.My.MyApplication
        ' OnCreateMainForm and MainForm are not public, so reflection gets the main form the
        ' application would start with, without running it.
        app.GetType().GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
        Dim list As Main_SelectTaikai = GetType(WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app)
        Dim opened = False
        WhenDialogOpens(Sub(dialog)
                            opened = True
                            dialog.TbxServerName.Text = "localhost"
                            dialog.Button1.PerformClick()
                            dialog.Button2.PerformClick()
                        End Sub)
        ' With no saved server, showing the list is expected to open the dialog modally, so the
        ' timer action has already run when Show returns.
        list.Show()
        Assert.True(opened)
        Assert.Equal(3, list.dgvTaikai.Rows.Count)
        list.Dispose()
    End Sub

    <Fact>
    Sub ConnectionTest_Success_EnablesDoneAndSavesServer()
        Dim dialog As New Main_ServerSelect
        dialog.Show()
        dialog.TbxServerName.Text = "localhost"
        dialog.Button1.PerformClick()
        Assert.Equal(Color.LightSkyBlue, dialog.tbxMessage.BackColor)
        Assert.Contains(Server, dialog.tbxMessage.Text)
        Assert.True(dialog.Button2.Enabled)
        ' Reload rereads the stored settings, so this checks that the server was saved, not only
        ' set in memory.
        LanveVik.My.MySettings.Default.Reload()
        Assert.Equal(Server, LanveVik.My.MySettings.Default.V6Servername)
        dialog.Dispose()
    End Sub

    <Fact>
    Sub ConnectionTest_Failure_ShowsFailureAndLogs()
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanveVik.log")
        ' Deleting the log first means the text read below comes from this test alone.
        File.Delete(log)
        Dim dialog As New Main_ServerSelect
        dialog.Show()
        dialog.TbxServerName.Text = "nosuch"
        dialog.Button1.PerformClick()
        Assert.Equal(Color.OrangeRed, dialog.tbxMessage.BackColor)
        Assert.Contains("nosuch\SQLEXPRESS", dialog.tbxMessage.Text)
        Assert.False(dialog.Button2.Enabled)
        Assert.Contains("'nosuch\SQLEXPRESS'", File.ReadAllText(log))
        dialog.Dispose()
    End Sub

    <Fact>
    Sub CheckServerConnection_FalseWhen大会設定IsMissing()
        ' This first check shows that the connection works while the table exists, so the later
        ' False is due to the rename alone.
        Assert.True(CheckServerConnection(Server))
        Using connection As New SqlConnection(cn.ConnectionString), command = connection.CreateCommand()
            connection.Open()
            command.CommandText = "ALTER TABLE 大会設定 RENAME TO 大会設定_"
            command.ExecuteNonQuery()
            Try
                Assert.False(CheckServerConnection(Server))
            Finally
                command.CommandText = "ALTER TABLE 大会設定_ RENAME TO 大会設定"
                command.ExecuteNonQuery()
            End Try
        End Using
    End Sub

    <Fact>
    Sub SavedServer_IsTestedOnOpening_AndDoneClosesWithOK()
        ' This is set in memory only; the dialog is expected to read and test it when it opens,
        ' which is why Button2 is already enabled.
        LanveVik.My.MySettings.Default.V6Servername = Server
        Dim filled = "", enabled = False
        WhenDialogOpens(Sub(dialog)
                            filled = dialog.TbxServerName.Text
                            enabled = dialog.Button2.Enabled
                            dialog.Button2.PerformClick()
                        End Sub)
        Dim opened As New Main_ServerSelect
        Assert.Equal(DialogResult.OK, opened.ShowDialog())
        Assert.Equal(Server, filled)
        Assert.True(enabled)
        Assert.False(opened.Visible)
    End Sub

    <Fact>
    Sub ServerList_ListsBrowserAnswers_AndTestsTheFirst()
        Dim dialog As New Main_ServerSelect
        dialog.Show()
        dialog.BtnGetServer.PerformClick()
        Assert.Equal(Server, dialog.CmbServer.SelectedItem)
        Assert.Equal(Color.LightSkyBlue, dialog.tbxMessage.BackColor)
        dialog.Dispose()
    End Sub

    <Fact>
    Sub MeetList_ShowsMeetsAboveZero_WithTheirPeriods()
        Dim list = OpenMeetList()
        Dim rows = list.dgvTaikai.Rows.Cast(Of DataGridViewRow).Select(Function(r) $"{r.Cells(0).Value}|{r.Cells(1).Value}|{r.Cells(2).Value}")
        ' A one-day meet shows one date, a longer one shows the start date and then the end's
        ' month and day, and a meet without dates shows an empty period.
        Assert.Equal({"1|市民水泳大会|2026年07月20日", "2|県選手権水泳競技大会|2026年08月01日～08月03日", "3|秋季記録会|"}, rows)
        list.Dispose()
    End Sub

    <Fact>
    Sub ChooseMeet_SetsTaikaiNoAndCloses_AndDoesNothingWithoutRows()
        Dim list = OpenMeetList()
        list.dgvTaikai.CurrentCell = list.dgvTaikai.Rows(1).Cells(0)
        list.Button3.PerformClick()
        Assert.Equal(2, list.TaikaiNo)
        Assert.Equal(DialogResult.OK, list.DialogResult)
        Assert.True(list.IsDisposed)
        Dim empty = OpenMeetList()
        ' Clearing the data source leaves no current row, so choosing must neither set TaikaiNo
        ' nor close the list.
        empty.dgvTaikai.DataSource = Nothing
        empty.Button3.PerformClick()
        Assert.Equal(0, empty.TaikaiNo)
        Assert.False(empty.IsDisposed)
        empty.Dispose()
    End Sub

    <Fact>
    Sub CloseWithoutChoosing_LeavesTaikaiNoZero()
        Dim list = OpenMeetList()
        list.Button1.PerformClick()
        Assert.True(list.IsDisposed)
        Assert.Equal(0, list.TaikaiNo)
    End Sub

    <Fact>
    Sub ServerSelection_HidesTheList_AndReloadsItOnOK()
        Dim list = OpenMeetList()
        ' Emptying the grid first makes the three rows asserted below prove that OK reloaded the
        ' list.
        list.dgvTaikai.DataSource = Nothing
        Dim hidden = False
        WhenDialogOpens(Sub(dialog)
                            ' This is read while the dialog is open, so it shows whether the list
                            ' hid itself before opening the dialog.
                            hidden = Not list.Visible
                            dialog.Button2.PerformClick()
                        End Sub)
        list.Button2.PerformClick()
        Assert.True(hidden)
        Assert.True(list.Visible)
        Assert.Equal(3, list.dgvTaikai.Rows.Count)
        list.Dispose()
    End Sub
End Class
