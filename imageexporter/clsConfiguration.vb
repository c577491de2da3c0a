''' <summary>
''' Carries the configured download directory and whether configuration was loaded.
''' </summary>
Public Class clsConfiguration

    Public Property downloadDirectory As String
    Public Property configurationLoaded As Boolean
End Class
