' Stand-in for Windows11Manager.exe, the product's main program, which is not rebuilt here.
Module Windows11Manager
    Sub Main()
        Console.WriteLine("Windows11Manager was started")
    End Sub
End Module
