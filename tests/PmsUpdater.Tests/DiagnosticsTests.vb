''' <summary>
''' Checks that LogMessage and LogMessageException write nothing until ErrorLogA.txt exists in the
''' install folder. After that, one message reaches three files: OPERATION\PMSWNET.txt,
''' ErrorLogMessage.txt, and the JSON-style ErrorLog.txt, where double quotes in the exception
''' message become single quotes.
''' </summary>
Public Class DiagnosticsTests
    Inherits ProgramState

    <Fact>
    Public Sub LogMessageWritesOnlyWhenErrorLogAIsPresent()
        LogMessage("Download | Url=x", InstallPath)
        Assert.False(File.Exists(Path.Combine(InstallPath, "OPERATION", "PMSWNET.txt")))
        Assert.False(File.Exists(Path.Combine(InstallPath, "ErrorLog.txt")))

        ' The empty file alone switches logging on.
        Write("ErrorLogA.txt", "")
        LogMessageException("Install", New IOException("disk ""full"""), InstallPath)

        Assert.Contains(": PmsUpdater : Install : Install | Exception=System.IO.IOException | Message=disk ""full""", File.ReadAllText(Path.Combine(InstallPath, "OPERATION", "PMSWNET.txt")))
        Assert.Contains("Install | Exception", File.ReadAllText(Path.Combine(InstallPath, "ErrorLogMessage.txt")))
        Assert.Contains("""message"": ""Install | Exception=System.IO.IOException | Message=disk 'full'""", File.ReadAllText(Path.Combine(InstallPath, "ErrorLog.txt")))
    End Sub
End Class
