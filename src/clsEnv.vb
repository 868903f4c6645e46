Imports System
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms

Public Class clsEnv
    ''' <summary>
    ''' Both serialize and deserialize join these names onto the application base directory with no
    ''' separator before the folder name, so the path depends on BaseDirectory ending in a
    ''' separator.
    ''' </summary>
    Private Const FLD_SETTINGS As String = "Env"
    Private Const FIL_SETTINGS As String = "Env.xml"

    ''' <summary>
    ''' Version stamp checked by deserialize: a loaded VersionDate lower than this is raised to it
    ''' and the file is rewritten, keeping the other loaded values.
    ''' </summary>
    Public Const VersionDateOrg As Long = 20090812000002


    ''' <summary>
    ''' XmlSerializer writes these public fields as elements, and any element missing from the file
    ''' keeps the default shown here. A fresh instance's defaults are what gets written when the
    ''' file is first created.
    ''' </summary>
    Public Class clsEnvF
        Public StartHide_MSec1 As Integer = 2000
        Public StartHide_MSec2 As Integer = 60000
        Public TimerLoop_MSec As Integer = 2000
        Public EvaFlag As Boolean = False
        Public License As String = "***KOHdaKKYDAJoaJDKHGeLKKanJJdjuSUKOHR***"
        Public VersionDate As String = VersionDateOrg
    End Class
    ''' <summary>
    ''' deserialize replaces this whole instance, so a reference to Fields taken before initialize
    ''' still points at the old values.
    ''' </summary>
    Public Shared Fields As New clsEnvF()

    ''' <summary>
    ''' Must run before Fields is relied on; on first run it also creates Env\Env.xml from the
    ''' defaults.
    ''' </summary>
    Public Shared Sub initialize()
        deserialize()
    End Sub

    Public Shared Sub serialize()
        Dim AppDir As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim errMess As String
        Dim path As String = AppDir & FLD_SETTINGS & "\" & FIL_SETTINGS
        Try
            If Not Directory.Exists(AppDir & FLD_SETTINGS) Then
                Directory.CreateDirectory(AppDir & FLD_SETTINGS)
            End If
            ' Opened for overwrite before the inner Try, so the Finally only closes a writer that
            ' was actually created.
            Dim writer As New StreamWriter(path, False, Encoding.Default)
            Try
                Dim serializer As _
                    New XmlSerializer(GetType(clsEnvF))
                ' シリアル化し、XMLファイルに保存する
                serializer.Serialize(writer, Fields)
            Catch ex As Exception
                errMess = "環境設定ファイル(" & path & ")の書き込みに失敗しました。"
                WriteTraceLog("Serialize Error:" & errMess, Nothing)
                WriteTraceLog("Serialize Error:" & ex.Message, Nothing)
                ' This wrapped exception is caught again by the outer Catch below, so the failure
                ' is logged twice and wrapped twice before reaching the caller.
                Throw New Exception(errMess, ex)
            Finally
                writer.Close()
            End Try
        Catch ex As Exception
            errMess = "環境設定ファイル(" & path & ")の書き込みに失敗しました。"
            WriteTraceLog("Serialize Error:" & errMess, Nothing)
            WriteTraceLog("Serialize Error:" & ex.Message, Nothing)
            Throw New Exception(errMess, ex)
        End Try
    End Sub

    Public Shared Sub deserialize()
        Dim AppDir As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim errMess As String
        Dim path As String = AppDir & FLD_SETTINGS & "\" & FIL_SETTINGS
        Try
            ' A missing file or folder makes this constructor throw FileNotFoundException or
            ' DirectoryNotFoundException, which the outer handlers turn into a new file written
            ' from the current Fields.
            Dim reader As New StreamReader(path, _
                 Encoding.Default)
            Try
                Dim serializer As New _
                    XmlSerializer(GetType(clsEnvF))
                ' XMLファイルから読み込み、逆シリアル化する
                Fields = DirectCast(serializer.Deserialize(reader), _
                    clsEnvF)
            Catch ex As Exception
                errMess = "環境設定ファイル(" & path & ")の読み込みに失敗しました。"
                WriteTraceLog("Deserialize Error:" & errMess, Nothing)
                WriteTraceLog("Deserialize Error:" & ex.Message, Nothing)
                Throw New Exception(errMess, ex)
            Finally
                ' The reader is closed before the possible serialize call below, which writes to
                ' the same path.
                reader.Close()
            End Try

            If Fields.VersionDate < VersionDateOrg Then
                Fields.VersionDate = VersionDateOrg
                Call serialize()
            End If
        Catch ex As FileNotFoundException
            'ファイルが見つからない時に発生する例外
            Call clsEnv.serialize()
            errMess = "環境設定ファイル(" & path & ")を作成しました。"
            WriteTraceLog("Deserialize Info:" & errMess, Nothing)
        Catch ex As DirectoryNotFoundException
            'ディレクトリが見つからない時に発生する例外
            Call clsEnv.serialize()
            errMess = "環境設定ファイル(" & path & ")を作成しました。"
            WriteTraceLog("Deserialize Info:" & errMess, Nothing)
        Catch ex As Exception
            'その他
            errMess = "環境設定ファイル(" & path & ")の読み込みに失敗しました。"
            WriteTraceLog("Deserialize Error:" & errMess, Nothing)
            WriteTraceLog("Deserialize Error:" & ex.Message, Nothing)
        End Try

    End Sub


End Class
