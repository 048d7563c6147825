''' <summary>
''' Lets the user edit the shared g_Settings object in a property grid bound when the form loads. OK
''' writes the settings with SaveSettings and closes; Cancel closes without saving, but the grid
''' edits g_Settings itself, so values changed before Cancel stay on that object. Printers and
''' Labels open modal child dialogs owned by this form and dispose each one when it closes.
''' </summary>
Public Class frmConfig

    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pgConfig.SelectedObject = g_Settings
    End Sub

    Private Sub butOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOk.Click
        g_Settings.SaveSettings()
        Me.Close()
    End Sub

    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        Me.Close()
    End Sub

    Private Sub butPrinters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butPrinters.Click
        Using frPrinters As New frmPrinters()
            frPrinters.ShowDialog(Me)
        End Using
    End Sub

    Private Sub butLabels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butLabels.Click
        Using frLabels As New frmLabels()
            frLabels.ShowDialog(Me)
        End Using
    End Sub
End Class
