' The jobs, run through the program as it starts, on the test display. They share the screen and
' its tray, so no two run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests start the program with no arguments, which opens the shortcut-making form.
''' </summary>
Public Class ShortcutScreenTests

    <Fact>
    Public Sub WithoutLicenseShowsLicenseErrorAndEnds()
        Using app As New AppRun(evaluation:=False)
            Dim p As Process = app.Start()
            ' With no License.dat, the program shows a message box, logs a license error from the
            ' form's Load, and ends once the box is answered.
            app.AnswerMessageAndEnd(p, "frmShortcut.frmShortcut_Load-----License Error-----")
        End Using
    End Sub

    <Fact>
    Public Sub MakesAShortcutThatPutsTheProgramInTheTray()
        Using app As New AppRun()
            Dim p As Process = app.Start()
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("Shortcut Making - TaskTrayExec") <> ""))
            ' The test waits for Env/Env.xml to exist before it uses the form.
            Assert.True(AppRun.WaitFor(Function() File.Exists(app.Dir & "Env/Env.xml")))
            AppRun.Click("...")
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("Open") <> ""))
            ' The path is typed into the Open dialog's File name box. After the dialog closes, the
            ' program field holds the target.
            AppRun.TypeLine("Open", app.Target)
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("Open") = ""))
            ' Tab moves the focus on from the program path. xdotool then types x "y z", in which
            ' the quotes keep y z together as one argument.
            AppRun.Press("Shortcut Making - TaskTrayExec", "Tab")
            AppRun.Run("xdotool", "type ""x \""y z\""""")
            ' The button's text ends with a space. Window matches the whole title exactly, so the
            ' space is needed.
            AppRun.Click("Create The Shortcut File ")
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("Save As") <> ""))
            AppRun.TypeLine("Save As", app.Dir & "tray.lnk")
            ' The message titled TaskTrayExec reports the result of saving and is dismissed with
            ' Return. After that, alt+F4 closes the form and the program must exit.
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("TaskTrayExec") <> ""))
            AppRun.Press("TaskTrayExec", "Return")
            AppRun.Press("Shortcut Making - TaskTrayExec", "alt+F4")
            Assert.True(p.WaitForExit(10000))
            Assert.Contains("frmShortcut-----START-----", app.Log())
            Assert.Contains("frmShortcut-----END-----", app.Log())
            ' The saved link is read back through the stub's reader. The icon is the target with
            ' index 0. The working directory is the test folder without its trailing slash.
            Dim link = DirectCast(New IWshRuntimeLibrary.WshShellClass().CreateShortcut(app.Dir & "tray.lnk"), IWshRuntimeLibrary.WshShortcut)
            Assert.Equal(app.Target & ",0", link.IconLocation)
            Assert.Equal(app.Dir.TrimEnd("/"c), link.WorkingDirectory)

            ' The shortcut starts TaskTrayExec with the program, which hands over to the copy it starts.
            p = app.Start(app.Dir & "tray.lnk")
            ' target.sh writes each argument on its own line, so "y z" arriving as one line shows
            ' that the quoting survived.
            Assert.True(AppRun.WaitFor(Function() app.Args() = "x" & vbLf & "y z" & vbLf))
            Assert.True(p.WaitForExit(10000))
            ' The first run executes a second TaskTrayExec, with the target quoted and the
            ' arguments as typed. That copy runs the target with every argument quoted. The first
            ' run exits, while the copy stays running.
            Assert.Contains("Execute:" & app.Dir & "TaskTrayExec.exe """ & app.Target & """ x ""y z""", app.Log())
            Assert.Contains("Execute:" & app.Target & " ""x"" ""y z""", app.Log())
            Assert.True(app.Running())
        End Using
    End Sub

    <Fact>
    Public Sub EmptyProgramPathShowsSystemErrorAndWritesNoShortcut()
        Using app As New AppRun()
            app.Start()
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("Shortcut Making - TaskTrayExec") <> ""))
            AppRun.Click("Create The Shortcut File ")
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("Save As") <> ""))
            AppRun.TypeLine("Save As", app.Dir & "empty.lnk")
            Assert.True(AppRun.WaitFor(Function() AppRun.Window("TaskTrayExec") <> ""))
            Assert.Contains("frmShortcut.btnCreate_Click", app.Log())
            Assert.False(File.Exists(app.Dir & "empty.lnk"))
        End Using
    End Sub

End Class

''' <summary>
''' Each test here starts target.sh through TaskTrayExec, so the program stays in the tray and
''' manages the xterm window.
''' </summary>
Public Class TrayTests

    ' Starts the target in the tray and waits until the tray has found its window.
    Private Shared Function StartInTray(ByVal app As AppRun, ByVal ParamArray args As String()) As Process
        Dim p As Process = app.Start(New String() {app.Target}.Concat(args).ToArray())
        ' The tray form's title is the target window's title followed by " - TaskTrayExec". The
        ' search omits --onlyvisible because that form need not be shown.
        Assert.True(AppRun.WaitFor(Function() AppRun.Run("xdotool", "search --name ""^target window - TaskTrayExec$""") <> ""))
        Return p
    End Function

    <Fact>
    Public Sub StartsTheProgramWithQuotedArgumentsAndTakesItsTitle()
        Using app As New AppRun()
            StartInTray(app, "a", "b c")
            Assert.Equal("a" & vbLf & "b c" & vbLf, app.Args())
            Assert.Contains("frmMain.frmMain_Load-----Execute:" & app.Target & " ""a"" ""b c""", app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub TrayClickAndMenuHideAndShowTheWindow()
        Using app As New AppRun()
            StartInTray(app)
            Dim w As String = AppRun.Window("target window")
            ' A left click on the tray icon toggles the target window: the first click hides it
            ' and the second shows it again.
            AppRun.ClickTray(1)
            Assert.True(AppRun.WaitFor(Function() Not AppRun.Viewable(w)))
            AppRun.ClickTray(1)
            Assert.True(AppRun.WaitFor(Function() AppRun.Viewable(w)))
            AppRun.Menu("Hide")
            Assert.True(AppRun.WaitFor(Function() Not AppRun.Viewable(w)))
            AppRun.Menu("Show")
            Assert.True(AppRun.WaitFor(Function() AppRun.Viewable(w)))
        End Using
    End Sub

    <Fact>
    Public Sub MinimisedWindowGoesToTheTray()
        Using app As New AppRun()
            StartInTray(app)
            Dim w As String = AppRun.Window("target window")
            AppRun.Run("xdotool", "windowminimize " & w)
            ' After xdotool minimises the window, the program takes it out of the Iconic state and
            ' hides it. A tray click then shows it again.
            Assert.True(AppRun.WaitFor(Function() Not AppRun.Run("xprop", "-id " & w & " WM_STATE").Contains("Iconic")))
            Assert.False(AppRun.Viewable(w))
            AppRun.ClickTray(1)
            Assert.True(AppRun.WaitFor(Function() AppRun.Viewable(w)))
        End Using
    End Sub

    <Fact>
    Public Sub AutoHideIsSavedAndHidesTheWindowOnTheNextStart()
        Using app As New AppRun()
            Dim p As Process = StartInTray(app)
            AppRun.Menu("Auto Hide")
            ' Auto Hide is stored at once, in Dat/ under the target's file name plus .dat, as the
            ' text True or False.
            Assert.Equal("True", File.ReadAllText(app.Dir & "Dat/target.sh.dat").Trim)
            AppRun.Menu("End")
            Assert.True(p.WaitForExit(10000))

            p = StartInTray(app)
            ' This search also omits --onlyvisible, because the window is about to be hidden by
            ' the stored Auto Hide.
            Dim w As String = AppRun.Run("xdotool", "search --name ""^target window$""")
            Assert.True(AppRun.WaitFor(Function() Not AppRun.Viewable(w)))
            AppRun.Menu("Auto Hide")
            Assert.Equal("False", File.ReadAllText(app.Dir & "Dat/target.sh.dat").Trim)
            AppRun.Menu("End")
            Assert.True(p.WaitForExit(10000))

            ' A stored False keeps the window shown past StartHide_MSec1.
            StartInTray(app)
            ' 6000 ms is three times the default StartHide_MSec1 of 2000, so a window still
            ' viewable after this wait was not hidden.
            Threading.Thread.Sleep(6000)
            Assert.True(AppRun.Viewable(AppRun.Window("target window")))
        End Using
    End Sub

    <Fact>
    Public Sub EndClosesTheTargetAndTheTrayEnds()
        Using app As New AppRun()
            Dim p As Process = StartInTray(app)
            AppRun.Menu("Hide")
            ' End after Hide must still close the hidden target and end the tray program, logging
            ' the form's END.
            AppRun.Menu("End")
            Assert.True(AppRun.WaitFor(Function() Not app.TargetRunning()))
            Assert.True(p.WaitForExit(10000))
            Assert.Contains("frmMain-----END-----", app.Log())
        End Using
    End Sub

    <Fact>
    Public Sub EndKillsATargetWithNoWindow()
        Using app As New AppRun(targetWindow:=False)
            ' StartInTray cannot be used here, because it waits for a window the target never
            ' opens. The test instead watches for the target's process, which End must also stop.
            Dim p As Process = app.Start(app.Target)
            Assert.True(AppRun.WaitFor(Function() app.TargetRunning()))
            Threading.Thread.Sleep(3000)
            AppRun.Menu("End")
            Assert.True(AppRun.WaitFor(Function() Not app.TargetRunning()))
            Assert.True(p.WaitForExit(10000))
        End Using
    End Sub

    <Fact>
    Public Sub UrlStartsTheHtmlProgramWithTheUrl()
        Using app As New AppRun()
            ' The associations file maps .html to target.sh, so a .url file is opened with the
            ' .html program and receives the URL as its only argument.
            File.WriteAllText(app.Dir & "site.url", "[InternetShortcut]" & vbCrLf & "URL=http://example.test/page" & vbCrLf)
            app.Start(app.Dir & "site.url")
            Assert.True(AppRun.WaitFor(Function() app.Args() = "http://example.test/page" & vbLf))
        End Using
    End Sub

    <Fact>
    Public Sub DocumentStartsItsProgramWithTheQuotedPath()
        Using app As New AppRun()
            File.WriteAllText(app.Dir & "notes.txt", "notes")
            ' A document is passed to its associated program as the path alone. The extra argument
            ' "ignored" does not reach target.sh.
            app.Start(app.Dir & "notes.txt", "ignored")
            Assert.True(AppRun.WaitFor(Function() app.Args() = app.Dir & "notes.txt" & vbLf))
        End Using
    End Sub

    <Fact>
    Public Sub MissingTargetShowsExecuteErrorAndEnds()
        Using app As New AppRun()
            Dim p As Process = app.Start(app.Dir & "missing.txt")
            ' A target that does not exist makes frmMain's Load report an error in a message box,
            ' and the program ends once the box is answered.
            app.AnswerMessageAndEnd(p, "frmMain.frmMain_Load")
        End Using
    End Sub

End Class
