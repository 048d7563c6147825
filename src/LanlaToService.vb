''' <summary>
''' Service that creates a TaskDaemon on start; on stop it disposes the daemon and clears the field,
''' so a second stop does nothing.
''' </summary>
Public Class LanlaToService
    Private m_tsTaskDaemon As TaskDaemon

    Protected Overrides Sub OnStart(ByVal args() As String)
        m_tsTaskDaemon = New TaskDaemon()
    End Sub

    Protected Overrides Sub OnStop()
        If Not m_tsTaskDaemon Is Nothing Then
            m_tsTaskDaemon.Dispose()
            m_tsTaskDaemon = Nothing
        End If
    End Sub
End Class
