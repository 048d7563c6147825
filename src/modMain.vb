' Starts the program: parses the command line, sets up file logging, loads settings, then runs as
' a Windows service, a configuration form or a debug form. Logging begins at the command-line
' level or Info. It then takes the settings' level unless one was given on the command line.
' g_Settings and g_strComputerName are filled before any mode starts, so the service and forms can
' read them. A helper also removes temp entries whose paths contain rpt.
Imports System.IO
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports Valtatia.Logging

Module modMain

    Private m_fllFileLog As FileLogListener

    Public g_Settings As clsSettings
    Public g_strComputerName As String

    ''' <summary>
    ''' STAThread is required for the Windows Forms dialogs run by the config and debug modes.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        Dim cloOptions As CommandLineOptions
        Try
            ' Bad options print their message and end the program before any logging exists.
            cloOptions = ParseCommandLine()
        Catch ex As Exception
            Console.Error.WriteLine("ERROR: " & ex.Message)
            Exit Sub
        End Try

        If cloOptions.ShowUsage Then
            Console.WriteLine("Command line options:")
            Console.WriteLine("    -service                 Start as a Windows service (default)")
            Console.WriteLine("    -config                  Show configuration dialog")
            Console.WriteLine("    -debug                   Show debug dialog")
            Console.WriteLine("    -configfolder <folder>   Override the service configuration folder")
            Console.WriteLine("    -logfolder <folder>      Override the service log folder")
            Exit Sub
        End If

        ' Settings are not loaded yet, so only a command-line level or Info applies here.
        m_fllFileLog = New FileLogListener(If(cloOptions.LogLevel, LogLevel.Info), cloOptions.LogFolder, "Log")
        Log.AddListener(m_fllFileLog)
        Log.LogInfo("LanlaTo starting up...")
        Log.LogInfo("Loading settings...")
        g_Settings = clsSettings.LoadSettings(cloOptions.ConfigFolder)
        ' A level given on the command line wins over the one in the settings file.
        m_fllFileLog.MinLogLevel = If(cloOptions.LogLevel, g_Settings.LogLevel)
        g_strComputerName = SystemInformation.ComputerName
        Select Case cloOptions.ApplicationMode
            Case CommandLineOptions.ApplicationModeEnum.Service
                Log.LogInfo("Starting service")
                ' Blocks until the service stops.
                System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New LanlaToService})
                Log.LogInfo("Service exited")
            Case CommandLineOptions.ApplicationModeEnum.Config
                Log.LogInfo("Starting configuration")
                Application.EnableVisualStyles()
                Using frmConfig As New frmConfig
                    ' Blocks until the form closes; the Using block then disposes it.
                    Application.Run(frmConfig)
                End Using
                Log.LogInfo("Configuration exited")
            Case CommandLineOptions.ApplicationModeEnum.Debug
                Log.LogInfo("Starting debug console")
                Application.EnableVisualStyles()
                Using frmDebug As New frmDebug
                    Application.Run(frmDebug)
                End Using
                Log.LogInfo("Debug console exited")
        End Select
    End Sub
    ''' <summary>
    ''' Skips index 0, the program path. Options are case-insensitive and accept - or /. Later mode
    ''' flags override earlier ones, so -config -debug gives Debug, and unknown arguments are
    ''' ignored. A help flag returns at once, discarding the rest.
    ''' </summary>
    Private Function ParseCommandLine() As CommandLineOptions
        Dim cloOutput As New CommandLineOptions
        Dim strArgs() As String = Environment.GetCommandLineArgs
        For intPos As Integer = 1 To strArgs.Length - 1
            If strArgs(intPos).ToLower = "-?" OrElse strArgs(intPos).ToLower = "/?" Then
                cloOutput.ShowUsage = True
                Return cloOutput
            ElseIf strArgs(intPos).ToLower = "-service" OrElse strArgs(intPos).ToLower = "/service" Then
                cloOutput.ApplicationMode = CommandLineOptions.ApplicationModeEnum.Service
            ElseIf strArgs(intPos).ToLower = "-config" OrElse strArgs(intPos).ToLower = "/config" Then
                cloOutput.ApplicationMode = CommandLineOptions.ApplicationModeEnum.Config
            ElseIf strArgs(intPos).ToLower = "-debug" OrElse strArgs(intPos).ToLower = "/debug" Then
                cloOutput.ApplicationMode = CommandLineOptions.ApplicationModeEnum.Debug
            ElseIf strArgs(intPos).ToLower = "-configfolder" OrElse strArgs(intPos).ToLower = "/configfolder" Then
                ' Value options consume the next argument; if none follows, the
                ' ApplicationException is caught and printed by Main.
                If intPos + 1 < strArgs.Length Then
                    intPos += 1
                    cloOutput.ConfigFolder = strArgs(intPos)
                Else
                    Throw New ApplicationException("Missing parameter for command line option ""configfolder""")
                End If
            ElseIf strArgs(intPos).ToLower = "-logfolder" OrElse strArgs(intPos).ToLower = "/logfolder" Then
                If intPos + 1 < strArgs.Length Then
                    intPos += 1
                    cloOutput.LogFolder = strArgs(intPos)
                Else
                    Throw New ApplicationException("Missing parameter for command line option ""logfolder""")
                End If
            ElseIf strArgs(intPos).ToLower = "-loglevel" OrElse strArgs(intPos).ToLower = "/loglevel" Then
                If intPos + 1 < strArgs.Length Then
                    intPos += 1
                    ' Names are matched ignoring case; an unknown name throws and is reported by
                    ' Main.
                    cloOutput.LogLevel = [Enum].Parse(GetType(LogLevel), strArgs(intPos), True)
                Else
                    Throw New ApplicationException("Missing parameter for command line option ""loglevel""")
                End If
            End If
        Next
        Return cloOutput
    End Function
    Private Class CommandLineOptions
        Public Enum ApplicationModeEnum
            Service
            Config
            Debug
        End Enum
        Public Property ShowUsage As Boolean = False
        Public Property ApplicationMode As ApplicationModeEnum = ApplicationModeEnum.Service
        ''' <summary>
        ''' Nothing means no level was given, which lets the settings file decide.
        ''' </summary>
        Public Property LogLevel As LogLevel?
        ''' <summary>
        ''' Defaults lie under the machine-wide application data folder, shared by every user.
        ''' </summary>
        Public Property ConfigFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Valtatia Pty Ltd", "Mobile Printing Service")
        Public Property LogFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Valtatia Pty Ltd", "Mobile Printing Service", "Logs")
    End Class

    ''' <summary>
    ''' Deletes files and then folders directly inside TEMP whose full path contains rpt; a failure
    ''' on one entry is swallowed and the next is tried.
    ''' </summary>
    Public Function DeleteCrystalTempFiles() As String
        Dim strFile As String
        For Each strFile In Directory.GetFiles(Environment.GetEnvironmentVariable("TEMP"))
            Try
                If InStr(strFile, "rpt") > 0 Then
                    File.Delete(strFile)
                End If
            Catch
            End Try
        Next strFile
        For Each strFile In Directory.GetDirectories(Environment.GetEnvironmentVariable("TEMP"))
            Try
                ' Directory.Delete without the recursive flag only removes empty folders;
                ' non-empty ones throw and are skipped.
                If InStr(strFile, "rpt") > 0 Then
                    Directory.Delete(strFile)
                End If
            Catch
            End Try
        Next strFile
    End Function

End Module
