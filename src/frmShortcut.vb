' A form that saves a Windows shortcut (.lnk) whose target is this program, with the user's chosen
' executable and extra arguments passed to it as arguments. On load it initialises the
' environment, logs a start line and checks the license, ending the process on failure. Each
' handler gets its own class and method names from the stack for logging. Every error goes through
' SystemError, which logs it and shows a message box.
Imports System.IO

Public Class frmShortcut

    Private Sub frmShortcut_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Frame 0 is the running method, so the class and method names used in log lines come from
        ' reflection.
        Dim st As New StackTrace(False)
        Dim cls_nm As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim fnc_nm As String = st.GetFrame(0).GetMethod.Name

        Try
            'タイトル
            Me.Text = "Shortcut Making - " & clsMain.ProgTitle
            ' Hiding and then showing the form, then pumping messages, makes it paint before
            ' initialisation and the license check run.
            Me.Hide()
            Me.Visible = True : Application.DoEvents()

            clsEnv.initialize()
            Call WriteTraceLog(cls_nm & "-----START-----")

            If clsLicense.LicCheck = False Then
                Call WriteTraceLog(cls_nm & "." & fnc_nm & "-----License Error-----")
                MessageBox.Show("License Error..." & vbCrLf & vbCrLf & _
                        "Please read ReadMe.txt.    ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

        Catch ex As Exception
            Me.Visible = True
            Call SystemError(cls_nm & "." & fnc_nm, ex)
            End

        End Try

    End Sub

    Private Sub frmShortcut_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Dim st As New StackTrace(False)
        Dim cls_nm As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim fnc_nm As String = st.GetFrame(0).GetMethod.Name

        Try
            Call WriteTraceLog(cls_nm & "-----END-----")
        Catch ex As Exception
            Call SystemError(cls_nm & "." & fnc_nm, ex)
        End Try
    End Sub


    Private Sub btnExecute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExecute.Click
        Dim st As New StackTrace(False)
        Dim cls_nm As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim fnc_nm As String = st.GetFrame(0).GetMethod.Name

        Try

            dlgOpenFile.Filter = "Execute File(*.exe)|*.exe|All File(*.*)|*.*"
            ' Clearing FileName stops the dialog from preselecting the file chosen last time.
            dlgOpenFile.FileName = ""
            If dlgOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
                Application.DoEvents()
                txtExecute.Text = dlgOpenFile.FileName
            End If

        Catch ex As Exception
            Call SystemError(cls_nm & "." & fnc_nm, ex)
        End Try
    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Dim st As New StackTrace(False)
        Dim cls_nm As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim fnc_nm As String = st.GetFrame(0).GetMethod.Name

        Try

            dlgSaveFile.Filter = "Shortcut File(*.lnk)|*.lnk|All File(*.*)|*.*"
            If dlgSaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then
                Application.DoEvents()
                Dim wsh As New IWshRuntimeLibrary.WshShellClass
                Dim shortcut As IWshRuntimeLibrary.WshShortcut = _
                DirectCast(wsh.CreateShortcut(dlgSaveFile.FileName), IWshRuntimeLibrary.WshShortcut)

                ' The path is wrapped in quotes, then doubled quotes are collapsed twice, so input
                ' that was already quoted is not quoted again. For example, "C:\a.exe" becomes
                ' ""C:\a.exe"" and then "C:\a.exe", and runs of two to four quotes end as one.
                Dim strExecute As String = """" & txtExecute.Text.Trim & """"
                strExecute = strExecute.Replace("""""", """")
                strExecute = strExecute.Replace("""""", """")
                ' The shortcut starts this program, which receives the quoted executable path and
                ' the user's arguments as its command line.
                shortcut.TargetPath = """" & Application.ExecutablePath & """"
                ' Quotes are removed for the icon path, and ",0" selects the first icon in the
                ' chosen executable.
                shortcut.IconLocation = strExecute.Replace("""", "") & ",0"
                shortcut.Arguments = strExecute & " " & txtArguments.Text.Trim
                shortcut.WorkingDirectory = Path.GetDirectoryName(strExecute.Replace("""", ""))
                shortcut.Save()
                MessageBox.Show("Success!!", clsMain.ProgTitle)
            End If
        Catch ex As Exception
            Call SystemError(cls_nm & "." & fnc_nm, ex)
        End Try
    End Sub

#Region "SystemError"
    ''' <summary>
    ''' This overload always shows the message box.
    ''' </summary>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        SystemError(funcnm, ex, True)
    End Sub
    ''' <summary>
    ''' The error is always logged, and the box appears only when dsp is True. Any failure while
    ''' reporting is swallowed, so this handler never throws.
    ''' </summary>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        Try
            Call WriteTraceLog(funcnm, ex)
            If dsp Then
                MessageBox.Show("＜System Error＞" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, _
                                clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex2 As Exception
            '例外
        End Try

    End Sub
#End Region

End Class
