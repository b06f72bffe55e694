' Shows in TextBox1 the full executable path of the process that owns the window under the mouse
' cursor. Pressing Ctrl+T, registered on load as hotkey id 0, makes WndProc switch Timer1 on or
' off. Each tick goes from cursor position to window handle, then to process id, process handle
' and image path, and writes either the path or a failure message. Load ends the program at once
' if another process with the same name is already running, and closing the form unregisters the
' hotkeys.
Imports System.Runtime.InteropServices

Public Class Form1
    Public Const WM_HOTKEY = &H312
    Public Const MOD_ALT = &H1
    Public Const MOD_CONTROL = &H2
    Public Const MOD_SHIFT = &H4
    Public Const GWL_WNDPROC = (-4)

    ' 弹窗接口定义
    <DllImport("user32.dll")> _
    Private Shared Function GetCursorPos(ByRef lpPoint As POINT) As Boolean
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function WindowFromPoint(Point As POINT) As IntPtr
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function GetWindowThreadProcessId(hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function OpenProcess(dwDesiredAccess As UInteger, bInheritHandle As Boolean, dwProcessId As Integer) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function CloseHandle(hObject As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Private Shared Function QueryFullProcessImageName(hProcess As IntPtr, dwFlags As UInteger, lpExeName As System.Text.StringBuilder, ByRef lpdwSize As UInteger) As Boolean
    End Function

    Public Structure POINT
        Public X As Integer
        Public Y As Integer
    End Structure

    ' 热键相关接口定义
    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function RegisterHotKey(hwnd As IntPtr, id As Integer, fsModifiers As Integer, vk As Integer) As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="UnregisterHotKey", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function UnRegisterHotKey(hwnd As IntPtr, id As Integer) As Boolean
    End Function

    ' 监听消息
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' 监听热键消息
        If m.Msg = WM_HOTKEY Then
            ' WParam carries the id passed to RegisterHotKey, so case "0" answers only the Ctrl+T
            ' hotkey registered in Form1_Load.
            Select Case m.WParam.ToString
                Case "0"
                    ' Each hotkey press flips the polling timer, so one press starts following the
                    ' cursor and the next freezes the last path shown.
                    If Me.Timer1.Enabled = False Then
                        Me.Timer1.Enabled = True
                    Else
                        Me.Timer1.Enabled = False
                    End If
            End Select
        End If
        ' Every message, hotkey or not, is passed on so the form still handles painting, input and
        ' closing.
        MyBase.WndProc(m)
    End Sub

    ' 弹窗获取计时器
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim hWnd As IntPtr
        Dim lpdwProcessId As Integer
        Dim hProcess As IntPtr
        Dim cursorPoint As POINT
        Dim sb As New System.Text.StringBuilder(1024)
        ' Counted in characters to match the builder's capacity and passed by reference as the
        ' buffer size.
        Dim bufferSize As UInteger = 1024

        If GetCursorPos(cursorPoint) Then
            hWnd = WindowFromPoint(cursorPoint)
            If hWnd <> IntPtr.Zero Then
                ' A zero return means no owning thread was found for the handle, so no process id
                ' was filled in.
                If GetWindowThreadProcessId(hWnd, lpdwProcessId) <> 0 Then
                    hProcess = OpenProcess(1040, False, lpdwProcessId) ' PROCESS_QUERY_INFORMATION Or PROCESS_VM_READ
                    If hProcess <> IntPtr.Zero Then
                        ' Flags 0 requests the Win32 path form, such as a drive-letter path,
                        ' rather than a native device path.
                        If QueryFullProcessImageName(hProcess, 0, sb, bufferSize) Then
                            TextBox1.Text = sb.ToString()
                        Else
                            TextBox1.Text = "无法获取程序路径"
                        End If
                        ' Runs only when OpenProcess succeeded, whether or not the path query
                        ' worked.
                        CloseHandle(hProcess)
                    Else
                        TextBox1.Text = "无法打开进程句柄"
                    End If
                Else
                    TextBox1.Text = "无法获取进程 ID"
                End If
            Else
                TextBox1.Text = "无法获取窗口句柄"
            End If
        Else
            TextBox1.Text = "无法获取鼠标位置"
        End If
    End Sub

    ' 无效
    Private Sub Form1_Invalidated(sender As Object, e As InvalidateEventArgs) Handles Me.Invalidated

    End Sub
    ' 加载
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' More than one process with this executable's name means another copy is already running,
        ' so End stops this one before any hotkey is registered.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            End
        End If
        ' Asc("T") is the virtual-key code for T. Id 0 must match the case in WndProc.
        Form1.RegisterHotKey(Me.Handle, 0, MOD_CONTROL, Asc("T"))
    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Form1.UnRegisterHotKey(Me.Handle, 0)
        Form1.UnRegisterHotKey(Me.Handle, 1)
    End Sub
End Class
