''' <summary>
''' Base of the tests that call the program in-process: MainModule's shared state is set back
''' to a start on the stand-in's PMSW source, and each test gets an empty install folder.
''' </summary>
Public MustInherit Class ProgramState
    Implements IDisposable

    Protected ReadOnly InstallPath As String = Path.Combine(Path.GetTempPath(), "pmstest-" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(InstallPath)
        SourcePath = StubServer.Source
        SourceFile = SourcePath & "updater.xml"
        downloadFolderName = "AUPatch"
        ProdId = "1"
        newversion = ""
        ConfirmationCaption = ""
        CommandLineSourceOverride = ""
        CommandLineAutoInstall = False
        CliOptions = New CommandLineOptions()
        _stopRequested = False
        Logfilename = Path.Combine(InstallPath, "AutoU_test.log")
    End Sub

    Protected Sub Write(relativePath As String, text As String)
        Dim target As String = Path.Combine(InstallPath, relativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        File.WriteAllText(target, text)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Try : Directory.Delete(InstallPath, True) : Catch : End Try
    End Sub
End Class
