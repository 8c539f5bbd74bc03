''' <summary>
''' Checks UpdateManifestComparer.CompareFiles and UpdaterXmlLoader. It covers which packages of a
''' server updater.xml count as changed against the local one, and how a missing or unreadable local
''' manifest is rebuilt from the installed files. The Compare helper saves both documents into the
''' test's InstallPath, which also serves as the install folder whose files are checked. Results are
''' read from IsValid, ChangedFiles, SkippedFiles, Warnings and ErrorMessage.
''' </summary>
Public Class ManifestTests
    Inherits ProgramState

    Private Function Compare(server As XDocument, local As XDocument) As UpdateManifestCompareResult
        server.Save(Path.Combine(InstallPath, "server.xml"))
        ' With local Nothing, any updater.xml already in the folder is left as it is, so a test
        ' can plant a broken one.
        If local IsNot Nothing Then local.Save(Path.Combine(InstallPath, "updater.xml"))
        Return UpdateManifestComparer.CompareFiles(Path.Combine(InstallPath, "server.xml"), Path.Combine(InstallPath, "updater.xml"), InstallPath)
    End Function

    <Fact>
    Public Sub OnlyNewerMissingAndEmptyVersionedZipPackagesAreChanged()
        Write("Lower.dll", "x")
        Write("Same.dll", "x")
        ' Newer.zip: 1.2 beats 1.1.9 when compared part by part. Missing.zip is absent locally,
        ' and Empty.zip has a blank server version, so both count as changed. Lower.zip: local 1.5
        ' is higher, so it is skipped with a warning. Same.zip is equal with Same.dll installed,
        ' so it is skipped. Notes.txt is not a zip, so it is skipped despite 9.0 over 1.0.
        Dim result = Compare(
            Manifest("Newer.zip=1.2", "Missing.zip=1.0", "Empty.zip= ", "Lower.zip=1.0", "Same.zip=2.0", "Notes.txt=9.0"),
            Manifest("Newer.zip=1.1.9", "Empty.zip=1.0", "Lower.zip=1.5", "Same.zip=2.0", "Notes.txt=1.0"))

        Assert.True(result.IsValid)
        Assert.Equal({"Newer.zip", "Missing.zip", "Empty.zip"}, result.ChangedFiles.Select(Function(c) c.FileName))
        Assert.Equal({"Lower.zip", "Same.zip", "Notes.txt"}, result.SkippedFiles)
        Assert.Contains(result.Warnings, Function(w) w.StartsWith("Server version is lower than local for Lower.zip"))
    End Sub

    <Fact>
    Public Sub EqualVersionWhoseInstalledFileIsGoneIsChangedUnlessServerMissing()
        Dim local = Manifest("Gone.zip=1.0", "Marked.zip=1.0")
        ' The serverMissing attribute on the local element keeps Marked.zip skipped, even though
        ' it has no installed file.
        local.Descendants("Marked.zip").Single().SetAttributeValue("serverMissing", "true")

        Dim result = Compare(Manifest("Gone.zip=1.0", "Marked.zip=1.0"), local)

        Assert.Equal("Gone.zip", result.ChangedFiles.Single().FileName)
        Assert.Equal("Local installed file is missing.", result.ChangedFiles.Single().Reason)
        Assert.Contains("Marked.zip", result.SkippedFiles)
    End Sub

    <Fact>
    Public Sub MissingOrBrokenLocalManifestIsRegeneratedFromInstalledFiles()
        Write("Reports.txt", "installed")
        Dim missing = Compare(Manifest("Reports.zip=1.0", "Tools.zip=1.0"), Nothing)
        Dim regenerated = XDocument.Load(Path.Combine(InstallPath, "updater.xml"))

        Assert.Equal("0.0.0.0", regenerated.Descendants("Reports.zip").Single().Value)
        Assert.Equal({"Reports.zip", "Tools.zip"}, missing.ChangedFiles.Select(Function(c) c.FileName))

        ' The unreadable local file is expected to produce a warning and a rewrite, not an invalid
        ' result.
        Write("updater.xml", "not xml at all")
        Dim broken = Compare(Manifest("Reports.zip=1.0"), Nothing)
        Assert.True(broken.IsValid)
        Assert.Contains(broken.Warnings, Function(w) w.StartsWith("Local updater.xml is invalid and will be regenerated."))
        Assert.NotNull(UpdaterXmlLoader.Load(Path.Combine(InstallPath, "updater.xml")).Descendants("Reports.zip").SingleOrDefault())
    End Sub

    <Fact>
    Public Sub MissingServerManifestIsInvalid()
        Dim result = UpdateManifestComparer.CompareFiles(Path.Combine(InstallPath, "none.xml"), Path.Combine(InstallPath, "updater.xml"), InstallPath)
        Assert.False(result.IsValid)
        Assert.Equal("Server updater.xml not found.", result.ErrorMessage)
    End Sub

    <Fact>
    Public Sub LoaderRetriesFromTheUpdaterElementAndRethrowsWithoutOne()
        ' Text before the Updater element is dropped and parsing retried. Without an Updater
        ' element the XmlException is rethrown, and whitespace-only input gives
        ' InvalidDataException.
        Dim doc = UpdaterXmlLoader.Parse("garbage before <Updater><version><A.zip>1.0</A.zip></version></Updater>")
        Assert.Equal("1.0", doc.Descendants("A.zip").Single().Value)
        Assert.ThrowsAny(Of Xml.XmlException)(Function() UpdaterXmlLoader.Parse("garbage <Other/>"))
        Assert.Throws(Of InvalidDataException)(Function() UpdaterXmlLoader.Parse(" "))
    End Sub
End Class
