' Runs TaskTrayExec as a user does: a copy of the program in a folder of its own, with the win32
' stand-ins beside it, started with mono on the test display (DISPLAY), whose system tray (trayer)
' sits at the top right of the screen. target.sh there records its arguments and opens a window.
Public Class AppRun
    Implements IDisposable

    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "tte-" & Guid.NewGuid().ToString("N")) & "/"
    Public ReadOnly Target As String = Dir & "target.sh"

    Public Sub New(Optional ByVal evaluation As Boolean = True, Optional ByVal targetWindow As Boolean = True)
        Directory.CreateDirectory(Dir)
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If f.EndsWith(".dll") OrElse f.Contains("TaskTrayExec.exe") Then File.Copy(f, Dir & Path.GetFileName(f))
        Next
        Dim stubs As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(stubs & "stubs/win32")
            stubs = Path.GetDirectoryName(stubs.TrimEnd("/"c)) & "/"
        Loop
        For Each f As String In Directory.GetFiles(stubs & "stubs/win32", "lib*.so")
            File.Copy(f, Dir & Path.GetFileName(f))
        Next
        File.WriteAllText(Dir & "associations", ".html " & Target & vbLf & ".txt " & Target & vbLf)
        File.WriteAllText(Target, "#!/bin/sh" & vbLf & "echo $$ > """ & Dir & "target.pid""" & vbLf &
                          "printf '%s\n' ""$@"" > """ & Dir & "args.txt""" & vbLf &
                          If(targetWindow, "exec xterm -T 'target window' -e sleep 600", "exec sleep 600") & vbLf)
        Run("chmod", "+x " & Target)
        If evaluation Then File.WriteAllText(Dir & "License.dat", clsLicense.DefLicensekey & vbCrLf)
    End Sub

    Public Function Start(ByVal ParamArray args As String()) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Dir & "TaskTrayExec.exe"" " & String.Join(" ", Array.ConvertAll(args, Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("LD_LIBRARY_PATH") = Dir
        Return Process.Start(psi)
    End Function

    Public Function Log() As String
        Dim f As String = Dir & "Log/TraceLog" & Now.ToString("dd") & ".log"
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    Public Function Args() As String
        Return If(File.Exists(Dir & "args.txt"), File.ReadAllText(Dir & "args.txt"), "")
    End Function

    Public Function Running() As Boolean
        Return Run("pgrep", "-f " & Dir & "TaskTrayExec.exe") <> ""
    End Function

    Public Function TargetRunning() As Boolean
        Return File.Exists(Dir & "target.pid") AndAlso Run("ps", "-o stat= -p " & File.ReadAllText(Dir & "target.pid").Trim).StartsWith("S")
    End Function

    ' Waits for the program's message box, checks the log's line about it, answers it, and waits
    ' for the program to end.
    Public Sub AnswerMessageAndEnd(ByVal p As Process, ByVal logged As String)
        Assert.True(WaitFor(Function() Window("TaskTrayExec") <> ""))
        Assert.Contains(logged, Log())
        Press("TaskTrayExec", "Return")
        Assert.True(p.WaitForExit(10000))
    End Sub

    Public Shared Function Run(ByVal program As String, ByVal arguments As String) As String
        Dim psi As New ProcessStartInfo(program, arguments)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > limit Then Return False
            Thread.Sleep(250)
        Loop
        Return True
    End Function

    ' The first visible window with this exact title, or "" when there is none.
    Public Shared Function Window(ByVal title As String) As String
        Return Run("xdotool", "search --onlyvisible --name ""^" & title.Replace(".", "\.") & "$""").Split(CChar(vbLf))(0)
    End Function

    Public Shared Function Viewable(ByVal id As String) As Boolean
        Return Run("xwininfo", "-id " & id).Contains("IsViewable")
    End Function

    ' Clicks the visible control or window with this exact text.
    Public Shared Sub Click(ByVal text As String)
        Run("xdotool", "mousemove --window " & Window(text) & " 5 5 click 1")
    End Sub

    ' Brings the window with this title to the front and presses a key there.
    Public Shared Sub Press(ByVal title As String, ByVal key As String)
        Run("xdotool", "windowactivate --sync " & Window(title) & " key " & key)
    End Sub

    ' Types into the focused control of the window with this title, once that window is active and
    ' has settled, and presses Return, as in a file dialog's File name box.
    Public Shared Sub TypeLine(ByVal title As String, ByVal text As String)
        WaitFor(Function() Run("xdotool", "getactivewindow") = Window(title))
        Thread.Sleep(1000)
        Run("xdotool", "type --delay 20 """ & text.Replace("""", "\""") & """")
        Run("xdotool", "key Return")
    End Sub

    ' The tray icon is the only one in the tray, at its right end.
    Public Shared Sub ClickTray(ByVal button As Integer, Optional ByVal down As Integer = 0, Optional ByVal left As Integer = 0)
        Dim geometry As String = Run("xdotool", "search --name ^panel$ getwindowgeometry --shell")
        Dim value As Func(Of String, Integer) = Function(k) CInt(geometry.Split(CChar(vbLf)).First(Function(l) l.StartsWith(k & "=")).Substring(k.Length + 1))
        Run("xdotool", String.Format("mousemove {0} {1} click {2}", value("X") + value("WIDTH") - 12 - left, value("Y") + 12 + down, button))
    End Sub

    ' The tray menu opens below the icon, to its left: Auto Hide, Hide, Show, End.
    Public Shared Sub Menu(ByVal item As String)
        ClickTray(3)
        Thread.Sleep(1000)
        ClickTray(1, New Dictionary(Of String, Integer) From {{"Auto Hide", 13}, {"Hide", 41}, {"Show", 63}, {"End", 92}}(item), 80)
        Thread.Sleep(500)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("pkill", "-KILL -f " & Dir)
        If File.Exists(Dir & "target.pid") Then Run("kill", File.ReadAllText(Dir & "target.pid").Trim)
        WaitFor(Function() Not Running(), 5)
        Directory.Delete(Dir, True)
    End Sub
End Class
