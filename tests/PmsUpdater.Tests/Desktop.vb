''' <summary>
''' Works the program's windows on the test display as a person would, through xdotool.
''' </summary>
Friend Module Desktop
    Private Function Xdotool(arguments As String) As String
        Dim info As New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using tool As Process = Process.Start(info)
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Public Function FindWindows(title As String) As String()
        Return Xdotool("search --onlyvisible --name ""^" & title & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' The visible window whose title is exactly title, waiting up to 30 seconds for it. A form
    ''' may make its window anew while it loads, so the window is looked up again once settled.
    ''' </summary>
    Public Function WaitForWindow(title As String) As String
        Dim until As Date = Date.Now.AddSeconds(30)
        While FindWindows(title).Length = 0
            If Date.Now > until Then Throw New TimeoutException("No window " & title)
            Threading.Thread.Sleep(250)
        End While
        Threading.Thread.Sleep(1500)
        Return FindWindows(title).Last()
    End Function

    ''' <summary>
    ''' Clicks at x, y of the window, in its own pixels, the given number of times.
    ''' </summary>
    Public Sub Click(window As String, x As Integer, y As Integer, Optional times As Integer = 1)
        Xdotool("mousemove --window " & window & " " & x & " " & y & " click --repeat " & times & " 1")
        Threading.Thread.Sleep(500)
    End Sub

    Public Sub Type(text As String)
        Xdotool("type --delay 20 """ & text & """")
        Xdotool("key Return")
    End Sub

    ''' <summary>
    ''' Answers OK to every message box until the program ends.
    ''' </summary>
    Public Sub AcknowledgeUntilExit(program As Process)
        Dim until As Date = Date.Now.AddSeconds(60)
        While Not program.WaitForExit(500) AndAlso Date.Now < until
            For Each ok In FindWindows("OK")
                Click(ok, 5, 5)
            Next
        End While
        If Not program.HasExited Then program.Kill()
    End Sub
End Module
