' Declares the update progress window: labels, progress bars and buttons, plus the state that goes
' with them. That state is lists of files to download, back up and install, a stopwatch with
' timing and byte counters, a Win32 ShowWindow import, and fields for an active WebClient, a
' cancellation flag and a synchronization context. The constructor builds the controls, and
' Dispose releases them.
Imports System.ComponentModel
Imports System.Threading
Imports System.Net
Imports System.Threading.Thread
Imports System.IO.Compression

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the components
        ' container throws.
        Try
            ' The container is released only on an explicit Dispose (disposing True), not from
            ' finalization, and is skipped when it was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The controls are WithEvents so that handlers declared with Handles attach to them
    ''' automatically.
    ''' </summary>
    Friend WithEvents btnDiscard As System.Windows.Forms.Button
    Friend WithEvents lbinstallingtime As System.Windows.Forms.Label
    Friend WithEvents lbBackuptime As System.Windows.Forms.Label
    Friend WithEvents lbdwtime As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbxStatus As System.Windows.Forms.Label
    Friend WithEvents lbdwstatusImg As System.Windows.Forms.Label
    Friend WithEvents lbbackupstatusImg As System.Windows.Forms.Label
    Friend WithEvents lbinstallstatusImg As System.Windows.Forms.Label
    Friend WithEvents pbrDownload As ProgressBar
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Label1 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TopheaderTheam1 As TopheaderTheam
    Friend WithEvents LogoThemejk1 As LogoThemejk
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents btnclose As Button
    Friend WithEvents btnmin As Button
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label9 As Label
    Friend WithEvents lbtotalvFiles As Label
    Friend WithEvents Panel6 As Panel
    Friend WithEvents Label12 As Label
    Friend WithEvents lbtotalFiles As Label
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents lbvstatus As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents lbtotalfile As Label
    Friend WithEvents lbdownloaded As Label
    Friend WithEvents labdwnstatus As Label
    Friend WithEvents lbremain As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents lbstep As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents ProgressBar2 As ProgressBar
    Friend WithEvents lbpercent As Label

    ''' <summary>
    ''' Six is the Win32 nCmdShow code that minimizes a window; it is meant to be passed to
    ''' ShowWindow.
    ''' </summary>
    Const SW_MINIMIZE As Integer = 6
    ''' <summary>
    ''' These three ArrayLists start empty and are untyped, so their elements must be cast when
    ''' read.
    ''' </summary>
    Dim jkDownloadFile As New System.Collections.ArrayList
    Dim installAllFile As New System.Collections.ArrayList
    Dim jkBackupFile As New System.Collections.ArrayList
    Dim JkBackupMdb As String = ".mdb"
    Private totalBytesDownload As Long

    '-----For watch--------
    Dim stw As New Stopwatch()
    ''' <summary>
    ''' Starts as a zero-length duration.
    ''' </summary>
    Dim ts As TimeSpan = New TimeSpan()

    Dim TotalBytesToReceivejk As Long '' size of the manifest download
    Dim ElapsedMillisecondsjk As Double ''"Number of time elapsed in millisecond

    ''' <summary>
    ''' The window handle and show command go straight to user32; the Boolean result is the Win32
    ''' return value.
    ''' </summary>
    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean

    ''' <summary>
    ''' Stays Nothing until a download client is assigned.
    ''' </summary>
    Private _activeDownloadClient As WebClient
    ''' <summary>
    ''' Starts False, so no cancellation is in progress when the form is created.
    ''' </summary>
    Private _cancelInProgress As Boolean = False
    Private _syncContext As Threading.SynchronizationContext

    ''' <summary>
    ''' The controls must be built here before any of the control fields above are used, because
    ''' until then they are Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
