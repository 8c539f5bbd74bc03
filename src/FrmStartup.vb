Public Class FrmStartup
    ''' <summary>
    ''' What the start-up hands to RunUpdateProcess: the install folder, the product and whether a
    ''' server password already chose the source.
    ''' </summary>
    Public Class StartupResult
        Public Property Bypass As Boolean
        Public Property InstallPath As String
        Public Property ProductId As Integer
    End Class
End Class
