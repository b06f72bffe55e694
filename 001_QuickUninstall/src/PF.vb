Imports System.Runtime.InteropServices
Module PF
    ' Import API for INI File support
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias _
      "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
      ByVal lpKeyName As String, ByVal lpDefault As String, _
      ByVal lpReturnedString As String, ByVal nSize As Integer, _
      ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias _
      "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
      ByVal lpKeyName As String, ByVal lpString As String, _
      ByVal lpFileName As String) As Integer

    Public INIPATH As String = AppDomain.CurrentDomain.BaseDirectory & "/config.ini"


    Public Function GetINI( _
        ByVal Section As String, _
        ByVal KeyName As String, _
        ByVal lpDefault As String, _
        ByVal FileName As String) As String
        Dim Res As String
        ' The API counts the ending null in nSize, so values longer than 999 characters are cut.
        Res = LSet(Res, 1000)
        GetPrivateProfileString(Section, KeyName, lpDefault, Res, Len(Res), FileName)
        ' The API ends the value with a null character; the rest is padding.
        GetINI = Left(Res, InStr(Res, Chr(0)) - 1)
    End Function
    Public Function WriteINI(ByVal Section As String, _
ByVal KeyName As String, ByVal Value As String, _
ByVal FileName As String) As Long
        WriteINI = WritePrivateProfileString( _
                        Section, KeyName, Value, FileName)
    End Function
    '==================================================================================
    ' Function:   Sleep
    ' Input:      interval: time in milliseconds, 1000 = 1 second.
    ' Output:     None
    ' Action:     Pause for a period of time
    '==================================================================================
    Public Sub Sleep(Interval)
        Dim Start, Duration As Long
        Start = Date.Now.Ticks
        ' Ticks are 100 ns, so one millisecond is 10,000 ticks; 500 ms waits for 5,000,000 ticks.
        Duration = Interval * 10000
        While Date.Now.Ticks - Start < Duration
            ' DoEvents keeps the form responsive while waiting; the 1 ms sleep keeps the loop from
            ' spinning a full core.
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        End While
    End Sub
    Public Sub KillProcessFromMemorry(procName As String)
        Dim _processCollection As Process() = Process.GetProcesses()
        For Each _process As Process In _processCollection
            ' Like takes wildcard patterns such as "note*"; ProcessName has no ".exe" ending.
            ' A process that has exited or may not be ended is passed over, so the rest are still ended.
            Try
                If _process.ProcessName Like procName Then
                    _process.Kill()
                End If
            Catch ex As InvalidOperationException
            Catch ex As ComponentModel.Win32Exception
            End Try
        Next _process
    End Sub

End Module
