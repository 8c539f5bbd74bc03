Imports System.IO
Imports System.Runtime.InteropServices
Public Class FrmConformForNewVersion
    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean

    Private Const SW_MINIMIZE As Integer = 6

    ''' <summary>
    ''' Discards the update and reinstalls the service. It writes STOP to aucheckstate.dat, stops
    ''' the service, runs the uninstall script, then launches the install script and writes START.
    ''' Then it ends the process. On an error the handler logs it, shows a message, and Resume Next
    ''' carries on at the next statement, so one failing step does not skip the steps after it.
    ''' </summary>
    Private Sub btnDiscard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscard.Click
        On Error GoTo JK_ERR_HANDLER
        ' This switches off cross-thread checks for every control in the process, not just this
        ' form.
        Control.CheckForIllegalCrossThreadCalls = False
        Dim textFile As Object
        Dim ScriptPath As String
        Dim objJK As Object
        objJK = CreateObject("Scripting.FileSystemObject")
        ' The download folder must exist before CreateTextFile, which cannot create missing
        ' folders.
        If Not objJK.FolderExists(My.Application.Info.DirectoryPath & "\" & downloadFolderName) Then
            objJK.CreateFolder(My.Application.Info.DirectoryPath & "\" & downloadFolderName)
        End If
        ' True overwrites any earlier marker, so the file holds only the single word STOP.
        textFile = objJK.CreateTextFile(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\aucheckstate.dat", True)
        textFile.WriteLine("STOP")
        textFile.Close()

        ' This will stop windows service because it was automatically run before update
        ' and we asked this action during update so in this case closing the software is not required.

        Dim serviceController As New ServiceProcess.ServiceController("WinServiceAUNet4")
        ' Read once: when the read fails, Resume Next goes on with no status and the stop is skipped.
        Dim serviceStatus As ServiceProcess.ServiceControllerStatus = serviceController.Status
        ' Only Running or StartPending asks for a stop, and the code does not wait for the Stopped
        ' state before running the uninstall script.
        If serviceStatus = ServiceProcess.ServiceControllerStatus.Running OrElse
            serviceStatus = ServiceProcess.ServiceControllerStatus.StartPending Then
            serviceController.Stop()
        End If
        ' Proceed with the un-installation
        If objJK.FileExists(My.Application.Info.DirectoryPath & "\UnInstallService.bat") = True Then
            ScriptPath = My.Application.Info.DirectoryPath & "\UnInstallService.bat"
            ' Wait is True with a 30000 ms timeout, so this blocks the UI thread for up to 30
            ' seconds while the script runs.
            Shell(ScriptPath, AppWinStyle.Hide, True, 30000)
        Else
            ' With no script present, one is generated that runs installutil with -u against
            ' WinServiceAUNet4.exe. Because %~dp0 expands to the batch file's own folder, the
            ' service exe is expected beside it.
            textFile = objJK.CreateTextFile(My.Application.Info.DirectoryPath & "\UnInstallService.bat", True)
            textFile.WriteLine("set installutil=""C:\Windows\Microsoft.NET\Framework\v4.0.30319\installutil.exe""")
            textFile.WriteLine("set service=WinServiceAUNet4.exe")
            textFile.WriteLine("%installutil% -u %~dp0\%service%")
            textFile.Close()
            ScriptPath = My.Application.Info.DirectoryPath & "\UnInstallService.bat"
            Shell(ScriptPath, AppWinStyle.Hide, True, 30000)
        End If
        ' The install script runs with Wait False, so START is written as soon as the script is
        ' launched, not when installation finishes.
        If objJK.FileExists(My.Application.Info.DirectoryPath & "\InstallService.bat") = True Then
            ScriptPath = My.Application.Info.DirectoryPath & "\InstallService.bat"
            Shell(ScriptPath, AppWinStyle.Hide, False)

            ' This replaces the STOP written at the start, so on both branches the marker ends as
            ' START.
            textFile = objJK.CreateTextFile(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\aucheckstate.dat", True)
            textFile.WriteLine("START")
            textFile.Close()
        Else
            textFile = objJK.CreateTextFile(My.Application.Info.DirectoryPath & "\InstallService.bat", True)
            textFile.WriteLine("set installutil=""C:\Windows\Microsoft.NET\Framework\v4.0.30319\installutil.exe""")
            textFile.WriteLine("set service=WinServiceAUNet4.exe")
            textFile.WriteLine("%installutil% %~dp0\%service%")
            textFile.Close()
            ScriptPath = My.Application.Info.DirectoryPath & "\InstallService.bat"
            Shell(ScriptPath, AppWinStyle.Hide, False)

            textFile = objJK.CreateTextFile(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\aucheckstate.dat", True)
            textFile.WriteLine("START")
            textFile.Close()
        End If
        ' End ends the process right after Application.Exit, so the handler label below is only
        ' reached by a jump on error.
        objJK = Nothing
        Me.Close()
        Application.Exit()
        End
JK_ERR_HANDLER:
        ' The log tag names this handler; ToolStripMenuItem1_Click reuses the same tag.
        JK_LogWritterText(Err.GetException(), "FrmConformForNewVersion_btnDiscard_Click")
        MsgBox(Err.Description, vbInformation)
        Resume Next
    End Sub

    ''' <summary>
    ''' The Enter and Leave handlers swap the button image on keyboard focus, matching the
    ''' MouseEnter and MouseLeave handlers further down. A missing resource is ignored through
    ''' Resume Next.
    ''' </summary>
    Private Sub btnDiscard_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscard.Enter
        On Error GoTo JK_ERR_HANDLER
        btnDiscard.BackgroundImage = My.Resources.h2
        Exit Sub
JK_ERR_HANDLER:
        Resume Next
    End Sub

    Private Sub btnDiscard_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscard.Leave
        On Error GoTo JK_ERR_HANDLER
        Me.btnDiscard.BackgroundImage = My.Resources.later_button
        Exit Sub
JK_ERR_HANDLER:
        Resume Next
    End Sub

    ''' <summary>
    ''' Gets the OS version from the WMI Win32_OperatingSystem Version string. For example,
    ''' "6.3.9600" becomes Version 6.3.9600. Environment.OSVersion is used only when the query
    ''' throws or returns no rows.
    ''' </summary>
    Private Function GetActualWindowsVersion() As Version
        Try
            Using searcher As New Management.ManagementObjectSearcher("SELECT Version FROM Win32_OperatingSystem")
                For Each os As Management.ManagementObject In searcher.Get()
                    Dim v As String = os("Version").ToString()
                    ' The first row returns at once. A string Version cannot parse throws and
                    ' drops to the Catch fallback.
                    Return New Version(v)
                Next
            End Using
        Catch
            Return Environment.OSVersion.Version
        End Try
        Return Environment.OSVersion.Version
    End Function

    ''' <summary>
    ''' Starts the update. On Windows below major version 10 it first asks for an administrator
    ''' password and checks it against the web service's credential list. If the check passes, or no
    ''' check is needed, the form is hidden and the update starts on its own thread.
    ''' </summary>
    Private Sub btnAllow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllow.Click
        btnAllow.Enabled = True
        Dim ver = GetActualWindowsVersion()
        ' --- Password check for older-than-10 ---
        If ver.Major < 10 Then
            Dim osName As String = String.Format("Windows {0}.{1}", ver.Major, ver.Minor)
            Dim msg As String = String.Format(
        "Your operating system ({0}) is older than Windows 10, which may not be fully supported.", osName) &
        vbCrLf & vbCrLf &
        "For the best stability and security, please update your OS to Windows 10 or later." & vbCrLf & vbCrLf &
        "If you choose to continue without updating, you will need to enter the administrator password."

            Dim prevTopMost As Boolean = Me.TopMost
            ' TopMost is dropped so the InputBox is not hidden behind this form.
            Me.TopMost = False

            Dim password As String = InputBox(msg & vbCrLf &
                                      "Please enter the administrator password to continue:",
                                      "Administrator Password",
                                      "") ' default value


            ' InputBox returns an empty string on Cancel, and a whitespace-only entry trims to
            ' empty, so both cancel the operation below.
            password = password.Trim()

            If String.IsNullOrEmpty(password) Then
                MessageBox.Show("No password entered. Operation cancelled.",
                    "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            Else
                ' Restore TopMost state
                Me.TopMost = prevTopMost
                ' ---- Password validation against web service using existing data format ----
                Dim objGetData As New com.telsavia.pmsWebService()
                ' Each entry is split on "|PMS|". Only entries with at least three fields count,
                ' and the password is compared, case-sensitive and ordinal, with the trimmed
                ' second field. For example, "a|PMS|b|PMS|c" is compared against "b".
                Dim updateVerificationKeys() As String = objGetData.AutoUpdaterCredentialjk()
                If updateVerificationKeys Is Nothing OrElse updateVerificationKeys.Length = 0 Then
                    MessageBox.Show("Unable to retrieve credentials. Please contact your administrator.",
                                    "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Return
                End If
                Dim passwordOk As Boolean = False

                For Each strValue As String In updateVerificationKeys
                    Dim updateVerificationKey As String() = strValue.Split(New String() {"|PMS|"}, StringSplitOptions.None)
                    If updateVerificationKey.Length >= 3 Then
                        If String.Equals(password, updateVerificationKey(1).Trim(), StringComparison.Ordinal) Then
                            passwordOk = True
                            Exit For
                        End If
                    End If
                Next

                If Not passwordOk Then
                    MessageBox.Show("Invalid administrator password. Operation cancelled.",
                        "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                ' ---- End password validation ----
            End If
        End If

        ' The form is only hidden, not closed. The update continues on a separate thread at the
        ' highest priority, leaving the UI thread free.
        Me.Hide()
        Dim updateThread As New System.Threading.Thread(AddressOf JK_ShowFrmUpdationStart)
        updateThread.Priority = Threading.ThreadPriority.Highest
        updateThread.Start()
    End Sub

    Private Sub btnAllow_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAllow.Enter
        On Error GoTo JK_ERR_HANDLER
        Me.btnAllow.BackgroundImage = My.Resources.h1
        Exit Sub
JK_ERR_HANDLER:
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes the app. It stops Timer1, tells the background worker to stop, stops the updater
    ''' service if it is installed, and then exits. Every step swallows its own exceptions, so a
    ''' failure in one step does not stop the ones after it.
    ''' </summary>
    Private Sub btnclose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnclose.Click
#Region "Stop timers"
        If Timer1 IsNot Nothing Then Timer1.Stop()
#End Region

#Region "Cancel background threads / tasks"
        If _worker IsNot Nothing Then
            Try
                ' The flag is set before the Join, so the worker can see the request during the
                ' 3-second wait; Interrupt is used only if Join times out and returns False.
                _stopRequested = True
                If _worker.IsAlive Then
                    If Not _worker.Join(TimeSpan.FromSeconds(3)) Then
                        Try
                            _worker.Interrupt()
                        Catch
                        End Try
                    End If
                End If
            Catch
            End Try
        End If
#End Region

#Region "Stop UpdaterService if exists (and wait for full stop)"
        Try
            Dim serviceName = "WinServiceAUNet4"
            ' Existence is checked by listing the services first, because reading Status on a
            ' ServiceController for a service that is not installed throws.
            Dim serviceExists =
                ServiceProcess.ServiceController.GetServices() _
                .Any(Function(s) s.ServiceName.Equals(serviceName, StringComparison.OrdinalIgnoreCase))
            If serviceExists Then
                Using sc = New ServiceProcess.ServiceController(serviceName)
                    ' ContinuePending is also treated as running here, which btnDiscard_Click does
                    ' not do.
                    If sc.Status = ServiceProcess.ServiceControllerStatus.Running OrElse sc.Status = ServiceProcess.ServiceControllerStatus.StartPending OrElse sc.Status = ServiceProcess.ServiceControllerStatus.ContinuePending Then
                        sc.Stop()
                        ' WaitForStatus throws TimeoutException after 10 seconds; the outer Catch
                        ' swallows it and exit goes ahead.
                        sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                    End If
                End Using
            End If
        Catch ex As Exception
        End Try
#End Region

#Region "Exit application"
        Me.Close()
        Application.Exit()
#End Region
    End Sub

    Private Sub btnAllow_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAllow.Leave
        On Error GoTo JK_ERR_HANDLER
        Me.btnAllow.BackgroundImage = My.Resources.install_button
        Exit Sub
JK_ERR_HANDLER:
        Resume Next
    End Sub

    ''' <summary>
    ''' When minimized the form stops being TopMost; any other resize starts Timer1 again. Both
    ''' paths fall through to the label and exit.
    ''' </summary>
    Private Sub FrmConformForNewVersion_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo JK_ERR_HANDLER
        If Me.WindowState = FormWindowState.Minimized Then
            Me.TopMost = False
            Me.ShowInTaskbar = True
        Else
            Me.Timer1.Start()
            Me.ShowInTaskbar = True
        End If
JK_ERR_HANDLER:
        Exit Sub
    End Sub

    Private Sub FrmConformForNewVersion_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        BringConfirmationToFront()
    End Sub

    ''' <summary>
    ''' Raises the window once without pinning it. TopMost is set True to come to the front, and the
    ''' Finally always resets it to False, even if Activate fails. DoEvents lets the activation
    ''' messages be handled before TopMost is dropped.
    ''' </summary>
    Private Sub BringConfirmationToFront()
        Try
            Me.ShowInTaskbar = True
            Me.WindowState = FormWindowState.Normal
            Me.TopMost = True
            Me.BringToFront()
            Me.Activate()
            Application.DoEvents()
        Finally
            Me.TopMost = False
        End Try
    End Sub

    ''' <summary>
    ''' Minimizes through the Win32 ShowWindow call on the form's handle; the Resize handler then
    ''' sees the Minimized state.
    ''' </summary>
    Private Sub btnmin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnmin.Click
        On Error GoTo JK_ERR_HANDLER
        Control.CheckForIllegalCrossThreadCalls = False
        Me.ShowInTaskbar = True
        Me.TopMost = False
        ShowWindow(Me.Handle, SW_MINIMIZE)
JK_ERR_HANDLER:
        Exit Sub
    End Sub

    ''' <summary>
    ''' Sets up the dialog: caption from ConfirmationCaption, source switching only for product 1,
    ''' version labels, then bring to front. If ProdId is not numeric, CInt throws, the jump to the
    ''' empty handler ends Load, and the steps after it are skipped.
    ''' </summary>
    Private Sub FrmConformForNewVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo JK_ERR_HANDLER
        Control.CheckForIllegalCrossThreadCalls = False
        Me.ShowInTaskbar = True
        Me.TopMost = False

        Label2.Text = ConfirmationCaption
        Application.DoEvents()

        ' For example, ProdId "2" or "3" disables SourceLink, so the password-based source switch
        ' is open only when ProdId is 1 or less.
        If CInt(ProdId) > 1 Then
            SourceLink.Enabled = False
        End If

        laboversion.Visible = True
        labnversion.Visible = True
        RefreshPackageVersionLabels()
        Application.DoEvents()
        BringConfirmationToFront()

JK_ERR_HANDLER:

    End Sub

    Private Sub btnDiscard_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscard.MouseEnter
        Me.btnDiscard.BackgroundImage = My.Resources.h2
    End Sub

    Private Sub btnDiscard_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscard.MouseLeave
        Me.btnDiscard.BackgroundImage = My.Resources.later_button
    End Sub

    Private Sub btnAllow_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAllow.MouseEnter
        Me.btnAllow.BackgroundImage = My.Resources.h1
    End Sub

    Private Sub btnAllow_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAllow.MouseLeave
        Me.btnAllow.BackgroundImage = My.Resources.install_button
    End Sub

    ''' <summary>
    ''' The handler body is empty; moving the form does nothing.
    ''' </summary>
    Private Sub FrmConformForNewVersion_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        On Error GoTo JK_ERR_HANDLER

        Exit Sub
JK_ERR_HANDLER:

    End Sub

    ''' <summary>
    ''' This is the Win32 class style that draws a drop shadow under the window.
    ''' </summary>
    Private Const CS_DROPSHADOW As Integer = &H20000

    ''' <summary>
    ''' CreateParams is read when the window handle is created, so the shadow style is fixed at
    ''' creation.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Escape cancels password entry. Enter with non-blank text checks the password through
    ''' GetServerUrlIfPasswordValid, where an empty result means it was rejected. On success the
    ''' update source is switched to the returned URL, its manifest is downloaded, and the caption,
    ''' labels and Install button are reset from the result.
    ''' </summary>
    Private Sub txtpwd_KeyDown(sender As Object, e As KeyEventArgs) Handles txtpwd.KeyDown
        If e.KeyCode = Keys.Escape Then
            ResetPasswordUI()
            Return
        End If

        If e.KeyCode <> Keys.Enter OrElse String.IsNullOrWhiteSpace(txtpwd.Text) Then
            Return
        End If

        Dim password As String = txtpwd.Text.Trim()
        Dim serverUrl As String = GetServerUrlIfPasswordValid(password)

        If String.IsNullOrEmpty(serverUrl) Then
            MsgBox("Incorrect password.", vbInformation)
            ResetPasswordUI()
            Return
        End If

        txtpwd.Visible = False
        Dim serverDisplayName As String = GetServerDisplayName(serverUrl)
        SourceLink.Text = serverDisplayName & " Enable"
        SourceLink.Enabled = False
        ' Install stays disabled during the check and is enabled again only when an update is
        ' found or the download fails.
        btnAllow.Enabled = False

        ' Ensure the folder exists so the manifest can be stored
        ' and version info can be read even before an update occurs.
        downloadFolderName = GetDownloadFolderNameForSource(serverUrl)
        Dim updateFolderPath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName)
        If Not Directory.Exists(updateFolderPath) Then
            Directory.CreateDirectory(updateFolderPath)
        End If

        SourcePath = serverUrl
        ' The file name is joined with no separator, so serverUrl must end in a slash for this to
        ' address updater.xml inside that folder.
        SourceFile = serverUrl & "updater.xml"
        ClearSelectedServerCheckpoint()

        Dim waitThread As New System.Threading.Thread(AddressOf ShowWait)
        ' The wait window runs its own message loop on this thread, which WinForms requires to be
        ' STA.
        waitThread.SetApartmentState(System.Threading.ApartmentState.STA)
        waitThread.Start()

        Dim updateAvailable As Boolean
        Dim summary As UpdateAvailabilitySummary

        Try
            Using wc As New Net.WebClient()
                Dim downloadFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
                ' The server manifest overwrites any earlier copy in the folder for that source. A
                ' failure closes the wait form, re-enables Install, and stops here.
                wc.DownloadFile(SourceFile, downloadFilePath)
            End Using
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmConformForNewVersion_txtpwd_KeyDown")
            CloseWaitForm()
            btnAllow.Enabled = True
            MsgBox(ex.Message, vbInformation)
            Return
        End Try

        updateAvailable = CheckUpdate(SourcePath, "")
        summary = ShowUpdateSummary(serverDisplayName)

        ' An update is offered when CheckUpdate is True and the summary either failed (Nothing) or
        ' has packages to download. For example, with TotalUpdatePackages 3 and
        ' DownloadablePackages 0, the branch below shows "no update is required". With no summary
        ' and no update, it shows "no need to update".
        If updateAvailable AndAlso (summary Is Nothing OrElse summary.DownloadablePackages > 0) Then
            Label2.Text = ConfirmationCaption
            RefreshPackageVersionLabels()
            btnAllow.Enabled = True
            btnAllow.Focus()
        Else
            If summary IsNot Nothing AndAlso summary.TotalUpdatePackages > 0 AndAlso summary.DownloadablePackages = 0 Then
                ConfirmationCaption = "Your software is up-to-date with " & serverDisplayName.ToLowerInvariant() & vbCrLf & "no update is required."
            Else
                ConfirmationCaption = "Your software is up-to-date with " & serverDisplayName.ToLowerInvariant() & vbCrLf & "no need to update"
            End If

            Label2.Text = ConfirmationCaption
            RefreshPackageVersionLabels()
            btnAllow.Enabled = False
            btnDiscard.Focus()
        End If

        ' This is reached on both branches, so the wait form is closed whether or not an update
        ' was found.
        CloseWaitForm()
    End Sub

    ''' <summary>
    ''' Builds the update summary from the source, the downloaded manifest, and the app-folder
    ''' manifest as a fallback. On an exception the label shows only the server name and the
    ''' function returns Nothing, which txtpwd_KeyDown does not treat as blocking an update.
    ''' </summary>
    Private Function ShowUpdateSummary(serverName As String) As UpdateAvailabilitySummary
        Try
            Dim installedManifest As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
            Dim fallbackManifest As String = Path.Combine(My.Application.Info.DirectoryPath, "updater.xml")
            Dim summary = UpdateAvailabilityChecker.BuildSummary(SourcePath, installedManifest, fallbackManifest, My.Application.Info.DirectoryPath, serverName)

            lblUpdateSummary.Text = summary.ToDisplayText()
            lblUpdateSummary.Visible = True
            Return summary
        Catch ex As Exception
            lblUpdateSummary.Text = "Selected Server: " & serverName
            lblUpdateSummary.Visible = True
            JK_LogWritterText(ex, "FrmConformForNewVersion_ShowUpdateSummary")
        End Try

        Return Nothing
    End Function

    Private Sub RefreshPackageVersionLabels()
        laboversion.Visible = True
        labnversion.Visible = True
        laboversion.Text = "Local Version: " & GetLocalPackageVersionForDisplay()
        labnversion.Text = "Server Version: " & GetServerPackageVersionForDisplay()
    End Sub

    Private Function GetLocalPackageVersionForDisplay() As String
        Return GetPackageVersionFromManifest(Path.Combine(My.Application.Info.DirectoryPath, "updater.xml"))
    End Function

    Private Function GetServerPackageVersionForDisplay() As String
        Dim manifestVersion As String = GetPackageVersionFromManifest(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml"))
        If Not String.IsNullOrWhiteSpace(manifestVersion) Then Return manifestVersion
        Return If(String.IsNullOrWhiteSpace(newversion), "0.0.0.0", newversion)
    End Function

    Private Function GetPackageVersionFromManifest(manifestPath As String) As String
        Try
            If String.IsNullOrWhiteSpace(manifestPath) OrElse Not File.Exists(manifestPath) Then
                Return "0.0.0.0"
            End If

            Dim targetPackageName As String = GetProductPackageName()
            Dim xdoc As XDocument = UpdaterXmlLoader.Load(manifestPath)

            Dim packageNode As XElement = xdoc.Descendants() _
                .FirstOrDefault(Function(e) e.Name.LocalName.Equals(targetPackageName, StringComparison.OrdinalIgnoreCase))

            If packageNode IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(packageNode.Value) Then
                Return packageNode.Value.Trim()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmConformForNewVersion_GetPackageVersionFromManifest")
        End Try

        Return "0.0.0.0"
    End Function

    ''' <summary>
    ''' Maps ProdId 2 to TMS_Gst.zip and 3 to LHMS_Gst.zip. Any other value, and a non-numeric
    ''' ProdId caught by the empty Catch, gives Pmsw_Gst.zip.
    ''' </summary>
    Private Function GetProductPackageName() As String
        Try
            Select Case CInt(ProdId)
                Case 2
                    Return "TMS_Gst.zip"
                Case 3
                    Return "LHMS_Gst.zip"
            End Select
        Catch
        End Try

        Return "Pmsw_Gst.zip"
    End Function

    ''' <summary>
    ''' Deletes pmsdninfo.dat from the folder for the selected source; delete failures are logged
    ''' and do not stop the source switch.
    ''' </summary>
    Private Sub ClearSelectedServerCheckpoint()
        Try
            Dim infoFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
            If File.Exists(infoFilePath) Then
                File.Delete(infoFilePath)
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmConformForNewVersion_ClearSelectedServerCheckpoint")
        End Try
    End Sub

    ''' <summary>
    ''' Matches on host substrings ignoring case. One known host maps to "Server3"; a blank URL, the
    ''' other known host, or anything unmatched maps to "Server2".
    ''' </summary>
    Private Function GetServerDisplayName(serverUrl As String) As String
        If String.IsNullOrWhiteSpace(serverUrl) Then Return "Server2"
        If serverUrl.IndexOf("brilelio.in", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "Server3"
        If serverUrl.IndexOf("telsavia.com", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "Server2"

        Return "Server2"
    End Function

    ''' <summary>
    ''' Reads the Pmsw_Gst.zip entry from the manifest in the current download folder. The VB Value
    ''' extension returns the first matching element's text, or Nothing when there is none; a load
    ''' or parse failure returns "".
    ''' </summary>
    Private Function GetServer2Version() As String
        Dim updateretVal As String = ""
        Dim xdoc As XDocument = Nothing
        Try
            xdoc = UpdaterXmlLoader.Load(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\updater.xml")

            Dim query = From updater In xdoc.Descendants()
                        Select updater

            updateretVal = query.Elements("Pmsw_Gst.zip").Value

            Return updateretVal
        Catch ex As Exception

            Return updateretVal
        End Try


    End Function

    ''' <summary>
    ''' Double-clicking the source label turns it into a password prompt and moves focus into the
    ''' hidden password box.
    ''' </summary>
    Private Sub SourceLink_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles SourceLink.DoubleClick
        On Error GoTo JK_ERR_HANDLER

        SourceLink.Text = "Pwd:"
        SourceLink.Enabled = False
        txtpwd.Visible = True
        txtpwd.Focus()

        Exit Sub
JK_ERR_HANDLER:

    End Sub

    ''' <summary>
    ''' Leaving the password box clears it and restores the label, the same reset that
    ''' ResetPasswordUI does.
    ''' </summary>
    Private Sub txtpwd_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtpwd.LostFocus
        On Error GoTo JK_ERR_HANDLER

        txtpwd.Text = ""
        txtpwd.Visible = False
        SourceLink.Text = "Server2"
        SourceLink.Enabled = True

        btnAllow.Focus()

        Exit Sub
JK_ERR_HANDLER:

    End Sub

    ''' <summary>
    ''' Forced reinstall: runs btnDiscardClick, deletes the AUPatch folder and its contents, then
    ''' runs btnAllow_Click. Resume Next lets the update start even if the delete throws, for
    ''' example when AUPatch does not exist.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        On Error GoTo JK_ERR_HANDLER
        Control.CheckForIllegalCrossThreadCalls = False
        ' CLEAN UP EXISTING UNPACKING COPYING FOLDER
        btnDiscardClick()
        My.Computer.FileSystem.DeleteDirectory(My.Application.Info.DirectoryPath & "\AUPatch", FileIO.DeleteDirectoryOption.DeleteAllContents)
        btnAllow_Click(sender, New System.EventArgs)
        Exit Sub
JK_ERR_HANDLER:
        JK_LogWritterText(Err.GetException(), "FrmConformForNewVersion_btnDiscard_Click")
        MsgBox(Err.Description, vbInformation)
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the support fetcher. A failure is logged twice, with a failure of the second logger
    ''' ignored, and then shown to the user.
    ''' </summary>
    Private Sub ToolStripMenuItemSelfCheck_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSelfCheck.Click
        Try
            SupportFetcherLauncher.Launch(Me, My.Application.Info.DirectoryPath)
        Catch ex As Exception

            JK_LogWritterText(ex, "FrmConformForNewVersion_SelfCheck")
            Try
                GlobalErrorHandler.LogMessageException("SelfCheck.MenuOpen.Exception", ex, "")
            Catch
            End Try

            MessageBox.Show("Support fetcher could not open: " & ex.Message,
                            "PMS Support",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Hides and clears the password box, restores the source label text and its enabled state, and
    ''' returns focus to Install.
    ''' </summary>
    Private Sub ResetPasswordUI()
        txtpwd.Text = ""
        txtpwd.Visible = False
        SourceLink.Text = "Server2"
        SourceLink.Enabled = True

        btnAllow.Focus()
    End Sub
End Class
