Imports System.Net
Imports System.Net.Sockets
Imports LanlaTo.Tests.ProcessingTests

''' <summary>
''' Service mode: TaskDaemon waiting for the databases, and the service under mono-service.
''' </summary>
Public Class ServiceTests

    Private Shared Function StartProcess(ByVal strFile As String, ByVal strArguments As String) As Process
        ' UseShellExecute must be False for EnvironmentVariables to apply. TEMP is set to the temp
        ' path the tests themselves use.
        Dim psiStart As New ProcessStartInfo(strFile, strArguments) With {.UseShellExecute = False}
        psiStart.EnvironmentVariables("TEMP") = Path.GetTempPath()
        Return Process.Start(psiStart)
    End Function

    ''' <summary>
    ''' A second SQL Server stand-in on its own port and data folder, from the build that .ci/run
    ''' starts the first one from.
    ''' </summary>
    Private Shared Function StartSqlServer(ByVal strPort As String) As Process
        ' Walks up parent folders from the program's folder until one contains stubs/SqlServer.
        Dim diFolder As New DirectoryInfo(Path.GetDirectoryName(ExePath))
        Do Until Directory.Exists(Path.Combine(diFolder.FullName, "stubs", "SqlServer"))
            diFolder = diFolder.Parent
        Loop
        Dim strDll As String = Directory.GetFiles(Path.Combine(diFolder.FullName, "stubs", "SqlServer", "bin"), "SqlServer.dll", SearchOption.AllDirectories).First()
        ' The DLL path and the fresh data folder are quoted because they may contain spaces.
        Return StartProcess("dotnet", """" & strDll & """ " & strPort & " """ & NewFolder() & """")
    End Function

    Private Shared Function FreePort() As String
        ' Port 0 lets the system pick a free port. The listener is stopped at once so the server
        ' started later can bind it.
        Dim tlListener As New TcpListener(IPAddress.Loopback, 0)
        tlListener.Start()
        Dim intPort As Integer = DirectCast(tlListener.LocalEndpoint, IPEndPoint).Port
        tlListener.Stop()
        Return intPort.ToString()
    End Function

    <Fact>
    Public Sub TaskDaemonWaitsForTheDatabasesThenPrints()
        Dim strPort As String = FreePort()
        ' Nothing listens on the port yet, so the first connection attempts fail. A
        ' PollingIntervalMS of -2 makes the processor refuse to start once the databases are
        ' reachable.
        g_Settings = New clsSettings With {.ConnectionStringPCS = ConnectionString("PCS", strPort), .ConnectionStringSMS = ConnectionString("SMS", strPort), .PollingIntervalMS = -2}
        Using lcLog As New LogCapture(), tdDaemon As New TaskDaemon()
            ' The connection failure is logged during TaskDaemon construction, before any server
            ' exists.
            Assert.Contains("Connection to database failed - will continue to try every 10 seconds until connection established.", lcLog.Text())

            Dim prServer As Process = StartSqlServer(strPort)
            Try
                ' Polls until the new server accepts connections and the tables exist;
                ' SqlExceptions during its startup count as not ready.
                Assert.True(WaitFor(Function()
                                        Try
                                            Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)
                                                scConnection.Open()
                                                PrintJob.UpdateSQLTables(scConnection)
                                            End Using
                                            Return True
                                        Catch exNotYet As SqlClient.SqlException
                                            Return False
                                        End Try
                                    End Function))
                ' The processor refuses a negative interval: the failed start is logged and retried.
                Assert.True(WaitFor(Function() lcLog.Text().Contains("Failed to complete startup process."), 30000))
                ' A valid interval lets the next startup retry succeed and poll every 500 ms.
                g_Settings.PollingIntervalMS = 500
                Dim gJob As Guid = AddJob(AddPrinter("Dock 1"), AddLabelType("item.doc", "SELECT 1 AS [A]"))

                Assert.True(WaitFor(Function() JobState(gJob) <> "PENDING", 60000))
                Assert.Equal("Unknown label format extension.", JobState(gJob))
                Assert.Contains("Connection to all databases succeeded; completing startup process.", lcLog.Text())
                ' Disposed explicitly so the stop message can be asserted; the Using disposes it
                ' again at its end.
                tdDaemon.Dispose()
                Assert.Contains("Service daemon stopped", lcLog.Text())
            Finally
                ' The server is killed in Finally so it does not outlive the test.
                prServer.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ServicePrintsAPendingJobAndStopsOnSigterm()
        UseNewDatabases()
        File.WriteAllText(Path.Combine(g_Settings.LabelPath, "note.rpt"), "Delivery note {Code}")
        Dim gJob As Guid = AddJob(AddPrinter("Dock 1"), AddLabelType("note.rpt", "SELECT @Code AS [Code]"))
        ' The service process reads these settings from the folder given by -configfolder.
        g_Settings.SaveSettings()
        Dim strLogs As String = NewFolder()
        ' -l puts the lock file in a fresh folder, and -d sets the working directory. --no-daemon
        ' keeps mono-service in the foreground so this Process tracks the service itself.
        Dim strArguments As String = "-l:""" & Path.Combine(NewFolder(), "lock") & """ -d:""" & Path.GetDirectoryName(ExePath) & """ --no-daemon """ & ExePath & """ -service -configfolder """ & g_Settings.SettingsFolder & """ -logfolder """ & strLogs & """ -loglevel Debug"

        Using prService As Process = StartProcess("mono-service", strArguments)
            Try
                Assert.True(WaitFor(Function() JobState(gJob) <> "PENDING", 60000))
                ' The separate process uses the real machine name, not TESTPC, and the case is
                ' ignored.
                Assert.Equal("PRINTED by " & Environment.MachineName, JobState(gJob), ignoreCase:=True)
            Finally
                ' SIGTERM is sent through the kill command. The service then gets 30 seconds to
                ' exit before the test fails.
                Process.Start("kill", "-TERM " & prService.Id).WaitForExit()
                Assert.True(prService.WaitForExit(30000), "the service did not stop on SIGTERM")
            End Try
        End Using
        ' Logs are read only after the process exits, so the stop entry has been written.
        Dim strLog As String = ReadLogs(strLogs)
        Assert.Contains("Polling for new labels...", strLog)
        Assert.Contains("Service daemon stopped", strLog)
    End Sub

End Class
