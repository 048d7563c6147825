' Loads pending label print jobs from SQL Server, runs each job's label query, reshapes the result
' through the job's stylesheet, and records the outcome back on the job row. GetPendingPrintJobs
' is the only creator of instances: it joins each unprinted, unerrored job with its label type and
' printer, and each constructor compiles that type's XSLT once. A caller then feeds GetLabelData's
' table into TransformLabelData, which flattens it to Records/Record XML with LoadXmlData,
' transforms it, and rebuilds a table with SaveXmlData. MarkAsPrinted or MarkAsErrored then fills
' PrintedDate or PrintError, which drops the job from later GetPendingPrintJobs results. The
' connection strings, printer location and computer name come from the shared g_Settings and
' g_strComputerName.
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Data
Imports System.Data.SqlClient

Public Class PrintJob
    ''' <summary>
    ''' Compiled once in the constructor and reused by every TransformLabelData call on this job.
    ''' </summary>
    Private m_xctTranslator As XslCompiledTransform
    Private _ID As Guid
    Private _PrinterID As Integer
    Private _TypeID As Integer
    Private _PrimaryKey As String
    ''' <summary>
    ''' Job-level copy count; when the job row has no value the query and the reader check both make
    ''' it 1.
    ''' </summary>
    Private _Copies As Integer

    Private _LabelFileName As String
    Private _LabelSql As String
    ''' <summary>
    ''' Nothing when the column is DBNull, which makes GetLabelData run the label SQL without a
    ''' parameter.
    ''' </summary>
    Private _LabelSqlParamName As String
    Private _LabelXslt As String
    Private _LabelOrientation As Integer
    Private _LabelCopies As Integer

    ''' <summary>
    ''' Index passed to ReturnConnection to pick the database for the label SQL; a null
    ''' ConnectionIndex becomes 0.
    ''' </summary>
    Private _LabelConnection As Integer
    Private _PrinterName As String


    Public ReadOnly Property ID() As Guid
        Get
            Return _ID
        End Get
    End Property

    Public ReadOnly Property PrinterID() As Integer
        Get
            Return _PrinterID
        End Get
    End Property

    Public ReadOnly Property TypeID() As Integer
        Get
            Return _TypeID
        End Get
    End Property

    Public ReadOnly Property PrimaryKey() As String
        Get
            Return _PrimaryKey
        End Get
    End Property

    Public ReadOnly Property Copies() As Integer
        Get
            Return _Copies
        End Get
    End Property

    Public ReadOnly Property LabelFileName() As String
        Get
            Return _LabelFileName
        End Get
    End Property

    Public ReadOnly Property LabelSql() As String
        Get
            Return _LabelSql
        End Get
    End Property

    Public ReadOnly Property LabelSqlParamName() As String
        Get
            Return _LabelSqlParamName
        End Get
    End Property

    Public ReadOnly Property LabelXslt() As String
        Get
            Return _LabelXslt
        End Get
    End Property

    Public ReadOnly Property LabelOrientation() As Integer
        Get
            Return _LabelOrientation
        End Get
    End Property

    Public ReadOnly Property LabelCopies() As Integer
        Get
            Return _LabelCopies
        End Get
    End Property

    Public ReadOnly Property LabelConnection() As Integer
        Get
            Return _LabelConnection
        End Get
    End Property

    Public ReadOnly Property PrinterName() As String
        Get
            Return _PrinterName
        End Get
    End Property

    ''' <summary>
    ''' Private, so instances come only from GetPendingPrintJobs rows; the arguments follow the
    ''' column order of its SELECT.
    ''' </summary>
    Private Sub New(ByVal gID As Guid, ByVal intPrinterID As Integer, ByVal intTypeID As Integer, ByVal strPrimaryKey As String, _
                    ByVal strLabelFileName As String, ByVal strLabelSql As String, ByVal strLabelSqlParamName As String, ByVal strLabelXslt As String, _
                    ByVal intOrientation As Integer, ByVal intLabelCopies As Integer, ByVal strPrinterName As String, ByVal intCopies As Integer, ByVal intConnection As Integer)
        _ID = gID
        _PrinterID = intPrinterID
        _TypeID = intTypeID
        _PrimaryKey = strPrimaryKey

        _LabelFileName = strLabelFileName
        _LabelSql = strLabelSql
        _LabelSqlParamName = strLabelSqlParamName
        _LabelXslt = strLabelXslt
        _LabelOrientation = intOrientation
        _LabelCopies = intLabelCopies

        _PrinterName = strPrinterName
        _Copies = intCopies
        _LabelConnection = intConnection

        ' Compiling here means a malformed stylesheet throws while GetPendingPrintJobs is still
        ' reading, and the exception leaves that method with no list returned.
        Using sr As New StringReader(strLabelXslt)
            Using xtr As New XmlTextReader(sr)
                ' With no resolver on the reader, DTD and external entity references in the
                ' stylesheet text are not fetched while it is parsed.
                xtr.XmlResolver = Nothing
                m_xctTranslator = New XslCompiledTransform()
                ' TrustedXslt turns on script blocks and the document() function; passing Nothing
                ' as the stylesheet resolver leaves xsl:import and xsl:include references
                ' unresolved.
                m_xctTranslator.Load(xtr, XsltSettings.TrustedXslt, Nothing)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the rows of LabelSql in a table named "Label"; Fill opens the still-closed
    ''' connection itself and closes it again afterwards.
    ''' </summary>
    Public Function GetLabelData() As DataTable
        Using cnLabel As New SqlConnection(ReturnConnection(Me.LabelConnection))
            GetLabelData = New DataTable("Label")
            Using scData As New SqlCommand(LabelSql, cnLabel)
                If LabelSqlParamName IsNot Nothing Then
                    ' The primary key is always bound as VarChar, so the label SQL receives it as
                    ' text whatever its stored type.
                    scData.Parameters.Add(LabelSqlParamName, SqlDbType.VarChar).Value = Me.PrimaryKey
                End If
                Using sdData As New SqlDataAdapter(scData)
                    sdData.Fill(GetLabelData)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Maps a connection index to a connection string: 1 gives the SMS string, and 0 or any other
    ''' value, e.g. 5 or -1, gives the PCS string.
    ''' </summary>
    Private Function ReturnConnection(ByVal intIndex As Integer) As String
        Select Case intIndex
            Case 0
                Return g_Settings.ConnectionStringPCS
            Case 1
                Return g_Settings.ConnectionStringSMS
            Case Else
                Return g_Settings.ConnectionStringPCS
        End Select
    End Function

    ''' <summary>
    ''' Round-trips label data through XML so the stylesheet can rename, reformat or add fields
    ''' before printing.
    ''' </summary>
    Public Function TransformLabelData(ByVal dtData As DataTable) As DataTable
        Dim xdInput As XmlDocument = LoadXmlData(dtData)
        Dim xdOutput As New XmlDocument

        ' Reading from the document element hands the stylesheet the Records element as its root.
        Using xnr As New XmlNodeReader(xdInput.DocumentElement)
            ' The writer appends the transform output directly into xdOutput; the nodes are
            ' committed when the writer is closed, so SaveXmlData runs only after this Using block
            ' ends.
            Using xwr As XmlWriter = xdOutput.CreateNavigator().AppendChild
                Dim args As XsltArgumentList = New XsltArgumentList()
                ' A fresh extension object per transform; stylesheets reach its methods by
                ' declaring the urn:LabelXsltExtensions namespace.
                args.AddExtensionObject("urn:LabelXsltExtensions", New LabelXsltExtensions())
                ' If the stylesheet emits no root element, xdOutput has no DocumentElement and
                ' SaveXmlData fails on its first line.
                m_xctTranslator.Transform(xnr, args, xwr)
                xwr.Flush()
            End Using
        End Using

        Return SaveXmlData(xdOutput)
    End Function

    ''' <summary>
    ''' Stamps the server's GETDATE() and this machine's name; the connection must already be open
    ''' because ExecuteNonQuery does not open it.
    ''' </summary>
    Public Sub MarkAsPrinted(ByVal scConnection As SqlConnection)
        Dim strSql As String = "UPDATE [MobileLabelPrintJobs] SET [PrintedDate] = GETDATE(), [MobileLabelPrintPC] = @MobileLabelPrintPC WHERE [MobileLabelPrintJobID] = @MobileLabelPrintJobID"
        Using scSql As SqlCommand = New SqlCommand(strSql, scConnection)
            scSql.Parameters.Add("@MobileLabelPrintPC", SqlDbType.VarChar).Value = g_strComputerName
            scSql.Parameters.Add("@MobileLabelPrintJobID", SqlDbType.UniqueIdentifier).Value = Me.ID
            scSql.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' A non-null PrintError keeps the job out of GetPendingPrintJobs, so an errored job is not
    ''' retried unless the column is cleared.
    ''' </summary>
    Public Sub MarkAsErrored(ByVal scConnection As SqlConnection, ByVal strErrorString As String)
        Dim strSql As String = "UPDATE [MobileLabelPrintJobs] SET [PrintError] = @PrintError, [MobileLabelPrintPC] = @MobileLabelPrintPC WHERE [MobileLabelPrintJobID] = @MobileLabelPrintJobID"
        Using scSql As SqlCommand = New SqlCommand(strSql, scConnection)
            scSql.Parameters.Add("@MobileLabelPrintPC", SqlDbType.VarChar).Value = g_strComputerName
            scSql.Parameters.Add("@MobileLabelPrintJobID", SqlDbType.UniqueIdentifier).Value = Me.ID
            scSql.Parameters.Add("@PrintError", SqlDbType.NVarChar).Value = strErrorString
            scSql.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The reader is read by ordinal, so the SELECT column order must stay in step with the
    ''' constructor's parameter order.
    ''' </summary>
    Public Shared Function GetPendingPrintJobs(ByVal scConnection As SqlConnection) As List(Of PrintJob)
        GetPendingPrintJobs = New List(Of PrintJob)
        Dim strSql As String = "SELECT mlpj.[MobileLabelPrintJobID], mlpj.[MobileLabelPrinterID], mlpj.[MobileLabelTypeID], mlpj.[PrimaryKey]," & vbCrLf &
            "mlt.[LabelFileName], mlt.[LabelSql], mlt.[LabelSqlParamName], mlt.[LabelXslt], mlt.[LabelOrientation], mlt.[LabelCopies], " & vbCrLf &
            "mlp.[WindowsName], ISNULL(mlpj.[Copies], 1), ISNULL(mlt.[ConnectionIndex], 0)" & vbCrLf &
            "FROM [MobileLabelPrintJobs] mlpj" & vbCrLf &
            "INNER JOIN [MobileLabelTypes] mlt ON mlt.[MobileLabelTypeID] = mlpj.[MobileLabelTypeID]" & vbCrLf &
            "INNER JOIN [MobileLabelPrinters] mlp ON mlp.[MobileLabelPrinterID] = mlpj.[MobileLabelPrinterID]" & vbCrLf &
            "WHERE mlpj.[PrintedDate] IS NULL" & vbCrLf &
            "AND mlpj.[PrintError] IS NULL"

        ' Trimmed so that a whitespace-only setting counts as empty; e.g. " Dock 3 " filters on
        ' printers whose Description equals "Dock 3", and "" or "  " applies no filter.
        Dim strPrinterLocation As String = g_Settings.UsePrinterLocation.Trim
        If strPrinterLocation.Length > 0 Then
            ' Appended after the WHERE clause, so it narrows the two IS NULL conditions with AND.
            strSql &= " AND mlp.[Description]=@PrinterLocation"
        End If
        Using scSql As SqlCommand = New SqlCommand(strSql, scConnection)
            If strPrinterLocation.Length > 0 Then
                ' Added under the same test as the clause, keeping the SQL text and its parameter
                ' in step.
                scSql.Parameters.Add(New SqlParameter("@PrinterLocation", strPrinterLocation))
            End If
            Using sdrSql As SqlDataReader = scSql.ExecuteReader
                Try
                    While sdrSql.Read
                        ' Columns 4, 5, 7 and 10 are passed unchecked and are NOT NULL in the
                        ' schema UpdateSQLTables creates; ISNULL already supplies 1 and 0 for
                        ' columns 11 and 12, and the IsDBNull checks repeat those defaults.
                        GetPendingPrintJobs.Add(New PrintJob(sdrSql(0), sdrSql(1), sdrSql(2), sdrSql(3), _
                                                            sdrSql(4), sdrSql(5), If(sdrSql.IsDBNull(6), Nothing, sdrSql(6)), sdrSql(7), sdrSql(8), sdrSql(9), _
                                                            sdrSql(10), If(sdrSql.IsDBNull(11), 1, sdrSql(11)), If(sdrSql.IsDBNull(12), 0, sdrSql(12))))
                    End While
                Finally
                    sdrSql.Close()
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Creates the three job tables only where a table of that name is missing, so repeat calls
    ''' change nothing and existing tables are never altered or given new columns.
    ''' </summary>
    Public Shared Sub UpdateSQLTables(ByVal scConnection As SqlConnection)
        ' The TABLE_NAME checks ignore the schema, so a same-named table in any schema counts as
        ' existing; job IDs default to newsequentialid().
        Dim strSql As String = "IF NOT (EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MobileLabelPrinters'))
                    BEGIN
                        CREATE TABLE [dbo].[MobileLabelPrinters](
		                    [MobileLabelPrinterID] [int] IDENTITY(1,1) NOT NULL,
		                    [Name] [nvarchar](50) NOT NULL,
		                    [Description] [nvarchar](200) NOT NULL,
		                    [WindowsName] [nvarchar](50) NOT NULL,
		                    [Enabled] [bit] NOT NULL,
		                    [Notes] [nvarchar](max) NOT NULL,
	                     CONSTRAINT [PK_MobileLabelPrinter] PRIMARY KEY CLUSTERED 
	                    (
		                    [MobileLabelPrinterID] ASC
	                    )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
	                    ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];
                    END

                    IF NOT (EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MobileLabelTypes'))
                    BEGIN
                        CREATE TABLE [dbo].[MobileLabelTypes](
		                    [MobileLabelTypeID] [int] IDENTITY(1,1) NOT NULL,
		                    [LabelName] [nvarchar](50) NOT NULL,
		                    [LabelFileName] [nvarchar](200) NOT NULL,
		                    [LabelSql] [nvarchar](max) NOT NULL,
		                    [LabelSqlParamName] [nvarchar](50) NOT NULL,
		                    [LabelXslt] [nvarchar](max) NOT NULL,
		                    [Enabled] [bit] NOT NULL,
		                    [LabelOrientation] [int] NOT NULL,
		                    [LabelCopies] [int] NOT NULL,
		                    [ConnectionIndex] [int] NULL,
	                     CONSTRAINT [PK_MobileLabelTypes] PRIMARY KEY CLUSTERED 
	                    (
		                    [MobileLabelTypeID] ASC
	                    )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
	                    ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];
                    END

                    IF NOT (EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MobileLabelPrintJobs'))
                    BEGIN
                        CREATE TABLE [dbo].[MobileLabelPrintJobs](
		                    [MobileLabelPrintJobID] [uniqueidentifier] NOT NULL,
		                    [MobileLabelPrinterID] [int] NOT NULL,
		                    [MobileLabelTypeID] [int] NOT NULL,
		                    [PrimaryKey] [varchar](100) NOT NULL,
		                    [CreatedDate] [datetime2](7) NOT NULL,
		                    [PrintedDate] [datetime2](7) NULL,
		                    [PrintError] [nvarchar](max) NULL,
		                    [Copies] [int] NULL,
                            [MobileLabelPrintPC] [varchar](200) NULL,
	                     CONSTRAINT [PK_MobileLabelPrintJobs] PRIMARY KEY CLUSTERED 
	                    (
		                    [MobileLabelPrintJobID] ASC
	                    )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
	                    ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];

	                    ALTER TABLE [dbo].[MobileLabelPrintJobs] ADD  CONSTRAINT [DF_MobileLabelPrintJobs_MobileLabelPrintJobID]  DEFAULT (newsequentialid()) FOR [MobileLabelPrintJobID];
                    END"
        Using scSql As SqlCommand = New SqlCommand(strSql, scConnection)
            scSql.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Builds
    ''' &lt;Records&gt;&lt;Record&gt;&lt;Column&gt;value&lt;/Column&gt;&lt;/Record&gt;&lt;/Records&gt;,
    ''' one Record per row and one element per non-null cell named after its column.
    ''' </summary>
    Private Function LoadXmlData(ByVal dtData As DataTable) As XmlDocument
        LoadXmlData = New XmlDocument

        Dim xeRoot As XmlElement = LoadXmlData.CreateElement("Records")

        For Each drData As DataRow In dtData.Rows
            Dim xeData As XmlElement = LoadXmlData.CreateElement("Record")
            For Each dcColumn As DataColumn In dtData.Columns
                ' Null cells produce no element at all, so the stylesheet sees a missing field
                ' rather than an empty one.
                If Not drData.IsNull(dcColumn) Then
                    ' CreateElement throws on a column name that is not a valid XML name, such as
                    ' one containing a space.
                    Dim xeField As XmlElement = LoadXmlData.CreateElement(dcColumn.ColumnName)
                    Dim strValue As String
                    Select Case dcColumn.DataType
                        Case GetType(String)
                            strValue = drData.Item(dcColumn)
                        Case GetType(Single), GetType(Double), GetType(Decimal)
                            ' Floating values go through Decimal first, e.g. Double 0.1 becomes
                            ' "0.1"; NaN, infinity or a value beyond Decimal's range throws
                            ' OverflowException.
                            strValue = CType(drData.Item(dcColumn), Decimal).ToString("G99")
                        Case GetType(Byte), GetType(Short), GetType(Integer), GetType(Long)
                            ' Signed integers and Byte widen to Long and print as plain digits,
                            ' e.g. -42 gives "-42".
                            strValue = CType(drData.Item(dcColumn), Long).ToString("D")
                        Case GetType(UShort), GetType(UInteger), GetType(ULong)
                            strValue = CType(drData.Item(dcColumn), ULong).ToString("D")
                        Case GetType(Boolean)
                            ' Booleans become "1" or "0" rather than "True" or "False".
                            strValue = If(drData.Item(dcColumn), "1", "0")
                        Case GetType(Date)
                            ' The "O" round-trip format gives seven fractional digits and an
                            ' offset or Z that depends on the value's Kind.
                            strValue = CType(drData.Item(dcColumn), Date).ToString("O")
                        Case GetType(Guid)
                            strValue = drData.Item(dcColumn).ToString()
                        Case Else
                            ' Any other type throws, e.g. SByte, TimeSpan, DateTimeOffset or a
                            ' byte array from a varbinary column.
                            Throw New ApplicationException("Unsupported type for source column """ & dcColumn.ColumnName & """: " & dcColumn.DataType.FullName)
                    End Select
                    xeField.AppendChild(LoadXmlData.CreateTextNode(strValue))
                    xeData.AppendChild(xeField)
                End If
            Next
            xeRoot.AppendChild(xeData)
        Next

        ' The root is attached only after every record is built.
        LoadXmlData.AppendChild(xeRoot)
    End Function

    ''' <summary>
    ''' Rebuilds a table from the stylesheet output. Optional Fields elements declare typed
    ''' columns: each child's name becomes a column, and its Type attribute is resolved by
    ''' Type.GetType, ignoring case and throwing on an unknown name. Record elements in Data then
    ''' become rows, and any field not declared gets a String column.
    ''' </summary>
    Private Function SaveXmlData(ByVal xdDocument As XmlDocument) As DataTable
        SaveXmlData = New DataTable("Label")
        ' SelectSingleNode tests only direct children of the root, while GetElementsByTagName then
        ' collects Fields elements at any depth.
        If xdDocument.DocumentElement.SelectSingleNode("Fields") IsNot Nothing Then
            For Each xeFields As XmlElement In xdDocument.DocumentElement.GetElementsByTagName("Fields")
                ' Each child is cast to XmlElement, so a text or comment node directly inside
                ' Fields throws InvalidCastException.
                For Each xeField As XmlElement In xeFields.ChildNodes
                    ' The first declaration of a name wins; later duplicates are skipped.
                    If Not SaveXmlData.Columns.Contains(xeField.LocalName) Then
                        ' Names without an assembly resolve only from core or calling-assembly
                        ' types, e.g. "system.int32"; a missing Type attribute gives an empty
                        ' name, which also throws.
                        SaveXmlData.Columns.Add(xeField.LocalName, Type.GetType(xeField.GetAttribute("Type"), True, True))
                    End If
                Next
            Next
        End If
        ' Data and Record are matched at any depth beneath the root, not only as direct children.
        For Each xeData As XmlElement In xdDocument.DocumentElement.GetElementsByTagName("Data")
            For Each xeRecord As XmlElement In xeData.GetElementsByTagName("Record")
                Dim drData As DataRow = SaveXmlData.NewRow
                For Each xeFieldElement As XmlElement In xeRecord.ChildNodes
                    If Not SaveXmlData.Columns.Contains(xeFieldElement.LocalName) Then
                        SaveXmlData.Columns.Add(xeFieldElement.LocalName, GetType(String))
                    End If
                    ' An empty element gives "" in a String column but DBNull in a typed one,
                    ' since "" cannot convert; e.g. <Qty/> in an Int32 column stores DBNull.
                    If xeFieldElement.InnerText.Length = 0 Then
                        If SaveXmlData.Columns(xeFieldElement.LocalName).DataType Is GetType(String) Then
                            drData.Item(xeFieldElement.LocalName) = xeFieldElement.InnerText
                        Else
                            drData.Item(xeFieldElement.LocalName) = DBNull.Value
                        End If
                    Else
                        ' Typed columns convert the text on assignment, e.g. "12" stores 12 in an
                        ' Int32 column, while "abc" throws ArgumentException.
                        drData.Item(xeFieldElement.LocalName) = xeFieldElement.InnerText
                    End If
                Next
                ' Columns no element of this record mentions stay DBNull in the row.
                SaveXmlData.Rows.Add(drData)
            Next
        Next
    End Function
End Class
