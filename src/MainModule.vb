Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.ServiceProcess
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' Entry module for the updater. Main parses the command line, stops the backup service and kills
''' its processes, and refuses to start a second copy. RunUpdateProcess then picks the update source
''' from the product ID or a server override, downloads the server manifest into the download
''' folder, compares it with the local one and opens either the install form or the up-to-date form.
''' Most members share public module fields, so the order of calls matters: ProdId and
''' CommandLineSourceOverride must be settled before SetUpdateSourcePaths, and SetUpdateSourcePaths
''' must run before CheckUpdate.
''' </summary>
Module MainModule
    Private Const FLAG_ICC_FORCE_CONNECTION As Integer = 1

    ''' <summary>
    ''' IsDotNetVersionInstalled uses this value as a Select Case label to pick its registry Release
    ''' threshold, so changing the string changes which branch a caller hits.
    ''' </summary>
    Public Const RequiredDotNetVersion As String = "4.7.2"
    ''' <summary>
    ''' Stopped when there is no internet and when no update is needed. btnDiscardClick writes an
    ''' uninstall script that names the matching executable, so the two must stay in step.
    ''' </summary>
    Private Const ServiceNameAUS As String = "WinServiceAUNet4"

    ''' <summary>
    ''' Filled once at the very top of Main. IsCommandModeRun and the command-mode block in Main
    ''' read it afterwards.
    ''' </summary>
    Public CliOptions As CommandLineOptions
    Public _worker As Thread
    ''' <summary>
    ''' Holds the STA thread started by ShowWaitScreen. CloseWaitForm closes the form through
    ''' ModComman.FrmWait, not through this thread.
    ''' </summary>
    Private _waitThread As Thread

    ''' <summary>
    ''' Checks Internet Connectivity of computer
    ''' </summary>
    ''' <returns>If Internet Is active then returns True; else return False</returns>
    Private Declare Ansi Function InternetCheckConnection Lib "wininet.dll" Alias "InternetCheckConnectionA" (ByVal lpszUrl As String, ByVal dwFlags As Integer, ByVal dwReserved As Integer) As Integer

    ''' <summary>
    ''' Base URL for update packages. SetUpdateSourcePaths replaces it from ProdId or
    ''' CommandLineSourceOverride. It must end with a slash, because the manifest name is appended
    ''' to it directly.
    ''' </summary>
    Public SourcePath As String = "http://telsavia.org/fl/dfile/download/PMSW/"
    ''' <summary>
    ''' Rebuilt by SetUpdateSourcePaths as SourcePath &amp; "updater.xml", or set to empty when
    ''' SourcePath is empty. VerifyUpdateFileAvailable turns an empty value into a "service not
    ''' available" message.
    ''' </summary>
    Public SourceFile As String = "http://telsavia.org/fl/dfile/download/PMSW/updater.xml"
    ''' <summary>
    ''' Relative to the install path. GetDownloadFolderNameForSource gives each recognised server
    ''' its own subfolder under AUPatch, and every other source uses AUPatch itself.
    ''' </summary>
    Public downloadFolderName As String = "AUPatch"
    Public downloadMissingOnly As Boolean = True
    ''' <summary>
    ''' Starts as "1", so the IsNullOrWhiteSpace checks in RunUpdateProcess and DetermineProductId
    ''' only change it after something has cleared it. SetUpdateSourcePaths maps 1, 2 and 3 to a
    ''' product source and treats 0 like 1.
    ''' </summary>
    Public ProdId As String = "1"
    ''' <summary>
    ''' HandleNoUpdateScenario clears this before it shows the confirmation form in up-to-date mode.
    ''' </summary>
    Public Allow_InstallNow As Boolean = True
    ''' <summary>
    ''' Set by CheckUpdate from the downloaded manifest. It stays empty when the manifest has no
    ''' usable version element, and CheckUpdate then reports that no update is needed.
    ''' </summary>
    Public newversion As String = ""
    ''' <summary>
    ''' GetRegistrationNumber fills this from the last argument. Its sentinel text "License not
    ''' available" is tested by DetermineProductId and by the log-name choice in RunUpdateProcess.
    ''' </summary>
    Public RegistrationNo As String = ""
    Public emailmsg As New StringBuilder
    ''' <summary>
    ''' Holds a bare file name, so the log lands in the process's current directory. LogError
    ''' appends to it only after RunUpdateProcess has made it non-empty.
    ''' </summary>
    Public Logfilename As String = ""
    Public minerchangesFocus As Boolean = True
    ''' <summary>
    ''' Set by the /autoinstall or -autoinstall switch or by CliOptions.AutoInstall. When True,
    ''' RunUpdateProcess opens the install form directly instead of the confirmation form.
    ''' </summary>
    Public CommandLineAutoInstall As Boolean = False
    ''' <summary>
    ''' Server URL obtained through the password lookup. When non-blank it takes priority over the
    ''' product-based source in SetUpdateSourcePaths.
    ''' </summary>
    Public CommandLineSourceOverride As String = ""

    ''' <summary>
    ''' Caption for the confirmation form. CheckUpdate replaces it with GetUpdateMessage's text, and
    ''' HandleNoUpdateScenario replaces it with the up-to-date text.
    ''' </summary>
    Public ConfirmationCaption As String = "New version is available for your software" & vbCrLf & "and is ready to install."

    Public _stopRequested As Boolean = False

    ''' <summary>
    ''' The STA attribute is required for WinForms and for the COM objects used later. The backup
    ''' service is stopped and its processes killed before the single-instance check, so these
    ''' teardown steps run even in a copy that then exits.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        ' Parsed first because IsCommandModeRun and the command-mode block below read CliOptions.
        CliOptions = CommandLineOptions.Parse(Environment.GetCommandLineArgs())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        ' Stops the backup service through the form's helper. StopBackgroundServiceForcefully then
        ' kills any process that is left.
        FrmUpdationStart.StopAutoBackupService(3, 10)

        ' Kill any remaining background service process before startup.
        StopBackgroundServiceForcefully()

        Try
            ' Failure here is ignored so that startup goes on where service control is
            ' unavailable.
            FrmUpdationStart.CheckAndDeleteAutoBackupServiceExe()
        Catch
            ' service control is not available everywhere (not under Mono)
        End Try

        Try
            ' Installed only after the service teardown, so exceptions thrown earlier in Main are
            ' not covered by the global handler.
            GlobalErrorHandler.InitGlobalErrorHandler()
        Catch
            ' can't do anything else if this fails
        End Try

        ' A second copy exits here before any update work or UI runs.
        If PrevInstance() Then Exit Sub

        ' Besides building the result, this may already set CommandLineSourceOverride and
        ' CommandLineAutoInstall from /serverpwd and /autoinstall switches.
        Dim startupResult = BuildStartupResultFromCommandLine(Environment.GetCommandLineArgs())
        If IsCommandModeRun() Then
            CommandModeConsole.EnsureConsoleAttached()
            CommandModeConsole.PrepareInteractiveOptions(startupResult.InstallPath)
            ' In command mode the install path is taken unconditionally from
            ' CliOptions.InstallPathOverride after the interactive prompt, replacing any
            ' /installpath value.
            startupResult.InstallPath = CliOptions.InstallPathOverride
            If CliOptions.AutoInstall Then CommandLineAutoInstall = True
            If Not String.IsNullOrWhiteSpace(CliOptions.ServerOverrideValue) Then
                ' Resolve gets the default SourcePath and the password lookup as a delegate. A
                ' non-empty result makes SetUpdateSourcePaths use that server.
                CommandLineSourceOverride = CommandModeServerResolver.Resolve(CliOptions.ServerOverrideValue, SourcePath, AddressOf GetServerUrlIfPasswordValid)
            End If
        End If

        RunUpdateProcess(startupResult)
    End Sub

    ''' <summary>
    ''' Process.GetProcessesByName includes the calling process, so a length above one means another
    ''' process with the same executable name is running. A renamed copy is not detected.
    ''' </summary>
    Private Function PrevInstance() As Boolean
        Dim current As Process = Process.GetCurrentProcess
        Dim processes() As Process = Process.GetProcessesByName(current.ProcessName)
        Return processes.Length > 1
    End Function

    ''' <summary>
    ''' Terminate any leftover instances of this updater process from previous launches.
    ''' </summary>
    Private Sub CleanUpOldProcesses()
        ' Process names are upper-cased before the substring test, so the match ignores case. Kill
        ' failures for single processes are ignored and the loop goes on.
        Try
            '--- kill any stray processes with "pmsautoupdater", "pmsvalidator" or "pmsautoupdatevalidator" in their name ---
            For Each process As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
                Dim Pname As String = process.ProcessName.ToUpperInvariant()
                If Pname.Contains("PMSAUTOUPDATER") OrElse Pname.Contains("PMSVALIDATOR") OrElse Pname.Contains("PMSAUTOUPDATEVALIDATOR") Then
                    Try
                        process.Kill()
                    Catch
                    End Try
                End If
            Next
            ' A short pause gives the killed processes time to exit before later steps touch
            ' files.
            Thread.Sleep(100)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only a zero-length updater.xml is removed, and only in the application base directory, not
    ''' in the install path passed to RunUpdateProcess.
    ''' </summary>
    Private Sub RemoveEmptyUpdaterFile()
        Try
            Dim updaterXmlPath As String = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory(), "updater.xml")
            If File.Exists(updaterXmlPath) AndAlso New FileInfo(updaterXmlPath).Length = 0 Then
                File.Delete(updaterXmlPath)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' ShowWait runs on its own STA thread so the wait form has its own message loop while the main
    ''' thread does network work. Any exception, at start or inside ShowWait, is swallowed.
    ''' </summary>
    Private Sub ShowWaitScreen()
        Try
            Dim showWaitStart As New ThreadStart(Sub()
                                                     Try
                                                         ShowWait()
                                                     Catch
                                                     End Try
                                                 End Sub)
            _waitThread = New Thread(showWaitStart)
            _waitThread.SetApartmentState(ApartmentState.STA)
            _waitThread.Start()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Closes the global wait-screen form (ModComman.FrmWait) opened by ShowWait
    ''' on the worker thread.
    ''' </summary>
    Public Sub CloseWaitForm()
        ' When called from a thread other than the form's, Close is posted with BeginInvoke. If
        ' the form's handle does not exist yet, nothing is posted.
        Try
            Try
                Dim waitForm = ModComman.FrmWait
                If waitForm IsNot Nothing AndAlso Not waitForm.IsDisposed Then
                    If waitForm.InvokeRequired Then
                        If waitForm.IsHandleCreated Then
                            waitForm.BeginInvoke(New MethodInvoker(Sub() waitForm.Close()))
                        End If
                    Else
                        waitForm.Close()
                    End If
                End If
            Catch
            End Try
        Finally
            ' Cleared in Finally even when closing fails, so repeated calls after the first one do
            ' nothing.
            ModComman.FrmWait = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Stops any running service with the given windows service name so that
    ''' the in-place update can safely overwrite its binaries. No-op if the
    ''' service is not installed.
    ''' </summary>
    ''' <param name="svc">Windows service name.</param>
    Private Sub StopService(ByVal svc As String)
        ' The service's existence is checked first because reading Status on a ServiceController
        ' for a missing service throws. A 10-second wait timeout also throws and is swallowed, so
        ' this method returns silently whatever the outcome.
        Try
            Dim exists As Boolean = ServiceController.GetServices().Any(Function(s) s.ServiceName = svc)
            If Not exists Then Return
            Using sc As New ServiceController(svc)
                If sc.Status = ServiceControllerStatus.Running OrElse sc.Status = ServiceControllerStatus.StartPending Then
                    sc.Stop()
                    sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                End If
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stops the auto-backup service and kills every instance of the
    ''' background service process (any known name) unconditionally.
    ''' </summary>
    ''' <returns>True if no error occurred, False if any attempt raised an exception.</returns>
    Public Function StopBackgroundServiceForcefully() As Boolean
        ' Any failed step sets the result to False, but later steps still run. The caller in Main
        ' ignores the return value.
        Dim success As Boolean = True

        ' 1) SCM registration – stop via ServiceController so the SCM does not
        '    immediately restart the process.
        Try
            ' The name is matched ignoring case against the installed services. A missing service
            ' leaves the result True.
            Dim serviceName As String = "AutoBackupService"
            Dim sc As ServiceController = ServiceController.GetServices().
                FirstOrDefault(Function(s) s.ServiceName.Equals(serviceName, StringComparison.OrdinalIgnoreCase))
            If sc IsNot Nothing Then
                Using sc
                    If sc.Status = ServiceControllerStatus.Running OrElse sc.Status = ServiceControllerStatus.StartPending Then
                        sc.Stop()
                        sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                    End If
                End Using
            End If
        Catch ex As Exception
            success = False
        End Try

        ' 2) Unconditional process kill.
        Dim knownServiceProcessNames() As String = {
            "AutoBackupServiceNet4",
            "pmsutitlity"
        }

        ' A process matches when its upper-cased name contains either entry as a substring, so
        ' longer names that include an entry are killed as well.
        For Each proc As Process In Process.GetProcesses()
            Try
                Dim processName As String = proc.ProcessName.ToUpperInvariant()
                If knownServiceProcessNames.Any(Function(t) processName.Contains(t.ToUpperInvariant())) Then
                    proc.Kill()
                    ' Waits up to 2 seconds per killed process. A process still alive after that
                    ' is not treated as an error.
                    proc.WaitForExit(2000)
                End If
            Catch
                ' Access-denied errors, or a process that exits between the listing and Kill,
                ' count as failure for the return value. The remaining processes are still
                ' processed.
                success = False
            End Try
        Next
        Return success
    End Function

    ''' <summary>
    ''' Runs the whole update check: reads the arguments, selects the update source,
    ''' downloads the server manifest and shows the matching form.
    ''' </summary>
    Private Sub RunUpdateProcess(ByVal sr As FrmStartup.StartupResult)
        ' A Nothing result falls back to the executable's folder as the install path and product
        ' 1, the same defaults BuildStartupResultFromCommandLine uses.
        Try
            If sr Is Nothing Then
                sr = New FrmStartup.StartupResult With {.Bypass = False, .InstallPath = My.Application.Info.DirectoryPath, .ProductId = 1}
            End If

            GlobalErrorHandler.LogMessage("RunUpdateProcess.Start | InstallPath=" & sr.InstallPath & " | BaseDirectory=" & My.Application.Info.DirectoryPath, sr.InstallPath)

            ' Stray updater processes and an empty manifest are cleared before the wait screen
            ' opens. The wait screen has to be closed on every exit path below.
            CleanUpOldProcesses()
            RemoveEmptyUpdaterFile()
            ShowWaitScreen()

            ' The restart marker means a previous run staged files for copying.
            ' HandlePostUpdateTasks returns False when that copy failed, which ends this run. On
            ' success it normally ends the process itself.
            Dim restartFile As String = Path.Combine(sr.InstallPath, "allowReStartSys.txt")
            If File.Exists(restartFile) AndAlso Not HandlePostUpdateTasks(restartFile, sr.InstallPath) Then Exit Sub

            Dim argument As String() = ParseUpdateArguments(sr.InstallPath)
            RegistrationNo = GetRegistrationNumber(argument)
            ' ProdId starts as "1", so the product ID from the startup result is used only if
            ' ProdId has been cleared.
            If String.IsNullOrWhiteSpace(ProdId) Then
                ProdId = sr.ProductId.ToString()
            End If
            DetermineProductId(RegistrationNo, sr.InstallPath)

            ' Example: registration number 12345 gives AutoU_12345_<yyyyMMddHHmmss>.log, while the
            ' sentinel value gives AutoU_<yyyyMMddHHmmss>.log.
            Logfilename = If(RegistrationNo = "License not available",
                             String.Format("AutoU_{0}.log", Format(Now, "yyyyMMddHHmmss")),
                             String.Format("AutoU_{0}_{1}.log", RegistrationNo, Format(Now, "yyyyMMddHHmmss")))

            ' The first log entry records the raw arguments, one per line. A write failure is
            ' ignored.
            Try : File.AppendAllText(Logfilename, "UPDATE FOR " & String.Join(vbCrLf, argument) & vbCrLf & vbCrLf) : Catch : End Try

            ' Must follow DetermineProductId, because the source URL and download folder depend on
            ' the final ProdId or override.
            SetUpdateSourcePaths()
            GlobalErrorHandler.LogMessage("RunUpdateProcess.SourceSelected | SourcePath=" & SourcePath & " | SourceFile=" & SourceFile & " | DownloadFolder=" & downloadFolderName, sr.InstallPath)

            ' ── Network checks ────────────────────────────────────────────────────────
            If Not IsInternetAvailable() Then
                GlobalErrorHandler.LogMessage("RunUpdateProcess.InternetUnavailable", sr.InstallPath)
                CloseWaitForm()
                MessageBox.Show("Internet Is Not Available.", "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' When there is no internet, the user is told and the auto-update service is
                ' stopped before the run ends.
                StopService(ServiceNameAUS)
                Exit Sub
            End If
            ' For an empty SourceFile, VerifyUpdateFileAvailable shows its own message. For an
            ' unreachable URL the run ends quietly with only a log entry.
            If Not VerifyUpdateFileAvailable(SourceFile) Then
                GlobalErrorHandler.LogMessage("RunUpdateProcess.SourceFileUnavailable | SourceFile=" & SourceFile, sr.InstallPath)
                CloseWaitForm()
                Exit Sub
            End If

            Dim jkload_PMS As String = Path.Combine(sr.InstallPath, downloadFolderName)
            ' The download folder may be a nested path such as AUPatch\ServerNPatch.
            ' CreateDirectory builds every missing level.
            If Not Directory.Exists(jkload_PMS) Then Directory.CreateDirectory(jkload_PMS)

            ' Always download updater.xml fresh (overwrite any cached version)
            Dim updaterXmlDest As String = Path.Combine(jkload_PMS, "updater.xml")
            Using wc As New WebClient()
                GlobalErrorHandler.LogMessage("RunUpdateProcess.DownloadUpdaterXml.Start | Url=" & SourceFile & " | Destination=" & updaterXmlDest, sr.InstallPath)
                ' DownloadFile overwrites the previous copy. A network error throws into the outer
                ' Catch, which shows the exception message.
                wc.DownloadFile(SourceFile, updaterXmlDest)
            End Using
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("RunUpdateProcess.DownloadedUpdaterXml", updaterXmlDest), "RunUpdateProcess.DownloadedUpdaterXml", "PmsUpdater", sr.InstallPath)
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildManifestPackageMessage("RunUpdateProcess.ServerManifest.pmsprtwn", updaterXmlDest, "pmsprtwn.zip"), "RunUpdateProcess.ServerManifest.pmsprtwn", "PmsUpdater", sr.InstallPath)
            ' The local manifest in the install path is logged for comparison with the server copy
            ' just downloaded.
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildManifestPackageMessage("RunUpdateProcess.LocalManifest.pmsprtwn", Path.Combine(sr.InstallPath, "updater.xml"), "pmsprtwn.zip"), "RunUpdateProcess.LocalManifest.pmsprtwn", "PmsUpdater", sr.InstallPath)

            ' Compare server vs local updater.xml
            If CheckUpdate(SourcePath, sr.InstallPath) Then
                GlobalErrorHandler.LogMessage("RunUpdateProcess.UpdateRequired | NewVersion=" & newversion, sr.InstallPath)
                CloseWaitForm()
                If CommandLineAutoInstall Then
                    GlobalErrorHandler.LogMessage("RunUpdateProcess.AutoInstall | DownloadFolder=" & downloadFolderName, sr.InstallPath)
                    ' Application.Run blocks until the form closes. Auto-install skips the
                    ' confirmation form entirely.
                    Application.Run(New FrmUpdationStart())
                ElseIf File.Exists(Path.Combine(sr.InstallPath, downloadFolderName, "pmsdninfo.dat")) Then
                    Application.Run(New FrmUpdationStart())
                Else
                    Application.Run(New FrmConformForNewVersion())
                End If
            Else
                GlobalErrorHandler.LogMessage("RunUpdateProcess.NoUpdate | NewVersion=" & newversion, sr.InstallPath)
                CloseWaitForm()
                ' Runs after the wait form is closed, because HandleNoUpdateScenario starts its
                ' own form loop.
                HandleNoUpdateScenario()
            End If
        Catch ex As Exception
            ' Every unhandled failure in the run closes the wait form, logs the exception twice
            ' and shows its message to the user.
            Try : CloseWaitForm() : Catch : End Try
            GlobalErrorHandler.LogMessageException("RunUpdateProcess.Exception", ex, If(sr Is Nothing, "", sr.InstallPath))
            LogError(ex, "RunUpdateProcess")
            MessageBox.Show(ex.Message, "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the update arguments from the command line or from the autoupdate state file
    ''' </summary>
    ''' <param name="installPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ParseUpdateArguments(ByVal installPath As String) As String()
        ' Command() returns the arguments without the executable name, and they are split on the
        ' "|PMS|" separator. A result of length 1 means the separator was absent. Example:
        ' "x|PMS|LIC NO: 123" gives {"x", "LIC NO: 123"}.
        Dim argument As String() = Split(Command(), "|PMS|")
        If argument.Length = 1 Then
            ' The fallback always reads AUPatch\aucheckstate.dat, whatever downloadFolderName
            ' currently holds. Only its second line is used, and only if that line contains the
            ' separator.
            Dim aucheckstatePath As String = Path.Combine(installPath, "AUPatch\aucheckstate.dat")
            If File.Exists(aucheckstatePath) Then
                Dim flines() As String = File.ReadAllLines(aucheckstatePath)
                If flines.Length > 1 AndAlso flines(1).Contains("|PMS|") Then
                    argument = flines(1).Split(New String() {"|PMS|"}, StringSplitOptions.None)
                End If
            End If
        End If
        Return argument
    End Function

    ''' <summary>
    ''' Takes the last argument, splits it on ":" and accepts it only when the first part, trimmed,
    ''' is "LIC NO". Example: "LIC NO : 12345" gives "12345". Any other shape, or an exception,
    ''' returns the sentinel text.
    ''' </summary>
    Public Function GetRegistrationNumber(ByVal argument As String()) As String
        Dim rno As String = "License not available"
        Try
            Dim lic As String = argument(argument.Length - 1)
            Dim lic_rno As String() = Split(lic, ":")
            If lic_rno.Length >= 2 AndAlso lic_rno(0).Trim() = "LIC NO" Then
                rno = lic_rno(1).Trim()
            End If
        Catch
            ' Silently handle parsing errors
        End Try
        Return rno
    End Function

    ''' <summary>
    ''' Requirement No. 9 — When autoupdate is run manually (product ID is NOT
    ''' passed from PMS splash), the Updater must examine the installed database
    ''' files and determine the product ID from whichever DB file is present.
    ''' </summary>
    ''' <param name="regNo">Resolved license number; reset to "" when DB-based detection fails.</param>
    ''' <param name="installPath">Installation path of PMS software.</param>
    Public Sub DetermineProductId(ByRef regNo As String, installPath As String)
        ' Step 1 tries to recover the registration number from a local database when none was
        ' passed in. Step 2 asks the web service for the product type. The web-service failure
        ' paths show a message and then terminate the whole process with End.
        Try
            ' ── Step 1: Manual-run DB probe ─────────────────────────────────────
            ' When the registration number was not passed via command line
            ' (e.g. manual launch), probe for installed DB files to infer
            ' the product type and obtain the real registration number.
            If regNo.Contains("License not available") Then
                Dim probeDbPath As String = ""
                ' The database files are probed in a fixed order and the first file found decides
                ' ProdId: ACCDB before MDB for product 1, then product 2, then product 3.
                If File.Exists(Path.Combine(installPath, "PMS.ACCDB")) Then
                    probeDbPath = Path.Combine(installPath, "PMS.ACCDB") : ProdId = "1"
                ElseIf File.Exists(Path.Combine(installPath, "PMS.MDB")) Then
                    probeDbPath = Path.Combine(installPath, "PMS.MDB") : ProdId = "1"
                ElseIf File.Exists(Path.Combine(installPath, "TRANS.MDB")) Then
                    probeDbPath = Path.Combine(installPath, "TRANS.MDB") : ProdId = "2"
                ElseIf File.Exists(Path.Combine(installPath, "LHMS.MDB")) Then
                    probeDbPath = Path.Combine(installPath, "LHMS.MDB") : ProdId = "3"
                End If

                If Not String.IsNullOrWhiteSpace(probeDbPath) AndAlso String.IsNullOrWhiteSpace(ProdId) Then
                    Try
                        Dim probeProvider As String
                        ' The OLE DB provider is chosen by file extension: ACE for .ACCDB and Jet
                        ' for .MDB.
                        If probeDbPath.EndsWith(".ACCDB", StringComparison.OrdinalIgnoreCase) Then
                            probeProvider = "Microsoft.ACE.OLEDB.12.0"
                        Else
                            probeProvider = "Microsoft.Jet.OLEDB.4.0"
                        End If

                        ' Both assemblies are loaded from raw bytes at paths relative to the
                        ' current directory, and their types are used through late binding, so
                        ' member names are resolved only at run time.
                        Dim Adodbjk As Assembly = Assembly.Load(System.IO.File.ReadAllBytes("Interop.ADODB.dll"))
                        Dim conjk As Object = Adodbjk.CreateInstance("ADODB.ConnectionClass")
                        conjk.ConnectionString = String.Format("Provider={0};Data Source={1};Persist Security Info=False;Jet OLEDB:Database Password=", probeProvider, probeDbPath)

                        Dim PmsGuidSourceNet4v2jk As Assembly = Assembly.Load(System.IO.File.ReadAllBytes("PmsGuidSourceNet4v2.dll"))
                        Dim instjk As Object = PmsGuidSourceNet4v2jk.CreateInstance("PmsGuidSourceNet4.JK_KeyRegistration")
                        Dim encrypt As Object = PmsGuidSourceNet4v2jk.CreateInstance("PmsGuidSourceNet4.Encrypt")
                        ' Reads the stored key text using the value at index 5 of the connection's
                        ' Properties and decrypts it. The part before the first "::" becomes the
                        ' registration number.
                        Dim lkcode As String = instjk.JK_ReadRegKeys(, conjk.Properties(5).Value)
                        lkcode = encrypt.decryption(lkcode)
                        Dim platte() As String = lkcode.Split(New String() {"::"}, StringSplitOptions.None)
                        regNo = If(platte.Length > 0, platte(0), "")
                    Catch
                        ' Any failure in the probe clears regNo to an empty string.
                        regNo = ""
                    End Try
                End If
            End If

            ' ── Step 2: Web-service ProdId lookup ────────────────────────────────
            If String.IsNullOrWhiteSpace(ProdId) AndAlso Not regNo.Contains("License not available") Then
                Try
                    Dim productId As String = New PmsUpdater.service.Service().GetProdID(regNo)

                    ' The checks run in order and later matches overwrite earlier ones. A reply
                    ' containing both "PMS" and "LHMS" therefore yields "3".
                    If productId.IndexOf("PMS", StringComparison.OrdinalIgnoreCase) >= 0 Then ProdId = "1"
                    If productId.IndexOf("TMS", StringComparison.OrdinalIgnoreCase) >= 0 Then ProdId = "2"
                    If productId.IndexOf("LHMS", StringComparison.OrdinalIgnoreCase) >= 0 Then ProdId = "3"
                    If productId.IndexOf("INVALID", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        ' End stops the process immediately after the message, so the update run
                        ' does not continue.
                        MsgBox("Invalid license no!" & vbCrLf & "Contact to service provider", MsgBoxStyle.Information, "Updater")
                        End
                    End If
                    If productId.IndexOf("Technical error", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        MsgBox("Technical error found!" & vbCrLf & "Try after sometime.", MsgBoxStyle.Information, "Updater")
                        End
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message & vbCrLf & "Try after sometime.", "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & "Try after sometime.", "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the internet check passes, the downloaded server manifest loads, the
    ''' comparison is valid, a version can be read and at least one file has changed. Every
    ''' exception turns into False after logging.
    ''' </summary>
    Public Function CheckUpdate(ByVal rSourcePath As String, Optional ByVal installPath As String = "") As Boolean
        If String.IsNullOrWhiteSpace(installPath) Then
            ' An empty install path falls back to the executable's folder.
            installPath = My.Application.Info.DirectoryPath
        End If
        If String.IsNullOrWhiteSpace(rSourcePath) Then Return False
        Try
            GlobalErrorHandler.LogMessage("CheckUpdate.Start | Source=" & rSourcePath & " | InstallPath=" & installPath & " | DownloadFolder=" & downloadFolderName, installPath)
            If Not IsInternetAvailable() Then Return False
            Dim localXmlPath As String = Path.Combine(installPath, "updater.xml")
            ' The server manifest is the copy RunUpdateProcess downloaded into the download
            ' folder. The local manifest sits in the install path.
            Dim serverXmlPath As String = Path.Combine(installPath, downloadFolderName, "updater.xml")
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("CheckUpdate.LocalManifestFile", localXmlPath), "CheckUpdate.LocalManifestFile", "PmsUpdater", installPath)
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("CheckUpdate.ServerManifestFile", serverXmlPath), "CheckUpdate.ServerManifestFile", "PmsUpdater", installPath)
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildManifestPackageMessage("CheckUpdate.LocalManifest.pmsprtwn", localXmlPath, "pmsprtwn.zip"), "CheckUpdate.LocalManifest.pmsprtwn", "PmsUpdater", installPath)
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildManifestPackageMessage("CheckUpdate.ServerManifest.pmsprtwn", serverXmlPath, "pmsprtwn.zip"), "CheckUpdate.ServerManifest.pmsprtwn", "PmsUpdater", installPath)

            Dim serverXml As XDocument = LoadXmlSafely(serverXmlPath)
            If serverXml Is Nothing Then
                GlobalErrorHandler.LogMessage("CheckUpdate.ServerManifestLoadFailed | Path=" & serverXmlPath, installPath)
                Return False
            End If

            ' UpdateManifestComparer decides which files differ. The version numbers read below
            ' only choose the caption text.
            Dim compareResult As UpdateManifestCompareResult = UpdateManifestComparer.CompareFiles(serverXmlPath, localXmlPath, installPath)
            GlobalErrorHandler.LogMessage("CheckUpdate.CompareResult | IsValid=" & compareResult.IsValid.ToString() _
                                          & " | ChangedFiles=" & compareResult.ChangedFiles.Count.ToString() _
                                          & " | SkippedFiles=" & compareResult.SkippedFiles.Count.ToString() _
                                          & " | Warnings=" & compareResult.Warnings.Count.ToString() _
                                          & " | Error=" & compareResult.ErrorMessage, installPath)

            For Each changedFile In compareResult.ChangedFiles
                GlobalErrorHandler.LogMessage("CheckUpdate.ChangedFile | File=" & changedFile.FileName _
                                              & " | ServerVersion=" & changedFile.ServerVersion _
                                              & " | LocalVersion=" & changedFile.LocalVersion _
                                              & " | Reason=" & changedFile.Reason, installPath)
            Next

            If Not compareResult.IsValid Then Return False

            Dim currentVersion As String = GetCurrentVersion(installPath)
            ' newversion is set as a side effect before the checks that follow, so it holds the
            ' server version even when this method returns False.
            newversion = GetNewVersion(serverXml)
            If String.IsNullOrWhiteSpace(newversion) Then Return False
            ' With no changed files no update is offered, even if the version strings differ.
            If compareResult.ChangedFiles.Count = 0 Then
                GlobalErrorHandler.LogMessage("CheckUpdate.NotRequired | CurrentVersion=" & currentVersion & " | NewVersion=" & newversion, installPath)
                Return False
            End If

            ConfirmationCaption = GetUpdateMessage(currentVersion, newversion)

            GlobalErrorHandler.LogMessage("CheckUpdate.Required | CurrentVersion=" & currentVersion & " | NewVersion=" & newversion, installPath)
            Return True
        Catch ex As Exception
            GlobalErrorHandler.LogMessageException("CheckUpdate.Exception", ex, installPath)
            LogError(ex, "CheckUpdate")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing both when the file is missing and when loading fails. Only the load failure
    ''' is logged.
    ''' </summary>
    Private Function LoadXmlSafely(ByVal filePath As String) As XDocument
        Try
            If File.Exists(filePath) Then
                Return UpdaterXmlLoader.Load(filePath)
            End If
        Catch ex As Exception
            LogError(ex, "LoadXmlSafely")
        End Try
        Return Nothing
    End Function

    Private Function GetCurrentVersion(ByVal installPath As String) As String
        Try
            Dim pmsExePath As String = Path.Combine(installPath, "Pmsw_Gst.exe")
            If File.Exists(pmsExePath) Then
                Return FileVersionInfo.GetVersionInfo(pmsExePath).FileVersion
            End If
        Catch
        End Try
        Return "1.0.0.0"
    End Function

    ''' <summary>
    ''' Three lookups run in order and the first non-blank trimmed value wins. The first is an
    ''' element whose local name is exactly "Pmsw_Gst.zip", the second one named "version" in any
    ''' case, the third any element whose name contains "version". An empty string means no version
    ''' was found.
    ''' </summary>
    Private Function GetNewVersion(ByVal doc As XDocument) As String
        Try
            Dim versionName = doc.Descendants().FirstOrDefault(Function(e) e.Name.LocalName.Equals("Pmsw_Gst.zip", StringComparison.OrdinalIgnoreCase))?.Value
            If Not String.IsNullOrWhiteSpace(versionName) Then
                Return versionName.Trim()
            End If
        Catch
        End Try
        Try
            Dim versionValue = doc.Descendants().FirstOrDefault(Function(e) e.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))?.Value
            If Not String.IsNullOrWhiteSpace(versionValue) Then
                Return versionValue.Trim()
            End If
        Catch
        End Try
        Try
            Dim versionInfo = doc.Descendants().FirstOrDefault(Function(e) e.Name.LocalName.ToLower().Contains("version"))?.Value
            If Not String.IsNullOrWhiteSpace(versionInfo) Then
                Return versionInfo.Trim()
            End If
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns -1, 0 or 1 for older, equal or newer old-versus-new. The shorter list is padded with
    ''' zeros and non-numeric parts count as 0. Example: "1.2" vs "1.10.0" becomes [1,2,0] vs
    ''' [1,10,0], which gives Sign(2-10) = -1. Any exception also returns -1.
    ''' </summary>
    Private Function CompareVersions(ByVal oldV As String, ByVal newV As String) As Integer
        Try
            Dim vOld As List(Of Long) = oldV.Split("."c).Select(Function(s As String) As Long
                                                                          Dim n As Long
                                                                          Return If(Long.TryParse(s, n), n, 0)
                                                                      End Function).ToList()
            Dim vNew As List(Of Long) = newV.Split("."c).Select(Function(s As String) As Long
                                                                          Dim n As Long
                                                                          Return If(Long.TryParse(s, n), n, 0)
                                                                      End Function).ToList()
            While vOld.Count < vNew.Count
                vOld.Add(0)
            End While
            While vNew.Count < vOld.Count
                vNew.Add(0)
            End While

            For i As Integer = 0 To vOld.Count - 1
                If vOld(i) <> vNew(i) Then
                    Return Math.Sign(vOld(i) - vNew(i))
                End If
            Next
            Return 0
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' An equal or lower server version still gets a caption, the minor-changes text, because
    ''' CheckUpdate only calls this after it has found changed files.
    ''' </summary>
    Private Function GetUpdateMessage(ByVal cur As String, ByVal nv As String) As String
        If CompareVersions(cur, nv) < 0 Then
            Return "New version is available for your software and is ready to install."
        End If
        Return "New version is almost similar to your software and minor changes are available."
    End Function

    Private Function UpdateRequired(ByVal cur As String, ByVal nv As String) As Boolean
        Return CompareVersions(cur, nv) < 0
    End Function

    ''' <summary>
    ''' Stops the auto-update service, then runs btnDiscardClick to write STOP and uninstall the
    ''' service, then shows the form in up-to-date mode. Each step has its own Try, so a failure
    ''' does not block the steps after it.
    ''' </summary>
    Public Sub HandleNoUpdateScenario()
        Try
            ' Stop the background auto-update service so it cannot interfere with the confirmation form
            Try
                Dim svcExists As Boolean = ServiceController.GetServices().Any(Function(s) s.ServiceName = ServiceNameAUS)
                If svcExists Then
                    Using svc As New ServiceController(ServiceNameAUS)
                        If svc.Status = ServiceControllerStatus.Running OrElse svc.Status = ServiceControllerStatus.StartPending Then
                            svc.Stop()
                            svc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                        End If
                    End Using
                End If
            Catch
            End Try
            Try
                btnDiscardClick()
            Catch
            End Try
            Try
                ConfirmationCaption = "Your software is up-to-date with server" & vbCrLf & "no need to update"
                Allow_InstallNow = False
                ' Application.Run blocks until the user closes the up-to-date form.
                Application.Run(New FrmConformForNewVersion())
            Catch
            End Try
        Catch ex As Exception
            LogError(ex, "HandleNoUpdateScenario")
        End Try
    End Sub

    ''' <summary>
    ''' The restart file holds a product number: 2 and 3 select the second and third product
    ''' executables. A missing or unparsable value stays 0 and is treated like 1.
    ''' </summary>
    Public Function HandlePostUpdateTasks(ByVal restartFile As String, ByVal installPath As String) As Boolean
        Dim rno As Integer = 0, software As String = "PMS", msg As String = "PMS Software Updated Successfully."
        Try
            rno = CInt(File.ReadAllText(restartFile))
            If rno = 2 Then
                software = "TMS" : msg = "TMS Software Updated Successfully."
            End If
            If rno = 3 Then
                software = "LHMS" : msg = "LHMS Software Updated Successfully."
            End If
        Catch
        End Try

        Dim Fail As Boolean = True
        Try
            ' CopyFileInWorkingdir returns True when any file could not be copied, so Fail follows
            ' that result directly.
            Fail = CopyFileInWorkingdir(Path.Combine(installPath, "JKUpdate_PMS"), installPath)
            If Not Fail Then
                ' The pending manifest is promoted only after a copy with no failures, so the
                ' local manifest never reports versions whose files were not installed.
                CompletePendingUpdateManifest(restartFile, installPath)
            End If
        Catch
            Fail = True
        End Try
        Try
            ' The Run entry named after the product is removed whether or not the copy succeeded.
            ' Failures, such as lacking write access to the machine hive, are ignored.
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                If key IsNot Nothing Then key.DeleteValue(Application.ProductName, False)
            End Using
        Catch
        End Try
        Try
            ' On failure the restart file and the staging folder are kept, so a later run will
            ' retry the copy.
            If Fail Then Return False
            File.Delete(restartFile)
            Try : System.IO.Directory.Delete(Path.Combine(installPath, "JKUpdate_PMS"), True) : Catch : End Try
            Select Case rno
                ' The product executable is started according to rno: 0 and 1 share the first
                ' product's executable.
                Case 0, 1 : installsoftware("Pmsw_Gst.exe", True)
                Case 2 : installsoftware("TMS_Gst.exe", True)
                Case 3 : installsoftware("LHMS.exe", True)
            End Select
            ' After a 4-second pause, End terminates the process, so RunUpdateProcess never gets
            ' past this point on success.
            Thread.Sleep(4000)
            End
        Catch
        End Try
        Return Not Fail
    End Function

    ''' <summary>
    ''' pending-updater.xml replaces updater.xml in the install path, so the next CheckUpdate
    ''' compares against the versions just installed. The pending file is then deleted and the step
    ''' is logged.
    ''' </summary>
    Private Sub CompletePendingUpdateManifest(ByVal restartFile As String, ByVal installPath As String)
        Try
            Dim pendingXml As String = Path.Combine(installPath, "pending-updater.xml")
            Dim activeXml As String = Path.Combine(installPath, "updater.xml")
            If File.Exists(pendingXml) Then
                File.Copy(pendingXml, activeXml, True)
                File.Delete(pendingXml)
                Try : File.AppendAllText(Path.Combine(installPath, "AutoU_PendingRestart.log"), "Pending updater.xml applied after restart copy. " & System.DateTime.Now.ToString() & System.Environment.NewLine) : Catch : End Try
            End If
        Catch ex As Exception
            LogError(ex, "CompletePendingUpdateManifest")
        End Try
    End Sub

    ''' <summary>
    ''' Works in the application base directory, not the install path, and uses the current
    ''' downloadFolderName. It writes a one-line STOP state file, stops the service, then runs the
    ''' uninstall script hidden without waiting for it.
    ''' </summary>
    Public Sub btnDiscardClick()
        Try
            Dim appFolder As String = System.AppDomain.CurrentDomain.BaseDirectory()
            Dim upgradefolder As String = Path.Combine(appFolder, downloadFolderName)
            Dim checkStatePath As String = Path.Combine(upgradefolder, "aucheckstate.dat")
            Dim uninstallScriptPath As String = Path.Combine(appFolder, "UnInstallService.bat")
            Dim fileSystem As Object = CreateObject("Scripting.FileSystemObject")
            If Not fileSystem.FolderExists(upgradefolder) Then fileSystem.CreateFolder(upgradefolder)
            ' CreateTextFile with overwrite True replaces any earlier state file. A file holding
            ' only "STOP" has no second line, so ParseUpdateArguments ignores it.
            Dim checkStateFile = fileSystem.CreateTextFile(checkStatePath, True)
            checkStateFile.WriteLine("STOP")
            checkStateFile.Close()
            If ServiceController.GetServices().Any(Function(s) s.ServiceName = ServiceNameAUS) Then
                Using sc As New ServiceController(ServiceNameAUS)
                    If sc.Status = ServiceControllerStatus.Running OrElse sc.Status = ServiceControllerStatus.StartPending Then
                        sc.Stop()
                        sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                        sc.Refresh()
                    End If
                End Using
            End If
            If fileSystem.FileExists(uninstallScriptPath) Then
                ' Shell does not wait, so the service may still be installed when this method
                ' returns.
                Shell(uninstallScriptPath, AppWinStyle.Hide, False)
            Else
                Dim uninstallScript = fileSystem.CreateTextFile(uninstallScriptPath, True)
                ' The script is generated only when it is missing. It calls the 32-bit .NET 4
                ' installutil on the service executable in the script's own folder, which %~dp0
                ' expands to.
                uninstallScript.WriteLine("set installutil=""C:\Windows\Microsoft.NET\Framework\v4.0.30319\installutil.exe""")
                uninstallScript.WriteLine("set service=WinServiceAUNet4.exe")
                uninstallScript.WriteLine("%installutil% -u %~dp0\%service%")
                uninstallScript.Close()

                Shell(uninstallScriptPath, AppWinStyle.Hide, False)
            End If
        Catch ex As Exception
            LogError(ex, "btnDiscardClick")
        End Try
    End Sub

    ''' <summary>
    ''' Recursively copies the source tree over the destination and returns True when any file could
    ''' not be copied. Files that cannot be replaced now are handed to RebootFileReplace for
    ''' replacement on reboot.
    ''' </summary>
    Public Function CopyFileInWorkingdir(sdirstr As String, ddirstr As String) As Boolean
        Dim CouldNotCopy As Boolean = False
        Try
            Dim Sdir As New DirectoryInfo(sdirstr)
            Dim Ddir As New DirectoryInfo(ddirstr)
            For Each subSdir In Sdir.GetDirectories()
                Dim subDdir As DirectoryInfo
                Try
                    ' CreateSubdirectory also succeeds when the folder already exists. The Catch
                    ' only builds the path so the recursion can still try to copy into it.
                    subDdir = Ddir.CreateSubdirectory(subSdir.Name)
                Catch
                    subDdir = New DirectoryInfo(Path.Combine(Ddir.FullName, subSdir.Name))
                End Try
                ' A failure in any subtree sets the flag, and a later success never clears it.
                CouldNotCopy = If(CopyFileInWorkingdir(subSdir.FullName, subDdir.FullName), True, CouldNotCopy)
            Next
            For Each Sfile In Sdir.GetFiles
                Dim skipFile As Boolean = False
                Dim DesFilePath As String = Path.Combine(Ddir.FullName, Sfile.Name)
                Dim DfInfo As New FileInfo(DesFilePath)
                Dim fileName As String = Sfile.Name.ToUpperInvariant()
                ' Files whose names contain these three markers are never copied by this routine.
                If fileName.Contains("ICSHARPCODE.SHARPZIPLIB") Then
                    skipFile = True
                End If
                If fileName.Contains("PMSUPDATER") Then
                    skipFile = True
                End If
                If fileName.Contains("AUTOBACKUPSERVICE") Then
                    skipFile = True
                End If
                If Not skipFile = True Then

                    Try
                        If DfInfo.Exists = True Then
                            Dim Dversion As String = SafeFileVersion(DfInfo.FullName)
                            Dim Sversion As String = SafeFileVersion(Sfile.FullName)
                            If Not String.IsNullOrEmpty(Dversion) AndAlso Not String.IsNullOrEmpty(Sversion) Then
                                ' Only replace when the server's version is strictly higher
                                ' than the installed one.
                                If CompareVersions(Dversion, Sversion) < 0 Then
                                    Try
                                        ' A failed delete schedules a reboot replacement but still
                                        ' attempts the copy below, so one file can be scheduled
                                        ' twice.
                                        DfInfo.Delete()
                                    Catch
                                        CouldNotCopy = True
                                        RebootFileReplace.ScheduleReplaceOnReboot(Sfile.FullName, DesFilePath, Logfilename)
                                    End Try
                                    Try
                                        Sfile.CopyTo(DesFilePath, True)
                                    Catch
                                        CouldNotCopy = True
                                        RebootFileReplace.ScheduleReplaceOnReboot(Sfile.FullName, DesFilePath, Logfilename)
                                    End Try
                                End If
                            Else
                                ' When either file lacks a version resource, as data files do, the
                                ' existing file is always replaced.
                                Try
                                    DfInfo.Delete()
                                Catch
                                    CouldNotCopy = True
                                    RebootFileReplace.ScheduleReplaceOnReboot(Sfile.FullName, DesFilePath, Logfilename)
                                End Try
                                Try
                                    Sfile.CopyTo(DesFilePath, True)
                                Catch
                                    CouldNotCopy = True
                                    RebootFileReplace.ScheduleReplaceOnReboot(Sfile.FullName, DesFilePath, Logfilename)
                                End Try
                            End If
                        Else
                            ' A file not present in the destination is copied in.
                            Try
                                Sfile.CopyTo(DesFilePath, True)
                            Catch
                                CouldNotCopy = True
                                RebootFileReplace.ScheduleReplaceOnReboot(Sfile.FullName, DesFilePath, Logfilename)
                            End Try
                        End If
                    Catch ex As Exception
                        CouldNotCopy = True
                        RebootFileReplace.ScheduleReplaceOnReboot(Sfile.FullName, DesFilePath, Logfilename)
                        LogError(ex, "CopyFileInWorkingdir")
                    End Try
                End If
            Next
        Catch
            CouldNotCopy = True
        End Try

        Return CouldNotCopy
    End Function

    ''' <summary>
    ''' Returns an empty string on error. FileVersion can also be Nothing for files without version
    ''' information, and the IsNullOrEmpty check treats both cases alike.
    ''' </summary>
    Private Function SafeFileVersion(path As String) As String
        Try
            Return FileVersionInfo.GetVersionInfo(path).FileVersion
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the Release value from the 32-bit registry view of the .NET Framework v4 Full key. A
    ''' missing key, or any error, returns False.
    ''' </summary>
    Public Function IsDotNetVersionInstalled(ByVal version As String) As Boolean
        Try
            Dim cur As Integer
            Using x86key As RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).OpenSubKey(
            "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
                If (x86key Is Nothing) Then Return False
                cur = Convert.ToInt32(x86key.GetValue("Release"))
            End Using
            Dim exp As Integer = 0
            ' The "4.8" label has its own higher threshold. Every other string, known or not, uses
            ' the same threshold as RequiredDotNetVersion.
            Select Case version
                Case RequiredDotNetVersion : exp = 461808
                Case "4.8" : exp = 528040
                Case Else : exp = 461808
            End Select
            Return (cur >= exp)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Downloads the web installer into the temp folder, replacing an old copy, with a 60-second
    ''' timeout. It starts the installer without waiting, so True only means the installer was
    ''' launched.
    ''' </summary>
    Public Function TryInstallRequirementsOnline() As Boolean
        Try
            Dim netFrameworkUrl As String = "https://download.visualstudio.microsoft.com/download/pr/1f5af042-d0e4-4002-9c59-9ba66bcf15f6/124d2afe5c8f67dfa910da5f9e3db9c1/ndp472-kb4054531-web.exe"
            Dim downloadedFilePath As String = Path.Combine(Path.GetTempPath(), "netframework472.exe")
            If File.Exists(downloadedFilePath) Then File.Delete(downloadedFilePath)
            My.Computer.Network.DownloadFile(
                netFrameworkUrl, downloadedFilePath,
                "", "", False, 60000, True)
            System.Diagnostics.Process.Start(downloadedFilePath)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the company web service for credential records of the form a|PMS|password|PMS|url. The
    ''' first record whose trimmed second field equals the password returns its third field. An
    ''' empty third field returns a fixed alternate server URL.
    ''' </summary>
    Public Function GetServerUrlIfPasswordValid(ByVal [password] As String) As String
        Dim copyPath As String = ""
        Dim serverUrl As String() = {"http://telsavia.org/pmswebservice.asmx"}
        Dim objCompanyWebService As New com.telsavia.pmsWebService()
        For Each url As String In serverUrl
            Try
                objCompanyWebService.Url = url
                Dim credentials As String() = objCompanyWebService.AutoUpdaterCredentialjk()
                If credentials IsNot Nothing Then
                    For Each data As String In credentials
                        Dim parts As String() = data.Split(New String() {"|PMS|"}, System.StringSplitOptions.None)
                        ' The stored field is trimmed but the supplied password is compared as
                        ' given, so surrounding spaces in the argument prevent a match.
                        If parts.Length >= 3 AndAlso parts(1).Trim() = password Then
                            Dim serMsg As String = parts(2)
                            copyPath = If(String.IsNullOrEmpty(serMsg), "http://telsavia.com/fl/dfile/download/PMSW/", serMsg)
                            Return copyPath
                        End If
                    Next
                End If
            Catch
            End Try
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Any exception from the command-mode check counts as normal GUI mode.
    ''' </summary>
    Public Function IsCommandModeRun() As Boolean
        Try
            Return CommandModeConsole.IsCommandMode(CliOptions)
        Catch
            Return False
        End Try
    End Function

    Public Function BuildStartupResultFromCommandLine(args As String()) As FrmStartup.StartupResult
        ' Starts from the executable's folder and product 1. Arguments are processed left to
        ' right, so a later /installpath overrides an earlier one.
        Dim result As New FrmStartup.StartupResult With {.Bypass = False, .InstallPath = My.Application.Info.DirectoryPath, .ProductId = 1}

        Try
            If args Is Nothing Then Return result

            For Each raw In args
                Dim cur As String = (If(raw, "")).Trim()
                If cur.Length = 0 Then Continue For

                If cur.StartsWith("/installpath:", StringComparison.OrdinalIgnoreCase) Then
                    ' Both prefixes are accepted and surrounding quotes are stripped. Example:
                    ' /installpath:"D:\App" gives D:\App. A blank value keeps the default.
                    Dim val As String = cur.Substring("/installpath:".Length).Trim({""""c})
                    If Not String.IsNullOrWhiteSpace(val) Then result.InstallPath = val

                ElseIf cur.StartsWith("-installpath:", StringComparison.OrdinalIgnoreCase) Then
                    Dim val As String = cur.Substring("-installpath:".Length).Trim({""""c})
                    If Not String.IsNullOrWhiteSpace(val) Then result.InstallPath = val

                ElseIf cur.StartsWith("-serverpwd:", StringComparison.OrdinalIgnoreCase) Then
                    Dim val As String = cur.Substring("-serverpwd:".Length).Trim({""""c})
                    ' Each password switch makes a web-service call during parsing. Only a valid
                    ' password sets the source override and Bypass.
                    Dim sr As String = GetServerUrlIfPasswordValid(val)
                    If Not String.IsNullOrWhiteSpace(sr) Then
                        CommandLineSourceOverride = sr
                        result.Bypass = True
                    End If

                ElseIf cur.StartsWith("/serverpwd:", StringComparison.OrdinalIgnoreCase) Then
                    Dim val As String = cur.Substring("/serverpwd:".Length).Trim({""""c})
                    Dim sr As String = GetServerUrlIfPasswordValid(val)
                    If Not String.IsNullOrWhiteSpace(sr) Then
                        CommandLineSourceOverride = sr
                        result.Bypass = True
                    End If

                ElseIf cur.Equals("/autoinstall", StringComparison.OrdinalIgnoreCase) OrElse
                       cur.Equals("-autoinstall", StringComparison.OrdinalIgnoreCase) Then
                    CommandLineAutoInstall = True
                End If
            Next
        Catch ex As Exception
            GlobalErrorHandler.LogMessageException("BuildStartupResultFromCommandLine.Exception", ex, result.InstallPath)
        End Try

        ' The parse result is always logged, including after an exception, using whatever install
        ' path had been set by then.
        GlobalErrorHandler.LogMessage("BuildStartupResultFromCommandLine | InstallPath=" & result.InstallPath & " | Bypass=" & result.Bypass.ToString() & " | CommandLineAutoInstall=" & CommandLineAutoInstall.ToString() & " | CommandLineSourceOverride=" & CommandLineSourceOverride, result.InstallPath)
        Return result
    End Function

    ''' <summary>
    ''' Two recognised hosts map to their own subfolders under AUPatch. Every other URL, including
    ''' an empty one, uses AUPatch itself.
    ''' </summary>
    Public Function GetDownloadFolderNameForSource(sourceUrl As String) As String
        If String.IsNullOrWhiteSpace(sourceUrl) Then Return "AUPatch"
        If sourceUrl.IndexOf("brilelio.in", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return "AUPatch\Server3Patch"
        ElseIf sourceUrl.IndexOf("telsavia.com", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return "AUPatch\Server2Patch"
        Else
            Return "AUPatch"
        End If
    End Function

    Public Sub SetUpdateSourcePaths()
        Try
            ' An override from the command line or command mode takes priority over the
            ' product-based source.
            If Not String.IsNullOrWhiteSpace(CommandLineSourceOverride) Then
                SourcePath = CommandLineSourceOverride
            Else
                ' A blank ProdId counts as 1 and an unknown number gives an empty source. A
                ' non-numeric ProdId makes CInt throw, which the Catch swallows, so all three
                ' fields keep their previous values.
                Select Case CInt(If(String.IsNullOrWhiteSpace(ProdId), "1", ProdId))
                    Case 0, 1 : SourcePath = "http://telsavia.org/fl/dfile/download/PMSW/"
                    Case 2 : SourcePath = "http://telsavia.org/fl/dfile/download/TMS/"
                    Case 3 : SourcePath = "http://telsavia.org/fl/dfile/download/LHMS/"
                    Case Else : SourcePath = ""
                End Select
            End If
            ' Example: ProdId "2" gives that product's folder URL, SourceFile equal to that URL
            ' plus "updater.xml", and downloadFolderName "AUPatch".
            SourceFile = If(String.IsNullOrWhiteSpace(SourcePath), "", SourcePath & "updater.xml")
            downloadFolderName = GetDownloadFolderNameForSource(SourcePath)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Sends a GET to a public web site with a 5-second timeout and default credentials for
    ''' proxies. Only a final 200 response counts as connected, and any exception means offline.
    ''' </summary>
    Public Function IsInternetAvailable() As Boolean
        Try
            Dim request As HttpWebRequest = DirectCast(HttpWebRequest.Create("http://www.google.com"), HttpWebRequest)
            request.Timeout = 5000 ' 5 seconds timeout
            request.Credentials = CredentialCache.DefaultNetworkCredentials
            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tries HEAD first, then a GET for byte 0 only, accepting 200 or 206 for servers that reject
    ''' HEAD. An empty URL shows a message and returns False.
    ''' </summary>
    Public Function VerifyUpdateFileAvailable(url As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(url) Then
                MessageBox.Show("The service is not available." & vbCrLf &
                                "Try after sometime.", "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            ' Try HEAD request first (doesn't download content).
            Dim available As Boolean = False
            Try
                Dim headReq As HttpWebRequest = DirectCast(HttpWebRequest.Create(url), HttpWebRequest)
                headReq.Method = "HEAD"
                headReq.Timeout = 5000 ' 5 seconds timeout
                Using response As HttpWebResponse = DirectCast(headReq.GetResponse(), HttpWebResponse)
                    available = (response.StatusCode = HttpStatusCode.OK)
                End Using
            Catch
                available = False
            End Try
            ' If HEAD failed, try a GET request with timeout and limited download
            If Not available Then
                Try
                    Dim getReq As HttpWebRequest = DirectCast(HttpWebRequest.Create(url), HttpWebRequest)
                    getReq.Method = "GET"
                    getReq.AddRange(0, 0) ' Request only first byte
                    getReq.Timeout = 6000 ' 6 seconds timeout
                    Using response As HttpWebResponse = DirectCast(getReq.GetResponse(), HttpWebResponse)
                        available = (response.StatusCode = HttpStatusCode.OK OrElse response.StatusCode = HttpStatusCode.PartialContent)
                    End Using
                Catch exGet As Exception
                    available = False
                End Try
            End If
            Return available
        Catch ex As Exception
            LogError(ex, "VerifyUpdateFileAvailable")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes through JK_LogWritterText and also appends to Logfilename once it is set. Every
    ''' failure is swallowed, so callers inside Catch blocks never get a second exception.
    ''' </summary>
    Private Sub LogError(ex As Exception, tag As String)
        Try
            Try : JK_LogWritterText(ex, tag) : Catch : End Try
            If Not String.IsNullOrWhiteSpace(Logfilename) Then
                File.AppendAllText(Logfilename, vbCrLf & String.Format("[{0}] {1}", tag, ex.Message))
            End If
        Catch
        End Try
    End Sub

    Public Delegate Sub jkoperationjk(ByVal obj As Object)

End Module
