Imports System.Reflection

''' <summary>
''' What the buttons and menu items of the two forms rest on, without opening a dialog.
''' </summary>
Public Class FormTests
    Inherits ProgramState

    <Fact>
    Public Sub SelfCheckGridsMarkPackagesAndTheDotNetRow()
        PutPackage(Source & "Reports.zip", "Reports.txt", "r")
        Remove(Source & "Tools.zip")
        Dim packages As New DataGridView()
        Dim allPresent As Boolean

        Call New Repair().MissingFileChecker(packages, allPresent, New List(Of String) From {"Reports.zip", "Tools.zip"}, Source)

        Assert.False(allPresent)
        Assert.Equal({"Reports.zip", "Yes", "Available", "OK"}, packages.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
        Assert.Equal({"Tools.zip", "No", "MISSING", "Not Found"}, packages.Rows(1).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))

        Dim dotNet As New DataGridView()
        Dim dotNetReady As Boolean = True
        Call New helper_Dotnet().LoadDotNetRequirementRow(dotNet, dotNetReady)

        Assert.False(dotNetReady)
        Assert.Equal({".NET Framework 4.7.2", "No", "Installer missing"}, dotNet.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
    End Sub

    <Fact>
    Public Sub CancelRequestRemovesTheResumeMarkerAndTheExtractFolder()
        Dim folder As String = My.Application.Info.DirectoryPath
        Directory.CreateDirectory(Path.Combine(folder, "AUPatch"))
        File.WriteAllText(Path.Combine(folder, "AUPatch", "pmsdninfo.dat"), "True")
        Directory.CreateDirectory(Path.Combine(folder, "JKUpdate_PMS"))
        CliOptions = CommandLineOptions.Parse({"/mode:cmd"})
        Dim console As New StringWriter()
        Dim standardOut = System.Console.Out
        System.Console.SetOut(console)
        Try
            Using form As New FrmUpdationStart()
                GetType(FrmUpdationStart).GetMethod("RequestUpdaterCancel", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
                form.DownloadAll(New ArrayList From {"Reports.zip"}, Source)
            End Using
        Finally
            System.Console.SetOut(standardOut)
        End Try

        Assert.Contains("Update canceled. No update completed.", console.ToString())
        Assert.False(File.Exists(Path.Combine(folder, "AUPatch", "pmsdninfo.dat")))
        Assert.False(Directory.Exists(Path.Combine(folder, "JKUpdate_PMS")))
    End Sub
End Class
