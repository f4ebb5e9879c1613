''' <summary>
''' Holds a shared SQL connection and command, helpers that turn database values into numbers or
''' text, an error log, a server check, and functions that map numeric codes to Japanese labels for
''' swimming events. CheckServerConnection sets the connection string on cn first. It then replaces
''' cmd with a command bound to cn, so later code using cmd talks to the server that was checked.
''' Check failures are written through LogError. toStrProgram joins the label functions into one
''' program line.
''' </summary>
Module Module_Sub
    ' シングルトンの SqlConnection
	Public cn As New Microsoft.Data.SqlClient.SqlConnection
    ' シングルトンの SqlCommand
    Public cmd As New Microsoft.Data.SqlClient.SqlCommand

    ' DataReader で取り出す時に毎回呼び出す関数を簡潔にする
    ' オブジェクト を整数に変換する
    Public Function SafeInt(obj As Object, Optional defaultValue As Integer = 0) As Integer
        ' データベースから取得した値は Object 型で、NULLや DBNull の可能性があるため、安全に Integer 型に変換する
        If obj Is Nothing OrElse Convert.IsDBNull(obj) Then Return defaultValue
        Try
            ' A numeric string such as "12" gives 12. Text that is not a number, or a value
            ' outside the Integer range, throws; the Catch turns that into defaultValue.
            Return Convert.ToInt32(obj)
        Catch
            Return defaultValue
        End Try
    End Function

    ' DataReader で取り出す時に毎回呼び出す関数を簡潔にする
    ' オブジェクトを文字列に変換する
    Public Function SafeString(obj As Object) As String
        If obj Is Nothing OrElse Convert.IsDBNull(obj) Then Return String.Empty
        ' Any other value goes through Convert.ToString, so the integer 5 becomes "5".
        Return Convert.ToString(obj)
    End Function

    ''' <summary>
    ''' Adds one entry with a timestamp to a file in the application's base directory. Any failure
    ''' while writing is swallowed, so logging never throws back to the caller.
    ''' </summary>
    Public Sub LogError(message As String, Optional ex As Exception = Nothing)
        Try
            Dim logPath As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "LanveVik.log")
            Dim sb As New Text.StringBuilder()
            sb.AppendFormat("{0:yyyy-MM-dd HH:mm:ss} - {1}", DateTime.Now, message)
            If ex IsNot Nothing Then
                sb.AppendLine()
                sb.AppendLine(ex.ToString())
            End If
            ' Ends the message line. When an exception was logged, this leaves a blank line after
            ' the stack text, which separates entries.
            sb.AppendLine()
            System.IO.File.AppendAllText(logPath, sb.ToString(), System.Text.Encoding.UTF8)
        Catch
            ' 何もしない
        End Try
    End Sub

	''' <summary>
	''' SqlConnection throws if ConnectionString is set while the connection is open, so cn must be
	''' closed before this is called.
	''' </summary>
	Public Sub SetConnectionString(ServerName As String)
        ' The database is always Sw, and the user ID and password are read from My.Settings.
        ' TrustServerCertificate=True lets the connection proceed without checking the certificate
        ' chain.
        cn.ConnectionString = $"Server={ServerName};User ID={My.Settings.SqlUserID};" &
            $"Password={My.Settings.SqlPassword};Database=Sw;TrustServerCertificate=True"
    End Sub

    Public Function CheckServerConnection(ServerName As String) As Boolean
        ' 指定したサーバーに接続できるか確認する
        SetConnectionString(ServerName)

        ' Replaces the shared cmd, so any settings on the previous command are lost.
        cmd = cn.CreateCommand
        cmd.CommandText = "SELECT * FROM 大会設定"
        ' Limits only how long the query may run. The time allowed to connect comes from the
        ' connection string.
        cmd.CommandTimeout = 5

        Dim dt As New DataTable
        Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter(cmd)
        Try
            ' Fill opens cn if it is closed and closes it again afterwards. Any query that
            ' succeeds returns True, even when the table has no rows.
            da.Fill(dt)
            Return True
        Catch ex As Exception
            LogError($"CheckServerConnection: サーバー '{ServerName}' への接続に失敗しました。", ex)
            Return False
        End Try
    End Function

    Public Function toStrSex(n As Integer) As String
        Dim str As String = "XXX"
        ' The starting value "XXX" is never returned, because Case Else sets "XXXX" for unknown
        ' codes.
        Select Case n
            Case 1 : str = "男子"
            Case 2 : str = "女子"
            Case 3 : str = "混成"
            Case 4 : str = "混合"
            Case Else : str = "XXXX"
        End Select
        Return str
    End Function

    Public Function toStrSyumoku(n As Integer) As String
        Dim str As String = "XXX"
        Select Case n
            Case 1 : str = "自由形"
            Case 2 : str = "背泳ぎ"
            Case 3 : str = "平泳ぎ"
            Case 4 : str = "バタフライ"
            Case 5 : str = "個人メドレー"
            Case Else : str = "XXXX"
        End Select
        Return str
    End Function

    ''' <summary>
    ''' The codes do not follow distance order: 8 is 300m and 9 is 75m. Each label is padded to five
    ''' characters so the columns line up.
    ''' </summary>
    Public Function toStrKyori(n As Integer) As String
        Dim str As String = "XXX"
        Select Case n
            Case 1 : str = "  25m"
            Case 2 : str = "  50m"
            Case 3 : str = " 100m"
            Case 4 : str = " 200m"
            Case 5 : str = " 400m"
            Case 6 : str = " 800m"
            Case 7 : str = "1500m"
            Case 8 : str = " 300m"
            Case 9 : str = "  75m"
            Case Else : str = "XXXX"
        End Select
        Return str
    End Function

    Public Function toStrProgram(pn As Integer, cl As String, sx As Integer, ky As Integer, sy As Integer, yo As Integer) As String
        Dim str As String = ""
        ' The value is right-aligned in three characters. For 5 this gives "No.  5 ", and "###"
        ' turns 0 into blanks.
        str &= $"No.{pn,3:###} "
        ' For example, (12, "", 1, 3, 1, 1) gives "No. 12 男子  100m 自由形 予選". When yo is 0, the line
        ' keeps a trailing space.
        str &= $"{cl}{toStrSex(sx)} {toStrKyori(ky)} {toStrSyumoku(sy)} {toStrYoketu(yo)}"
        Return str
    End Function

    Private Function toStrYoketu(yo As Integer) As String
        Dim str As String = "XXX"
        Select Case yo
            Case 0 : str = ""
            Case 1 : str = "予選"
            Case 2 : str = "準決勝"
            Case 3 : str = "タイム決勝"
            Case 4 : str = "Ｂ決勝"
            Case 5 : str = "Ａ決勝"
            Case 6 : str = "決勝"
            Case 7 : str = "スイムオフ"
            Case Else : str = "XXXX"
        End Select
        Return str
    End Function

    ''' <summary>
    ''' Code 0 means there is no status and gives an empty string.
    ''' </summary>
    Public Function toStrJiyuu(n As Integer) As String
        Dim str As String = "XXX"
        Select Case n
            Case 0 : str = ""
            Case 1 : str = "棄権"
            Case 2 : str = "失格"
            Case Else : str = "XXXX"
        End Select
        Return str
    End Function
    ''' <summary>
    ''' Uses the same codes, 0 to 5, as toStrGakusyu2 but returns one-character abbreviations.
    ''' Unknown codes give "XX" here instead of "XXXX".
    ''' </summary>
    Public Function toStrGakusyu1(n As Integer) As String
        Dim str As String = "XXX"
        Select Case n
            Case 0 : str = "幼"
            Case 1 : str = "小"
            Case 2 : str = "中"
            Case 3 : str = "高"
            Case 4 : str = "大"
            Case 5 : str = "一"
            Case Else : str = "XX"
        End Select
        Return str
    End Function
    Public Function toStrGakusyu2(n As Integer) As String
        Dim str As String = "XXX"
        Select Case n
            Case 0 : str = "幼児"
            Case 1 : str = "小学"
            Case 2 : str = "中学"
            Case 3 : str = "高校"
            Case 4 : str = "大学"
            Case 5 : str = "一般"
            Case Else : str = "XXXX"
        End Select
        Return str
    End Function

End Module
