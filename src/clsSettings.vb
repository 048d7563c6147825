Imports Valtatia.Logging

Partial Public Class clsSettings

    ''' <summary>
    ''' Used when no -loglevel option is given on the command line.
    ''' </summary>
    Public Property LogLevel As LogLevel = LogLevel.Info
    Public Property SettingsFolder As String

End Class
