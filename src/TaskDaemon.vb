' Brings a service daemon up once both configured SQL Server databases answer a trivial query. The
' constructor probes them at once and builds the processor on success. Otherwise it starts a
' 10-second timer whose Elapsed handler repeats the probe until startup succeeds, then discards
' the timer. Dispose tears down whichever of the timer and processor exist, and only runs its
' cleanup once.
Imports System
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Timers
Imports Valtatia.Logging

Public Class TaskDaemon
  Implements IDisposable
    Private m_empspProcessor As LanlaToServiceProcessor
    Private WithEvents m_tStartup As System.Timers.Timer
    Private m_blnDisposed As Boolean

    Public Sub New()
        Try
            Log.LogInfo("Deamon starting. Attempting immediate start...")

            If TestDatabasesOnline() Then

                Log.LogInfo("Connection to all databases succeeded; completing startup process")
                PerformStartup()
            Else
                Log.LogInfo("Connection to database failed - will continue to try every 10 seconds until connection established.")
                ' The interval is in milliseconds. The field is declared WithEvents, so assigning
                ' it is enough to attach the Elapsed handler.
                Me.m_tStartup = New System.Timers.Timer(10000)
                Me.m_tStartup.Start()
            End If
        Catch ex As Exception
            Log.LogError("Failed to start MP Service", ex)
            ' Errors are logged and rethrown, so a failure here aborts construction of the daemon.
            Throw
        End Try
    End Sub
    Private Sub m_tStartup_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles m_tStartup.Elapsed

        Dim blnComplete As Boolean
        Try
            ' Stopping first keeps the timer from raising another Elapsed while this probe, which
            ' can take several seconds, is still running.
            Me.m_tStartup.Stop()

            If TestDatabasesOnline() Then
                Log.LogInfo("Connection to all databases succeeded; completing startup process.")
                Me.PerformStartup()
                blnComplete = True
            Else
                Log.LogInfo("Connection to database failed - will continue to try every 10 seconds until connection established.")
                blnComplete = False
            End If
        Catch ex As Exception
            ' A failure inside PerformStartup leaves blnComplete False, so the Finally block
            ' schedules another attempt.
            Log.LogError("Failed to complete startup process.", ex)
        Finally
            If Not blnComplete Then
                Me.m_tStartup.Start()
            Else
                Me.m_tStartup.Dispose()
                Me.m_tStartup = Nothing
            End If
        End Try
    End Sub
    Private Function TestDatabasesOnline() As Boolean
        Try
            Dim cscPCS As New SqlConnectionStringBuilder(g_Settings.ConnectionStringPCS)
            ' No retries and a 5-second connect timeout keep each connection attempt short when a
            ' server is unreachable.
            cscPCS.ConnectRetryCount = 0
            cscPCS.ConnectTimeout = 5
            Using cn As New SqlConnection(cscPCS.ConnectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT 1", cn)
                    cmd.ExecuteScalar()
                End Using
                cn.Close()
            End Using

            ' The SMS database is only probed after the PCS probe succeeded. Any exception from
            ' either step makes the whole test return False.
            Dim cscSMS As New SqlConnectionStringBuilder(g_Settings.ConnectionStringSMS)
            cscSMS.ConnectRetryCount = 0
            cscSMS.ConnectTimeout = 5
            Using cn As New SqlConnection(cscSMS.ConnectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT 1", cn)
                    cmd.ExecuteScalar()
                End Using
                cn.Close()
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub PerformStartup()
        ' Runs only after both databases answered the probe, so the processor is created when they
        ' are reachable.
        Me.m_empspProcessor = New LanlaToServiceProcessor
    End Sub

#Region "IDisposable Implementation"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.m_blnDisposed Then
            ' If disposing equals true, dispose all managed
            ' and unmanaged resources.
            If disposing Then
                ' Dispose managed resources.
                If Not Me.m_tStartup Is Nothing Then
                    Me.m_tStartup.Stop()
                    Me.m_tStartup.Dispose()
                    Me.m_tStartup = Nothing
                End If

                If Not Me.m_empspProcessor Is Nothing Then
                    Me.m_empspProcessor.Dispose()
                    Me.m_empspProcessor = Nothing
                End If

                Log.LogInfo("Service daemon stopped")
            End If

            ' Note that this is not thread safe.
            Me.m_blnDisposed = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
