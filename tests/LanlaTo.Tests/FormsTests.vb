Imports System.Windows.Forms
Imports LanlaTo.Tests.ProcessingTests

''' <summary>
''' The debug console and the configuration dialogs under Xvfb, driven by PerformClick. A dialog
''' that the program opens modally is worked through Application.Idle while it is open.
''' </summary>
Public Class FormsTests

    ''' <summary>
    ''' Runs the action once on the first open form of type T, from the modal loop that shows it.
    ''' </summary>
    Private Shared Sub WhenOpen(Of T As Form)(ByVal actOnForm As Action(Of T))
        Dim ehIdle As EventHandler = Nothing
        ehIdle = Sub(sender, e)
                     ' The handler runs on every Idle, so it keeps returning until a form of type
                     ' T exists and is visible, which happens only once the modal loop has shown
                     ' it.
                     Dim frmOpen As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                     If frmOpen Is Nothing OrElse Not frmOpen.Visible Then Return
                     ' Unsubscribing before the action runs keeps it to a single run, even when
                     ' the action's clicks raise Idle again or open the same dialog type once
                     ' more.
                     RemoveHandler Application.Idle, ehIdle
                     actOnForm(frmOpen)
                 End Sub
        ' The caller must register this before the click that opens the dialog, because that click
        ' does not return until the modal dialog has closed.
        AddHandler Application.Idle, ehIdle
    End Sub

    ''' <summary>
    ''' Sets a control's value and validates the form's controls, as leaving the control does.
    ''' </summary>
    Private Shared Sub Edit(ByVal ctlControl As Control, ByVal strProperty As String, ByVal objValue As Object)
        ' CallByName sets the named property late bound, so one helper serves Text, Checked, Value
        ' and SelectedIndex; a wrong property name fails only at run time.
        CallByName(ctlControl, strProperty, CallType.Let, objValue)
        ' The control must sit on a form: FindForm returns Nothing otherwise and this call throws.
        ctlControl.FindForm().ValidateChildren()
    End Sub

    <Fact>
    Public Sub DebugConsoleStartLogsOnScreenAndStopEndsPolling()
        ' UseNewDatabases, AddLabelType, AddPrinter, AddJob, WaitFor and JobState come from the
        ' statically imported ProcessingTests.
        UseNewDatabases()
        Dim intType As Integer = AddLabelType("item.doc", "SELECT 1 AS [A]")
        Dim intPrinter As Integer = AddPrinter("Dock 1")
        Dim gFirst As Guid = AddJob(intPrinter, intType)
        Using frmDebug As New frmDebug()
            frmDebug.Show()
            frmDebug.butStart.PerformClick()
            ' The job leaving PENDING shows that Start began polling.
            Assert.True(WaitFor(Function() JobState(gFirst) <> "PENDING"))
            ' "Printing 1 labels..." is logged on the polling thread.
            Assert.True(WaitFor(Function() frmDebug.ScreenLogListener1.Items.Cast(Of String)().Any(Function(s) s.Contains("Printing 1 labels..."))))

            ' After Stop, the Start button is enabled again, and a job added now must stay
            ' PENDING.
            frmDebug.butStop.PerformClick()
            Assert.True(frmDebug.butStart.Enabled)
            Dim gAfterStop As Guid = AddJob(intPrinter, intType)
            ' The condition never turns true, so this call simply waits its whole timeout, giving
            ' a still-running poller time to pick up the job.
            WaitFor(Function() False, 2000)
            Assert.Equal("PENDING", JobState(gAfterStop))
        End Using
    End Sub

    <Fact>
    Public Sub ConfigOkSavesTheSettingsAndCancelDoesNot()
        g_Settings = clsSettings.LoadSettings(NewFolder())
        Using frmConfig As New frmConfig()
            frmConfig.Show()
            ' The property grid edits the global settings instance itself, not a copy, so the test
            ' can change g_Settings directly and skip the grid.
            Assert.Same(g_Settings, frmConfig.pgConfig.SelectedObject)
            g_Settings.LabelPath = "/saved"
            frmConfig.butOk.PerformClick()
            Assert.False(frmConfig.Visible)
        End Using
        ' Reloading from SettingsFolder reads the settings back from disk, so this proves OK saved
        ' them.
        Assert.Equal("/saved", clsSettings.LoadSettings(g_Settings.SettingsFolder).LabelPath)

        Using frmConfig As New frmConfig()
            frmConfig.Show()
            g_Settings.LabelPath = "/not saved"
            frmConfig.butCancel.PerformClick()
        End Using
        ' g_Settings still holds "/not saved" in memory, but the file keeps "/saved" because
        ' Cancel does not save.
        Assert.Equal("/saved", clsSettings.LoadSettings(g_Settings.SettingsFolder).LabelPath)
    End Sub

    <Fact>
    Public Sub PrintersCreateTablesAndOkWritesAddsEditsAndDeletes()
        ' The "N" format gives a GUID without hyphens, so each run gets its own database name and
        ' an empty database, which is why the first open shows no printers.
        g_Settings = New clsSettings With {.ConnectionStringPCS = ConnectionString("PCS" & Guid.NewGuid().ToString("N"))}
        Using frmConfig As New frmConfig()
            frmConfig.Show()
            WhenOpen(Of frmPrinters)(Sub(frmPrinters)
                                         Assert.Equal(0, frmPrinters.lbPrinters.Items.Count)
                                         ' The printer list must offer a device named PDF, which
                                         ' the later steps select.
                                         Assert.Contains("PDF", frmPrinters.cmbPrinterWindowsName.Items.Cast(Of String)())
                                         ' Two printers are added in one session; only Front is
                                         ' enabled.
                                         For Each strName As String In {"Front", "Back"}
                                             frmPrinters.butAdd.PerformClick()
                                             Edit(frmPrinters.txtPrinterName, "Text", strName)
                                             Edit(frmPrinters.txtPrinterDescription, "Text", "Dock " & strName)
                                             Edit(frmPrinters.cmbPrinterWindowsName, "Text", "PDF")
                                             Edit(frmPrinters.chkPrinterEnabled, "Checked", strName = "Front")
                                         Next
                                         frmPrinters.butOk.PerformClick()
                                     End Sub)
            frmConfig.butPrinters.PerformClick()

            WhenOpen(Of frmPrinters)(Sub(frmPrinters)
                                         ' The second open reloads from the database, so both
                                         ' printers were written, in the order they were added.
                                         Assert.Equal({"Front", "Back"}, frmPrinters.lbPrinters.Items.Cast(Of frmPrinters.PrinterEntry)().Select(Function(pe) pe.Name))
                                         ' Back, at index 1, is deleted first, so Front is still
                                         ' at index 0 when it is renamed.
                                         frmPrinters.lbPrinters.SelectedIndex = 1
                                         frmPrinters.butDelete.PerformClick()
                                         frmPrinters.lbPrinters.SelectedIndex = 0
                                         Edit(frmPrinters.txtPrinterName, "Text", "Front door")
                                         frmPrinters.butOk.PerformClick()
                                     End Sub)
            frmConfig.butPrinters.PerformClick()

            WhenOpen(Of frmPrinters)(Sub(frmPrinters)
                                         frmPrinters.butAdd.PerformClick()
                                         ' A printer that was added but not saved leaves Print
                                         ' label disabled; Close then discards it, as the single
                                         ' row found at the end shows.
                                         Assert.False(frmPrinters.butPrintLabel.Enabled, "an unsaved printer has no ID to print")
                                         frmPrinters.butClose.PerformClick()
                                     End Sub)
            frmConfig.butPrinters.PerformClick()
        End Using

        Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)
            scConnection.Open()
            Dim lstPrinters = frmPrinters.PrinterEntry.LoadPrinters(scConnection)
            Assert.Equal(1, lstPrinters.Count)
            ' Front keeps ID 1 after the rename, so the rename updated its row instead of
            ' inserting a new one.
            Assert.Equal(1, lstPrinters(0).ID)
            Assert.Equal("Front door", lstPrinters(0).Name)
            Assert.Equal("Dock Front", lstPrinters(0).Description)
            Assert.Equal("PDF", lstPrinters(0).WindowsName)
            Assert.True(lstPrinters(0).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub PrintLabelPrintsTheSavedPrintersTestLabel()
        UseNewDatabases()
        AddPrinter("Dock 1")
        ' The count taken before printing lets the later wait detect one new PDF.
        Dim intPdfs As Integer = PdfCount()
        Dim tlLabel As Neodynamic.SDK.Printing.ThermalLabel = Nothing
        Using frmPrinters As New frmPrinters()
            frmPrinters.Show()
            WhenOpen(Of frmPrintLabel)(Sub(frmPrintLabel)
                                           ' The dialog shows the saved printer's device, PDF.
                                           Assert.Equal("PDF", frmPrintLabel.lblPrinterDevice.Text)
                                           frmPrintLabel.nudWidth.Value = 50
                                           frmPrintLabel.nudHeight.Value = 30
                                           frmPrintLabel.cmbLabelOrientation.SelectedIndex = 1
                                           ' CreateLabel is private, so it is called through
                                           ' reflection; it builds the label from the width,
                                           ' height and orientation just set, and the result is
                                           ' kept for the check after the dialog closes.
                                           tlLabel = GetType(frmPrintLabel).GetMethod("CreateLabel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmPrintLabel, Nothing)
                                           frmPrintLabel.butPrint.PerformClick()
                                           frmPrintLabel.butCancel.PerformClick()
                                       End Sub)
            frmPrinters.butPrintLabel.PerformClick()
        End Using
        ' Every item's bottom edge, Y plus Height, must fall between 0 and the label's height once
        ' the orientation is changed.
        Assert.All(tlLabel.Items, Sub(itItem) Assert.InRange(itItem.Y + itItem.Height, 0, tlLabel.Height))
        ' The PDF may appear only after the dialog has closed, so the test waits up to 60000 for
        ' it.
        Assert.True(WaitFor(Function() PdfCount() > intPdfs, 60000), "no PDF was printed")
    End Sub

    ''' <summary>
    ''' A save that fails rolls back the deletes before it; OK again must delete them again.
    ''' </summary>
    <Fact>
    Public Sub DeletesRunAgainAfterARollbackAndAPrinterSavesWithoutDevice()
        UseNewDatabases()
        AddPrinter("Dock 1")
        AddLabelType("old.tl", "SELECT 1")
        Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)
            scConnection.Open()
            Dim pePrinter As frmPrinters.PrinterEntry = frmPrinters.PrinterEntry.LoadPrinters(scConnection).Single()
            Dim leLabel As frmLabels.LabelEntry = frmLabels.LabelEntry.LoadLabelTypes(scConnection).Single()
            ' The first pass deletes and rolls back, the second deletes again and commits, so the
            ' end state shows that the rolled-back deletes were run again.
            For Each blnCommit As Boolean In {False, True}
                Using stTransaction As SqlClient.SqlTransaction = scConnection.BeginTransaction()
                    pePrinter.Delete(scConnection, stTransaction)
                    leLabel.Delete(scConnection, stTransaction)
                    If blnCommit Then
                        ' Call is needed to invoke Save on a New expression as a statement; the
                        ' entry is saved with its defaults and no device.
                        Call New frmPrinters.PrinterEntry().Save(scConnection, stTransaction)
                        stTransaction.Commit()
                    Else
                        stTransaction.Rollback()
                    End If
                End Using
            Next
            ' Only the default-named printer remains, so the old printer's delete ran on the
            ' second pass.
            Assert.Equal({"New Printer"}, frmPrinters.PrinterEntry.LoadPrinters(scConnection).Select(Function(pe) pe.Name))
            Assert.Empty(frmLabels.LabelEntry.LoadLabelTypes(scConnection))
        End Using
    End Sub

    <Fact>
    Public Sub LabelsOkWritesEveryFieldAndDeletes()
        UseNewDatabases()
        AddLabelType("old.tl", "SELECT 1")
        Using frmConfig As New frmConfig()
            frmConfig.Show()
            WhenOpen(Of frmLabels)(Sub(frmLabels)
                                       Assert.Equal(1, frmLabels.lbLabelTypes.Items.Count)
                                       frmLabels.lbLabelTypes.SelectedIndex = 0
                                       ' The existing type is deleted before two new ones are
                                       ' added, so one OK must write both the delete and the
                                       ' inserts.
                                       frmLabels.butDelete.PerformClick()
                                       frmLabels.butAdd.PerformClick()
                                       Edit(frmLabels.txtLabelName, "Text", "Case")
                                       frmLabels.butAdd.PerformClick()
                                       Edit(frmLabels.txtLabelName, "Text", "Pallet")
                                       Edit(frmLabels.txtLabelFileName, "Text", "pallet.tl")
                                       ' Decimal literals match the type of NumericUpDown.Value.
                                       Edit(frmLabels.nudConnection, "Value", 1D)
                                       Edit(frmLabels.cmbLabelOrientation, "SelectedIndex", 3)
                                       Edit(frmLabels.nudPrintQuantity, "Value", 2D)
                                       Edit(frmLabels.txtLabelSql, "Text", "SELECT @ID AS [ID]")
                                       Edit(frmLabels.txtLabelSqlParamName, "Text", "@ID")
                                       ' The XSLT tab is selected so that its layout is checked as
                                       ' shown: the import button must sit below the XSLT box and
                                       ' inside the tab page.
                                       frmLabels.TabControl1.SelectedIndex = 1
                                       Assert.InRange(frmLabels.butLabelXsltImport.Bottom, frmLabels.txtLabelXslt.Bottom, frmLabels.TabPage2.ClientSize.Height)
                                       Edit(frmLabels.txtLabelXslt, "Text", LABEL_XSLT)
                                       Edit(frmLabels.chkLabelEnabled, "Checked", False)
                                       frmLabels.butOk.PerformClick()
                                   End Sub)
            frmConfig.butLabels.PerformClick()

            WhenOpen(Of frmLabels)(Sub(frmLabels)
                                       ' This rename is dropped by Close, so the names read back
                                       ' must still be Case and Pallet.
                                       Edit(frmLabels.txtLabelName, "Text", "Discarded")
                                       frmLabels.butClose.PerformClick()
                                   End Sub)
            frmConfig.butLabels.PerformClick()
        End Using

        Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)
            scConnection.Open()
            Dim lstLabels = frmLabels.LabelEntry.LoadLabelTypes(scConnection)
            Assert.Equal({"Case", "Pallet"}, lstLabels.Select(Function(le) le.Name))
            Dim leLabel As frmLabels.LabelEntry = lstLabels(1)
            ' With old.tl as the first row and Case the second, Pallet's ID of 3 shows that the
            ' deleted type's ID was not reused.
            Assert.Equal(3, leLabel.ID)
            Assert.Equal("Pallet", leLabel.Name)
            Assert.Equal("pallet.tl", leLabel.FileName)
            Assert.Equal(1, leLabel.ConnectionIndex)
            Assert.Equal(3, leLabel.Orientation)
            Assert.Equal(2, leLabel.Copies)
            Assert.Equal("SELECT @ID AS [ID]", leLabel.Sql)
            Assert.Equal("@ID", leLabel.SqlParamName)
            Assert.Equal(LABEL_XSLT, leLabel.Xslt)
            Assert.False(leLabel.Enabled)
        End Using
    End Sub

End Class
