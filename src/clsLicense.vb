Imports System
Imports System.IO
Imports Microsoft.VisualBasic.DateAndTime
''' <summary>
''' LicCheck reads the key from License.dat in the base directory and decides between a full key, a
''' fresh evaluation start, and a running evaluation period.
''' </summary>
Public Class clsLicense
    ''' <summary>
    ''' When License.dat holds exactly this value and EvaFlag is still False, LicCheck starts the
    ''' evaluation period.
    ''' </summary>
    Public Const DefLicensekey As String = "20090812112233"
    ''' <summary>
    ''' Evaluation length: a start time T passes while Now is between T and T plus 7 days.
    ''' </summary>
    Public Const EvaDays As Integer = 7
    Public Shared KeyNo As Integer = 1222
    Public Shared Licensekey1 As Object = "TaskTrayExec"
    Public Shared LicenseDummy1 As Object = "TaskTrayExec" & "#" & "200908011222"
    Public Shared LicenseDummy2 As Object = "1122331222" & "#" & "RalroLin"
    ''' <summary>
    ''' Built once at type initialization from KeyNo, so changing KeyNo later does not change this
    ''' value.
    ''' </summary>
    Public Shared Licensekey2 As Object = "@" & "RalroLin" & "#" & KeyNo & "@" & "@"
    Public Shared LicenseDummy3 As Object = "RalroLin" & "#" & "200908011222"
    Public Shared Licensekey As String = ""

    Public Shared Function LicCheck() As Boolean
        Dim FuncNM As String
        Dim RtCode As Boolean = True
        Dim MethodNM As String
        Dim objStackTrace As New System.Diagnostics.StackTrace(False)
        ' Frame 0 is LicCheck itself; the names are used only in the trace log.
        FuncNM = objStackTrace.GetFrame(0).GetMethod().ReflectedType.FullName
        MethodNM = objStackTrace.GetFrame(0).GetMethod().Name
        Try
            Dim AppDir As String = System.AppDomain.CurrentDomain.BaseDirectory
            'ライセンスキーの読込み
            Dim sReader As StreamReader = Nothing
            Try
                ' Any error opening or reading is swallowed, leaving Licensekey at its previous
                ' value.
                sReader = New StreamReader(AppDir & "License.dat", System.Text.Encoding.GetEncoding("Shift-JIS"))
                '内容を一行ずつ読み込む
                Licensekey = sReader.ReadLine()
            Catch ex As Exception
            Finally
                If Not sReader Is Nothing Then
                    '閉じる
                    sReader.Close()
                End If
            End Try

            Dim strkey As String = Licensekey
            ' The "***" prefix marks encoded content; the check on Length leaves text after the
            ' prefix, which CryptDesStrs receives with False, the opposite flag to the one used
            ' when writing.
            If (strkey.IndexOf("***") = 0) And (strkey.Length > 3) Then
                '暗号化されたライセンスキーを解読する
                strkey = strkey.Substring(3)
                strkey = clsCriptDes3.CryptDesStrs(strkey, False, "20050530")
            End If

            If (strkey = (Licensekey1 & Licensekey2)) Then
                RtCode = True
            Else
                ' The default key is replaced by the current time, stored encoded with the "***"
                ' prefix, and EvaFlag is saved to Env.xml so a later default key no longer
                ' restarts the period.
                If (clsEnv.Fields.EvaFlag = False) And (strkey = DefLicensekey) Then
                    strkey = Now.ToString("yyyy/MM/dd HH:mm:ss")
                    Licensekey = "***" & clsCriptDes3.CryptDesStrs(strkey, True, "20050530")
                    Dim sWriter As StreamWriter = Nothing
                    Try
                        sWriter = New StreamWriter(AppDir & "License.dat", False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                        '書き込む
                        sWriter.WriteLine(Licensekey)
                    Catch ex As Exception
                    Finally
                        If Not sWriter Is Nothing Then
                            '閉じる
                            sWriter.Close()
                        End If
                    End Try
                    clsEnv.Fields.EvaFlag = True
                    Call clsEnv.serialize()
                End If
                ' Only 19-character text can be a start time. Example: with start T three days
                ' before Now, both conditions hold and the result is True; T eight days back or in
                ' the future gives False.
                If strkey.Length = ("yyyy/MM/dd HH:mm:ss").Length Then
                    If IsDate(strkey) Then
                        If (Now >= CDate(strkey)) And (Now.AddDays(-EvaDays) <= CDate(strkey)) Then
                            RtCode = True
                        Else
                            RtCode = False
                        End If
                    Else
                        RtCode = False
                    End If
                Else
                    RtCode = False
                End If

            End If
        Catch ex As System.Exception
            ' Any unexpected exception is logged and the check returns True.
            Call WriteTraceLog(FuncNM & "." & MethodNM, ex)
            RtCode = True
        End Try
        Return RtCode
    End Function
End Class
