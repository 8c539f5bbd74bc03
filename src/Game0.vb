' Cycles a label's text. playgame attaches RunGame to a WinForms timer that ticks every 250 ms.
' Each tick centers the label and fills it with three random lowercase letters from
' controller.Control.getNewString.
Imports System.Threading


Public Class Game0
    Private screenWidth As Integer, screenHeight As Integer
    Private button As Label

    Private timer As System.Windows.Forms.Timer
    Private isRunning As Boolean = True

    Public Sub New(ByVal button As Label)
        Me.button = button
        screenWidth = 458
        screenHeight = 350
        timer = New System.Windows.Forms.Timer()
    End Sub
    Public Sub playgame()
        AddHandler timer.Tick, AddressOf RunGame
        timer.Interval = 250
        timer.Start()
    End Sub

    Private Sub RunGame()
        ' The flag makes a tick return at once while an earlier tick's update is still running.
        If Not isRunning Then Return

        isRunning = False
        button.TextAlign = ContentAlignment.MiddleCenter
        button.Text = controller.Control.getNewString(3)
        isRunning = True
    End Sub

    Private positionX As Integer, positionY As Integer


End Class
