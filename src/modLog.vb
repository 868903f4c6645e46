Imports System.IO
Imports System.Text

Module modLog

    Public Sub WriteTraceLog(ByVal msg As String, Optional ByVal ex As Exception = Nothing)
        ' Any logging failure is swallowed, so callers never see an exception from here.
        Try
            Dim nowTime As DateTime = Now()
            Dim ImprovLogDirName As String = System.AppDomain.CurrentDomain.BaseDirectory & "Log"
            System.IO.Directory.CreateDirectory(ImprovLogDirName)
            ' There is one file per day of the month, TraceLog01 to TraceLog31. Deleting
            ' tomorrow's file keeps each one to a single day, so on the 31st TraceLog01 is
            ' removed.
            Dim logfilename As String = ImprovLogDirName & "\TraceLog" & nowTime.ToString("dd") + ".log"
            Dim nxtfilename As String = ImprovLogDirName & "\TraceLog" & nowTime.AddDays(1).ToString("dd") + ".log"
            Dim untilToday As String
            File.Delete(nxtfilename)
            untilToday = nowTime.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & msg
            If Not ex Is Nothing Then
                untilToday &= vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            End If

            Dim sr As StreamWriter = Nothing
            Try
                ' Append to today's file, written in Shift-JIS.
                sr = New StreamWriter(logfilename, True, Encoding.GetEncoding("Shift-JIS"))
                sr.WriteLine(untilToday)
            Catch ex2 As Exception

            Finally
                If Not sr Is Nothing Then
                    sr.Close()
                End If
            End Try
        Catch ex3 As Exception
            'なにもやることない
        End Try
    End Sub

End Module
