''' <summary>
''' Turns a user-supplied server override into an update URL. Resolve tries three things in order: a
''' numbered server alias, a literal http or https URL, and then the caller's password lookup. It
''' returns an empty string when none of them applies. An alias keeps the scheme, port, path and
''' query of the default source URL and swaps only its host.
''' </summary>
Friend Module CommandModeServerResolver
    Friend Function Resolve(rawValue As String, defaultSourcePath As String, passwordResolver As Func(Of String, String)) As String
        Dim value As String = If(rawValue, String.Empty).Trim()
        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If

        ' Aliases are checked before anything else, so a value such as "1" or "server2" is never
        ' passed to the password lookup.
        Dim aliasUrl As String = ResolveAlias(value, defaultSourcePath)
        If Not String.IsNullOrWhiteSpace(aliasUrl) Then
            Return aliasUrl
        End If

        If value.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse value.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            Return ServerOverrideResolver.NormalizeUrl(value)
        End If

        ' With no lookup supplied, a value that is neither an alias nor a URL cannot be resolved.
        If passwordResolver Is Nothing Then
            Return String.Empty
        End If

        Return ServerOverrideResolver.NormalizeUrl(passwordResolver(value))
    End Function

    Friend Function ResolveAlias(rawValue As String, defaultSourcePath As String) As String
        ' Lowercasing and dropping spaces lets "Server 1" or "S1" match "server1" and "s1".
        Dim value As String = NormalizeAlias(rawValue)
        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If

        ' The default URL is required because an alias replaces only its host.
        Dim baseUrl As String = ServerOverrideResolver.NormalizeUrl(defaultSourcePath)
        If String.IsNullOrWhiteSpace(baseUrl) Then
            Return String.Empty
        End If

        Dim targetDomain As String = String.Empty
        Select Case value
            Case "server1", "s1", "1"
                targetDomain = "primary-updates.example"
            Case "server2", "s2", "2"
                targetDomain = "secondary-updates.example"
            Case "server3", "s3", "3"
                targetDomain = "tertiary-updates.example"
            ' Unknown values return empty so that Resolve falls through to its URL and password
            ' checks.
            Case Else
                Return String.Empty
        End Select

        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(baseUrl, UriKind.Absolute, parsed) Then
            Return String.Empty
        End If

        Dim builder As New UriBuilder(parsed) With {
            .Host = targetDomain
        }

        Return ServerOverrideResolver.NormalizeUrl(builder.Uri.AbsoluteUri)
    End Function

    Friend Function NormalizeAlias(rawValue As String) As String
        Return If(rawValue, String.Empty).Trim().ToLowerInvariant().Replace(" ", String.Empty)
    End Function
End Module
