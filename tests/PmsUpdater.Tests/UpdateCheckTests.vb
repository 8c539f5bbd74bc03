Public Class UpdateCheckTests
    Inherits ProgramState

    ''' <summary>
    ''' The download folder is the place where CheckUpdate is expected to find its copy of the
    ''' server manifest.
    ''' </summary>
    Private Sub PutServerManifest(folder As String, ParamArray packages As String())
        Directory.CreateDirectory(Path.Combine(InstallPath, folder))
        Manifest(packages).Save(Path.Combine(InstallPath, folder, "updater.xml"))
    End Sub

    <Fact>
    Public Sub NewerPackageNeedsUpdateWithCaptionAndVersion()
        ' Any existing file serves here as the installed product executable.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xunit.core.dll"), Path.Combine(InstallPath, "Pmsw_Gst.exe"))
        Manifest("Pmsw_Gst.zip=2.0", "Reports.zip=1.0").Save(Path.Combine(InstallPath, "updater.xml"))
        PutServerManifest("AUPatch", "Pmsw_Gst.zip=11.50.00", "Reports.zip=1.1")

        Assert.True(CheckUpdate(Source, InstallPath))
        ' newversion takes the server's Pmsw_Gst.zip version exactly as written.
        Assert.Equal("11.50.00", newversion)
        Assert.Equal("New version is available for your software and is ready to install.", ConfirmationCaption)
    End Sub

    <Fact>
    Public Sub EqualManifestsNeedNoUpdate()
        Write("Reports.dll", "installed")
        Manifest("Reports.zip=1.0").Save(Path.Combine(InstallPath, "updater.xml"))
        PutServerManifest("AUPatch", "Reports.zip=1.0")

        ' The versions are equal and Reports.dll is installed, so nothing counts as changed.
        Assert.False(CheckUpdate(Source, InstallPath))
    End Sub

    <Fact>
    Public Sub NoInternetOrNoServerManifestIsReported()
        Remove(Source & "updater.xml")
        Assert.True(IsInternetAvailable())
        ' With the served manifest removed, the internet check still passes but the manifest check
        ' fails.
        Assert.False(VerifyUpdateFileAvailable(SourceFile))

        ' Without that folder the internet check fails, and CheckUpdate then returns False even
        ' though a newer manifest sits locally. Finally recreates the folder because StubServer
        ' makes it only once, in its constructor.
        Remove(Internet)
        Try
            Assert.False(IsInternetAvailable())
            PutServerManifest("AUPatch", "Reports.zip=1.1")
            Assert.False(CheckUpdate(Source, InstallPath))
        Finally
            Directory.CreateDirectory(Path.Combine(Root, "www.google.com"))
        End Try
    End Sub

    <Fact>
    Public Sub ServerPasswordGivesTheCredentialsUrl()
        SetCredentials("1|PMS|pw2|PMS|http://telsavia.com/fl/dfile/download/PMSW/", "2|PMS|blank|PMS|")

        Assert.Equal("http://telsavia.com/fl/dfile/download/PMSW/", GetServerUrlIfPasswordValid("pw2"))
        ' The test expects "blank", whose line has no URL, to give the first line's URL as well.
        Assert.Equal("http://telsavia.com/fl/dfile/download/PMSW/", GetServerUrlIfPasswordValid("blank"))
        ' The password match is case-sensitive.
        Assert.Equal("", GetServerUrlIfPasswordValid("PW2"))
    End Sub

    <Fact>
    Public Sub RightPasswordSelectsTheServerFolderAndSummary()
        Const server2 As String = "http://telsavia.com/fl/dfile/download/PMSW/"
        SetCredentials("1|PMS|pw2|PMS|" & server2)
        Manifest("Reports.zip=1.0", "Tools.zip=1.0").Save(Path.Combine(InstallPath, "updater.xml"))
        PutPackage(server2 & "Reports.zip", "Reports.txt", "r")
        Remove(server2 & "Tools.zip")

        Dim url As String = GetServerUrlIfPasswordValid("pw2")
        ' The URL chooses the download subfolder, and the server manifest is then placed there.
        downloadFolderName = GetDownloadFolderNameForSource(url)
        PutServerManifest(downloadFolderName, "Reports.zip=1.1", "Tools.zip=1.1")
        Dim summary = UpdateAvailabilityChecker.BuildSummary(url, Path.Combine(InstallPath, downloadFolderName, "updater.xml"), Path.Combine(InstallPath, "updater.xml"), InstallPath, "Server2")

        Assert.Equal("AUPatch\Server2Patch", downloadFolderName)
        Assert.Equal("AUPatch\Server3Patch", GetDownloadFolderNameForSource("http://brilelio.in/fl/dfile/download/PMSW/"))
        Assert.True(CheckUpdate(url, InstallPath))
        ' Reports.zip is served and ready. Tools.zip is missing on the server and is counted as
        ' skipped optional.
        Assert.Equal("Selected Server: Server2 | Ready to install: 1 | Skipped optional: 1", summary.ToDisplayText())
    End Sub

    <Fact>
    Public Sub DiscardLeavesStopInTheSavedState()
        ' btnDiscardClick writes the state under the test assembly's folder, not InstallPath, so
        ' the test deletes it first.
        Dim state As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AUPatch", "aucheckstate.dat")
        If File.Exists(state) Then File.Delete(state)

        btnDiscardClick()

        Assert.Equal("STOP", File.ReadAllLines(state)(0))
    End Sub
End Class
