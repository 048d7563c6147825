''' <summary>
''' Runs the label processor by hand for testing. Start creates a LanlaToServiceProcessor, whose
''' constructor starts its timer with no delay, so polling begins at once. Stop, or closing the
''' form, disposes it, which stops the timer. Start is disabled while a processor exists and
''' re-enabled only after disposal, so a second processor isn't created on top of a running one. The
''' config-path button shows the settings file location in a message box.
''' </summary>
Public Class frmDebug

    Private m_empspProcessor As LanlaToServiceProcessor

    Private Sub frmDebug_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If (Not m_empspProcessor Is Nothing) Then
            m_empspProcessor.Dispose()
            m_empspProcessor = Nothing
        End If
        butStart.Enabled = True
        butStop.Enabled = False
    End Sub

    Private Sub butStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStart.Click
        m_empspProcessor = New LanlaToServiceProcessor()

        butStart.Enabled = False
        butStop.Enabled = True
    End Sub

    Private Sub butStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStop.Click
        If (Not m_empspProcessor Is Nothing) Then
            m_empspProcessor.Dispose()
            m_empspProcessor = Nothing
        End If
        butStart.Enabled = True
        butStop.Enabled = False
    End Sub

    Private Sub butConfigPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butConfigPath.Click
        MsgBox(clsSettings.SettingsFile)
    End Sub

End Class
