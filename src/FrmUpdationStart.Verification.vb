' Runs the verification stage of an update once the manifest download finishes, then starts the
' package download. DownloadFileCallBack2 compares the server and local updater.xml, fills the
' shared package and backup lists, shows progress and time estimates, and starts a worker thread.
' That thread marshals back to the UI thread, where jkDownloadOperation calls DownloadAll with
' those lists. Cancellation works through the shared _stopRequested flag: RequestUpdaterCancel
' sets it, the loops poll it, and FinishCanceledUpdate cleans up and exits. Every Me.Close here
' raises FormClosing, whose End stops the process.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Xml
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Reflection
Imports System.Management
Imports System.Security.Principal
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each name in jkBackupFile, strips the extension and collects files in the application
    ''' folder that share that base name with any extension, except .old, .bak and .zip. For
    ''' example, "pms.exe" becomes the pattern "pms.*", which finds pms.exe and pms.dll but skips
    ''' pms.bak. A cancel request or an exception stops the scan, and the files found so far are
    ''' still returned.
    ''' </summary>
    Private Function GetBackupCandidateFiles() As String()
        Dim candidateFiles As New List(Of String)
        ' Names such as "a.exe" and "a.dll" produce the same "a.*" pattern, so the same files come
        ' back more than once; the case-insensitive set keeps each path only once.
        Dim seenPaths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Try
            For Each backupFile As Object In jkBackupFile
                If _stopRequested Then
                    Exit For
                End If

                Dim fileName As String = Convert.ToString(backupFile)
                If String.IsNullOrWhiteSpace(fileName) Then Continue For

                Dim fileNameWithoutExt As String = Path.GetFileNameWithoutExtension(fileName)
                If String.IsNullOrWhiteSpace(fileNameWithoutExt) Then Continue For

                ' Only the top-level application folder is searched, and "*" also matches
                ' multi-dot names such as pms.exe.config, whose extension is ".config".
                For Each jkCurrent As String In Directory.GetFiles(My.Application.Info.DirectoryPath, fileNameWithoutExt & ".*", SearchOption.TopDirectoryOnly)
                    Dim extension As String = Path.GetExtension(jkCurrent).ToLowerInvariant()

                    ' Backup copies and archives are left out of the list, so they are never
                    ' backed up again.
                    If extension = ".old" OrElse extension = ".bak" OrElse extension = ".zip" Then
                        Continue For
                    End If

                    If seenPaths.Add(jkCurrent) Then
                        candidateFiles.Add(jkCurrent)
                    End If
                Next
            Next
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_GetBackupCandidateFiles")
        End Try

        Return candidateFiles.ToArray()
    End Function

    ''' <summary>
    ''' The _cancelInProgress guard makes repeated calls do nothing. The loops that poll
    ''' _stopRequested see the flag right away, and the active download is told to cancel only after
    ''' the UI shows the canceling state.
    ''' </summary>
    Private Sub RequestUpdaterCancel()
        If _cancelInProgress Then Return

        _cancelInProgress = True
        _stopRequested = True

        Try
            btnDiscard.Enabled = False
            lbxStatus.Text = "Canceling ... "
            lbvstatus.Text = "Canceling ... "
            PictureBox1.Visible = True
            lbpercent.Visible = False
            ProgressBar2.Visible = False
            ' Lets the canceling labels and the busy image repaint before the download is
            ' cancelled.
            Application.DoEvents()
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_RequestUpdaterCancel_UI")
        End Try

        Try
            ' The completion callback sets _activeDownloadClient to Nothing, so a download that
            ' has already finished is not cancelled again.
            If _activeDownloadClient IsNot Nothing AndAlso _activeDownloadClient.IsBusy Then
                _activeDownloadClient.CancelAsync()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_RequestUpdaterCancel_Download")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the cancel flag into an OperationCanceledException, for callers that unwind by
    ''' exception instead of checking the flag.
    ''' </summary>
    Private Sub ThrowIfUpdateCanceled()
        If _stopRequested Then
            Throw New OperationCanceledException("Update canceled by user.")
        End If
    End Sub

    ''' <summary>
    ''' Each cleanup step has its own Try, so a failure in one step is logged and the remaining
    ''' steps still run. The order is: stop the download, delete the pmsdninfo.dat marker and the
    ''' JKUpdate_PMS temp folder, mark unfinished steps red, tell the user, then close the windows
    ''' and exit.
    ''' </summary>
    Private Sub FinishCanceledUpdate()
        Try
            _stopRequested = True

            If _activeDownloadClient IsNot Nothing AndAlso _activeDownloadClient.IsBusy Then
                _activeDownloadClient.CancelAsync()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_CancelDownload")
        End Try

        Try
            ' pmsdninfo.dat is a marker that DownloadFileCallBack2 tests. Deleting it means a
            ' later run does not take the branches that depend on it.
            Dim infoDatPath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
            If File.Exists(infoDatPath) Then
                File.Delete(infoDatPath)
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_InfoDat")
        End Try

        Try
            Dim tempPath As String = Path.Combine(My.Application.Info.DirectoryPath, "JKUpdate_PMS")
            If Directory.Exists(tempPath) Then
                ' The folder is deleted recursively, with everything inside it.
                Directory.Delete(tempPath, True)
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_Temp")
        End Try

        Try
            PictureBox1.Visible = False
            lbdwstatusImg.Image = My.Resources.DelRed

            ' Tag is compared late-bound. Only a step whose Tag is 0 gets the red image; any other
            ' value keeps the image it has.
            If lbbackupstatusImg.Tag = 0 Then
                lbbackupstatusImg.Image = My.Resources.DelRed
            End If

            If lbinstallstatusImg.Tag = 0 Then
                lbinstallstatusImg.Image = My.Resources.DelRed
            End If

            lbxStatus.Text = "Update canceled."
            lbvstatus.Text = "Update canceled."
            Application.DoEvents()

            ' In command mode the message goes to the console instead of a modal box, so nothing
            ' waits for a click.
            If IsCommandModeRun() Then
                CommandModeConsole.WriteLine("Update canceled. No update completed.")
            Else
                MessageBox.Show("Update canceled. No update completed.", "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_UI")
        End Try

        Try
            FrmConformForNewVersion.Close()
        Catch
        End Try

        Try
            ' Close raises FormClosing, and its End stops the process. Application.Exit below
            ' therefore matters only if Close does not get that far.
            Me.Close()
        Catch
        End Try

        Application.Exit()
    End Sub

    ''' <summary>
    ''' This handler runs for every close of this form, including those started by
    ''' FinishCanceledUpdate and DownloadFileCallBack2.
    ''' </summary>
    Private Sub FrmUpdationStart_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing this window ends the run. Under Mono the quit message that Close and
        ' Application.Exit post can be lost once the main window is gone, leaving the process
        ' running with no window.
        End
    End Sub

    ''' <summary>
    ''' The completion handler for the manifest download. It either finishes a cancel, or verifies
    ''' the manifest, builds the package list and starts the download worker. The MissingOnly
    ''' argument is overwritten with downloadMissingOnly before it is used.
    ''' </summary>
    Private Sub DownloadFileCallBack2(sender As Object, e As AsyncCompletedEventArgs, Optional MissingOnly As Boolean = False)
        ' This is a process-wide setting: it turns off cross-thread checks for every control, not
        ' only for this form.
        Control.CheckForIllegalCrossThreadCalls = False
        _activeDownloadClient = Nothing

        ' A user cancel and a cancelled download both end in the same cleanup path.
        If _stopRequested OrElse e.Cancelled Then
            FinishCanceledUpdate()
            Return
        End If

        ' The measured download time is kept in ElapsedMillisecondsjk and feeds the time estimate
        ' after verification.
        stw.Stop()
        ts = stw.Elapsed
        ElapsedMillisecondsjk = ts.TotalMilliseconds
        Dim manifestRetries As Integer

        Try
            lbpercent.Visible = False
            ProgressBar2.Visible = False
            Panel4.Visible = True

            ReDim JK_ModAutoComplete.arrValues(0)
            JK_ModAutoComplete.JK_LoadValues(JK_ModAutoComplete.arrValues, "pmsdninfo")
            Application.DoEvents()
            ' The flag is saved under the pmsdninfo key and then read back from arrValues(0). The
            ' mode is decided by whatever JK_LoadValues and JK_saveValues leave in that slot. A
            ' CBool failure goes to the Catch and leaves downloadMissingOnly unchanged.
            JK_ModAutoComplete.JK_saveValues(JK_ModAutoComplete.arrValues, (downloadMissingOnly).ToString(), "pmsdninfo")
            Application.DoEvents()
            downloadMissingOnly = CBool(JK_ModAutoComplete.arrValues(0))
            Application.DoEvents()

            ' The backup list is cleared once, before the loop, so it holds only names collected
            ' in this callback.
            jkBackupFile.Clear()
            ' Set only when pms.accdb exists; otherwise JkBackupMdb keeps its earlier value.
            If IO.File.Exists(My.Application.Info.DirectoryPath & "\pms.accdb") Then
                JkBackupMdb = ".accdb"
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack2")
            File.AppendAllText(Logfilename, vbNewLine)
            File.AppendAllText(Logfilename, ex.Message)
        End Try

        MissingOnly = downloadMissingOnly
        manifestRetries = 0
        pbrDownload.Maximum = 100
        Application.DoEvents()

        ' The loop repeats only through Continue While in the Catch, at most once. Every other
        ' path leaves through Exit While, Return or End.
        While True
            Try
                ' The server copy lives in the download folder and the installed copy in the
                ' application folder. The comparison runs between these two paths.
                Dim serverManifestPath As String = My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\updater.xml"
                Dim localManifestPath As String = My.Application.Info.DirectoryPath & "\updater.xml"
                Dim doc = UpdaterXmlLoader.Load(serverManifestPath)
                Dim filesNames As New ArrayList()
                ' The query selects every element of the server manifest. Each element name is a
                ' file name, such as Pmsw_Gst.zip.
                Dim jkFilesList = From updater In doc.Descendants Select updater
                Dim compareResult As UpdateManifestCompareResult =
                    UpdateManifestComparer.CompareFiles(serverManifestPath, localManifestPath, My.Application.Info.DirectoryPath)

                ' An invalid comparison is sent to the Catch. There it is retried only when the
                ' message reports a missing root element.
                If Not compareResult.IsValid Then
                    Throw New Exception(compareResult.ErrorMessage)
                End If

                GlobalErrorHandler.LogMessage(
                    "DownloadFileCallBack2.CompareResult | MissingOnly=" & MissingOnly.ToString() & _
                    " | ChangedFiles=" & compareResult.ChangedFiles.Count.ToString() & _
                    " | ServerXml=" & serverManifestPath & _
                    " | LocalXml=" & localManifestPath,
                    My.Application.Info.DirectoryPath)

                For Each changedFile As UpdateFileChange In compareResult.ChangedFiles
                    GlobalErrorHandler.LogMessage(
                        "DownloadFileCallBack2.ChangedFile | File=" & changedFile.FileName &
                        " | ServerVersion=" & changedFile.ServerVersion &
                        " | LocalVersion=" & changedFile.LocalVersion &
                        " | Reason=" & changedFile.Reason,
                        My.Application.Info.DirectoryPath)
                Next

                Dim jk As Integer = 0
                ' In full mode the count is the child elements of every element in jkFilesList.
                ' This can differ from the number of names the loop below adds, because that loop
                ' skips updater, version and names outside the download folder.
                Dim packageCount As Integer = If(MissingOnly, compareResult.ChangedFiles.Count, jkFilesList.Elements().Count())
                lbtotalFiles.Text = packageCount
                ProgressBar1.Value = 0
                lbtotalvFiles.Text = 0
                ' Math.Max keeps Maximum at 1 or more when there are no packages. jk = 1 below is
                ' the step for each Increment.
                ProgressBar1.Maximum = Math.Max(1, packageCount)
                jk = 1
                Application.DoEvents()

                emailmsg.AppendLine("2. VERIFICATION START. " & Date.Now.ToString())
                File.AppendAllText(Logfilename, vbNewLine)
                File.AppendAllText(Logfilename, "2. VERIFICATION START. " & Date.Now.ToString())
                If Not MissingOnly Then
                    For Each updater As XElement In jkFilesList
                        If _stopRequested Then
                            FinishCanceledUpdate()
                            Return
                        End If

                        ' The root and version elements describe the manifest itself, not
                        ' packages.
                        If updater.Name.ToString().ToLower() = "updater" Or updater.Name.ToString().ToLower() = "version" Then Continue For
                        ' Names that would resolve outside the download folder are never
                        ' downloaded, backed up or installed.
                        If Not IsInsideDownloadFolder(updater.Name.ToString().Trim()) Then Continue For
                        jkBackupFile.Add(updater.Name.ToString().Trim())
                        filesNames.Add(updater.Name.ToString().Trim())
                        installAllFile.Add(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\" & updater.Name.ToString().Trim())
                        ' The label shows the value from before the increment, so it trails the
                        ' bar by one.
                        lbtotalvFiles.Text = ProgressBar1.Value
                        ProgressBar1.Increment(jk)
                        Application.DoEvents()
                    Next
                Else
                    For Each changedFile As UpdateFileChange In compareResult.ChangedFiles
                        If _stopRequested Then
                            FinishCanceledUpdate()
                            Return
                        End If

                        Dim fileName = changedFile.FileName.Trim()
                        If String.IsNullOrWhiteSpace(fileName) Then Continue For
                        If Not IsInsideDownloadFolder(fileName) Then Continue For
                        lbtotalvFiles.Text = ProgressBar1.Value
                        ProgressBar1.Increment(jk)
                        Application.DoEvents()
                        Try
                            jkBackupFile.Add(fileName)
                        Catch
                        End Try
                        filesNames.Add(fileName)
                        installAllFile.Add(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\" & fileName)
                        Application.DoEvents()
                    Next

                    ' In missing-only mode with nothing changed and no pmsdninfo.dat marker, the
                    ' software counts as current. The user sees the version, the server manifest
                    ' replaces the local one, the service is stopped and the process ends.
                    If filesNames.Count = 0 Then
                        If Not File.Exists(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\pmsdninfo.dat") Then
                            Dim serverManifest = UpdaterXmlLoader.Load(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\updater.xml")
                            Dim manifestElements = From updater In serverManifest.Descendants Select updater
                            ' The version is the text of the element named after the product's
                            ' zip. ProdId 2 selects TMS_Gst.zip, 3 selects LHMS_Gst.zip, and any
                            ' other value keeps Pmsw_Gst.zip. A missing element gives Nothing.
                            newversion = manifestElements.<Pmsw_Gst.zip>.Value
                            If CInt(ProdId) = 2 Then
                                newversion = manifestElements.<TMS_Gst.zip>.Value
                            ElseIf CInt(ProdId) = 3 Then
                                newversion = manifestElements.<LHMS_Gst.zip>.Value
                            End If
                            If IsCommandModeRun() Then
                                CommandModeConsole.WriteLine("Your Software Is Updated. Version " & newversion)
                            Else
                                MessageBox.Show("Your Software Is Updated ." & vbCrLf & "Version " & newversion, "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If

                            Try
                                If File.Exists(serverManifestPath) Then
                                    ' The server manifest replaces the local one, so the next
                                    ' comparison starts from the installed state.
                                    File.Delete(localManifestPath)
                                    File.Copy(serverManifestPath, localManifestPath, True)
                                    Application.DoEvents()
                                End If
                            Catch ex As Exception
                                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack25")
                            End Try
                            Try
                                If File.Exists(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\pmsdninfo.dat") Then
                                    System.IO.File.Delete(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\pmsdninfo.dat")
                                End If
                            Catch ex As Exception
                                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack26")
                            End Try
                            Try
                                Application.DoEvents()
                            Catch ex As Exception
                                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack27")
                            End Try
                            Try
                                ' Stopping the WinServiceAUNet4 service can fail, for example when
                                ' it is not installed or rights are lacking. The failure is only
                                ' logged.
                                Dim oService = New ServiceController("WinServiceAUNet4")
                                oService.Stop()
                                oService.Refresh()
                            Catch ex As Exception
                                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack28")
                            End Try


                            Me.Close()
                            btnDiscardClick()
                            End
                        End If
                    End If
                End If
                ' Reached in full mode, or in missing-only mode when names were found or the
                ' marker file exists.
                emailmsg.AppendLine("3. VERIFICATION COMPLETED. " & Date.Now.ToString())
                File.AppendAllText(Logfilename, vbNewLine)
                File.AppendAllText(Logfilename, "3. VERIFICATION COMPLETED. " & Date.Now.ToString())
                lbvstatus.Text = "Verification Succeeded."
                Application.DoEvents()
                Thread.Sleep(1000)

                If totalBytesDownload <> 0 Then
                    If TotalBytesToReceivejk > 0 Then
                        ' Rescales the estimate from the share of bytes received. For example,
                        ' 50,000 of 100,000 bytes after 90,000 ms gives 0.5 × 10,000 = 5,000 ms,
                        ' shown as 00:00:05. When either byte count is zero, ts keeps the measured
                        ' elapsed time.
                        ts = TimeSpan.FromMilliseconds(totalBytesDownload / TotalBytesToReceivejk * (ElapsedMillisecondsjk / 9))
                    End If
                End If
                ' Only the Hours, Minutes and Seconds components are shown, so whole days are
                ' dropped.
                lbdwtime.Text = String.Format("{0:00}:{1:00}:{2:00}", ts.Hours, ts.Minutes, ts.Seconds)
                Application.DoEvents()
                Panel4.Visible = False

                Application.DoEvents()
                lbpercent.Visible = True
                ProgressBar2.Visible = True
                lbstep.Text = "2/4"
                Application.DoEvents()
                Thread.Sleep(400)

                ' Backup is estimated at 90 units per file and installing at 180, with at least
                ' one file. For example, 4 files give 360 and 720.
                lbBackuptime.Text = getCopyTime(Math.Max(1, filesNames.Count) * 90)
                Application.DoEvents()
                lbinstallingtime.Text = getCopyTime(Math.Max(1, filesNames.Count) * 180)
                Application.DoEvents()

                Dim totalHours As New TimeSpan
                Dim totalMinutes As New TimeSpan
                Dim totalSeconds As New TimeSpan
                ' Each label is split as hh:mm:ss, and matching fields are added; Val turns
                ' non-numeric text into 0. A label with fewer than two colons throws on the index.
                ' The Catch then logs the error and ends the process.
                totalHours = TimeSpan.FromHours(Val(Split(lbinstallingtime.Text, ":")(0)) + Val(Split(lbdwtime.Text, ":")(0)) + Val(Split(lbBackuptime.Text, ":")(0)))
                totalMinutes = TimeSpan.FromMinutes(Val(Split(lbinstallingtime.Text, ":")(1)) + Val(Split(lbdwtime.Text, ":")(1)) + Val(Split(lbBackuptime.Text, ":")(1)))
                totalSeconds = TimeSpan.FromSeconds(Val(Split(lbinstallingtime.Text, ":")(2)) + Val(Split(lbdwtime.Text, ":")(2)) + Val(Split(lbBackuptime.Text, ":")(2)))
                ' The overflow carries upward: a minute sum of 75 gives totalMinutes = 1h15m,
                ' which adds 1 hour and 15 minutes. A second sum of 130 adds 2 minutes. The
                ' trailing +1 rounds the shown minutes up, and whole days are dropped.
                Label5.Text = "         These processes will finish almost in " & totalHours.Hours + totalMinutes.Hours & " Hours " & totalMinutes.Minutes + totalSeconds.Minutes + 1 & " Minutes."
                Application.DoEvents()

                ' The marker file forces the download step even when no names were collected. With
                ' neither, the process ends here.
                If filesNames.Count > 0 Or IO.File.Exists(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\pmsdninfo.dat") Then
                    If _stopRequested Then
                        FinishCanceledUpdate()
                        ' FinishCanceledUpdate has already closed the form; Exit While only leaves
                        ' the loop.
                        Exit While
                    End If

                    PictureBox1.Visible = True
                    lbdwstatusImg.Image = My.Resources.doted
                    lbxStatus.Text = "Downloading ... "
                    Application.DoEvents()
                    Me.Update()
                    _syncContext = SynchronizationContext.Current
                    ' _syncContext is captured on the UI thread before the worker starts, so the
                    ' worker can post work back to it.
                    jkDownloadFile = filesNames
                    ' The worker only calls jkHandleDowork, which hands DownloadAll back to the UI
                    ' thread. The download itself therefore does not run on this thread.
                    _worker = New Thread(AddressOf jkHandleDowork)
                    _worker.Priority = ThreadPriority.Highest
                    _worker.Start(Me)
                    Application.DoEvents()
                Else
                    Me.Close()
                    Application.Exit()
                    End
                End If

            Catch ex As Exception
                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack29")
                ' Matches on exception message text, so this branch depends on the message
                ' wording. The manifest is downloaded again once, and waited for, before the retry.
                If ex.Message.Contains("Root element is missing.") AndAlso manifestRetries = 0 Then
                    manifestRetries += 1
                    ' Only the local updater.xml is deleted here. The server copy is then
                    ' downloaded again, synchronously, over the bad file. Download errors are
                    ' ignored, and the next pass reports any failure.
                    System.IO.File.Delete(My.Application.Info.DirectoryPath & "\updater.xml")
                    Dim retryClient As New WebClient
                    ' While the retry runs, _activeDownloadClient points at the retry client, so a
                    ' cancel can reach it.
                    _activeDownloadClient = retryClient
                    Dim manifestUri As New Uri(SourceFile)
                    Dim serverManifestFile As String = My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\updater.xml"
                    Try : retryClient.DownloadFile(manifestUri, serverManifestFile) : Catch : End Try
                    ' manifestRetries is now 1, so a second "Root element is missing." failure
                    ' takes the Else branch and ends the process.
                    Continue While

                Else

                    File.AppendAllText(Logfilename, vbNewLine)
                    File.AppendAllText(Logfilename, ex.Message)
                    Me.Close()
                    Application.Exit()
                    End

                End If
            End Try
            ' Success, or a path that has already finished, leaves the loop here.
            Exit While
        End While
    End Sub

    Public Sub jkHandleDowork(ByVal sender As Object)
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            ' sender is typed Object, so InvokeRequired and Invoke are bound late at runtime.
            ' Called from the worker, Invoke reruns this method on the UI thread, which then posts
            ' jkDownloadOperation.
            If sender.InvokeRequired Then
                sender.Invoke(New jkoperationjk(AddressOf jkHandleDowork), New Object() {sender})
            Else
                Try
                    ' Post returns at once, so DownloadAll runs later from the UI message loop. If
                    ' SynchronizationContext.Current was Nothing when it was captured, Post
                    ' throws, and the Catch logs the error.
                    _syncContext.Post(AddressOf jkDownloadOperation, Nothing)
                Catch ex As Exception
                    JK_LogWritterText(ex, "FrmUpdationStart_jkHandleDowork")
                    File.AppendAllText(Logfilename, vbNewLine)
                    File.AppendAllText(Logfilename, ex.Message)
                End Try


            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_jkHandleDowork2")
            File.AppendAllText(Logfilename, vbNewLine)
            File.AppendAllText(Logfilename, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Posted to the UI thread by jkHandleDowork: downloads and installs the packages found.
    ''' </summary>
    Private Sub jkDownloadOperation(ByVal state As Object)
        ' The state argument is not used; the file list and source come from shared fields.
        DownloadAll(jkDownloadFile, SourcePath)
    End Sub
    ''' <summary>
    ''' Resolves a manifest name against the download folder and accepts it only if the full path
    ''' stays inside that folder. With a base of C:\App\dl\, "sub\a.dll" passes. "..\pms.exe"
    ''' resolves to C:\App\pms.exe and fails, and a rooted name such as "D:\x.dll" replaces the base
    ''' and fails. Names that cannot be resolved also return False.
    ''' </summary>
    Private Function IsInsideDownloadFolder(ByVal fileName As String) As Boolean
        Try
            Dim baseDir As String = Path.GetFullPath(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName))
            ' The trailing separator stops a sibling folder such as dl2 from matching the prefix
            ' dl.
            If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseDir &= Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, fileName))
            Return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes packages the server does not offer and returns how many were skipped. It walks
    ''' backwards, so RemoveAt does not shift entries not yet visited. Blank names are removed but
    ''' not counted. For example, ["a.zip", "", "b.zip"] with b.zip missing leaves ["a.zip"] and
    ''' returns 1. A cancel throws partway and leaves the list partly pruned.
    ''' </summary>
    Private Function RemoveUnavailablePackages(ByVal filesNames As ArrayList, ByVal sourcePath As String) As Integer
        Dim skippedCount As Integer = 0

        For i = filesNames.Count - 1 To 0 Step -1
            If _stopRequested Then
                Throw New OperationCanceledException("Update canceled by user.")
            End If

            Dim packageName As String = Convert.ToString(filesNames(i))
            If String.IsNullOrWhiteSpace(packageName) Then
                filesNames.RemoveAt(i)
                Continue For
            End If

            ' The path is built by plain concatenation, so sourcePath must already end with its
            ' separator.
            If Not MainModule.VerifyUpdateFileAvailable(sourcePath & packageName) Then
                skippedCount += 1
                ' A skipped package is marked current, so it is not reported as changed again.
                MarkSkippedPackageAsCurrent(packageName)
                File.AppendAllText(Logfilename, vbNewLine & "Skipped missing server package: " & packageName)
                filesNames.RemoveAt(i)
            End If
        Next

        Return skippedCount
    End Function
End Class
