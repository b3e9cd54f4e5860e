''' <summary>
''' Checks LiveUpdateCopy: Run copies the built LiveUpdateCopy.exe and Windows11Manager.exe into a
''' fresh temp folder, writes LiveUpdate.exe as "old" and LiveUpdateNew.exe as "new", runs the
''' copier under mono through xvfb-run and returns its output. Each test calls Run once, then uses
''' Read and the printed text to see whether the files were swapped and Windows11Manager started.
''' Folder is created per class instance, so each test gets its own copy.
''' </summary>
Public Class MainCopyTests
    Private Shared ReadOnly Root As String = Path.Combine(AppContext.BaseDirectory, "../../../..")
    ''' <summary>
    ''' File.Copy without overwrite throws on an existing file, so Run works only once per instance.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateTempSubdirectory().FullName

    ' Lays out an install folder and runs LiveUpdateCopy there as the start command does; returns what it printed.
    Private Function Run(ParamArray args() As String) As String
        For Each built In {"src/bin/Debug/net48/LiveUpdateCopy.exe", "stubs/Windows11Manager/bin/Debug/net48/Windows11Manager.exe"}
            File.Copy(Path.Combine(Root, built), Path.Combine(Folder, Path.GetFileName(built)))
        Next
        File.WriteAllText(Path.Combine(Folder, "LiveUpdate.exe"), "old")
        File.WriteAllText(Path.Combine(Folder, "LiveUpdateNew.exe"), "new")
        Dim start As New ProcessStartInfo("xvfb-run", {"-a", "mono", "LiveUpdateCopy.exe"}.Concat(args)) With {.WorkingDirectory = Folder, .RedirectStandardOutput = True}
        start.Environment("MONO_IOMAP") = "all"
        Dim program = Process.Start(start)
        ' Reading to the end before WaitForExit keeps a full pipe from stalling the copier.
        Dim printed = program.StandardOutput.ReadToEnd()
        program.WaitForExit()
        Return printed
    End Function

    Private Function Read(name As String) As String
        Return File.ReadAllText(Path.Combine(Folder, name))
    End Function

    <Fact>
    Public Sub SwapsOnceTheUpdaterHasExited()
        Dim updater = Process.Start("sleep", "5")
        Dim printed = Run(updater.Id.ToString())
        Assert.True(updater.HasExited)
        Assert.Equal("new", Read("LiveUpdate.exe"))
        Assert.False(File.Exists(Path.Combine(Folder, "LiveUpdateNew.exe")))
        Assert.Contains("Windows11Manager was started", printed)
    End Sub

    <Fact>
    Public Sub NoArgumentTouchesNothing()
        Dim printed = Run()
        Assert.Equal("old", Read("LiveUpdate.exe"))
        Assert.Equal("new", Read("LiveUpdateNew.exe"))
        Assert.DoesNotContain("Windows11Manager", printed)
    End Sub

    <Fact>
    Public Sub ArgumentThatIsNoNumberStillSwaps()
        Dim printed = Run("x")
        Assert.Equal("new", Read("LiveUpdate.exe"))
        Assert.Contains("Windows11Manager was started", printed)
    End Sub
End Class
