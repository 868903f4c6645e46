' Runs a program given on the command line and keeps it under a tray icon, hiding and showing its
' main window on demand. Load resolves shortcuts, URL files and documents to a real launch target,
' reads a per-target auto-hide setting and starts the process. A timer then polls that process: it
' finds its main window, copies the window's title and icon to the tray icon, and hides the window
' when it is minimized or after an auto-hide delay. The handlers share exehWnd, hidhWnd and
' hidFlag, and the form closes once the process has exited.
Imports System.Runtime.InteropServices

Public Class frmMain

	Private Declare Function ShowWindow Lib "user32.dll" ( _
		ByVal hwnd As Integer, _
		ByVal nCmdShow As Integer) _
	As Integer

	Private Declare Function ShowWindowAsync Lib "user32.dll" ( _
		ByVal hwnd As Integer, _
		ByVal nCmdShow As Integer) _
	As Integer

	Private Const SW_HIDE As Integer = 0
	Private Const SW_SHOW As Integer = 5
	Private Const SW_RESTORE As Integer = 9

	Private Declare Function SetForegroundWindow Lib "user32.dll" ( _
		ByVal hwnd As Integer) _
	As Integer

	Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" ( _
		ByVal lpClassName As String, _
		ByVal lpWindowName As String) _
	As Integer

	Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" ( _
		ByVal hwnd As Integer, _
		ByVal wMsg As Integer, _
		ByVal wParam As Integer, _
		ByVal lParam As Integer) _
	As Integer

	Private Declare Function SendMessageGETTEXT Lib "user32.dll" Alias "SendMessageA" ( _
		ByVal hWnd As Integer, _
		ByVal wMsg As Integer, _
		ByVal wParam As Integer, _
		ByVal lParam As Byte()) _
	As Integer

	Private Const WM_CLOSE As Integer = &H10
	Private Const WM_GETICON As Integer = &H7F

	Private Const WM_GETTEXT As Integer = &HD     'メッセージの文字列を返すメッセージ
	Private Const WM_SHOWWINDOW As Integer = &H18

	Private Const ICON_SMALL As Integer = 0
	Private Const ICON_BIG As Integer = 1

	Private Const GCL_HICON As Integer = -14
	Private Const GCL_HICONSM As Integer = -34

	Private Declare Function GetClassLong Lib "user32.dll" Alias "GetClassLongA" ( _
		ByVal hwnd As Integer, _
		ByVal nIndex As Integer) _
	As Integer

	Private Declare Function GetForegroundWindow Lib "user32.dll" ( _
	) _
	As Integer

	Private Declare Function IsIconic Lib "user32.dll" ( _
		ByVal hwnd As Integer _
	) As Integer

	Private Declare Function IsWindowVisible Lib "user32.dll" ( _
		ByVal hwnd As Integer _
	) As Integer

	<DllImport("shell32.dll", EntryPoint:="FindExecutable")> _
	Public Shared Function FindExecutable(ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As System.Text.StringBuilder) As Integer
	End Function

	''' <summary>
	''' Target actually started; after resolution it may be a handler program rather than the
	''' argument that was given.
	''' </summary>
	Private exePath As String = ""
	''' <summary>
	''' Set only when the associated handler is a DLL; the settings file is then named after it
	''' instead of exePath.
	''' </summary>
	Private exePat2 As String = ""
	Private exePara As String = ""
	Private exeProc As Process
	''' <summary>
	''' Handle this form hid itself, or 0 once it shows the window again; this tells a window we hid
	''' apart from one that disappeared on its own.
	''' </summary>
	Private hidhWnd As Integer
	Private exehWnd As Integer
	Private tophWnd As Integer
	Private icnFlag As Boolean
	''' <summary>
	''' True once the startup auto-hide phase is over; any user action through the tray or menu also
	''' sets it, so auto-hide stops overriding the user.
	''' </summary>
	Private hidFlag As Boolean
	''' <summary>
	''' Time the first main window was found; both auto-hide delays count from here.
	''' </summary>
	Private winDttm As Date
	Private modAuto As Boolean

	Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		' Frame 0 is this method, so these give the class and method names used in log and error
		' text.
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Dim appPath As String = System.AppDomain.CurrentDomain.BaseDirectory

		Try
			Dim comLine() As String
			comLine = System.Environment.GetCommandLineArgs
			' Index 0 is this launcher itself, so nothing happens unless a target path was passed.
			If UBound(comLine) >= 1 Then
				Me.Text = clsMain.ProgTitle
				clsEnv.initialize()

				modLog.WriteTraceLog(FuncNM & "-----START-----", Nothing)
				If Not clsLicense.LicCheck() Then
					nicMain.Icon = Nothing
					modLog.WriteTraceLog(FuncNM & "." & FuncID & "-----License Error-----", Nothing)
					MessageBox.Show("License Error..." & vbCrLf & vbCrLf & "Please read ReadMe.txt.    ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
					End
				End If

				exePath = comLine(1)
				' Every remaining argument is re-quoted and joined with spaces, e.g. args a and b
				' c become "a" "b c".
				For idx As Integer = 2 To UBound(comLine)
					If exePara <> "" Then
						exePara = exePara & " "
					End If
					exePara = exePara & """" & comLine(idx) & """"
				Next

				If LCase(System.IO.Path.GetExtension(exePath)) = ".lnk" Then
					Dim wShell As New IWshRuntimeLibrary.WshShellClass
					Dim wsLink As IWshRuntimeLibrary.WshShortcut = CType(wShell.CreateShortcut(exePath), IWshRuntimeLibrary.WshShortcut)
					' Targets under an Installer\{ path keep the .lnk itself as the launch path
					' with the original arguments.
					If wsLink.TargetPath.IndexOf("Installer\{") < 0 Then
						exePath = wsLink.TargetPath
						exePara = wsLink.Arguments
					End If
				ElseIf LCase(System.IO.Path.GetExtension(exePath)) = ".url" Then
					Dim wShell As New IWshRuntimeLibrary.WshShellClass
					Dim wsLink As IWshRuntimeLibrary.IWshURLShortcut = CType(wShell.CreateShortcut(exePath), IWshRuntimeLibrary.IWshURLShortcut)
					' A throwaway .html file is written only so FindExecutable can report the
					' program registered for HTML files.
					Dim DmyPath As String = appPath & "Dummy.html"
					Dim exePara2 As String = ""
					Dim sw As System.IO.StreamWriter = Nothing
					Try
						sw = New System.IO.StreamWriter(DmyPath, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
						sw.WriteLine("Dummy")
					Catch ex As Exception
					Finally
						If Not (sw Is Nothing) Then
							sw.Close()
						End If
					End Try
					' DmyPath is passed ByRef, so when the handler is an ordinary program it
					' becomes that program, e.g. a browser, and the URL below becomes its
					' argument.
					MyFindExecutable(DmyPath, exePat2, exePara2)
					exePara = wsLink.TargetPath
					exePath = DmyPath
				ElseIf System.IO.Path.GetExtension(exePath).ToLower <> ".exe" Then
					' For documents, e.g. notes.txt associated with an editor, exePath becomes the
					' editor and exePara the quoted document path, replacing any extra arguments.
					MyFindExecutable(exePath, exePat2, exePara)
				End If

				modLog.WriteTraceLog(FuncNM & "." & FuncID & "-----Execute:" & exePath & " " & exePara, Nothing)
				' Must follow path resolution, because the settings file name depends on the final
				' exePath or exePat2.
				ReadExeSetting()

				mnuAutoHide.Checked = modAuto

				Dim procInfo As New System.Diagnostics.ProcessStartInfo
				procInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(exePath)
				procInfo.WindowStyle = ProcessWindowStyle.Normal
				procInfo.FileName = exePath
				procInfo.Arguments = exePara
				exeProc = Process.Start(procInfo)

				If exeProc Is Nothing Then
					nicMain.Icon = Nothing
					modLog.WriteTraceLog(FuncNM & "." & FuncID & "-----Can't Execute This File In TaskTray...(File : " & exePath & ")", Nothing)
					MessageBox.Show("Can't Execute This File In TaskTray..." & vbCrLf & vbCrLf & "File : " & exePath & "    ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Me.TopMost = False
					End
				End If
				If exePara <> "" Then
					' When the resolved program is this launcher itself, the child just started
					' carries on and this instance quits.
					If System.Windows.Forms.Application.ExecutablePath = exePath.Replace("""", "") Then
						End
					End If
				End If

				nicMain.Icon = Me.Icon
				Me.Text = exePath & " - " & clsMain.ProgTitle
				' NotifyIcon.Text must be shorter than 64 characters, so the tooltip is cut to 63.
				If Me.Text.Length >= 64 Then
					nicMain.Text = Me.Text.Substring(0, 63)
				Else
					nicMain.Text = Me.Text
				End If

				tmrMain.Interval = clsEnv.Fields.TimerLoop_MSec
				tmrMain.Enabled = True
			End If

		Catch ex As Exception
			nicMain.Icon = Nothing
			' Reports an execute error when the process started but has already exited, or when
			' the target file does not exist; anything else is shown as a system error, and the
			' program ends in every case.
			If Not (exeProc Is Nothing OrElse Not exeProc.HasExited) Then
				modLog.WriteTraceLog(FuncNM & "." & FuncID, ex)
				MessageBox.Show("Execute Error..." & vbCrLf & vbCrLf & "File : " & exePath & "    " & vbCrLf & vbCrLf & ex.Message, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
			ElseIf exePath <> "" AndAlso Not System.IO.File.Exists(exePath) Then
				modLog.WriteTraceLog(FuncNM & "." & FuncID, ex)
				MessageBox.Show("Execute Error..." & vbCrLf & vbCrLf & "File : " & exePath & "    " & vbCrLf & vbCrLf & ex.Message, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Else
				SystemError(FuncNM & "." & FuncID, ex)
			End If
			End
		End Try
	End Sub

	Private Sub WriteExeSetting()
		' With no file name there is nothing to key the settings file on, so nothing is written.
		If System.IO.Path.GetFileNameWithoutExtension(exePath) = "" Then
		Else
			Dim appPath As String = System.AppDomain.CurrentDomain.BaseDirectory
			System.IO.Directory.CreateDirectory(appPath & "Dat")
			Dim exeFile As String = exePath
			If exePat2 <> "" Then
				exeFile = exePat2
			End If
			' One file per target name under Dat, e.g. Dat\notepad.exe.dat, holding a single True
			' or False line.
			Dim datFile As String = appPath & "Dat\" & System.IO.Path.GetFileName(exeFile) & ".dat"
			Dim sw As System.IO.StreamWriter = Nothing
			Try
				sw = New System.IO.StreamWriter(datFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
				sw.WriteLine(modAuto.ToString)
			Finally
				If Not (sw Is Nothing) Then
					sw.Close()
				End If
			End Try
		End If
	End Sub

	Private Sub ReadExeSetting()
		If System.IO.Path.GetFileNameWithoutExtension(exePath) = "" Then
		Else
			Dim appPath As String = System.AppDomain.CurrentDomain.BaseDirectory
			System.IO.Directory.CreateDirectory(appPath & "Dat")
			Dim exeFile As String = exePath
			If exePat2 <> "" Then
				exeFile = exePat2
			End If
			Dim datFile As String = appPath & "Dat\" & System.IO.Path.GetFileName(exeFile) & ".dat"
			Dim sr As System.IO.StreamReader = Nothing
			Try
				sr = New System.IO.StreamReader(datFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
				Try
					Dim bol As Boolean
					' A missing file or unreadable line is ignored, leaving modAuto False. A saved
					' False also ends the auto-hide phase at once.
					bol = CBool(sr.ReadLine)
					If Not (bol) Then
						hidFlag = True
					End If
					modAuto = bol
				Catch ex As Exception
				End Try
			Catch ex As Exception
			Finally
				If Not (sr Is Nothing) Then
					sr.Close()
				End If
			End Try
		End If
	End Sub

	''' <summary>
	''' All three arguments are ByRef: a DLL handler only fills pat2, while an executable handler
	''' that differs from the file replaces path and moves the quoted file into para.
	''' </summary>
	Private Sub MyFindExecutable(ByRef path As String, ByRef pat2 As String, ByRef para As String)
		Dim exeLpRst As New System.Text.StringBuilder(1024)
		FindExecutable(path, Nothing, exeLpRst)
		Dim exeName As String = exeLpRst.ToString
		If exeName = "" Then
		ElseIf System.IO.Path.GetExtension(exeName).ToLower = ".dll" Then
			pat2 = exeName
		ElseIf MyGetLongPathName(exeName).ToLower <> MyGetLongPathName(path).ToLower Then
			para = """" & path & """"
			path = exeName
		End If
	End Sub

	Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
			tmrMain.Enabled = False
			' Shows the window again so it is not left hidden once the tray icon is gone.
			If exehWnd <> 0 Then
				ShowWindow(exehWnd, SW_SHOW)
				hidhWnd = 0
			End If

			nicMain.Icon = Nothing
			' Under Mono a tray icon with no icon stays in the tray, and at exit it blocks the runtime.
			nicMain.Visible = False
			modLog.WriteTraceLog(FuncNM & "-----END-----", Nothing)
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		End Try
	End Sub

	Private Function MyGetLongPathName(ByVal ShortFileName As String) As String
		Dim Wk As New System.Text.StringBuilder(1024) 'エラー対応.
		GetLongPathName(ShortFileName, Wk, Wk.Capacity)
		Return Wk.ToString
	End Function
	<DllImport("kernel32.dll", EntryPoint:="GetLongPathName")> _
	Private Shared Function GetLongPathName( _
				ByVal path As String, ByVal longPath As System.Text.StringBuilder, _
				ByVal longPathLength As Integer) As Integer
	End Function

	Private Sub SetTaskTray()
		If Not (exeProc Is Nothing) Then
			Dim chk As Integer
			Dim tmp As Integer
			' Previous handle; comparing against it decides whether the title and icon must be
			' refreshed.
			tmp = exehWnd
			exeProc.Refresh()
			chk = MainWindowHandle()
			If chk <> 0 Then
				If tmp <> chk Then
					' The first window found starts the auto-hide clock. A later different window
					' is adopted only if the old one became invisible without being hidden here.
					If tmp = 0 Then
						exehWnd = chk
						winDttm = Now
					ElseIf hidhWnd = 0 AndAlso IsWindowVisible(tmp) = 0 Then
						exehWnd = chk
					End If
				End If
			End If
			If exehWnd <> 0 Then
				Dim ttl As String = MainWindowTitle(chk)
				' Only copied while the polled handle is the adopted one; an empty title keeps the
				' last text.
				If chk = exehWnd AndAlso ttl <> "" AndAlso (ttl & " - " & clsMain.ProgTitle) <> Me.Text Then
					Me.Text = ttl & " - " & clsMain.ProgTitle
					If Me.Text.Length >= 64 Then
						nicMain.Text = Me.Text.Substring(0, 63)
					Else
						nicMain.Text = Me.Text
					End If
				End If
			End If
			' Re-fetched when the window changed or no icon has been obtained yet. The window's
			' small icon comes first, then its class small icon; a zero result counts as failure.
			If exehWnd <> 0 And (exehWnd <> tmp Or Not icnFlag) Then
				chk = SendMessage(exehWnd, WM_GETICON, ICON_SMALL, 0)   'アイコン取得
				If chk Then
					Me.Icon = System.Drawing.Icon.FromHandle(chk)
					icnFlag = True
				Else
					chk = GetClassLong(exehWnd, GCL_HICONSM)
					If chk Then
						Me.Icon = System.Drawing.Icon.FromHandle(chk)
						icnFlag = True
					End If
				End If
				nicMain.Icon = Me.Icon
			End If
			' Example with StartHide_MSec1 = 1000 and StartHide_MSec2 = 10000: hiding is tried on
			' each tick from 1 s after discovery until the window is confirmed hidden, and the
			' phase ends at 10 s regardless.
			If exehWnd <> 0 And Not hidFlag Then
				If modAuto AndAlso winDttm.AddSeconds(clsEnv.Fields.StartHide_MSec1 / 1000) < Now AndAlso IsWindowVisible(exehWnd) = 1 Then
					ShowWindow(exehWnd, SW_HIDE) ' アプリケーションにメッセージを送る
					hidhWnd = exehWnd
					' Short pause before checking whether the hide took effect; if it did not, the
					' next tick tries again.
					Call System.Threading.Thread.Sleep(100)
					If IsWindowVisible(exehWnd) = 0 Then
						hidFlag = True
					End If
				End If
				If winDttm.AddSeconds(clsEnv.Fields.StartHide_MSec2 / 1000) < Now Then
					hidFlag = True
				End If
			End If
		End If
	End Sub

	Private Sub nicMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nicMain.MouseDown
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
			hidFlag = True
			If e.Button = Windows.Forms.MouseButtons.Left Then
				If Not (exeProc Is Nothing) AndAlso Not exeProc.HasExited AndAlso exehWnd <> 0 Then
					' Left click toggles: a hidden window is shown, restored if minimized and
					' brought to the front; a visible one is hidden.
					If IsWindowVisible(exehWnd) = 0 Then
						ShowWindow(exehWnd, SW_SHOW) ' アプリケーションにメッセージを送る
						hidhWnd = 0
						If IsIconic(exehWnd) <> 0 Then
							ShowWindowAsync(exehWnd, SW_RESTORE)
						End If
						SetForegroundWindow(exehWnd)
					Else
						nicMain_MouseMove(Nothing, Nothing)
						ShowWindow(exehWnd, SW_HIDE) ' アプリケーションにメッセージを送る
						hidhWnd = exehWnd
					End If
				End If
			End If
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		End Try
	End Sub

	Private Sub nicMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nicMain.MouseMove
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		End Try
	End Sub

	Private Sub mnuAutoHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAutoHide.Click
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
			hidFlag = True
			' The menu item is toggled by hand, and its new state is saved at once for this
			' target.
			CType(sender, ToolStripMenuItem).Checked = Not CType(sender, ToolStripMenuItem).Checked
			modAuto = CType(sender, ToolStripMenuItem).Checked
			WriteExeSetting()
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		End Try
	End Sub

	Private Sub mnuHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHide.Click
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
			hidFlag = True
			If Not (exeProc Is Nothing) AndAlso Not exeProc.HasExited AndAlso exehWnd <> 0 Then
				ShowWindow(exehWnd, SW_HIDE) ' アプリケーションにメッセージを送る
				hidhWnd = exehWnd
			End If
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		End Try
	End Sub

	Private Sub mnuRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShow.Click
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
			hidFlag = True
			If Not (exeProc Is Nothing) AndAlso Not exeProc.HasExited AndAlso exehWnd <> 0 Then
				ShowWindow(exehWnd, SW_SHOW)
				hidhWnd = 0
				If IsIconic(exehWnd) <> 0 Then
					ShowWindowAsync(exehWnd, SW_RESTORE)
				End If
			End If
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		End Try
	End Sub

	Private Sub mnuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnd.Click
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
			hidFlag = True
			If exehWnd <> 0 Then
				ShowWindow(exehWnd, SW_SHOW)
				hidhWnd = 0
				If IsIconic(exehWnd) <> 0 Then
					ShowWindowAsync(exehWnd, SW_RESTORE)
				End If
				' The window is made visible and restored before WM_CLOSE, so any prompt it raises
				' can be seen. Without a window the process is killed, and the timer then closes
				' the form when it sees the exit.
				Call System.Threading.Thread.Sleep(1000)                    ' ウィンドウを閉じるのに時間を掛けたい場合.
				SendMessage(exehWnd, WM_CLOSE, 0, 0)
			ElseIf Not (exeProc Is Nothing) Then
				exeProc.Kill()
			End If
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		End Try
	End Sub

	Private Sub tmrMain_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMain.Tick
		Dim FuncNM As String, FuncID As String
		Dim ST As New StackTrace(False)
		FuncNM = ST.GetFrame(0).GetMethod().ReflectedType.FullName
		FuncID = ST.GetFrame(0).GetMethod().Name
		Try
			' Stopped while the tick works so ticks cannot overlap; Finally turns it back on.
			tmrMain.Enabled = False
			If Not (exeProc Is Nothing) Then
				If Not exeProc.HasExited Then
					' Minimizing the program's window sends it to the tray by hiding it.
					If exehWnd <> 0 AndAlso IsIconic(exehWnd) <> 0 Then
						ShowWindow(exehWnd, SW_HIDE) ' アプリケーションにメッセージを送る
						hidhWnd = exehWnd
					End If
					SetTaskTray()
				Else
					tmrMain.Enabled = False
					Me.Close()
				End If
			End If
		Catch ex As Exception
			SystemError(FuncNM & "." & FuncID, ex)
		Finally
			tmrMain.Enabled = True
		End Try
	End Sub

	Private Function MainWindowHandle() As Integer
		' Looks up a handle for the process id again when none is known yet, or when the known
		' window turned invisible without being hidden here, e.g. a splash screen that closed.
		If exehWnd = 0 OrElse (hidhWnd = 0 AndAlso IsWindowVisible(exehWnd) = 0) Then
			Return clsGetHWnd.GetWinHandle(exeProc.Id)
		End If
		Return exehWnd
	End Function

	Private Function MainWindowTitle(ByVal hwnd As Integer) As String
		' The array holds 129 bytes but only 128 are offered, so the text gets at most 127 bytes
		' plus a NUL, and the last byte stays zero.
		Dim bytTitle(128) As Byte
		Call SendMessageGETTEXT(hwnd, WM_GETTEXT, UBound(bytTitle), bytTitle)
		Return StripNulls(bytTitle)
	End Function

	''' <summary>
	''' Decodes the buffer as Shift-JIS and cuts it at the first NUL; errors are skipped because of
	''' On Error Resume Next.
	''' </summary>
	Private Shared Function StripNulls(ByVal bytOrg() As Byte) As String
		On Error Resume Next
		Dim iPos As Integer
		Dim strRes As String
		strRes = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetString(bytOrg)
		iPos = strRes.IndexOf(Chr(0))
		If iPos >= 0 Then
			strRes = Microsoft.VisualBasic.Left(strRes, iPos)
		End If
		StripNulls = strRes
	End Function


	Private Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception)
		' Shorthand that always shows the message box as well as logging.
		SystemError(funcnm, ex, True)
	End Sub
	Private Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception, ByVal dsp As Boolean)
		' Any failure while logging or showing is swallowed so error reporting never throws back
		' into a handler.
		Try
			modLog.WriteTraceLog(funcnm, ex)
			If dsp Then
				MessageBox.Show("＜System Error＞" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
		Catch ex2 As Exception
		End Try
	End Sub

End Class
