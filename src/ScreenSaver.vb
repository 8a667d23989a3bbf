' Closes a running screen saver. TurnOffScreenSaver first tries to open the desktop named
' Screen-saver and sends WM_CLOSE to each visible window on it through the EnumDesktopWindows
' callback. If that desktop cannot be opened, it falls back to killing processes whose names end
' in scr. The desktop handle is closed once enumeration finishes.
Imports System.Runtime.InteropServices


Public Class ScreenSaver

    Public Const WM_SYSCOMMAND As Int32 = &H112
    Public SC_SCREENSAVE As System.IntPtr
    Private HWND_BROADCAST As IntPtr
    Private Const WM_CLOSE As Int32 = &H10

    Private Const DESKTOP_WRITEOBJECTS As System.Int32 = &H80
    Private Const DESKTOP_READOBJECTS As System.Int32 = &H1
    <DllImport("user32.dll", EntryPoint:="OpenDesktop", _
    CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function OpenDesktop(ByVal hDesktop As String, _
    ByVal Flags As System.Int32, ByVal Inherit As Boolean, ByVal DesiredAccess As System.Int32) As System.IntPtr

    End Function
    Private Delegate Function EnumDesktopWindowsProc(ByVal hDesktop As IntPtr, ByVal lParam As IntPtr) As Boolean

    <DllImport("user32.dll", EntryPoint:="EnumDesktopWindows", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function EnumDesktopWindows(ByVal hDesktop As System.IntPtr, ByVal callback As EnumDesktopWindowsProc, ByVal lParam As IntPtr) As Boolean

    End Function

    <DllImport("user32.dll", EntryPoint:="CloseDesktop", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function CloseDesktop(ByVal hDesktop As IntPtr) As Boolean

    End Function

    <DllImport("user32.dll", EntryPoint:="IsWindowVisible", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean

    End Function

    <DllImport("User32.dll")> _
    Public Shared Function SendMessage(ByVal hWnd As System.IntPtr, ByVal Msg As Int32, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr
    End Function
    ''' <summary>
    ''' スクリーンセーバーが起動されていたら終了させる
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TurnOffScreenSaver()
        ' Asks for read and write object access so the windows on that desktop can be listed and
        ' sent messages. A zero handle means the open failed.
        Dim hOriginal As IntPtr = _
            OpenDesktop("Screen-saver", 0, False, DESKTOP_READOBJECTS Or DESKTOP_WRITEOBJECTS)
        If hOriginal <> IntPtr.Zero Then
            'デスクトップが取得できた時は
            '表示中のウィンドウを列挙
            EnumDesktopWindows( _
                hOriginal, _
                New ScreenSaver.EnumDesktopWindowsProc(AddressOf KillScreenSaverFunc), _
                IntPtr.Zero)
            CloseDesktop(hOriginal)
        Else
            '取得できなかった時は
            'プロセスをKill
            KillScreenSaver()
        End If
    End Sub

    ''' <summary>
    ''' Returning True tells EnumDesktopWindows to continue, so every visible window on the desktop
    ''' is sent WM_CLOSE, not just the first. Hidden windows are left alone.
    ''' </summary>
    Private Function KillScreenSaverFunc(ByVal hWnd As IntPtr, _
                                         ByVal lParam As IntPtr) As Boolean
        If IsWindowVisible(hWnd) Then SendMessage(hWnd, WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
        Return True
    End Function

    Private Sub KillScreenSaver()
        Dim ps() As Process

        'すべてのプロセスをKill
        ps = Process.GetProcesses()
        For Each p As Process In ps
            ' Matches on the last three letters of the process name alone, with no other check on
            ' the process.
            If p.ProcessName.EndsWith("scr") Then
                p.Kill()
            End If
        Next p

    End Sub

End Class
