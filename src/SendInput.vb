' Wraps the Win32 SendInput call to inject one mouse event. SendMouseInput fills an INPUT record
' of mouse type with the given offsets, data and flags, attaches the thread's message extra info,
' and submits it as a one-element batch. The structures use sequential layout so their fields are
' marshalled in declaration order.
Imports System.Runtime.InteropServices

Public Module SendInput
    'マウス移動
    Public Sub SendMouseInput(ByVal dx As Integer, ByVal dy As Integer, ByVal mouseData As Integer, ByVal Flags As Integer)

        Dim pInputs As New INPUT

        'INPUT構造体を作成
        pInputs.type = type.INPUT_MOUSE
        pInputs.mi.dx = dx
        pInputs.mi.dy = dy
        pInputs.mi.mouseData = mouseData
        pInputs.mi.dwFlags = Flags
        ' A time of 0 lets the system supply the event timestamp.
        pInputs.mi.time = 0
        pInputs.mi.dwExtraInfo = GetMessageExtraInfo()
        'マウスポインタを移動する
        SendInput(1, pInputs, Marshal.SizeOf(pInputs))

    End Sub

    ''' <summary>
    ''' Bit values that match the Win32 MOUSEEVENTF flags and can be combined with Or. MOVED without
    ''' ABSOLUTE makes dx and dy a relative move.
    ''' </summary>
    Enum dwFlags
        MOUSEEVENTF_MOVED = 1 '移動
        MOUSEEVENTF_LEFTDOWN = 2 '左ボタンを押す
        MOUSEEVENTF_LEFTUP = 4 '左ボタンを離す
        MOUSEEVENTF_RIGHTDOWN = 8 '右ボタンを押す
        MOUSEEVENTF_RIGHTUP = 16 '右ボタンを離す
        MOUSEEVENTF_MIDDLEDOWN = 32 '中ボタンを押す
        MOUSEEVENTF_MIDDLEUP = 64 '中ボタンを離す
        MOUSEEVENTF_WHEEL = 128 'ホイールを回転
        MOUSEEVENTF_XDOWN = 256    'XBUTTON1またはXBUTTON2を押す
        MOUSEEVENTF_XUP = 512     'XBUTTON1またはXBUTTON2を離す
        MOUSEEVENTF_ABSOLUTE = 32768  '原点を座標(0, 0)として扱う
    End Enum


    <DllImport("User32.dll")> _
    Private Function SendInput(ByVal nInputs As Integer, ByRef pInputs As INPUT, ByVal cbSize As Integer) As Integer
    End Function


    <DllImport("User32.dll")> _
    Private Function GetMessageExtraInfo() As IntPtr
    End Function


    <StructLayout(LayoutKind.Sequential)> _
    Private Structure INPUT
        Public type As Integer
        Public mi As MOUSEINPUT
    End Structure

    ''' <summary>
    ''' Implicit numbering gives 0, 1 and 2, which match the Win32 INPUT type codes.
    ''' </summary>
    Private Enum type
        INPUT_MOUSE
        INPUT_KEYBOARD
        INPUT_HARDWARE
    End Enum

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure MOUSEINPUT
        Public dx As Integer
        Public dy As Integer
        Public mouseData As Integer
        Public dwFlags As Integer
        Public time As Integer
        Public dwExtraInfo As IntPtr
    End Structure
End Module
