Imports System

''' <summary>
''' Shared helpers over user32 calls that find the first visible top-level window owned by a given
''' process.
''' </summary>
Public Class clsGetHWnd


#Region "公開関数"
    'hWndからプロセスIDを取得する関数
    Public Shared Function ProcIDFromWnd(ByVal hwnd As Long) As Integer
        ' The thread id returned by the API is ignored; only the process id written through the
        ' ByRef argument is kept. CInt throws OverflowException if hwnd is outside Integer range.
        Dim idProc As Integer
        ' プロセスIDを取得する。
        GetWindowThreadProcessId(CInt(hwnd), idProc)
        ProcIDFromWnd = idProc

    End Function

    'インスタンスを生成したプロセスIDからウィンドウハンドルを取得関数
    Public Shared Function GetWinHandle(ByVal procId As Long) As Integer

        ' foundWnd stays 0 when no window matches, so callers get 0 for "not found".
        Dim curWnd As Integer
        Dim foundWnd As Integer
        Dim parentWnd As Integer
        Dim visibleFlag As Integer
        Dim appName As String
        Dim capName As String

        ' With both arguments Nothing, FindWindow matches any window and yields the first
        ' top-level one; the loop then walks its siblings.
        appName = Nothing
        capName = Nothing

        '最初のトップレベルウィンドウのハンドル取得
        curWnd = FindWindow(appName, capName)

        Do While curWnd <> 0
            '親ウィンドウは0、可視であれば0以外が返される
            parentWnd = GetParent(curWnd)
            visibleFlag = IsWindowVisible(curWnd)

            ' "And" does not short-circuit, so both calls run for every window; only parentless,
            ' visible windows are compared by process.
            If parentWnd = 0 And visibleFlag <> 0 Then
                'プロセスIDのチェック
                If procId = ProcIDFromWnd(curWnd) Then
                    'プロセスIDが同じ場合
                    foundWnd = curWnd
                    Exit Do
                End If
            End If

            ' Returns 0 after the last window, which ends the loop when nothing matched.
            curWnd = GetWindow(curWnd, GW_HWNDNEXT)
        Loop

        GetWinHandle = foundWnd

    End Function

#End Region

#Region "内部関数"
    'Windowハンドルを取得する関数
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" ( _
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As Int32

    'Windowのプロセスを取得する関数
    Private Declare Function GetWindowThreadProcessId Lib "user32" ( _
                             ByVal hwnd As Int32, _
                             ByRef lpdwprocessid As Int32 _
                            ) As Int32

    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer

    Private Declare Function IsWindowVisible Lib "user32.dll" (ByVal hwnd As Int32) As Int32

    Private Declare Function GetParent Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetWindow Lib "user32" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer

    ''' <summary>
    ''' Win32 command value for the next window below in Z order.
    ''' </summary>
    Private Const GW_HWNDNEXT As Integer = 2
#End Region

End Class
