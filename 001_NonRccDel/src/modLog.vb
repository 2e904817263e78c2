''' <summary>
''' Appends a timestamped line, plus the exception's message and stack trace if one is given, to a
''' Shift-JIS log named by day of month under the application's Log folder; every error is caught
''' and dropped.
''' </summary>
Module modLog

    Public Sub WriteTraceLog(ByVal msg As String, Optional ByVal ex As Exception = Nothing)
        Try
            Dim Dt As Date = Now
            Dim LogDir As String = AppDomain.CurrentDomain.BaseDirectory & "Log"
            IO.Directory.CreateDirectory(LogDir)

            Dim LogPath As String = LogDir & "\TraceLog" & Dt.ToString("dd") & ".log"
            Dim LogPathTmr As String = LogDir & "\TraceLog" & Dt.AddDays(1).ToString("dd") & ".log"

            ' Removing tomorrow's file, e.g. TraceLog15.log on the 14th, means each day's file
            ' starts empty when that day comes round next month.
            IO.File.Delete(LogPathTmr)

            Dim s As String = Dt.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & msg
            If ex IsNot Nothing Then
                s &= vbNewLine & ex.Message & vbNewLine & ex.StackTrace
            End If
            Dim fs As IO.StreamWriter = Nothing
            Try
                ' The True argument appends, so all entries for the same day of month go into one
                ' file.
                fs = New IO.StreamWriter(LogPath, True, System.Text.Encoding.GetEncoding("Shift-JIS"))
                fs.WriteLine(s)

            Catch ex2 As Exception
            Finally
                If fs IsNot Nothing Then
                    fs.Close()
                End If
            End Try
        Catch ex3 As Exception
        End Try
    End Sub

End Module
