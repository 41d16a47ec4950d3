''' <summary>
''' Exits with 1 when the CSV regression succeeds, otherwise 0.
''' </summary>
Module MainModule

    Sub Main()
        Environment.ExitCode = frmMain.ReadFile
    End Sub

End Module
