' Appends timestamped lines, with optional exception details, to a Log folder under the
' application base directory. The file is named by day of month, so names repeat each month, and
' each call deletes the next day's file so that day starts empty. Every failure is ignored, so
' logging never throws to callers.
Imports System.IO
Imports System.Text

Module modLog

    Public Sub WriteTraceLog(ByVal msg As String, Optional ByVal ex As Exception = Nothing)
        Try
            Dim nowTime As DateTime = Now()
            Dim logDirName As String = System.AppDomain.CurrentDomain.BaseDirectory & "Log"
            System.IO.Directory.CreateDirectory(logDirName)
            Dim logfilename As String = logDirName & "\TraceLog" & nowTime.ToString("dd") + ".log"
            ' AddDays handles the month end, so on day 31 the file TraceLog01.log is deleted.
            Dim nxtfilename As String = logDirName & "\TraceLog" & nowTime.AddDays(1).ToString("dd") + ".log"
            Dim logLine As String
            File.Delete(nxtfilename)
            logLine = nowTime.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & msg
            If Not ex Is Nothing Then
                logLine &= vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            End If

            Dim sw As StreamWriter = Nothing
            Try
                ' True opens the file in append mode, and lines are written in Shift-JIS encoding.
                sw = New StreamWriter(logfilename, True, Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine(logLine)
            Catch ex2 As Exception

            Finally
                ' Closing in Finally releases the file handle even when the write fails.
                If Not sw Is Nothing Then
                    sw.Close()
                End If
            End Try
        Catch ex3 As Exception
            'なにもやることない
        End Try
    End Sub

End Module
