Imports System.Reflection

''' <summary>
''' What the buttons and menu items of the two forms rest on, without opening a dialog.
''' </summary>
Public Class FormTests
    Inherits ProgramState

    <Fact>
    Public Sub SelfCheckGridsMarkPackagesAndTheDotNetRow()
        ' Reports.zip is served and Tools.zip removed, so the checker sees one present and one
        ' missing package.
        PutPackage(Source & "Reports.zip", "Reports.txt", "r")
        Remove(Source & "Tools.zip")
        Dim packages As New DataGridView()
        Dim allPresent As Boolean

        Call New Repair().MissingFileChecker(packages, allPresent, New List(Of String) From {"Reports.zip", "Tools.zip"}, Source)

        Assert.False(allPresent)
        ' Each row is expected to hold the package name, Yes or No, the availability text, and the
        ' result text.
        Assert.Equal({"Reports.zip", "Yes", "Available", "OK"}, packages.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
        Assert.Equal({"Tools.zip", "No", "MISSING", "Not Found"}, packages.Rows(1).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))

        Dim dotNet As New DataGridView()
        Dim dotNetReady As Boolean = True
        ' dotNetReady starts True, so the False that follows shows the method cleared it, and the
        ' row reports the installer as missing.
        Call New helper_Dotnet().LoadDotNetRequirementRow(dotNet, dotNetReady)

        Assert.False(dotNetReady)
        Assert.Equal({".NET Framework 4.7.2", "No", "Installer missing"}, dotNet.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
    End Sub

    ''' <summary>
    ''' The copy into the install folder (FrmUpdationStart's, and MainModule's after a restart)
    ''' reports a subfolder it could not make, whichever subfolder comes last, and never sends
    ''' that subfolder's copy back onto the source.
    ''' </summary>
    <Fact>
    Public Sub CopyIntoTheInstallFolderReportsFailuresAndLeavesTheSourceAlone()
        ' The form's copy is private, so it is reached by reflection and run next to the module's
        ' CopyFileInWorkingdir on the same folders.
        Dim updateFormCopy = GetType(FrmUpdationStart).GetMethod("CopyFileInWorkingdir", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using form As New FrmUpdationStart()
            For Each blocked In {"A", "B"}
                Dim source As String = Path.Combine(InstallPath, "from" & blocked), target As String = Path.Combine(InstallPath, "to" & blocked)
                Write("from" & blocked & "/A/a.txt", "a")
                Write("from" & blocked & "/B/b.txt", "b")
                ' A plain file sits where the blocked subfolder would go in the target. The loop
                ' blocks A and then B, so the failing subfolder is first in one pass and last in
                ' the other.
                Write("to" & blocked & "/" & blocked, "a file where the subfolder goes")

                ' The second argument names the blocked case in any failure message.
                Assert.True(CBool(updateFormCopy.Invoke(form, {source, target})), blocked)
                Assert.True(CopyFileInWorkingdir(source, target), blocked)
                ' The source file still holds its first text, which shows that neither copy wrote
                ' back onto the source.
                Assert.Equal(blocked.ToLower(), File.ReadAllText(Path.Combine(source, blocked, blocked.ToLower() & ".txt")))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CancelRequestRemovesTheResumeMarkerAndTheExtractFolder()
        ' The markers go in the folder of the running program, which is where cancelling is
        ' expected to remove them.
        Dim folder As String = My.Application.Info.DirectoryPath
        Directory.CreateDirectory(Path.Combine(folder, "AUPatch"))
        File.WriteAllText(Path.Combine(folder, "AUPatch", "pmsdninfo.dat"), "True")
        Directory.CreateDirectory(Path.Combine(folder, "JKUpdate_PMS"))
        ' In command mode the cancel message goes to the console. Console output is redirected to
        ' a StringWriter and restored in Finally so later tests keep standard output.
        CliOptions = CommandLineOptions.Parse({"/mode:cmd"})
        Dim console As New StringWriter()
        Dim standardOut = System.Console.Out
        System.Console.SetOut(console)
        Try
            Using form As New FrmUpdationStart()
                ' The cancel is requested before DownloadAll, so the download meets it straight
                ' away.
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
