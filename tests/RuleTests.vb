' The rules that the jobs rest on, in this process: its folder stands for the program's own.
Public Class RuleTests
    ''' <summary>
    ''' BaseDirectory ends with a separator, so file names can be appended to it directly.
    ''' </summary>
    Private ReadOnly appDir As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this resets the files and the shared
    ''' clsEnv.Fields and clsLicense.Licensekey before each one.
    ''' </summary>
    Public Sub New()
        File.Delete(appDir & "License.dat")
        If Directory.Exists(appDir & "Env") Then Directory.Delete(appDir & "Env", True)
        clsEnv.Fields = New clsEnv.clsEnvF()
        clsLicense.Licensekey = ""
    End Sub

    Private Sub WriteLicense(ByVal line As String)
        File.WriteAllText(appDir & "License.dat", line & vbCrLf)
    End Sub

    <Fact>
    Public Sub EvaluationStartsFromTheEvaluationKeyAndPassesAgain()
        ' The first check replaces the evaluation key with "***" and other text, and sets EvaFlag
        ' in Env.xml. A second check passes and leaves that line unchanged.
        WriteLicense(clsLicense.DefLicensekey)
        Assert.True(clsLicense.LicCheck())
        Dim line As String = File.ReadAllLines(appDir & "License.dat")(0)
        Assert.StartsWith("***", line)
        Assert.NotEqual("***" & clsLicense.DefLicensekey, line)
        Assert.Contains("<EvaFlag>true</EvaFlag>", File.ReadAllText(appDir & "Env/Env.xml"))
        Assert.True(clsLicense.LicCheck())
        Assert.Equal(line, File.ReadAllLines(appDir & "License.dat")(0))
    End Sub

    <Fact>
    Public Sub RefusesAnExpiredDamagedMissingOrRestartedEvaluation()
        ' This start date lies one day past the evaluation period. For example, an EvaDays of 30
        ' gives a date 31 days ago.
        Dim expired As String = Now.AddDays(-clsLicense.EvaDays - 1).ToString("yyyy/MM/dd HH:mm:ss")
        WriteLicense("***" & clsCriptDes3.CryptDesStrs(expired, True, "20050530"))
        Assert.False(clsLicense.LicCheck())
        ' This text is not valid Base64, so CryptDesStrs returns "" for it.
        WriteLicense("***" & "not what it encrypted")
        Assert.False(clsLicense.LicCheck())
        File.Delete(appDir & "License.dat")
        clsLicense.Licensekey = ""
        Assert.False(clsLicense.LicCheck())
        ' With EvaFlag already set, a fresh evaluation key is refused, so an evaluation cannot be
        ' started again.
        clsEnv.Fields.EvaFlag = True
        WriteLicense(clsLicense.DefLicensekey)
        Assert.False(clsLicense.LicCheck())
    End Sub

    <Fact>
    Public Sub MissingEnvIsCreatedWithDefaultsAndAnOlderVersionDateIsRaised()
        clsEnv.initialize()
        Dim xml As String = File.ReadAllText(appDir & "Env/Env.xml")
        Assert.Contains("<StartHide_MSec1>2000</StartHide_MSec1>", xml)
        Assert.Contains("<EvaFlag>false</EvaFlag>", xml)

        ' The edited file keeps the user's TimerLoop_MSec of 500. initialize raises the older
        ' VersionDate to VersionDateOrg and writes it back.
        File.WriteAllText(appDir & "Env/Env.xml", xml.Replace("<TimerLoop_MSec>2000<", "<TimerLoop_MSec>500<").Replace(CStr(clsEnv.VersionDateOrg), "20000101000000"))
        clsEnv.initialize()
        Assert.Equal(500, clsEnv.Fields.TimerLoop_MSec)
        Assert.Equal(CStr(clsEnv.VersionDateOrg), clsEnv.Fields.VersionDate)
        Assert.Contains("<VersionDate>" & clsEnv.VersionDateOrg & "</VersionDate>", File.ReadAllText(appDir & "Env/Env.xml"))
    End Sub

    <Fact>
    Public Sub TraceLogAppendsToTodaysFileAndRemovesTomorrows()
        Directory.CreateDirectory(appDir & "Log")
        Dim today As String = appDir & "Log/TraceLog" & Now.ToString("dd") & ".log"
        ' Log files are named by day of month, so tomorrow's name holds last month's log, which
        ' writing today's entry removes.
        Dim tomorrow As String = appDir & "Log/TraceLog" & Now.AddDays(1).ToString("dd") & ".log"
        File.WriteAllText(today, "earlier" & vbCrLf)
        File.WriteAllText(tomorrow, "a month ago" & vbCrLf)
        WriteTraceLog("first")
        WriteTraceLog("second", New Exception("boom"))
        Dim lines As String() = File.ReadAllLines(today)
        Assert.Equal("earlier", lines(0))
        Assert.EndsWith(vbTab & "first", lines(1))
        Assert.EndsWith(vbTab & "second", lines(2))
        ' An exception's message is written on its own line, after the entry it belongs to.
        Assert.Equal("boom", lines(3))
        Assert.False(File.Exists(tomorrow))
    End Sub

End Class
