Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Class LorbeTroTests
    Private Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    <Fact>
    Public Sub TheTextBoxShowsTheProgramUnderThePointer()
        ' readlink prints the path of this test process's own executable followed by a newline, so
        ' Trim leaves exactly the text that TextBox1 must match.
        Dim ownPath = Run("readlink", "/proc/" & Process.GetCurrentProcess().Id & "/exe").Trim()
        WithForm(Sub(form)
                     ' The point is half the client width across and 60 pixels down, turned into
                     ' screen coordinates because xdotool moves the pointer in screen space.
                     Dim inside = form.PointToScreen(New Point(form.ClientSize.Width \ 2, 60))
                     Run("xdotool", "mousemove " & inside.X & " " & inside.Y)
                     ' On failure the message shows what the text box held instead of the expected
                     ' path.
                     Assert.True(Until(Function() form.TextBox1.Text = ownPath), form.TextBox1.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub CtrlTPausesAndResumesTheCapture()
        WithForm(Sub(form)
                     Run("xdotool", "key ctrl+t")
                     ' The same key pressed twice must first stop Timer1 and then start it again,
                     ' so each toggle is checked before the next key is sent.
                     Assert.True(Until(Function() Not form.Timer1.Enabled))
                     Run("xdotool", "key ctrl+t")
                     Assert.True(Until(Function() form.Timer1.Enabled))
                 End Sub)
    End Sub

    <Fact>
    Public Sub TheStartOpensTheWindowAndASecondCopyEndsItself()
        ' Waiting for no visible window with the title first keeps a copy left over from another
        ' test from making the check below pass.
        Assert.True(Until(Function() Not ShowsTheWindow()))
        Dim first = StartLorbeTro(), second As Process = Nothing
        Try
            Assert.True(Until(AddressOf ShowsTheWindow))
            second = StartLorbeTro()
            ' The second copy must finish within ten seconds with exit code 0 while the first
            ' keeps running.
            Assert.True(second.WaitForExit(10000))
            Assert.Equal(0, second.ExitCode)
            Assert.False(first.HasExited)
        Finally
            ' The second copy is Nothing if starting it never happened, and either copy may
            ' already have exited, so both cases are skipped.
            For Each started In {first, second}
                If started IsNot Nothing AndAlso Not started.HasExited Then started.Kill()
            Next
        End Try
    End Sub

    Private Shared Function ShowsTheWindow() As Boolean
        ' The name pattern "." matches any visible window, and %@ prints the names of all matches,
        ' so the check passes if any of them contains the title.
        Return Run("xdotool", "search --onlyvisible --name . getwindowname %@").Contains("弹窗软件定位器")
    End Function

    ' The README's start: LorbeTro.exe through the copy of Mono named LorbeTro beside it.
    Private Shared Function StartLorbeTro() As Process
        ' The quotes keep the executable's path as one argument if the folder holds spaces.
        Return Process.Start(Path.Combine(Folder, "LorbeTro"), """" & Path.Combine(Folder, "LorbeTro.exe") & """")
    End Function

    ' Shows Form1 as Module1.main does, and closes it after the check.
    Private Shared Sub WithForm(check As Action(Of Form1))
        Dim form As New Form1()
        form.Show()
        Try
            check(form)
        Finally
            ' Closing in Finally keeps a failed assertion from leaving the form open for the next
            ' test.
            form.Close()
        End Try
    End Sub

    ' Pumps the window messages until the condition holds, for ten seconds at most.
    Private Shared Function Until(condition As Func(Of Boolean)) As Boolean
        Dim watch = Stopwatch.StartNew()
        ' The form runs on this thread, so DoEvents must pump its timer and input messages, or the
        ' condition could never change.
        While Not condition() AndAlso watch.ElapsedMilliseconds < 10000
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' The condition is asked once more after the loop, so the result reflects the state at the
        ' ten-second limit.
        Return condition()
    End Function

    Private Shared Function Run(program As String, arguments As String) As String
        ' UTF-8 decoding lets non-ASCII window names compare equal to the string searched for.
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = System.Text.Encoding.UTF8}
        Using started = Process.Start(info)
            ' The output is read to its end before waiting, so a full pipe cannot keep the child
            ' from exiting.
            Dim output = started.StandardOutput.ReadToEnd()
            started.WaitForExit()
            Return output
        End Using
    End Function
End Class
