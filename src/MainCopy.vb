''' <summary>
''' Once the process whose id is the first argument has exited, swaps LiveUpdateNew.exe in as
''' LiveUpdate.exe, starts Windows11Manager.exe and exits; with no arguments it only exits.
''' </summary>
Module MainCopy

    Dim fileLiveUpdate As String = Application.StartupPath & "\LiveUpdate.exe"
    Dim fileLiveUpdateNew As String = Application.StartupPath & "\LiveUpdateNew.exe"
    Dim fileWindows11Manager As String = Application.StartupPath & "\Windows11Manager.exe"
    Public Sub main(ByVal comArg() As String)
        If comArg.Length > 0 Then

            Try
                ' A non-numeric id or an already-exited process lands in the empty Catch, so the
                ' swap still runs.
                Dim LiveUpdateProcess As Process = Process.GetProcessById(CInt(comArg(0)))
                While LiveUpdateProcess.HasExited = False

                    Application.DoEvents()

                End While

            Catch ex As Exception

            End Try
            Threading.Thread.Sleep(1000)
            Application.DoEvents()
            IO.File.Delete(fileLiveUpdate)
            ' Spins until the deletion is visible before renaming into the same name.
            While (IO.File.Exists(fileLiveUpdate))
                Application.DoEvents()
            End While

            ' Visual Basic's Rename moves the new copy onto the freed name.
            Rename(fileLiveUpdateNew, fileLiveUpdate)
            While Not IO.File.Exists(fileLiveUpdate)
                Application.DoEvents()
            End While
            Dim WindowsManagerProcess As New Process
            WindowsManagerProcess.StartInfo.FileName = fileWindows11Manager
            WindowsManagerProcess.Start()
        End If
        ' The End statement below terminates the whole process.
        Application.ExitThread()
        Application.DoEvents()
        End
    End Sub

End Module
