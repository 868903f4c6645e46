''' <summary>
''' Program entry: Main logs a start marker, opens frmMain when at least one command-line argument
''' is given (index 0 is the executable), otherwise frmShortcut. It blocks until that form closes,
''' then logs the end. Exceptions go to SystemError, which logs them and shows an error dialog.
''' </summary>
Public Class clsMain

    Public Shared ProgTitle As String = "TaskTrayExec"

    <STAThread()> _
    Shared Sub Main()
        Dim FuncNM As String
        Dim MethodNM As String

        Dim objStackTrace As New System.Diagnostics.StackTrace(False)
        FuncNM = objStackTrace.GetFrame(0).GetMethod().ReflectedType.FullName
        MethodNM = objStackTrace.GetFrame(0).GetMethod().Name
        Try
            WriteTraceLog(FuncNM & "-----START-----", Nothing)
            Dim cmds As String() = System.Environment.GetCommandLineArgs()

            If (UBound(cmds) >= 1) Then
                Application.Run(My.Forms.frmMain)
            Else
                Application.Run(My.Forms.frmShortcut)
            End If
            WriteTraceLog(FuncNM & "-----END-----", Nothing)
        Catch ex As System.Exception
            SystemError(FuncNM & "." & MethodNM, ex)
        End Try
    End Sub

    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception)
        SystemError(funcnm, ex, True)
    End Sub

    ''' <summary>
    ''' Errors raised while logging or showing the dialog are swallowed, so reporting never throws.
    ''' </summary>
    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception, ByVal dsp As Boolean)
        Try
            WriteTraceLog(funcnm, ex)
            If dsp Then
                MessageBox.Show("＜システムエラー＞" + vbCrLf + funcnm + "  " + vbCrLf + vbCrLf + ex.Message, ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex2 As System.Exception

        End Try

    End Sub
End Class
