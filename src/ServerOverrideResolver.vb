Friend Module ServerOverrideResolver
    ''' <summary>
    ''' An absolute http or https address, trimmed and ending in "/" so that "updater.xml" and
    ''' package names can be joined to it; anything else gives "".
    ''' </summary>
    Friend Function NormalizeUrl(value As String) As String
        Dim text As String = If(value, String.Empty).Trim()
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(text, UriKind.Absolute, parsed) OrElse (parsed.Scheme <> Uri.UriSchemeHttp AndAlso parsed.Scheme <> Uri.UriSchemeHttps) Then
            Return String.Empty
        End If

        Return If(text.EndsWith("/"), text, text & "/")
    End Function
End Module
