Imports System.IO

Public Class PFTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own folder and its own
    ''' config.ini.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "pf" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    <Fact>
    Public Sub WrittenValuesReadBackAndARewriteReplacesTheOld()
        Dim file = Path.Combine(Folder, "config.ini")
        ' WriteINI gives a nonzero Long on success.
        Assert.NotEqual(0L, WriteINI("Main", "Name", "Alice", file))
        Assert.NotEqual(0L, WriteINI("Other", "Size", "12", file))
        Assert.NotEqual(0L, WriteINI("Main", "Name", "Bob", file))
        ' The lookup ignores the case of section and key, and the third write replaced "Alice"
        ' rather than adding a second entry.
        Assert.Equal("Bob", GetINI("main", "NAME", "none", file))
        Assert.Equal("12", GetINI("Other", "Size", "none", file))
    End Sub

    <Fact>
    Public Sub MissingKeyOrFileGivesTheDefault()
        Dim file = Path.Combine(Folder, "config.ini")
        WriteINI("Main", "Name", "Alice", file)
        ' A missing key, a missing section and a missing file each give back the default.
        Assert.Equal("none", GetINI("Main", "Missing", "none", file))
        Assert.Equal("none", GetINI("Other", "Name", "none", file))
        Assert.Equal("none", GetINI("Main", "Name", "none", Path.Combine(Folder, "absent.ini")))
    End Sub

    <Fact>
    Public Sub LongValuesAreCutAt999Characters()
        Dim file = Path.Combine(Folder, "config.ini")
        WriteINI("Main", "Long", New String("x"c, 1200), file)
        ' Writing 1200 characters and reading back exactly 999 shows that GetINI cuts the value at
        ' that length.
        Assert.Equal(New String("x"c, 999), GetINI("Main", "Long", "", file))
    End Sub

    <Fact>
    Public Sub SleepWaitsAtLeastItsInterval()
        Dim watch = Stopwatch.StartNew()
        Sleep(300)
        Assert.True(watch.ElapsedMilliseconds >= 300)
    End Sub

    <Fact>
    Public Sub KillEndsMatchingProcessesOnly()
        Dim target = StartCopyOfSleep("pftarget")
        Dim bystander = StartCopyOfSleep("pfbystander")
        Try
            ' The trailing * lets "pftar*" match pftarget but not pfbystander.
            KillProcessFromMemorry("pftar*")
            Assert.True(target.WaitForExit(5000))
            Assert.False(bystander.HasExited)
        Finally
            If Not target.HasExited Then target.Kill()
            bystander.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub KillPassesOverAProcessItMayNotEndAndEndsTheRest()
        ' Run as the user nobody, the example may not end the test's own copy, which it finds first and
        ' names by its full path.
        Dim guarded = StartCopyOfSleep("pfkillguarded")
        ' This copy runs as the same user as the example below, so the example may end it.
        Dim target = StartCopyOfSleep("pfkilltarget", AsNobody)
        For Each name In {"Example.exe", "QuickUninstall.dll"}
            System.IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(Folder, name))
        Next
        Try
            ' The pattern *pfkill* matches both copies, and the example is given up to 30 seconds
            ' to walk the process list.
            Process.Start("setpriv", AsNobody & "mono " & Path.Combine(Folder, "Example.exe") & " kill *pfkill*").WaitForExit(30000)
            Assert.True(target.WaitForExit(5000))
            Assert.False(guarded.HasExited)
        Finally
            If Not target.HasExited Then target.Kill()
            guarded.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' The trailing space lets the program path be appended directly after the options.
    ''' </summary>
    Private Const AsNobody As String = "--reuid=65534 --regid=65534 --clear-groups "

    ' A copy of /bin/sleep under a name of the test's own, so that no pattern reaches another process.
    Private Function StartCopyOfSleep(name As String, Optional setprivOptions As String = Nothing) As Process
        Dim program = Path.Combine(Folder, name)
        System.IO.File.Copy("/bin/sleep", program)
        If setprivOptions IsNot Nothing Then Return Process.Start("setpriv", setprivOptions & program & " 60")
        ' Sleeping 60 seconds keeps each copy alive well past the checks, and its process name is
        ' the file name given.
        Return Process.Start(program, "60")
    End Function
End Class
