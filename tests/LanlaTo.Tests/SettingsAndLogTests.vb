Imports Valtatia.Logging

''' <summary>
''' Checks that settings survive a save and reload through Settings.xml, and that a file log
''' listener filters entries by its level.
''' </summary>
Public Class SettingsAndLogTests

    <Fact>
    Public Sub SavedSettingsLoadBackAndMissingFileGivesDefaults()
        ' The new subfolder is never created, so no settings file exists and LoadSettings must
        ' return defaults.
        Dim strFolder As String = Path.Combine(NewFolder(), "new")
        Dim csDefaults As clsSettings = clsSettings.LoadSettings(strFolder)
        Assert.Equal(LogLevel.Info, csDefaults.LogLevel)
        Assert.Equal(String.Empty, csDefaults.UsePrinterLocation)
        Assert.Equal(Path.Combine(strFolder, "Settings.xml"), clsSettings.SettingsFile)

        csDefaults.ConnectionStringPCS = "Data Source=127.0.0.1,1;Initial Catalog=A"
        csDefaults.ConnectionStringSMS = "Data Source=127.0.0.1,2;Initial Catalog=B"
        csDefaults.PollingIntervalMS = 1234
        csDefaults.LabelPath = "/labels"
        csDefaults.UsePrinterLocation = "Dock 3"
        csDefaults.LogLevel = LogLevel.Warning
        ' SaveSettings writes into the folder LoadSettings was given, which the second load then
        ' reads.
        csDefaults.SaveSettings()

        Dim csLoaded As clsSettings = clsSettings.LoadSettings(strFolder)
        Assert.Equal(csDefaults.ConnectionStringPCS, csLoaded.ConnectionStringPCS)
        Assert.Equal(csDefaults.ConnectionStringSMS, csLoaded.ConnectionStringSMS)
        Assert.Equal(1234, csLoaded.PollingIntervalMS)
        Assert.Equal("/labels", csLoaded.LabelPath)
        Assert.Equal("Dock 3", csLoaded.UsePrinterLocation)
        Assert.Equal(LogLevel.Warning, csLoaded.LogLevel)
        Assert.Equal(strFolder, csLoaded.SettingsFolder)
    End Sub

    <Fact>
    Public Sub FileLogKeepsEntriesAtOrAboveItsLevel()
        Dim strFolder As String = Path.Combine(NewFolder(), "logs")
        ' At Info level, debug entries are dropped while info and error entries are kept.
        Dim fllListener As New FileLogListener(LogLevel.Info, strFolder, "Log")
        Log.AddListener(fllListener)
        Try
            Log.LogDebug("hidden debug line")
            Log.LogInfo("shown info line")
            Log.LogError("shown error line", New InvalidOperationException("the cause"))
            ' Lowering MinLogLevel on the registered listener affects only entries logged
            ' afterwards.
            fllListener.MinLogLevel = LogLevel.Debug
            Log.LogDebug("shown debug line")
        Finally
            ' Removed in Finally so later tests do not write into this folder.
            Log.RemoveListener(fllListener)
        End Try
        Dim strLog As String = ReadLogs(strFolder)
        Assert.DoesNotContain("hidden debug line", strLog)
        Assert.Contains("shown info line", strLog)
        ' Error entries include the exception's type name and message.
        Assert.Contains("System.InvalidOperationException: the cause", strLog)
        Assert.Contains("shown debug line", strLog)
    End Sub

End Class
