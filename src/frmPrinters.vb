' A dialog that lists the label printer rows of a SQL Server table, lets the user add, edit and
' delete them, and writes every change back in one transaction when OK is pressed. On load all
' rows become PrinterEntry objects in a BindingList that feeds the list box, and the Windows-name
' combo is filled with the installed printers. Selecting an entry rebinds the detail controls to
' it through CurrentPrinter, so edits go straight into that entry. Deletions are only queued until
' OK, where the queued deletes run before the saves of the remaining entries, and any failure
' rolls back the whole batch and keeps the dialog open.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Public Class frmPrinters

    ''' <summary>
    ''' One row of the printer table. Each property setter raises PropertyChanged with its own name,
    ''' which is what the control bindings and the BindingList listen to.
    ''' </summary>
    Public Class PrinterEntry
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Nothing until the row exists in the database; Save fills it from the new identity value.
        ''' </summary>
        Private m_intID As Integer? = Nothing
        Public Property ID As Integer?
            Get
                Return Me.m_intID
            End Get
            Set(value As Integer?)
                Me.m_intID = value

                Me.NotifyChanged("ID")
            End Set
        End Property

        ''' <summary>
        ''' Default name that a newly added entry shows in the list box.
        ''' </summary>
        Private m_strName As String = "New Printer"
        Public Property Name As String
            Get
                Return Me.m_strName
            End Get
            Set(value As String)
                Me.m_strName = value

                Me.NotifyChanged("Name")
            End Set
        End Property

        Private m_strDescription As String = String.Empty
        Public Property Description As String
            Get
                Return Me.m_strDescription
            End Get
            Set(value As String)
                Me.m_strDescription = value

                Me.NotifyChanged("Description")
            End Set
        End Property

        Private m_strWindowsName As String = String.Empty
        Public Property WindowsName As String
            Get
                Return Me.m_strWindowsName
            End Get
            Set(value As String)
                Me.m_strWindowsName = value

                Me.NotifyChanged("WindowsName")
            End Set
        End Property

        Private m_blnEnabled As Boolean = False
        Public Property Enabled As Boolean
            Get
                Return Me.m_blnEnabled
            End Get
            Set(value As Boolean)
                Me.m_blnEnabled = value

                Me.NotifyChanged("Enabled")
            End Set
        End Property

        Private m_strNotes As String = String.Empty
        Public Property Notes As String
            Get
                Return Me.m_strNotes
            End Get
            Set(value As String)
                Me.m_strNotes = value

                Me.NotifyChanged("Notes")
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Writes the fields directly, so building an entry from a database row raises no
        ''' PropertyChanged.
        ''' </summary>
        Public Sub New(ByVal intID As Integer, ByVal strName As String, ByVal strDescription As String, ByVal strWindowsName As String, ByVal blnEnabled As Boolean, ByVal strNotes As String)
            Me.m_intID = intID
            Me.m_strName = strName
            Me.m_strDescription = strDescription
            Me.m_strWindowsName = strWindowsName
            Me.m_blnEnabled = blnEnabled
            Me.m_strNotes = strNotes
        End Sub

        ''' <summary>
        ''' Reads every row over a connection that must already be open. The column ordinals in the
        ''' loop follow the SELECT order, so changing the column list means changing the indices
        ''' too.
        ''' </summary>
        Public Shared Function LoadPrinters(ByVal scConnection As SqlConnection) As List(Of PrinterEntry)
            Dim lstReturn As New List(Of PrinterEntry)

            Dim strSQL As String = "SELECT [MobileLabelPrinterID], [Name], [Description], [WindowsName], [Enabled], [Notes]" & vbNewLine & _
                "FROM [MobileLabelPrinters]"

            Using scCommand As New SqlCommand(strSQL, scConnection),
                    sdrReader As SqlDataReader = scCommand.ExecuteReader()
                Try
                    Do While sdrReader.Read()
                        lstReturn.Add(New PrinterEntry(CInt(sdrReader.Item(0)), CStr(sdrReader.Item(1)), CStr(sdrReader.Item(2)), CStr(sdrReader.Item(3)), CBool(sdrReader.Item(4)), CStr(sdrReader.Item(5))))
                    Loop
                Finally
                    sdrReader.Close()
                End Try
            End Using

            Return lstReturn
        End Function

        ''' <summary>
        ''' Update first, insert second. An entry with an ID is updated by key, and if that matched
        ''' no row, or the entry had no ID, a new row is inserted and the entry takes the new ID.
        ''' For example, if an earlier attempt inserted ID 7 and was rolled back, the UPDATE now
        ''' finds no row 7, so the entry is inserted again and gets a fresh ID.
        ''' </summary>
        Public Sub Save(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
            Dim strSQL As String
            Dim intResult As Integer

            If Me.m_intID.HasValue Then
                strSQL = "UPDATE [MobileLabelPrinters]" & vbNewLine & _
                    "SET [Name] = @Name, [Description] = @Description, [WindowsName] = @WindowsName, [Enabled] = @Enabled, [Notes] = @Notes" & vbNewLine & _
                    "WHERE [MobileLabelPrinterID] = @ID"

                Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
                    scCommand.Parameters.Add("@ID", SqlDbType.Int).Value = Me.m_intID.Value
                    scCommand.Parameters.Add("@Name", SqlDbType.NVarChar).Value = Me.m_strName
                    scCommand.Parameters.Add("@Description", SqlDbType.NVarChar).Value = Me.m_strDescription
                    scCommand.Parameters.Add("@WindowsName", SqlDbType.NVarChar).Value = Me.m_strWindowsName
                    scCommand.Parameters.Add("@Enabled", SqlDbType.Bit).Value = Me.m_blnEnabled
                    scCommand.Parameters.Add("@Notes", SqlDbType.NVarChar).Value = Me.m_strNotes

                    intResult = scCommand.ExecuteNonQuery()
                End Using
            End If

            ' intResult keeps its default of 0 when no UPDATE ran, so an entry that was never
            ' saved always comes here.
            If intResult = 0 Then
                strSQL = "INSERT INTO [MobileLabelPrinters] ([Name], [Description], [WindowsName], [Enabled], [Notes])" & vbNewLine & _
                    "VALUES (@Name, @Description, @WindowsName, @Enabled, @Notes);" & vbNewLine & _
                    "SELECT SCOPE_IDENTITY();"

                Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
                    scCommand.Parameters.Add("@Name", SqlDbType.NVarChar).Value = Me.m_strName
                    scCommand.Parameters.Add("@Description", SqlDbType.NVarChar).Value = Me.m_strDescription
                    scCommand.Parameters.Add("@WindowsName", SqlDbType.NVarChar).Value = Me.m_strWindowsName
                    scCommand.Parameters.Add("@Enabled", SqlDbType.Bit).Value = Me.m_blnEnabled
                    scCommand.Parameters.Add("@Notes", SqlDbType.NVarChar).Value = Me.m_strNotes

                    ' SCOPE_IDENTITY returns a numeric value, which CInt converts. The field is
                    ' written instead of the property, so no PropertyChanged is raised for the new
                    ' ID.
                    Me.m_intID = CInt(scCommand.ExecuteScalar())
                End Using
            End If
        End Sub

        Public Sub Delete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
            If Me.m_intID.HasValue Then
                Dim strSQL As String = "DELETE FROM [MobileLabelPrinters]" & vbNewLine & _
                    "WHERE [MobileLabelPrinterID] = @ID"

                Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
                    scCommand.Parameters.Add("@ID", SqlDbType.Int).Value = Me.m_intID.Value

                    scCommand.ExecuteNonQuery()
                End Using

                ' The ID stays, so OK pressed again after a rolled-back save deletes the row again.
                ' An entry that was never saved has no ID and needs no SQL.
            End If
        End Sub

        ''' <summary>
        ''' CallerMemberName would supply the calling member's name, but every caller here passes
        ''' the name explicitly.
        ''' </summary>
        Private Sub NotifyChanged(<CallerMemberName()> Optional ByVal strProperty As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strProperty))
        End Sub
    End Class

    ''' <summary>
    ''' Entries that OK will save, and the data source of the list box.
    ''' </summary>
    Private m_blPrinters As BindingList(Of PrinterEntry)
    ''' <summary>
    ''' Entries removed by Delete. They stay in memory until OK runs their DELETE statements.
    ''' </summary>
    Private m_lstDeletedPrinters As List(Of PrinterEntry)

    Private Sub frmPrinters_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.m_lstDeletedPrinters = New List(Of PrinterEntry)
        Me.m_blPrinters = New BindingList(Of PrinterEntry)

        Try
            Using scConnection As New SqlConnection(g_Settings.ConnectionStringPCS)
                scConnection.Open()

                ' Runs on the same open connection before the printers are read.
                PrintJob.UpdateSQLTables(scConnection)

                For Each peEntry As PrinterEntry In PrinterEntry.LoadPrinters(scConnection)
                    Me.m_blPrinters.Add(peEntry)
                Next peEntry

                scConnection.Close()
            End Using
        Catch exError As Exception
            ' On any load failure the form closes, and the combo and list box are never filled.
            MsgBox("Failed to load printers." & vbNewLine & vbNewLine & _
                   exError.GetType.Name & ": " & exError.Message, _
                   MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, _
                   "Error")

            Me.Close()
            Exit Sub
        End Try

        ' The combo offers the names of the installed Windows printers. Its bound Text can still
        ' hold a stored name that is not installed.
        For Each strPrinterName As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbPrinterWindowsName.Items.Add(strPrinterName)
        Next strPrinterName

        lbPrinters.DataSource = Me.m_blPrinters
        ' Renames show up in the list because the BindingList passes on each entry's
        ' PropertyChanged as a list change.
        lbPrinters.DisplayMember = "Name"
    End Sub

    Private m_peCurrentPrinter As PrinterEntry
    ''' <summary>
    ''' Setting the same entry again does nothing. Any other value clears and blanks every detail
    ''' control and then binds them to the new entry, while Nothing leaves them empty and disabled.
    ''' </summary>
    Public Property CurrentPrinter As PrinterEntry
        Get
            Return Me.m_peCurrentPrinter
        End Get
        Set(value As PrinterEntry)
            If Me.m_peCurrentPrinter IsNot value Then
                ' Mono leaves a cleared Binding hooked to its control, still writing into the entry it
                ' was bound to whenever the control is validated. Never stops that before the clearing.
                For Each ctlBound As Control In New Control() {txtPrinterID, txtPrinterName, txtPrinterDescription, cmbPrinterWindowsName, chkPrinterEnabled, txtPrinterNotes}
                    For Each bndOld As Binding In ctlBound.DataBindings
                        bndOld.DataSourceUpdateMode = DataSourceUpdateMode.Never
                    Next
                Next

                ' Clearing the bindings does not reset what a control shows, so each control is
                ' blanked by hand; otherwise the previous entry's values would stay visible when
                ' no entry is selected.
                txtPrinterID.DataBindings.Clear()
                txtPrinterID.Text = String.Empty

                txtPrinterName.DataBindings.Clear()
                txtPrinterName.Text = String.Empty

                txtPrinterDescription.DataBindings.Clear()
                txtPrinterDescription.Text = String.Empty

                cmbPrinterWindowsName.DataBindings.Clear()
                cmbPrinterWindowsName.ResetText()
                ' Deselects any installed printer as well as clearing the typed text.
                cmbPrinterWindowsName.SelectedIndex = -1

                chkPrinterEnabled.DataBindings.Clear()
                chkPrinterEnabled.Checked = False

                txtPrinterNotes.DataBindings.Clear()
                txtPrinterNotes.Text = String.Empty

                Me.m_peCurrentPrinter = value

                If Me.m_peCurrentPrinter IsNot Nothing Then
                    ' The nullable ID shows as empty text for an entry that was never saved.
                    txtPrinterID.DataBindings.Add("Text", Me.m_peCurrentPrinter, "ID")

                    txtPrinterName.DataBindings.Add("Text", Me.m_peCurrentPrinter, "Name")

                    txtPrinterDescription.DataBindings.Add("Text", Me.m_peCurrentPrinter, "Description")
                    cmbPrinterWindowsName.DataBindings.Add("Text", Me.m_peCurrentPrinter, "WindowsName")

                    chkPrinterEnabled.DataBindings.Add("Checked", Me.m_peCurrentPrinter, "Enabled")

                    txtPrinterNotes.DataBindings.Add("Text", Me.m_peCurrentPrinter, "Notes")
                End If

                ' Editing and deleting need a current entry; test printing needs its saved ID.
                pnlSettings.Enabled = (Me.m_peCurrentPrinter IsNot Nothing)
                butDelete.Enabled = (Me.m_peCurrentPrinter IsNot Nothing)
                butPrintLabel.Enabled = (Me.m_peCurrentPrinter IsNot Nothing AndAlso Me.m_peCurrentPrinter.ID.HasValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' SelectedItem is Nothing when nothing is selected, which clears the detail controls through
    ''' CurrentPrinter.
    ''' </summary>
    Private Sub lbPrinters_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbPrinters.SelectedIndexChanged
        Me.CurrentPrinter = DirectCast(lbPrinters.SelectedItem, PrinterEntry)
    End Sub

    Private Sub butAdd_Click(sender As Object, e As EventArgs) Handles butAdd.Click
        Dim peNewPrinter As New PrinterEntry

        Me.m_blPrinters.Add(peNewPrinter)
        ' Setting CurrentPrinter again afterwards does no extra work if the selection change
        ' already set it, because the setter ignores the same entry.
        lbPrinters.SelectedItem = peNewPrinter
        Me.CurrentPrinter = peNewPrinter
    End Sub

    ''' <summary>
    ''' Only moves the entry from the saved list to the delete queue. Deleting an entry that was
    ''' never saved later runs no SQL, because it has no ID.
    ''' </summary>
    Private Sub butDelete_Click(sender As Object, e As EventArgs) Handles butDelete.Click
        If Me.CurrentPrinter IsNot Nothing Then
            Dim peCurrent As PrinterEntry = Me.CurrentPrinter

            Me.m_blPrinters.Remove(peCurrent)
            Me.m_lstDeletedPrinters.Add(peCurrent)
        End If
    End Sub

    ''' <summary>
    ''' Queued deletes run before saves, all in one transaction. A failure rolls back, and
    ''' rethrowing sends it to the outer handler, which reports it and leaves the dialog open with
    ''' both lists unchanged. Pressing OK again repeats the whole batch, and Save's update-or-insert
    ''' re-creates rows that the rollback undid.
    ''' </summary>
    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click
        Try
            Using scConnection As New SqlConnection(g_Settings.ConnectionStringPCS)
                scConnection.Open()

                Using stTransaction As SqlTransaction = scConnection.BeginTransaction()
                    Try
                        For Each peDeleted As PrinterEntry In Me.m_lstDeletedPrinters
                            peDeleted.Delete(scConnection, stTransaction)
                        Next peDeleted

                        For Each peSave As PrinterEntry In Me.m_blPrinters
                            peSave.Save(scConnection, stTransaction)
                        Next peSave

                        stTransaction.Commit()
                    Catch exError As Exception
                        stTransaction.Rollback()
                        Throw
                    End Try
                End Using

                scConnection.Close()
            End Using

            ' OK is reported only after the commit has succeeded.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch exError As Exception
            MsgBox("Failed to save printers." & vbNewLine & vbNewLine & _
                   exError.GetType.Name & ": " & exError.Message, _
                   MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, _
                   "Error")
        End Try
    End Sub

    ''' <summary>
    ''' The button is enabled only for an entry whose ID has a value, which ID.Value relies on. The
    ''' print form gets the printer's ID, name and Windows device name, runs modally and is disposed
    ''' when it closes.
    ''' </summary>
    Private Sub butPrintLabel_Click(sender As Object, e As EventArgs) Handles butPrintLabel.Click
        If Me.CurrentPrinter IsNot Nothing Then
            Dim peCurrent As PrinterEntry = Me.CurrentPrinter

            Using frmPrint As New frmPrintLabel()
                frmPrint.PrinterID = peCurrent.ID.Value
                frmPrint.PrinterName = peCurrent.Name
                frmPrint.PrinterDevice = peCurrent.WindowsName
                frmPrint.ShowDialog(Me)
            End Using
        End If
    End Sub
End Class
