''' <summary>
''' The program run as its users run it, against the stand-in server.
''' </summary>
Public Class UpdateRunTests
    ''' <summary>
    ''' Single throws if the package element is missing or repeated.
    ''' </summary>
    Private Shared Function PackageVersion(manifestPath As String, packageName As String) As XElement
        Return XDocument.Load(manifestPath).Descendants(packageName).Single()
    End Function

    ''' <summary>
    ''' The install folder has Reports.zip 1.0 installed; source serves Reports.zip 1.1.
    ''' </summary>
    Friend Shared Sub PrepareNewerReports(install As InstallFolder, source As String)
        install.Write("updater.xml", Manifest("Reports.zip=1.0").ToString())
        install.Write("Reports.txt", "old reports")
        PutManifest(source & "updater.xml", "Reports.zip=1.1")
        ' The packaged text names its source, so reading Reports.txt later shows which server the
        ' install came from.
        PutPackage(source & "Reports.zip", "Reports.txt", "new reports from " & source)
    End Sub

    <Fact>
    Public Sub AutoInstallInstallsNewerPackageBacksUpAndStartsTheProduct()
        Using install As New InstallFolder()
            PrepareNewerReports(install, Source)
            ' Clearing the mail folder first means only this run's mails are counted.
            TakeMails()

            ' Run waits for the program to end, up to two minutes.
            install.Run("/autoinstall")

            Assert.Equal("new reports from " & Source, install.Read("Reports.txt"))
            ' The old file is backed up into a folder named PNet plus the day's date as ddMMyyyy.
            Assert.Equal("old reports", install.Read("PNet" & Date.Now.ToString("ddMMyyyy") & "/Reports.txt"))
            Assert.Equal("1.1", PackageVersion(install.FilePath("updater.xml"), "Reports.zip").Value)
            ' The resume marker is removed after a successful install.
            Assert.False(File.Exists(install.FilePath("AUPatch/pmsdninfo.dat")))
            Dim mails = TakeMails()
            Assert.Contains(mails, Function(m) m.Contains("AutoUpdate Information (Start <"))
            Assert.Contains(mails, Function(m) m.Contains("AutoUpdate Information (Successful <"))
            Assert.True(install.ProductStarted)
        End Using
    End Sub

    <Fact>
    Public Sub PackageThatFailsToExtractFailsTheInstallAndKeepsTheLocalManifest()
        Using install As New InstallFolder(), zip As New MemoryStream()
            PrepareNewerReports(install, Source)
            ' leaveOpen is True so the stream can still be read after the archive is closed. The
            ' two entries with the same name are meant to make extraction fail.
            Using archive As New Compression.ZipArchive(zip, Compression.ZipArchiveMode.Create, True)
                archive.CreateEntry("Reports.txt")
                archive.CreateEntry("Reports.txt")
            End Using
            Put(Source & "Reports.zip", zip.ToArray())
            TakeMails()

            install.Run("/autoinstall")

            ' A failed extraction leaves the local version at 1.0, sends no success mail and does
            ' not start the product.
            Assert.Equal("1.0", PackageVersion(install.FilePath("updater.xml"), "Reports.zip").Value)
            Assert.DoesNotContain(TakeMails(), Function(m) m.Contains("AutoUpdate Information (Successful <"))
            Assert.False(install.ProductStarted)
        End Using
    End Sub

    <Fact>
    Public Sub PackageMissingOnTheServerIsSkippedAndMarked()
        Using install As New InstallFolder()
            install.Write("updater.xml", Manifest("Tools.zip=1.0").ToString())
            install.Write("Tools.dll", "old tools")
            PutManifest(Source & "updater.xml", "Tools.zip=1.1")
            ' With the package gone from the server, the local manifest is expected to take
            ' version 1.1 with serverMissing="true" while the old Tools.dll stays in place.
            Remove(Source & "Tools.zip")

            install.Run("/autoinstall")

            Dim tools = PackageVersion(install.FilePath("updater.xml"), "Tools.zip")
            Assert.Equal("1.1", tools.Value)
            Assert.Equal("true", tools.Attribute("serverMissing").Value)
            Assert.Equal("old tools", install.Read("Tools.dll"))
            Assert.False(install.ProductStarted)
        End Using
    End Sub

    <Fact>
    Public Sub InterruptedRunResumesWithoutTheConfirmationForm()
        Using install As New InstallFolder()
            PrepareNewerReports(install, Source)
            ' A marker holding True means an interrupted download, so the run installs without
            ' showing the confirmation form.
            install.Write("AUPatch/pmsdninfo.dat", "True")

            install.Run("")

            Assert.Equal("new reports from " & Source, install.Read("Reports.txt"))
            Assert.True(install.ProductStarted)
        End Using
    End Sub

    <Fact>
    Public Sub RestartMarkerCompletesThePendingUpdate()
        Using install As New InstallFolder()
            install.Write("updater.xml", Manifest("Reports.zip=1.0").ToString())
            install.Write("pending-updater.xml", Manifest("Reports.zip=1.1").ToString())
            install.Write("Reports.txt", "old reports")
            install.Write("JKUpdate_PMS/Reports.txt", "new reports")
            ' The restart marker, the pending manifest and the extracted files in JKUpdate_PMS
            ' make the run copy the files, promote the pending manifest and then delete both
            ' markers.
            install.Write("allowReStartSys.txt", "1")

            install.Run("")

            Assert.Equal("new reports", install.Read("Reports.txt"))
            Assert.Equal("1.1", PackageVersion(install.FilePath("updater.xml"), "Reports.zip").Value)
            Assert.False(File.Exists(install.FilePath("pending-updater.xml")))
            Assert.False(File.Exists(install.FilePath("allowReStartSys.txt")))
            Assert.True(install.ProductStarted)
        End Using
    End Sub

    <Fact>
    Public Sub LicenceNumberNamesTheLogAndInstallPathGivesTheManifests()
        ' The program runs from install, but /installpath points at other. The server manifest
        ' lands in other's AUPatch, install's Reports.txt stays as it was, and the log in
        ' install's folder is named after licence 1234.
        Using install As New InstallFolder(), other As New InstallFolder()
            install.Write("updater.xml", Manifest("Reports.zip=1.1").ToString())
            install.Write("Reports.txt", "current reports")
            other.Write("updater.xml", Manifest("Reports.zip=1.0").ToString())
            other.Write("Reports.txt", "old reports")
            PutManifest(Source & "updater.xml", "Reports.zip=1.1")

            install.Run("/mode:cmd /autoinstall /installpath:" & other.Folder & " PMS|PMS|LIC NO:1234")

            Assert.True(File.Exists(other.FilePath("AUPatch/updater.xml")))
            Assert.Equal("current reports", install.Read("Reports.txt"))
            Assert.Single(Directory.GetFiles(install.Folder, "AutoU_1234_*.log"))
        End Using
    End Sub

    <Fact>
    Public Sub CommandModeAsksFolderServerAndAutoInstallThenInstalls()
        Const server2 As String = "http://secondary-updates.example/fl/dfile/download/PMSW/"
        Using install As New InstallFolder()
            PrepareNewerReports(install, server2)

            ' Standard input answers the three prompts in order: the folder, the server alias,
            ' then y for auto install.
            Dim output = install.Run("/mode:cmd", install.Folder & vbLf & "server2" & vbLf & "y" & vbLf)

            Dim folderPrompt = output.IndexOf("Install folder")
            Dim serverPrompt = output.IndexOf("Server override")
            Dim autoPrompt = output.IndexOf("Auto install update if available?")
            ' The whole output is passed as the failure message.
            Assert.True(folderPrompt >= 0 AndAlso folderPrompt < serverPrompt AndAlso serverPrompt < autoPrompt, output)
            Assert.Equal("new reports from " & server2, install.Read("Reports.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub CommandModeWithEverySettingGivenAsksNothing()
        Const mirror As String = "http://mirror.example/pms/"
        Using install As New InstallFolder()
            PrepareNewerReports(install, mirror)

            ' The server URL is given without a trailing slash and still matches the mirror served
            ' with one.
            Dim output = install.Run("/mode:cmd /autoinstall /serverurl:http://mirror.example/pms /installpath:" & install.Folder)

            Assert.DoesNotContain("Install folder", output)
            Assert.DoesNotContain("Server override", output)
            Assert.Equal("new reports from " & mirror, install.Read("Reports.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub ManifestMissingOnTheServerEndsTheRunAndErrorLogARecordsIt()
        Using install As New InstallFolder()
            install.Write("ErrorLogA.txt", "")
            ' ErrorLogA.txt switches logging on, so removing the served manifest makes the run
            ' record the failing step in all three logs and leave no downloaded copy behind.
            Remove(Source & "updater.xml")

            install.Run("")

            Assert.Contains("RunUpdateProcess.SourceFileUnavailable", install.Read("OPERATION/PMSWNET.txt"))
            Assert.Contains("RunUpdateProcess.SourceFileUnavailable", install.Read("ErrorLogMessage.txt"))
            Assert.Contains("""function"": ""RunUpdateProcess.SourceFileUnavailable""", install.Read("ErrorLog.txt"))
            Assert.False(File.Exists(install.FilePath("AUPatch/updater.xml")))
        End Using
    End Sub
End Class
