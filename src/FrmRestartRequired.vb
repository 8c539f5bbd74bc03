' Shows a modal restart prompt and reports whether a restart should happen. The shared
' ShowRestartPrompt builds the form, shows it as a dialog, and reads the _restartNow flag once it
' closes. A one-second timer is started only after the form is shown, and it counts
' _secondsRemaining down. When the count reaches zero, or Restart Now is pressed, the flag is set
' and the form closes. Restart Later clears the flag before closing.
Partial Public Class FrmRestartRequired

    Private _secondsRemaining As Integer
    Private _restartNow As Boolean = False

    Private Sub New(messageText As String, countdownSeconds As Integer)
        ' The countdown is clamped to at least 5 seconds, so a request of 0 or -3 becomes 5, while
        ' the default 60 stays 60.
        _secondsRemaining = Math.Max(5, countdownSeconds)
        BuildUi(messageText)
        AddHandler _timer.Tick, AddressOf RestartTimerTick
        ' Each tick removes exactly one second from the count.
        _timer.Interval = 1000
    End Sub

    Public Shared Function ShowRestartPrompt(owner As IWin32Window, messageText As String, Optional countdownSeconds As Integer = 60) As Boolean
        Using prompt As New FrmRestartRequired(messageText, countdownSeconds)
            prompt.ShowDialog(owner)
            prompt._timer.Dispose()
            ' The flag is read before the Using block disposes the form. Closing through the title
            ' bar leaves it at its initial False.
            Return prompt._restartNow
        End Using
    End Function

    Private Sub BuildUi(messageText As String)
        Me.Text = "Update Restart Required"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = True
        Me.TopMost = True
        Me.ClientSize = New Size(460, 220)

        Dim titleLabel As New Label() With {
            .Text = "Update files are in use",
            .Font = New Font("Arial", 13.0F, FontStyle.Bold),
            .ForeColor = Color.OrangeRed,
            .Location = New Point(24, 20),
            .Size = New Size(410, 24)
        }

        Dim contentLabel As New Label() With {
            .Text = messageText & Environment.NewLine & Environment.NewLine & "Please save your work. Restart is required to finish replacing locked files.",
            .Font = New Font("Arial", 9.5F, FontStyle.Regular),
            .Location = New Point(24, 58),
            .Size = New Size(410, 70)
        }

        _countdownLabel.Text = "Auto restart in " & _secondsRemaining.ToString() & " seconds"
        _countdownLabel.Font = New Font("Arial", 9.0F, FontStyle.Bold)
        _countdownLabel.Location = New Point(24, 136)
        _countdownLabel.Size = New Size(260, 22)

        Dim btnRestartNow As New Button() With {
            .Text = "Restart Now",
            .Location = New Point(232, 170),
            .Size = New Size(96, 30)
        }
        AddHandler btnRestartNow.Click, AddressOf RestartNowClick

        Dim btnRestartLater As New Button() With {
            .Text = "Restart Later",
            .Location = New Point(338, 170),
            .Size = New Size(96, 30)
        }
        AddHandler btnRestartLater.Click, AddressOf RestartLaterClick

        Me.Controls.Add(titleLabel)
        Me.Controls.Add(contentLabel)
        Me.Controls.Add(_countdownLabel)
        Me.Controls.Add(btnRestartNow)
        Me.Controls.Add(btnRestartLater)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Starting the timer here rather than in the constructor means the countdown only runs
        ' while the dialog is visible.
        _timer.Start()
    End Sub

    Private Sub RestartTimerTick(sender As Object, e As EventArgs)
        _secondsRemaining -= 1
        ' The clamp keeps the label from ever showing a negative number.
        _countdownLabel.Text = "Auto restart in " & Math.Max(0, _secondsRemaining).ToString() & " seconds"
        ' With a 5-second start, the fifth tick brings the count to 0 and chooses the automatic
        ' restart.
        If _secondsRemaining <= 0 Then
            _restartNow = True
            _timer.Stop()
            Me.Close()
        End If
    End Sub

    Private Sub RestartNowClick(sender As Object, e As EventArgs)
        _restartNow = True
        _timer.Stop()
        Me.Close()
    End Sub

    Private Sub RestartLaterClick(sender As Object, e As EventArgs)
        _restartNow = False
        _timer.Stop()
        ' Closing ends ShowDialog, so ShowRestartPrompt returns False.
        Me.Close()
    End Sub
End Class
