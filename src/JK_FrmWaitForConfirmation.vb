''' <summary>
''' Shows a small window with a drop shadow, added by setting CS_DROPSHADOW in CreateParams when the
''' window is created. On load, Pos sizes it to 121 by 29 and puts it in the bottom-right corner of
''' the primary screen's working area, with any errors ignored.
''' </summary>
Public Class JK_FrmWaitForConfirmation
    Public Sub Pos()
        On Error Resume Next
        Dim x As Integer, y As Integer
        Me.Size = New Size(121, 29)
        x = Screen.PrimaryScreen.WorkingArea.Width - Me.Width
        y = Screen.PrimaryScreen.WorkingArea.Height - Me.Height
        Me.Location = New Point(x, y)
    End Sub
    Private Sub JK_FrmWaitForConfirmation_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Call Pos()
        Catch ex As Exception

        End Try

    End Sub
    Private Const CS_DROPSHADOW = &H20000
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property

End Class
