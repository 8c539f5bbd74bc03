''' <summary>
''' Turns a sequence of command-line arguments into install options by matching each trimmed
''' argument, without regard to case, against slash- or dash-prefixed flags and key:value switches.
''' Each argument is tested against the patterns in a fixed order and the first match wins. A later
''' argument overwrites an earlier one for the same field. Blank and unrecognized arguments are
''' skipped, and fields nothing matched keep their defaults of Nothing or False.
''' </summary>
Friend Structure CommandLineOptions
    Public ModeValue As String
    Public AutoInstall As Boolean
    Public ServerOverrideValue As String
    Public InstallPathOverride As String

    Friend Shared Function Parse(args As IEnumerable(Of String)) As CommandLineOptions
        Dim options As New CommandLineOptions()

        ' A null sequence gives the same result as an empty one: default options.
        If args Is Nothing Then
            Return options
        End If

        For Each arg As String In args
            Dim current As String = If(arg, String.Empty).Trim()
            If String.IsNullOrWhiteSpace(current) Then
                Continue For
            End If

            ' Bare flags must equal the whole argument, so "/autoinstall:yes" is ignored rather
            ' than treated as a flag.
            If MatchesFlag(current, "/autoinstall") OrElse MatchesFlag(current, "-autoinstall") OrElse MatchesFlag(current, "/headless") OrElse MatchesFlag(current, "-headless") Then
                options.AutoInstall = True
                Continue For
            End If

            If StartsWithKey(current, "/mode:") OrElse StartsWithKey(current, "-mode:") Then
                options.ModeValue = GetValuePart(current)
                Continue For
            End If

            ' Password and URL switches both write ServerOverrideValue, so whichever comes last
            ' wins and later resolution has to tell the two apart.
            If StartsWithKey(current, "/serverpwd:") OrElse StartsWithKey(current, "-serverpwd:") OrElse StartsWithKey(current, "/serverpassword:") OrElse StartsWithKey(current, "-serverpassword:") Then
                options.ServerOverrideValue = GetValuePart(current)
                Continue For
            End If

            If StartsWithKey(current, "/serverurl:") OrElse StartsWithKey(current, "-serverurl:") OrElse StartsWithKey(current, "/server:") OrElse StartsWithKey(current, "-server:") Then
                options.ServerOverrideValue = GetValuePart(current)
                Continue For
            End If

            ' This is the last check, so no Continue For is needed.
            If StartsWithKey(current, "/installpath:") OrElse StartsWithKey(current, "-installpath:") OrElse StartsWithKey(current, "/selectfolder:") OrElse StartsWithKey(current, "-selectfolder:") Then
                options.InstallPathOverride = GetValuePart(current)
            End If
        Next

        Return options
    End Function

    Private Shared Function MatchesFlag(value As String, expected As String) As Boolean
        Return String.Equals(value, expected, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function StartsWithKey(value As String, key As String) As Boolean
        Return value.StartsWith(key, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function GetValuePart(value As String) As String
        Dim idx As Integer = value.IndexOf(":"c)
        ' A switch with nothing after its colon, such as "/mode:", yields an empty string instead
        ' of throwing from Substring.
        If idx < 0 OrElse idx = value.Length - 1 Then
            Return String.Empty
        End If

        Return value.Substring(idx + 1).Trim()
    End Function
End Structure
