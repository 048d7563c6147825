' Lets the user edit the label types stored in the MobileLabelTypes table, with nothing written to
' the database until OK is pressed. On load, every row is read over one connection into a
' BindingList of LabelEntry objects, and that list is the list box's data source. The list box
' selection feeds CurrentLabel, which rebinds one fixed set of detail controls to the chosen
' entry. Add and Delete change only the in-memory list, and deleted entries are remembered. The
' import and export buttons move SQL and stylesheet text between the selected entry and files. OK
' deletes the remembered rows and then saves every listed entry inside a single transaction.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient
Imports System.ComponentModel

Public Class frmLabels
    ''' <summary>
    ''' Data source of lbLabelTypes, holding the loaded entries followed by any added ones; OK saves
    ''' every entry in it, whether or not it was edited.
    ''' </summary>
    Private m_blLabels As BindingList(Of LabelEntry)
    ''' <summary>
    ''' Entries removed from m_blLabels since load; OK deletes their rows before any save, and an
    ''' entry added and then removed has no ID, so it deletes nothing.
    ''' </summary>
    Private m_lstDeletedLabels As List(Of LabelEntry)

    ''' <summary>
    ''' Entry the detail controls are bound to; Nothing disables the settings panel and the Delete
    ''' button.
    ''' </summary>
    Private m_leCurrentLabel As LabelEntry

    ''' <summary>
    ''' Moves the detail controls from one entry to another: it stops the old bindings from writing,
    ''' clears them, resets each control to a neutral value, then binds the same controls to the new
    ''' entry.
    ''' </summary>
    Public Property CurrentLabel As LabelEntry
        Get
            Return m_leCurrentLabel
        End Get
        Set(value As LabelEntry)
            ' Assigning the entry already shown does nothing, so a repeated selection event leaves
            ' the bindings and any pending edits in place.
            If m_leCurrentLabel Is value Then Return

            ' Mono leaves a cleared Binding hooked to its control, still writing into the entry it
            ' was bound to whenever the control is validated. Never stops that before the clearing.
            For Each ctlBound As Control In New Control() {txtLabelID, txtLabelName, txtLabelFileName, nudConnection, cmbLabelOrientation, nudPrintQuantity, txtLabelSql, txtLabelSqlParamName, txtLabelXslt, chkLabelEnabled}
                For Each bndOld As Binding In ctlBound.DataBindings
                    bndOld.DataSourceUpdateMode = DataSourceUpdateMode.Never
                Next
            Next

            ' Each control is cleared and then reset, so with Nothing selected the panel shows
            ' blanks, connection 0, no orientation and one copy; the old bindings no longer write,
            ' so these resets leave the previous entry unchanged.
            txtLabelID.DataBindings.Clear()
            txtLabelID.Text = String.Empty

            txtLabelName.DataBindings.Clear()
            txtLabelName.Text = String.Empty

            txtLabelFileName.DataBindings.Clear()
            txtLabelFileName.Text = String.Empty

            nudConnection.DataBindings.Clear()
            nudConnection.Value = 0

            cmbLabelOrientation.DataBindings.Clear()
            cmbLabelOrientation.SelectedIndex = -1

            nudPrintQuantity.DataBindings.Clear()
            nudPrintQuantity.Value = 1

            txtLabelSql.DataBindings.Clear()
            txtLabelSql.Text = String.Empty

            txtLabelSqlParamName.DataBindings.Clear()
            txtLabelSqlParamName.Text = String.Empty

            txtLabelXslt.DataBindings.Clear()
            txtLabelXslt.Text = String.Empty

            chkLabelEnabled.DataBindings.Clear()
            chkLabelEnabled.Checked = False

            m_leCurrentLabel = value

            ' Each data member named here must match a LabelEntry property name; Orientation is
            ' bound to SelectedIndex, so the stored integer is the item position, for example 1
            ' selects the second item.
            If Not m_leCurrentLabel Is Nothing Then
                txtLabelID.DataBindings.Add("Text", m_leCurrentLabel, "ID")
                txtLabelName.DataBindings.Add("Text", m_leCurrentLabel, "Name")
                txtLabelFileName.DataBindings.Add("Text", m_leCurrentLabel, "FileName")
                cmbLabelOrientation.DataBindings.Add("SelectedIndex", m_leCurrentLabel, "Orientation")
                nudPrintQuantity.DataBindings.Add("Value", m_leCurrentLabel, "Copies")
                txtLabelSql.DataBindings.Add("Text", m_leCurrentLabel, "Sql")
                txtLabelSqlParamName.DataBindings.Add("Text", m_leCurrentLabel, "SqlParamName")
                txtLabelXslt.DataBindings.Add("Text", m_leCurrentLabel, "Xslt")
                chkLabelEnabled.DataBindings.Add("Checked", m_leCurrentLabel, "Enabled")
                nudConnection.DataBindings.Add("Value", m_leCurrentLabel, "ConnectionIndex")
            End If

            pnlSettings.Enabled = Not m_leCurrentLabel Is Nothing
            butDelete.Enabled = Not m_leCurrentLabel Is Nothing
        End Set
    End Property

    ''' <summary>
    ''' Reads all label types over one connection after PrintJob.UpdateSQLTables has run on it; the
    ''' list box gets its data source only after the read succeeds.
    ''' </summary>
    Private Sub frmLabels_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        m_lstDeletedLabels = New List(Of LabelEntry)

        m_blLabels = New BindingList(Of LabelEntry)

        Try
            ' Using closes the connection on every exit, including when an exception leaves the
            ' block early.
            Using scConnection As New SqlConnection(g_Settings.ConnectionStringPCS)
                scConnection.Open()

                PrintJob.UpdateSQLTables(scConnection)

                For Each leLabel As LabelEntry In LabelEntry.LoadLabelTypes(scConnection)
                    m_blLabels.Add(leLabel)
                Next

                scConnection.Close()
            End Using
        Catch ex As Exception
            ' On any failure, the message shows the exception type and text, then the form closes
            ' and returns before the list box is bound.
            MsgBox("Failed to load label types." & ControlChars.NewLine & ControlChars.NewLine &
                        ex.GetType().Name & ": " & ex.Message, MsgBoxStyle.Critical, "Error")

            Me.Close()
            Return
        End Try

        lbLabelTypes.DataSource = m_blLabels
        lbLabelTypes.DisplayMember = "Name"
    End Sub

    ''' <summary>
    ''' Selection drives the binding: whatever the list box selects becomes CurrentLabel, and an
    ''' empty selection yields Nothing, which clears and disables the panel.
    ''' </summary>
    Private Sub lbLabelTypes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbLabelTypes.SelectedIndexChanged
        CurrentLabel = CType(lbLabelTypes.SelectedItem, LabelEntry)
    End Sub

    ''' <summary>
    ''' A new entry has no ID, so OK will insert it; setting CurrentLabel after the selection does
    ''' no harm, because the setter returns early when the entry is already current.
    ''' </summary>
    Private Sub butAdd_Click(sender As Object, e As EventArgs) Handles butAdd.Click
        Dim leNew As New LabelEntry()
        m_blLabels.Add(leNew)
        lbLabelTypes.SelectedItem = leNew
        CurrentLabel = leNew
    End Sub

    ''' <summary>
    ''' Removal happens only in memory: the entry leaves the bound list at once, and its row, if it
    ''' has one, is deleted only when OK commits.
    ''' </summary>
    Private Sub butDelete_Click(sender As Object, e As EventArgs) Handles butDelete.Click
        If CurrentLabel Is Nothing Then Return

        Dim leDelete As LabelEntry = CurrentLabel

        m_blLabels.Remove(leDelete)

        m_lstDeletedLabels.Add(leDelete)
    End Sub

    ''' <summary>
    ''' Writes the chosen path into the entry itself rather than into the text box, so the entry
    ''' holds the value even before the box shows it.
    ''' </summary>
    Private Sub butLabelFileNameBrowse_Click(sender As Object, e As EventArgs) Handles butLabelFileNameBrowse.Click
        If CurrentLabel Is Nothing Then Return

        Using ofdLabel As New OpenFileDialog()
            ofdLabel.Title = "Select Label File"
            ofdLabel.Filter = "Label Files|*.tl;*.etl|All Files (*.*)|*.*"
            ofdLabel.Multiselect = False

            If ofdLabel.ShowDialog(Me) = DialogResult.OK Then
                CurrentLabel.FileName = ofdLabel.FileName
                ' Mono's Binding does not follow PropertyChanged, so the box reads the new value itself.
                txtLabelFileName.DataBindings("Text").ReadValue()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the entry's whole SQL text with the file's contents; a read error is not caught
    ''' here.
    ''' </summary>
    Private Sub butLabelSqlImport_Click(sender As Object, e As EventArgs) Handles butLabelSqlImport.Click
        If CurrentLabel Is Nothing Then Return

        Using ofdSql As New OpenFileDialog()
            ofdSql.Title = "Import SQL"
            ofdSql.Filter = "SQL Files|*.sql|All Files (*.*)|*.*"
            ofdSql.Multiselect = False

            If ofdSql.ShowDialog(Me) = DialogResult.OK Then
                CurrentLabel.Sql = File.ReadAllText(ofdSql.FileName)
                ' Mono's Binding does not follow PropertyChanged, so the box reads the new value itself.
                txtLabelSql.DataBindings("Text").ReadValue()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the entry's current SQL text to the chosen file; File.WriteAllText overwrites a file
    ''' that already exists.
    ''' </summary>
    Private Sub butLabelSqlExport_Click(sender As Object, e As EventArgs) Handles butLabelSqlExport.Click
        If CurrentLabel Is Nothing Then Return

        Using sfdSql As New SaveFileDialog()
            sfdSql.Title = "Export SQL"
            sfdSql.Filter = "SQL Files|*.sql|All Files (*.*)|*.*"

            If sfdSql.ShowDialog(Me) = DialogResult.OK Then
                File.WriteAllText(sfdSql.FileName, CurrentLabel.Sql)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the entry's whole stylesheet text with the file's contents, the same way the SQL
    ''' import does.
    ''' </summary>
    Private Sub butLabelXsltImport_Click(sender As Object, e As EventArgs) Handles butLabelXsltImport.Click
        If CurrentLabel Is Nothing Then Return

        Using ofdXslt As New OpenFileDialog()
            ofdXslt.Title = "Import XML Stylesheet"
            ofdXslt.Filter = "XSLT Files|*.xsl;*.xslt|All Files (*.*)|*.*"
            ofdXslt.Multiselect = False

            If ofdXslt.ShowDialog(Me) = DialogResult.OK Then
                CurrentLabel.Xslt = File.ReadAllText(ofdXslt.FileName)
                ' Mono's Binding does not follow PropertyChanged, so the box reads the new value itself.
                txtLabelXslt.DataBindings("Text").ReadValue()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the entry's stylesheet text to the chosen file, overwriting it if it already exists.
    ''' </summary>
    Private Sub butLabelXsltExport_Click(sender As Object, e As EventArgs) Handles butLabelXsltExport.Click
        If CurrentLabel Is Nothing Then Return

        Using sfdXslt As New SaveFileDialog()
            sfdXslt.Title = "Export XML STylesheet"
            sfdXslt.Filter = "XSLT Files|*.xsl;*.xslt|All Files (*.*)|*.*"

            If sfdXslt.ShowDialog(Me) = DialogResult.OK Then
                File.WriteAllText(sfdXslt.FileName, CurrentLabel.Xslt)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Commits the whole editing session in one transaction: deletions first, then a Save of every
    ''' entry still listed, so a failure in any step rolls back all of them.
    ''' </summary>
    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click
        Try
            Using scConnection As New SqlConnection(g_Settings.ConnectionStringPCS)
                scConnection.Open()

                Using stTransaction As SqlTransaction = scConnection.BeginTransaction()
                    Try
                        ' Deleted entries are no longer in m_blLabels, so no entry is both deleted
                        ' and saved in the same pass.
                        For Each leDelete As LabelEntry In m_lstDeletedLabels
                            leDelete.Delete(scConnection, stTransaction)
                        Next

                        For Each leLabel As LabelEntry In m_blLabels
                            leLabel.Save(scConnection, stTransaction)
                        Next

                        stTransaction.Commit()
                    Catch ex As Exception
                        ' Rolls back and rethrows, so the outer handler reports the error while
                        ' the form stays open with all edits and pending deletions kept for
                        ' another try.
                        stTransaction.Rollback()
                        Throw
                    End Try
                End Using

                scConnection.Close()
            End Using

            ' Reached only after the commit succeeds, so the dialog returns OK only when every
            ' change is stored.
            DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox("Failed to save labels." & ControlChars.NewLine & ControlChars.NewLine &
                        ex.GetType().Name & ": " & ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' One MobileLabelTypes row held in memory; ID stays Nothing until the row exists, and each
    ''' setter raises PropertyChanged.
    ''' </summary>
    Public Class LabelEntry
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Nothing marks an entry that has never been inserted; Save fills it from SCOPE_IDENTITY.
        ''' </summary>
        Private m_intID As Integer?
        Private m_strName As String
        Private m_strFileName As String
        Private m_strSql As String
        Private m_strSqlParamName As String
        Private m_strXslt As String
        Private m_blnEnabled As Boolean
        ''' <summary>
        ''' Index into cmbLabelOrientation's items, through the SelectedIndex binding.
        ''' </summary>
        Private m_intOrientation As Integer
        Private m_intCopies As Integer
        ''' <summary>
        ''' Loaded as 0 when the column is NULL; it is bound to nudConnection's Value.
        ''' </summary>
        Private m_intConnectionIndex As Integer

        Public Property ID As Integer?
            Get
                Return m_intID
            End Get
            Set(value As Integer?)
                m_intID = value
                NotifyChanged("ID")
            End Set
        End Property

        Public Property Name As String
            Get
                Return m_strName
            End Get
            Set(value As String)
                m_strName = value
                NotifyChanged("Name")
            End Set
        End Property

        Public Property FileName As String
            Get
                Return m_strFileName
            End Get
            Set(value As String)
                m_strFileName = value
                NotifyChanged("FileName")
            End Set
        End Property

        Public Property Sql As String
            Get
                Return m_strSql
            End Get
            Set(value As String)
                m_strSql = value
                NotifyChanged("Sql")
            End Set
        End Property

        Public Property SqlParamName As String
            Get
                Return m_strSqlParamName
            End Get
            Set(value As String)
                m_strSqlParamName = value
                NotifyChanged("SqlParamName")
            End Set
        End Property

        Public Property Xslt As String
            Get
                Return m_strXslt
            End Get
            Set(value As String)
                m_strXslt = value
                NotifyChanged("Xslt")
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_blnEnabled
            End Get
            Set(value As Boolean)
                m_blnEnabled = value
                NotifyChanged("Enabled")
            End Set
        End Property

        Public Property Orientation As Integer
            Get
                Return m_intOrientation
            End Get
            Set(value As Integer)
                m_intOrientation = value
                NotifyChanged("Orientation")
            End Set
        End Property

        Public Property Copies As Integer
            Get
                Return m_intCopies
            End Get
            Set(value As Integer)
                m_intCopies = value
                NotifyChanged("Copies")
            End Set
        End Property

        Public Property ConnectionIndex As Integer
            Get
                Return m_intConnectionIndex
            End Get
            Set(value As Integer)
                m_intConnectionIndex = value
                NotifyChanged("ConnectionIndex")
            End Set
        End Property

        ''' <summary>
        ''' Defaults for an entry made by the Add button: no ID, so the first Save inserts it;
        ''' enabled, one copy, and a file name that starts as the configured label path.
        ''' </summary>
        Public Sub New()
            m_intID = Nothing
            m_strName = "NewLabelFormat"
            m_strFileName = g_Settings.LabelPath
            m_strSql = String.Empty
            m_strSqlParamName = "@MyParam"
            m_strXslt = String.Empty
            m_blnEnabled = True
            m_intOrientation = 0
            m_intCopies = 1
            m_intConnectionIndex = 0
        End Sub

        ''' <summary>
        ''' Used by LoadLabelTypes; the ID is always set here, so saving such an entry tries an
        ''' UPDATE first.
        ''' </summary>
        Public Sub New(intID As Integer, strName As String, strFileName As String, strSql As String, strSqlParamName As String, strXslt As String, blnEnabled As Boolean, intOrientation As Integer, intCopies As Integer, intConnectionIndex As Integer)
            m_intID = intID
            m_strName = strName
            m_strFileName = strFileName
            m_strSql = strSql
            m_strSqlParamName = strSqlParamName
            m_strXslt = strXslt
            m_blnEnabled = blnEnabled
            m_intOrientation = intOrientation
            m_intCopies = intCopies
            m_intConnectionIndex = intConnectionIndex
        End Sub

        ''' <summary>
        ''' Reads every row of the table on the caller's open connection and returns the rows in
        ''' reader order.
        ''' </summary>
        Public Shared Function LoadLabelTypes(scConnection As SqlConnection) As List(Of LabelEntry)
            Dim lstList As New List(Of LabelEntry)

            ' ISNULL already turns a NULL ConnectionIndex into 0; columns are read by position, so
            ' the order of the select list must match the constructor's arguments.
            Const strQuery As String =
                "SELECT [MobileLabelTypeID], [LabelName], [LabelFileName], [LabelSql], [LabelSqlParamName], [LabelXslt], [Enabled], [LabelOrientation], [LabelCopies], ISNULL([ConnectionIndex], 0)" & ControlChars.CrLf &
                "FROM [MobileLabelTypes]"

            Using scmd As New SqlCommand(strQuery, scConnection)
                Using sdDataReader As SqlDataReader = scmd.ExecuteReader()
                    Try
                        While sdDataReader.Read()
                            lstList.Add(New LabelEntry(
                                CInt(sdDataReader(0)),
                                CStr(sdDataReader(1)),
                                CStr(sdDataReader(2)),
                                CStr(sdDataReader(3)),
                                CStr(sdDataReader(4)),
                                CStr(sdDataReader(5)),
                                CBool(sdDataReader(6)),
                                CInt(sdDataReader(7)),
                                CInt(sdDataReader(8)),
                                If(sdDataReader.IsDBNull(9), 0, CInt(sdDataReader(9)))))
                        End While
                    Finally
                        ' Closes the reader even when a conversion throws partway through the
                        ' rows.
                        sdDataReader.Close()
                    End Try
                End Using
            End Using

            Return lstList
        End Function

        ''' <summary>
        ''' Works as update-or-insert: an entry with an ID runs an UPDATE keyed on it, and if that
        ''' matches no row, or there was no ID, it inserts and takes the new identity as its ID.
        ''' </summary>
        Public Sub Save(scConnection As SqlConnection, stTransaction As SqlTransaction)
            Dim strInsertUpdate As String
            Dim intRowsAffected As Integer

            If m_intID.HasValue Then
                strInsertUpdate =
                    "UPDATE [MobileLabelTypes]" & ControlChars.CrLf &
                    "SET [LabelName] = @LabelName, [LabelFileName] = @LabelFileName, [LabelSql] = @LabelSql, [LabelSqlParamName] = @LabelSqlParamName, [LabelXslt] = @LabelXslt, [Enabled] = @Enabled, [LabelOrientation] = @LabelOrientation, [LabelCopies] = @LabelCopies, [ConnectionIndex] = @ConnectionIndex" & ControlChars.CrLf &
                    "WHERE [MobileLabelTypeID] = @ID"

                Using scmd As New SqlCommand(strInsertUpdate, scConnection, stTransaction)
                    scmd.Parameters.Add("@ID", SqlDbType.Int).Value = m_intID.Value
                    scmd.Parameters.Add("@LabelName", SqlDbType.NVarChar).Value = m_strName
                    scmd.Parameters.Add("@LabelFileName", SqlDbType.NVarChar).Value = m_strFileName
                    scmd.Parameters.Add("@LabelSql", SqlDbType.NVarChar).Value = m_strSql
                    scmd.Parameters.Add("@LabelSqlParamName", SqlDbType.NVarChar).Value = m_strSqlParamName
                    scmd.Parameters.Add("@LabelXslt", SqlDbType.NVarChar).Value = m_strXslt
                    scmd.Parameters.Add("@Enabled", SqlDbType.Bit).Value = m_blnEnabled
                    scmd.Parameters.Add("@LabelOrientation", SqlDbType.Int).Value = m_intOrientation
                    scmd.Parameters.Add("@LabelCopies", SqlDbType.Int).Value = m_intCopies
                    scmd.Parameters.Add("@ConnectionIndex", SqlDbType.Int).Value = m_intConnectionIndex

                    intRowsAffected = scmd.ExecuteNonQuery()
                End Using
            End If

            ' intRowsAffected starts at 0, so an entry without an ID always gets here; for
            ' example, an entry with ID 7 whose row no longer exists updates 0 rows and is
            ' inserted under a fresh identity.
            If intRowsAffected = 0 Then
                strInsertUpdate =
                    "INSERT INTO [MobileLabelTypes] ([LabelName], [LabelFileName], [LabelSql], [LabelSqlParamName], [LabelXslt], [Enabled], [LabelOrientation], [LabelCopies], [ConnectionIndex])" & ControlChars.CrLf &
                    "VALUES (@LabelName, @LabelFileName, @LabelSql, @LabelSqlParamName, @LabelXslt, @Enabled, @LabelOrientation, @LabelCopies, @ConnectionIndex);" & ControlChars.CrLf &
                    "SELECT SCOPE_IDENTITY();"

                Using scmd As New SqlCommand(strInsertUpdate, scConnection, stTransaction)
                    scmd.Parameters.Add("@LabelName", SqlDbType.NVarChar).Value = m_strName
                    scmd.Parameters.Add("@LabelFileName", SqlDbType.NVarChar).Value = m_strFileName
                    scmd.Parameters.Add("@LabelSql", SqlDbType.NVarChar).Value = m_strSql
                    scmd.Parameters.Add("@LabelSqlParamName", SqlDbType.NVarChar).Value = m_strSqlParamName
                    scmd.Parameters.Add("@LabelXslt", SqlDbType.NVarChar).Value = m_strXslt
                    scmd.Parameters.Add("@Enabled", SqlDbType.Bit).Value = m_blnEnabled
                    scmd.Parameters.Add("@LabelOrientation", SqlDbType.Int).Value = m_intOrientation
                    scmd.Parameters.Add("@LabelCopies", SqlDbType.Int).Value = m_intCopies
                    scmd.Parameters.Add("@ConnectionIndex", SqlDbType.Int).Value = m_intConnectionIndex

                    ' SCOPE_IDENTITY comes back as a numeric value that CInt converts; the ID is
                    ' kept even if the transaction later rolls back, and on the next OK the UPDATE
                    ' then matches nothing and the entry is inserted again.
                    m_intID = CInt(scmd.ExecuteScalar())
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Does nothing for an entry that was never inserted; otherwise it deletes the row by ID
        ''' inside the caller's transaction.
        ''' </summary>
        Public Sub Delete(scConnection As SqlConnection, stTransaction As SqlTransaction)
            Dim strQuery As String

            If m_intID.HasValue Then
                strQuery =
                    "DELETE FROM [MobileLabelTypes]" & ControlChars.CrLf &
                    "WHERE [MobileLabelTypeID] = @ID"

                Using scmd As New SqlCommand(strQuery, scConnection, stTransaction)
                    scmd.Parameters.Add("@ID", SqlDbType.Int).Value = m_intID.Value

                    scmd.ExecuteNonQuery()
                End Using

                ' The ID stays, so OK pressed again after a rolled-back save deletes the row again.
            End If
        End Sub

        ''' <summary>
        ''' Each setter passes its name explicitly, and that name is the data member the form binds,
        ''' so the binding can match the change event to its control.
        ''' </summary>
        Private Sub NotifyChanged(<CallerMemberName> Optional strProperty As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strProperty))
        End Sub
    End Class
End Class
