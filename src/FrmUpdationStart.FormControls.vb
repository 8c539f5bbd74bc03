' Runs the updater window: its load handler lays out step 1/4, writes a fresh log and a start
' notice, then begins an asynchronous download of the update manifest, whose completion is handled
' by DownloadFileCallBack2. The discard and close buttons both confirm before calling
' RequestUpdaterCancel. The handlers share form state: Logfilename, emailmsg, stw,
' TotalBytesToReceivejk and _activeDownloadClient, the last holding the WebClient that is running
' so other members can reach it.
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Web.Services.Protocols
Imports System.IO.Compression
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions.Regex
Imports System.Security.Cryptography

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

#Region "Update form Control "

    ''' <summary>
    ''' The confirmation defaults to No (Button2), so pressing Enter alone leaves the process
    ''' running; only Yes reaches RequestUpdaterCancel.
    ''' </summary>
    Private Sub BtnDiscard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscard.Click
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            Dim result As DialogResult = MessageBox.Show("Are You Sure ?" & Chr(13) & "Stop The Process.", "PMS", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = System.Windows.Forms.DialogResult.No Then Exit Sub
            RequestUpdaterCancel()
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_btnDiscard_Click4")
        End Try
    End Sub

    Private Sub BtnDiscard_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscard.Enter
        ' Enter shows the highlighted image and Leave restores the normal one, marking keyboard
        ' focus.
        btnDiscard.Image = My.Resources.Resources.cancel_h
    End Sub

    Private Sub BtnDiscard_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscard.Leave
        btnDiscard.Image = My.Resources.Resources.cancel
    End Sub

    Private Sub Btnclose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnclose.Click
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            Dim result As DialogResult = MessageBox.Show("Are You Sure ?" & Chr(13) & "Cancel All Operations(Processes).", "PMS", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = System.Windows.Forms.DialogResult.No Then Exit Sub
            RequestUpdaterCancel()
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_btnclose_Click4")
        End Try
    End Sub

    ''' <summary>
    ''' The native ShowWindow call minimizes the window; keeping ShowInTaskbar true leaves a taskbar
    ''' entry to restore it from, and any error is skipped by On Error Resume Next.
    ''' </summary>
    Private Sub btnmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnmin.Click
        On Error Resume Next
        Me.ShowInTaskbar = True
        Me.TopMost = False
        ShowWindow(Me.Handle, SW_MINIMIZE)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Both branches keep the taskbar entry, but only the minimized state clears TopMost.
    ''' </summary>
    Private Sub FrmUpdationStart_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        If Me.WindowState = FormWindowState.Minimized Then
            Me.TopMost = False
            Me.ShowInTaskbar = True
            Application.DoEvents()
        Else
            Me.ShowInTaskbar = True
            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' In command mode the window is hidden and never raised, and a failed Hide is ignored.
    ''' </summary>
    Private Sub FrmUpdationStart_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If IsCommandModeRun() Then
            Try
                Me.Hide()
            Catch
            End Try
            Return
        End If

        BringUpdaterToFront()
    End Sub

    ''' <summary>
    ''' TopMost is set only for a moment to lift the window above others; the Finally clears it even
    ''' if Activate throws, so the window is not left pinned on top.
    ''' </summary>
    Private Sub BringUpdaterToFront()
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
    ''' The order matters: layout, then version line, then log and notice, then the folder and the
    ''' download, because the download outlives this handler.
    ''' </summary>
    Private Sub FrmUpdationStart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Control.CheckForIllegalCrossThreadCalls = False
        Me.ShowInTaskbar = True
        Me.TopMost = False


        lbpercent.Visible = True
        ProgressBar2.Visible = True
        Panel4.Size = New Size(507, 301)
        Panel4.Location = New Point(0, 100)
        Panel4.Visible = True
        Application.DoEvents()

        lbstep.Text = "1/4"
        Application.DoEvents()
        Label10.Visible = False
        lbtotalfile.Visible = False
        labdwnstatus.Visible = False
        lbdownloaded.Visible = False
        Label14.Visible = False
        lbremain.Visible = False
        Application.DoEvents()

        Try
            Dim currVersion As String = "1.0.0.0"
            Try
                If IO.File.Exists(My.Application.Info.DirectoryPath & "\Pmsw_Gst.exe") = True Then
                    currVersion = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\Pmsw_Gst.exe").FileVersion
                Else : currVersion = "1.0.0.0"
                End If
            Catch ex As Exception
            End Try
            emailmsg.AppendLine("Current Version : " & currVersion & " | Server Version : " & newversion)
        Catch ex As Exception
        End Try

        Try
            ' The previous log is deleted before a new name is built; hh is a 12-hour field, so
            ' 2:05:09 PM gives a stamp ending 020509.
            IO.File.Delete(Logfilename)
            If RegistrationNo = "License not available" Then
                Logfilename = "AutoU_" & Format(Date.Now, "ddMMyyyyhhmmss") & ".log"
            Else
                Logfilename = "AutoU_" & RegistrationNo & "_" & Format(Date.Now, "ddMMyyyyhhmmss") & ".log"
            End If
            ' The new log starts with the version line already held in emailmsg.
            IO.File.AppendAllText(Logfilename, emailmsg.ToString)
            IO.File.AppendAllText(Logfilename, vbCrLf)
            IO.File.AppendAllText(Logfilename, vbCrLf)

            emailmsg.AppendLine()
            emailmsg.AppendLine()
            emailmsg.AppendLine("1. UPDATION START " & Date.Now.ToString)
            IO.File.AppendAllText(Logfilename, "1. UPDATION START " & Date.Now.ToString)

            ' A failed send falls into the Catch below, which writes the message to the same log;
            ' the download step is its own Try, so it still runs.
            Dim Email As New com.telsavia.pmsWebService
            Email.SendMail("updates@vendor.example", "AutoUpdate Information (Start <" & RegistrationNo & "> )", emailmsg.ToString)

        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FrmUpdationStart_Load")
            IO.File.AppendAllText(Logfilename, vbCrLf)
            IO.File.AppendAllText(Logfilename, ex.Message)
        End Try
        Try
            ' The folder must exist first because WebClient does not create the destination
            ' directory.
            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\" & downloadFolderName) = False Then
                IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\" & downloadFolderName)
            End If
            IO.File.AppendAllText(Logfilename, vbCrLf & "Selected SourcePath: " & SourcePath)
            IO.File.AppendAllText(Logfilename, vbCrLf & "Selected SourceFile: " & SourceFile)
            IO.File.AppendAllText(Logfilename, vbCrLf & "Selected download folder: " & IO.Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName))
            GlobalErrorHandler.LogMessage("FrmUpdationStart.Load | SourcePath=" & SourcePath & " | SourceFile=" & SourceFile & " | DownloadFolder=" & IO.Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName), My.Application.Info.DirectoryPath)

            Dim manifestClient As New System.Net.WebClient()
            _activeDownloadClient = manifestClient
            ' A malformed SourceFile makes the Uri constructor throw, which ends the process
            ' through the Catch below.
            Dim uri As New Uri(SourceFile)
            Dim DestFile As String = My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\updater.xml"

            AddHandler manifestClient.DownloadProgressChanged, AddressOf DownloadProgressCallback
            AddHandler manifestClient.DownloadFileCompleted, AddressOf DownloadFileCallBack2
            ' The stopwatch starts just before the download, so its elapsed time covers the
            ' manifest transfer.
            stw = New Stopwatch
            stw.Start()
            ' DownloadFileAsync returns at once; Load finishes while the file arrives in the
            ' background.
            manifestClient.DownloadFileAsync(uri, DestFile)

            Application.DoEvents()
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FrmUpdationStart_Load2")
            IO.File.AppendAllText(Logfilename, vbCrLf)
            IO.File.AppendAllText(Logfilename, ex.Message)
            ' If the download cannot even start, the form closes and End stops the process
            ' outright.
            Me.Close()
            Application.Exit()
            End
        End Try
    End Sub

    ''' <summary>
    ''' Only the expected total is kept here; the bar and label are set by DownloadProgress.
    ''' </summary>
    Private Sub DownloadProgressCallback(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        Control.CheckForIllegalCrossThreadCalls = False
        ' WebClient reports -1 here when the server sends no length.
        TotalBytesToReceivejk = e.TotalBytesToReceive
    End Sub
    Private Sub DownloadProgress(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        ' ProgressPercentage runs 0 to 100, matching the bar's default range; 512 of 2048 bytes
        ' gives 25 and the label "25 %".
        ProgressBar2.Value = e.ProgressPercentage
        lbpercent.Text = e.ProgressPercentage & " %"
    End Sub
    ''' <summary>
    ''' The comparison is ordinal and ignores case, so "Setup.EXE" matches "setup.exe"; a Nothing
    ''' list or no match returns False, and the first match returns True at once.
    ''' </summary>
    Private Function ContainsText(ByVal values As ArrayList, ByVal value As String) As Boolean
        If values Is Nothing Then
            Return False
        End If

        For Each item As Object In values
            If String.Equals(Convert.ToString(item), value, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function
#End Region
End Class
