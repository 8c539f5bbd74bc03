''' <summary>
''' Checks how the updater turns its command line into settings: CommandLineOptions.Parse, the
''' command-mode server resolver, the registration number read from arguments or from the saved
''' check state, and the product and source folder chosen from the install folder. Each test starts
''' from the shared state that ProgramState resets and from its own empty InstallPath. So ProdId,
''' SourceFile, downloadFolderName and CommandLineAutoInstall hold only what the calls in that test
''' set. DetermineProductId or BuildStartupResultFromCommandLine has to run before
''' SetUpdateSourcePaths, because the paths read back come from what those calls leave behind.
''' </summary>
Public Class CommandLineTests
    Inherits ProgramState

    <Fact>
    Public Sub ParseReadsModeServerFolderAndAutoInstallLastServerWins()
        ' Switches come with both "/" and "-" prefixes, one has an upper-case name, and an unknown
        ' switch and a stray word are mixed in. /serverpwd comes before /serverurl, and
        ' ServerOverrideValue is expected to end up as the URL, the later of the two server
        ' arguments.
        Dim options = CommandLineOptions.Parse({"PmsUpdater.exe", "/MODE:cmd", "-headless", "/serverpwd:secret", "/serverurl:http://a.example/x", "-selectfolder:/opt/pms", "/autoinstall:yes", "stray"})

        Assert.Equal("cmd", options.ModeValue)
        Assert.True(options.AutoInstall)
        Assert.Equal("http://a.example/x", options.ServerOverrideValue)
        Assert.Equal("/opt/pms", options.InstallPathOverride)
        Assert.True(CommandModeConsole.IsCommandMode(options))
        ' Parse takes Nothing and gives options that are not command mode.
        Assert.False(CommandModeConsole.IsCommandMode(CommandLineOptions.Parse(Nothing)))
    End Sub

    <Fact>
    Public Sub ServerResolverTakesAliasThenUrlThenPassword()
        Dim asked As New List(Of String)
        Dim resolver As Func(Of String, String) = Function(pwd)
                                                      asked.Add(pwd)
                                                      Return If(pwd = "right", "http://telsavia.com/fl/dfile/download/PMSW", "")
                                                  End Function

        ' The padded alias " Server 2 " resolves to a fixed server with a trailing slash added,
        ' and the asked list shows that the resolver is not called for it.
        Assert.Equal("http://secondary-updates.example/fl/dfile/download/PMSW/", CommandModeServerResolver.Resolve(" Server 2 ", Source, resolver))
        ' A URL with no trailing slash comes back with one added, also without calling the
        ' resolver.
        Assert.Equal("https://mirror.example/pms/", CommandModeServerResolver.Resolve("https://mirror.example/pms", Source, resolver))
        Assert.Equal("http://telsavia.com/fl/dfile/download/PMSW/", CommandModeServerResolver.Resolve("right", Source, resolver))
        Assert.Equal("", CommandModeServerResolver.Resolve("wrong", Source, resolver))
        ' Blank input and a Nothing resolver both give an empty string, and neither reaches the
        ' resolver.
        Assert.Equal("", CommandModeServerResolver.Resolve("  ", Source, resolver))
        Assert.Equal("", CommandModeServerResolver.Resolve("right", Source, Nothing))
        ' When Source is not a URL, "server2" is expected to go to the password resolver instead
        ' of resolving as an alias. The resolver rejects it, so the result is empty.
        Assert.Equal("", CommandModeServerResolver.Resolve("server2", "not a url", resolver))
        Assert.Equal({"right", "wrong", "server2"}, asked)
    End Sub

    <Fact>
    Public Sub RegistrationNumberComesFromArgumentsOrTheSavedState()
        Assert.Equal("1234", GetRegistrationNumber({"PMS", "x", "LIC NO: 1234"}))
        ' "LIC:1234" lacks the "LIC NO:" form, so the fallback text is returned.
        Assert.Equal("License not available", GetRegistrationNumber({"PMS", "LIC:1234"}))

        ' The saved state holds a status line and then the argument line, and ParseUpdateArguments
        ' reads the licence from that second line.
        Write("AUPatch/aucheckstate.dat", "STOP" & vbCrLf & "PMS|PMS|LIC NO:77")
        Assert.Equal("77", GetRegistrationNumber(ParseUpdateArguments(InstallPath)))
    End Sub

    <Fact>
    Public Sub ProductFromDatabaseFilePicksItsSourceFolder()
        ' An empty TRANS.MDB in the install folder is enough for product 2 to be chosen with no
        ' licence number, which moves SourceFile to the TMS manifest while the download folder
        ' stays AUPatch.
        Write("TRANS.MDB", "")
        Dim regNo As String = "License not available"

        DetermineProductId(regNo, InstallPath)
        SetUpdateSourcePaths()

        Assert.Equal("2", ProdId)
        Assert.Equal("http://telsavia.org/fl/dfile/download/TMS/updater.xml", SourceFile)
        Assert.Equal("AUPatch", downloadFolderName)
    End Sub

    <Fact>
    Public Sub ServerPasswordArgumentSwitchesTheSource()
        ' The credential line gives password pw3 a third server's URL.
        SetCredentials("1|PMS|pw3|PMS|http://brilelio.in/fl/dfile/download/PMSW/")

        ' The install path is quoted, and result.InstallPath is expected to come back without the
        ' quotes.
        Dim result = BuildStartupResultFromCommandLine({"PmsUpdater.exe", "/serverpwd:pw3", "/installpath:""" & InstallPath & """", "-autoinstall"})
        SetUpdateSourcePaths()

        Assert.True(result.Bypass)
        Assert.Equal(InstallPath, result.InstallPath)
        Assert.True(CommandLineAutoInstall)
        Assert.Equal("http://brilelio.in/fl/dfile/download/PMSW/updater.xml", SourceFile)
        ' The source URL selects the Server3Patch subfolder under AUPatch.
        Assert.Equal("AUPatch\Server3Patch", downloadFolderName)
    End Sub
End Class
