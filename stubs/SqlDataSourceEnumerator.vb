' Stand-in for Microsoft.Data.Sql.SqlDataSourceEnumerator, whose unix build of
' Microsoft.Data.SqlClient throws NotImplementedException from GetDataSources. LanveVik compiles it
' in where $(OS) is not Windows_NT, and the VB compiler binds the program's call to it. It does the
' work for real: broadcasts the SQL Browser list request (02) to UDP port 1434 and returns one row
' per instance that answers within two seconds.
Imports System.Net
Imports System.Net.Sockets

Namespace Global.Microsoft.Data.Sql
    Public Class SqlDataSourceEnumerator
        Public Shared ReadOnly Property Instance As New SqlDataSourceEnumerator

        Public Function GetDataSources() As DataTable
            Dim table As New DataTable
            For Each column In {"ServerName", "InstanceName", "IsClustered", "Version"}
                table.Columns.Add(column)
            Next
            Using udp As New UdpClient With {.EnableBroadcast = True}
                udp.Send(New Byte() {2}, 1, New IPEndPoint(IPAddress.Broadcast, 1434))
                Dim deadline = DateTime.Now.AddSeconds(2)
                Try
                    Do
                        udp.Client.ReceiveTimeout = Math.Max(1, CInt((deadline - DateTime.Now).TotalMilliseconds))
                        Dim from As IPEndPoint = Nothing
                        Dim answer = udp.Receive(from)
                        ' 05, length (2), then ServerName;…;InstanceName;…;…;; for each instance.
                        For Each server In Text.Encoding.ASCII.GetString(answer, 3, answer.Length - 3).Split({";;"}, StringSplitOptions.RemoveEmptyEntries)
                            Dim fields = server.Split(";"c)
                            Dim row = table.NewRow()
                            For i = 0 To fields.Length - 2 Step 2
                                If table.Columns.Contains(fields(i)) Then row(fields(i)) = fields(i + 1)
                            Next
                            table.Rows.Add(row)
                        Next
                    Loop
                Catch ex As SocketException
                    ' The time is up.
                End Try
            End Using
            Return table
        End Function
    End Class
End Namespace
