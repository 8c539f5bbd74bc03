''' <summary>
''' The confirmation form's buttons and menu, clicked on the test display.
''' </summary>
Public Class FormRunTests
    ' Places on the confirmation form ("Form2"), in its pixels on the test display.
    Private Const LaterX As Integer = 410, LaterY As Integer = 360
    Private Const CloseX As Integer = 565, CloseY As Integer = 16
    Private Const MenuX As Integer = 15, MenuY As Integer = 122
    Private Const RefreshX As Integer = 105, RefreshY As Integer = 146
    Private Const ServerLinkX As Integer = 490, ServerLinkY As Integer = 108

    ''' <summary>
    ''' Each test gets a fresh folder with Reports.zip 1.0 installed and 1.1 served at Source. The
    ''' Using block's Dispose kills the program if it is still running.
    ''' </summary>
    Private Shared Function PrepareNewerReports() As InstallFolder
        Dim install As New InstallFolder()
        UpdateRunTests.PrepareNewerReports(install, Source)
        Return install
    End Function

    <Fact>
    Public Sub LaterStopsThenRestartsTheAutoCheckAndExits()
        Using install = PrepareNewerReports()
            Dim program As Process = install.Start("")
            Click(WaitForWindow("Form2"), LaterX, LaterY)
            ' Later ends with message boxes, which AcknowledgeUntilExit answers until the program
            ' exits.
            AcknowledgeUntilExit(program)

            Assert.True(program.HasExited)
            ' After Later, the saved state reads START, both service batch files are written, and
            ' the old Reports.txt shows that nothing was installed.
            Assert.Equal("START", install.Read("AUPatch/aucheckstate.dat").Trim())
            Assert.Contains("installutil.exe", install.Read("InstallService.bat"))
            Assert.Contains("installutil.exe", install.Read("UnInstallService.bat"))
            Assert.Equal("old reports", install.Read("Reports.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub CloseButtonEndsTheProgramWithoutInstalling()
        Using install = PrepareNewerReports()
            Dim program As Process = install.Start("")
            Click(WaitForWindow("Form2"), CloseX, CloseY)

            ' Close must end the program within 30 seconds.
            Assert.True(program.WaitForExit(30000))
            Assert.Equal("old reports", install.Read("Reports.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub ServerPasswordWhoseServerFailsSaysSoAndClosesTheWaitScreen()
        Using install = PrepareNewerReports()
            SetCredentials("1|PMS|pw2|PMS|http://down.example/pms/")
            Dim program As Process = install.Start("")
            ' A double-click on the server link opens the password prompt, and Type enters pw2 and
            ' presses Return.
            Click(WaitForWindow("Form2"), ServerLinkX, ServerLinkY, 2)
            Type("pw2")
            ' The message box about the failing server is answered. After that, the "Compare Files
            ' On Server" wait screen must be gone while the program keeps running.
            Click(WaitForWindow("OK"), 5, 5)

            Assert.Empty(FindWindows("Compare Files On Server"))
            Assert.False(program.HasExited)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshAutoUpdateDeletesTheDownloadsThenInstalls()
        Using install = PrepareNewerReports()
            Dim program As Process = install.Start("")
            ' The credentials are set after start, before the menu is used, so the administrator
            ' password admin is already accepted when the prompt appears.
            SetCredentials("1|PMS|admin|PMS|")
            Dim form As String = WaitForWindow("Form2")
            Click(form, MenuX, MenuY)
            Click(form, RefreshX, RefreshY)
            WaitForWindow("Administrator Password")

            ' The download folder is already gone while the password prompt is still open, before
            ' anything is typed.
            Assert.False(Directory.Exists(install.FilePath("AUPatch")))
            Type("admin")
            Assert.True(program.WaitForExit(60000))
            ' The installed text names Source, which shows the package came from that server.
            Assert.Equal("new reports from " & Source, install.Read("Reports.txt"))
            Assert.True(install.ProductStarted)
        End Using
    End Sub
End Class
