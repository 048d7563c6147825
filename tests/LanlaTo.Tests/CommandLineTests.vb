''' <summary>
''' The command line as a user runs it: the built program under mono, as a process.
''' </summary>
Public Class CommandLineTests

    <Fact>
    Public Sub UsagePrintsOptionsAndWritesNoLog()
        Dim strLogs As String = NewFolder()
        Dim rResult = RunProgram("-logfolder """ & strLogs & """ -?")
        Assert.Contains("Command line options:", rResult.Output)
        Assert.Contains("-configfolder <folder>", rResult.Output)
        Assert.Empty(Directory.GetFiles(strLogs))
    End Sub

    <Fact>
    Public Sub BadOptionsPrintErrorsAndWriteNoLog()
        Dim strLogs As String = NewFolder()
        Dim rMissing = RunProgram("-logfolder """ & strLogs & """ -configfolder")
        Assert.Equal("ERROR: Missing parameter for command line option ""configfolder""", rMissing.Error.Trim())
        Dim rLevel = RunProgram("-logfolder """ & strLogs & """ -loglevel Nonsense")
        Assert.StartsWith("ERROR: ", rLevel.Error)
        Assert.Empty(Directory.GetFiles(strLogs))
    End Sub

    ''' <summary>
    ''' The start is logged at the command line's level or Info; after loading, the settings' level
    ''' applies unless -loglevel was given.
    ''' </summary>
    <Fact>
    Public Sub LogLevelComesFromSettingsUnlessGiven()
        Dim strConfig As String = NewFolder()
        Dim csSettings As clsSettings = clsSettings.LoadSettings(strConfig)
        csSettings.LogLevel = Valtatia.Logging.LogLevel.Error
        csSettings.SaveSettings()

        Dim strLogs As String = NewFolder()
        RunProgram("-service -configfolder """ & strConfig & """ -logfolder """ & strLogs & """")
        Dim strLog As String = ReadLogs(strLogs)
        Assert.Contains("LanlaTo starting up...", strLog)
        Assert.Contains("Loading settings...", strLog)
        Assert.DoesNotContain("Starting service", strLog)

        Dim strLogsGiven As String = NewFolder()
        RunProgram("-service -configfolder """ & strConfig & """ -logfolder """ & strLogsGiven & """ -loglevel info")
        Assert.Contains("Starting service", ReadLogs(strLogsGiven))
    End Sub

End Class
