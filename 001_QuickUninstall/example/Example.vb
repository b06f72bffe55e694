' Runs one job of module PF on its arguments and prints what came back:
'   read SECTION KEY DEFAULT, write SECTION KEY VALUE (both on INIPATH), sleep MS, kill PATTERN
Module Example
    Sub Main(args As String())
        Select Case args(0)
            Case "read"
                Console.WriteLine(GetINI(args(1), args(2), args(3), INIPATH))
            Case "write"
                Console.WriteLine(WriteINI(args(1), args(2), args(3), INIPATH))
            Case "sleep"
                Dim watch = Stopwatch.StartNew()
                Sleep(CInt(args(1)))
                Console.WriteLine(watch.ElapsedMilliseconds & " ms")
            Case "kill"
                KillProcessFromMemorry(args(1))
                Console.WriteLine("done")
        End Select
    End Sub
End Module
