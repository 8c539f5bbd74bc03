Imports System.Text

''' <summary>
''' The public helpers that no screen uses yet.
''' </summary>
Public Class HelperTests
    <Fact>
    Public Sub ControlHelpersMakeStringsHashesAndDates()
        ' getNewString(n) is expected to give n lower-case letters, and an empty string for zero.
        Assert.Matches("^[a-z]{12}$", controller.Control.getNewString(12))
        Assert.Equal("", controller.Control.getNewString(0))
        ' Two calls must never return the same value.
        Assert.NotEqual(controller.Control.getUnique(), controller.Control.getUnique())
        ' "ab~cd" becomes "cdab", the parts swapped around "~" and joined, then Base64 of the
        ' UTF-16 bytes.
        Assert.Equal(Convert.ToBase64String(Encoding.Unicode.GetBytes("cdab")), controller.Control.getHashedString("ab~cd"))

        Dim wednesday As New Date(2026, 12, 16)
        ' Starting on a Wednesday, day 1 gives the following Monday. Day 3 gives the Wednesday a
        ' week later, never the same day.
        Assert.Equal(New Date(2026, 12, 21), controller.Control.getNextDayOfWeek(wednesday, 1))
        Assert.Equal(New Date(2026, 12, 23), controller.Control.getNextDayOfWeek(wednesday, 3))
    End Sub

    <Fact>
    Public Sub Game0ShowsRandomLettersOnTheLabel()
        Dim label As New Label() With {.Text = "PMS"}
        Dim game As New Game0(label)
        game.playgame()
        Dim until = Date.Now.AddSeconds(3)
        ' The loop pumps messages with DoEvents until the label text changes or three seconds
        ' pass.
        While label.Text = "PMS" AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While

        Assert.Matches("^[a-z]{3}$", label.Text)
        Assert.Equal(ContentAlignment.MiddleCenter, label.TextAlign)
    End Sub

    <Fact>
    Public Sub DeleteExceptionTrackerFileRemovesTheNamedFile()
        Dim folder As String = Path.Combine(Application.StartupPath, "OPERATION", "errorlog")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "tracker.txt"), "x")

        ' The name is given without ".txt" and with no folder, and the file is looked for under
        ' OPERATION\errorlog.
        Call New clsPmsErrorLog().pmsDeleteExceptionTrackerFilejk("tracker")

        Assert.False(File.Exists(Path.Combine(folder, "tracker.txt")))
    End Sub
End Class
