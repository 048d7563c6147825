Imports System.Data.SqlClient
Imports Valtatia.Logging

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the SQL Server stand-in that .ci/run starts (port LANLATO_SQL_PORT,
''' default 14330), fresh databases per test, the built program run under mono, and a log capture.
''' </summary>
Public Module TestEnv

    ' CodeBase, since xunit runs a shadow copy of each assembly in a folder of its own.
    Public ReadOnly Property ExePath As String = New Uri(GetType(clsSettings).Assembly.CodeBase).LocalPath

    Public Function SqlPort() As String
        Return If(Environment.GetEnvironmentVariable("LANLATO_SQL_PORT"), "14330")
    End Function

    Public Function ConnectionString(ByVal strCatalog As String, Optional ByVal strPort As String = Nothing) As String
        Return "Data Source=127.0.0.1," & If(strPort, SqlPort()) & ";Initial Catalog=" & strCatalog & ";User ID=sa;Password=x"
    End Function

    Public Function NewFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "lanlato-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    ''' <summary>
    ''' Points g_Settings at two new databases on the stand-in, with the tables created.
    ''' </summary>
    Public Function UseNewDatabases() As clsSettings
        Dim strName As String = Guid.NewGuid().ToString("N")
        g_Settings = New clsSettings With {
            .SettingsFolder = NewFolder(),
            .ConnectionStringPCS = ConnectionString("PCS" & strName),
            .ConnectionStringSMS = ConnectionString("SMS" & strName),
            .LabelPath = NewFolder(),
            .PollingIntervalMS = 500}
        g_strComputerName = "TESTPC"
        Using scConnection As New SqlConnection(g_Settings.ConnectionStringPCS)
            scConnection.Open()
            PrintJob.UpdateSQLTables(scConnection)
        End Using
        Return g_Settings
    End Function

    ''' <summary>
    ''' Runs one statement with @p0, @p1, ... bound to the values and returns the first value.
    ''' </summary>
    Public Function Sql(ByVal strConnection As String, ByVal strSql As String, ParamArray arrValues() As Object) As Object
        Using scConnection As New SqlConnection(strConnection)
            scConnection.Open()
            Using scCommand As New SqlCommand(strSql, scConnection)
                For intIndex As Integer = 0 To arrValues.Length - 1
                    scCommand.Parameters.AddWithValue("@p" & intIndex, If(arrValues(intIndex), DBNull.Value))
                Next
                Return scCommand.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs the built program under mono and waits for it to end.
    ''' </summary>
    Public Function RunProgram(ByVal strArguments As String, Optional ByVal strHost As String = "mono", Optional ByVal intTimeoutMS As Integer = 60000) As (ExitCode As Integer, Output As String, [Error] As String)
        Dim psiStart As New ProcessStartInfo(strHost, """" & ExePath & """ " & strArguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psiStart.EnvironmentVariables("TEMP") = Path.GetTempPath()
        Using prProcess As Process = Process.Start(psiStart)
            Dim tskOutput = prProcess.StandardOutput.ReadToEndAsync()
            Dim tskError = prProcess.StandardError.ReadToEndAsync()
            If Not prProcess.WaitForExit(intTimeoutMS) Then prProcess.Kill()
            prProcess.WaitForExit()
            Return (prProcess.ExitCode, tskOutput.Result, tskError.Result)
        End Using
    End Function

    Public Function ReadLogs(ByVal strFolder As String) As String
        If Not Directory.Exists(strFolder) Then Return String.Empty
        Return String.Join(Environment.NewLine, Directory.GetFiles(strFolder).Select(Function(f) File.ReadAllText(f)))
    End Function

    ''' <summary>
    ''' Waits up to the timeout for the condition, pumping Windows Forms messages meanwhile.
    ''' </summary>
    Public Function WaitFor(ByVal fnCondition As Func(Of Boolean), Optional ByVal intTimeoutMS As Integer = 20000) As Boolean
        Dim swWatch As Stopwatch = Stopwatch.StartNew()
        Do Until fnCondition()
            If swWatch.ElapsedMilliseconds > intTimeoutMS Then Return False
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

End Module

''' <summary>
''' Collects the log entries written while it is registered.
''' </summary>
Public Class LogCapture
    Implements ILogListener, IDisposable

    Private ReadOnly m_lstEntries As New List(Of String)

    Public Sub New()
        Log.AddListener(Me)
    End Sub

    Public Sub WriteEntry(llLevel As LogLevel, strMessage As String, exError As Exception) Implements ILogListener.WriteEntry
        SyncLock m_lstEntries
            m_lstEntries.Add(llLevel.ToString() & " " & strMessage & If(exError Is Nothing, "", " " & exError.Message))
        End SyncLock
    End Sub

    Public Function Text() As String
        SyncLock m_lstEntries
            Return String.Join(Environment.NewLine, m_lstEntries)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Log.RemoveListener(Me)
    End Sub
End Class
