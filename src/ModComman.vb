Imports System.IO

Module ModComman
    ''' <summary>
    ''' The "Checking ..." wait form; MainModule.CloseWaitForm closes it and clears this field.
    ''' </summary>
    Public FrmWait As JK_FrmWaitForConfirmation

    ''' <summary>
    ''' Runs the wait form on the calling thread, which callers start for it. A close that came
    ''' before the form was shown closes it as soon as it is.
    ''' </summary>
    Public Sub ShowWait()
        Dim waitForm As New JK_FrmWaitForConfirmation()
        FrmWait = waitForm
        AddHandler waitForm.Shown, Sub() If FrmWait IsNot waitForm Then waitForm.Close()
        Application.Run(waitForm)
    End Sub

    Public Sub JK_LogWritterText(ex As Exception, tag As String)
        GlobalErrorHandler.LogMessageException(tag, ex)
    End Sub

    ''' <summary>
    ''' Thread start of the Install button: FrmUpdationStart is shown on the thread of the hidden
    ''' confirmation form, which runs the message loop the update posts its work to.
    ''' </summary>
    Public Sub JK_ShowFrmUpdationStart()
        Dim confirmation As Form = Application.OpenForms("FrmConformForNewVersion")
        confirmation.BeginInvoke(New MethodInvoker(Sub() Call New FrmUpdationStart().Show()))
    End Sub

    ''' <summary>
    ''' For example, 3690 seconds give "01:01:30".
    ''' </summary>
    Public Function getCopyTime(seconds As Integer) As String
        Dim time As TimeSpan = TimeSpan.FromSeconds(seconds)
        Return String.Format("{0:00}:{1:00}:{2:00}", Math.Floor(time.TotalHours), time.Minutes, time.Seconds)
    End Function

    ''' <summary>
    ''' Starts the product from the program's folder once the update is in place. A missing file
    ''' starts nothing; a failure to start is logged.
    ''' </summary>
    Public Sub installsoftware(exeName As String, afterUpdate As Boolean)
        Try
            Dim exePath As String = Path.Combine(My.Application.Info.DirectoryPath, exeName)
            If File.Exists(exePath) Then Process.Start(exePath)
        Catch ex As Exception
            JK_LogWritterText(ex, "ModComman_installsoftware")
        End Try
    End Sub
End Module
