Imports System.IO
Imports System.Xml.Serialization
Imports Valtatia.Logging

Partial Public Class clsSettings

    ''' <summary>
    ''' Used when no -loglevel option is given on the command line.
    ''' </summary>
    Public Property LogLevel As LogLevel = LogLevel.Info
    <XmlIgnore>
    Public Property SettingsFolder As String

    Public Property ConnectionStringPCS As String = String.Empty
    Public Property ConnectionStringSMS As String = String.Empty
    Public Property PollingIntervalMS As Integer = 5000
    ''' <summary>
    ''' The folder holding the label files named by MobileLabelTypes.LabelFileName.
    ''' </summary>
    Public Property LabelPath As String = String.Empty
    ''' <summary>
    ''' When not empty, only jobs for printers whose Description equals it are printed.
    ''' </summary>
    Public Property UsePrinterLocation As String = String.Empty

    Private Const SETTINGS_FILE_NAME As String = "Settings.xml"

    ''' <summary>
    ''' The path of the settings file in use, set by LoadSettings.
    ''' </summary>
    Public Shared Property SettingsFile As String

    ''' <summary>
    ''' Reads the settings file in the folder; a folder without one gives the defaults.
    ''' </summary>
    Public Shared Function LoadSettings(ByVal strFolder As String) As clsSettings
        Dim csSettings As clsSettings
        SettingsFile = Path.Combine(strFolder, SETTINGS_FILE_NAME)
        If File.Exists(SettingsFile) Then
            Using fsFile As New FileStream(SettingsFile, FileMode.Open, FileAccess.Read)
                csSettings = DirectCast(New XmlSerializer(GetType(clsSettings)).Deserialize(fsFile), clsSettings)
            End Using
        Else
            csSettings = New clsSettings
        End If
        csSettings.SettingsFolder = strFolder
        Return csSettings
    End Function

    Public Sub SaveSettings()
        Directory.CreateDirectory(SettingsFolder)
        Using fsFile As New FileStream(Path.Combine(SettingsFolder, SETTINGS_FILE_NAME), FileMode.Create, FileAccess.Write)
            Call New XmlSerializer(GetType(clsSettings)).Serialize(fsFile, Me)
        End Using
    End Sub

End Class
