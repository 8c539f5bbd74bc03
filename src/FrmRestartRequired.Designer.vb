Partial Public Class FrmRestartRequired
    Inherits Form

    Private ReadOnly _timer As New Timer()
    Private ReadOnly _countdownLabel As New Label()
End Class
