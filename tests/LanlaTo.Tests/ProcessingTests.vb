''' <summary>
''' Print-job processing as the program joins it: rows put in through SqlClient, the processor
''' polling the SQL Server stand-in and printing on the CUPS PDF queue.
''' </summary>
Public Class ProcessingTests

    ''' <summary>
    ''' The template matches the Records root and declares Qty as System.Int32 under Fields. It
    ''' copies each Record's Name and Qty and turns Code into a GS1 01 field, so Code 12345 becomes
    ''' 0100000000123457.
    ''' </summary>
    Public Const LABEL_XSLT As String =
        "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"" xmlns:ext=""urn:LabelXsltExtensions"" exclude-result-prefixes=""ext"">" &
        "<xsl:template match=""/Records""><Label><Fields><Qty Type=""System.Int32""/></Fields><Data><xsl:for-each select=""Record""><Record>" &
        "<Name><xsl:value-of select=""Name""/></Name><Qty><xsl:value-of select=""Qty""/></Qty>" &
        "<Code><xsl:value-of select=""ext:GS1Field('01', string(Code))""/></Code>" &
        "</Record></xsl:for-each></Data></Label></xsl:template></xsl:stylesheet>"

    ''' <summary>
    ''' The barcode is bound to the Code column, so it receives the GS1 text produced by LABEL_XSLT.
    ''' </summary>
    Public Const LABEL_TL As String =
        "<label unit=""Mm"" width=""60"" height=""30"">" &
        "<text x=""2"" y=""2"" width=""56"" height=""8"" text=""Name"" dataField=""Name"" />" &
        "<barcode x=""2"" y=""12"" width=""56"" height=""16"" text=""0"" dataField=""Code"" symbology=""Code39Extended"" sizing=""FitProportional"" />" &
        "</label>"

    ''' <summary>
    ''' PDF output is counted in this folder under the user profile. It is shared across tests, so
    ''' callers compare counts before and after a run rather than exact totals.
    ''' </summary>
    Public Shared Function PdfFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
    End Function

    Public Shared Function PdfCount() As Integer
        ' Returns 0 while the folder does not exist yet, so a baseline can be taken before the
        ' first print.
        Return If(Directory.Exists(PdfFolder()), Directory.GetFiles(PdfFolder(), "*.pdf").Length, 0)
    End Function

    Public Shared Function AddPrinter(ByVal strDescription As String, Optional ByVal strWindowsName As String = "PDF") As Integer
        ' SCOPE_IDENTITY returns a decimal, hence CInt. The printer is inserted enabled, and
        ' strDescription appears in both Name and Description.
        Return CInt(Sql(g_Settings.ConnectionStringPCS, "INSERT INTO [MobileLabelPrinters] ([Name], [Description], [WindowsName], [Enabled], [Notes]) VALUES (@p0, @p1, @p2, 1, ''); SELECT SCOPE_IDENTITY();",
                        "Printer " & strDescription, strDescription, strWindowsName))
    End Function

    Public Shared Function AddLabelType(ByVal strFileName As String, ByVal strSql As String, Optional ByVal intConnectionIndex As Integer = 0, Optional ByVal strXslt As String = LABEL_XSLT) As Integer
        ' LabelSqlParamName is fixed to @Code, so every label SQL here uses @Code. ConnectionIndex
        ' 0 is the default, and 1 is the SMS database.
        Return CInt(Sql(g_Settings.ConnectionStringPCS, "INSERT INTO [MobileLabelTypes] ([LabelName], [LabelFileName], [LabelSql], [LabelSqlParamName], [LabelXslt], [Enabled], [LabelOrientation], [LabelCopies], [ConnectionIndex]) VALUES (@p0, @p1, @p2, '@Code', @p3, 1, 1, 1, @p4); SELECT SCOPE_IDENTITY();",
                        strFileName, strFileName, strSql, strXslt, intConnectionIndex))
    End Function

    Public Shared Function AddJob(ByVal intPrinterID As Integer, ByVal intTypeID As Integer, Optional ByVal strPrimaryKey As String = "12345") As Guid
        ' A new Guid per job gives the caller the key that JobState later looks up.
        Dim gID As Guid = Guid.NewGuid()
        ' PrintedDate and PrintError are left NULL, which is what JobState reports as PENDING.
        Sql(g_Settings.ConnectionStringPCS, "INSERT INTO [MobileLabelPrintJobs] ([MobileLabelPrintJobID], [MobileLabelPrinterID], [MobileLabelTypeID], [PrimaryKey], [CreatedDate], [Copies]) VALUES (@p0, @p1, @p2, @p3, GETDATE(), 1)",
            gID, intPrinterID, intTypeID, strPrimaryKey)
        Return gID
    End Function

    ''' <summary>
    ''' "PRINTED by PC", the PrintError text, or "PENDING".
    ''' </summary>
    Public Shared Function JobState(ByVal gID As Guid) As String
        Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)
            scConnection.Open()
            Using scCommand As New SqlClient.SqlCommand("SELECT [PrintedDate], [PrintError], [MobileLabelPrintPC] FROM [MobileLabelPrintJobs] WHERE [MobileLabelPrintJobID] = @ID", scConnection)
                scCommand.Parameters.AddWithValue("@ID", gID)
                Using sdrReader As SqlClient.SqlDataReader = scCommand.ExecuteReader()
                    ' Assumes the job row exists; the result of Read is not checked.
                    sdrReader.Read()
                    ' A PrintedDate takes precedence over any PrintError text.
                    If Not sdrReader.IsDBNull(0) Then Return "PRINTED by " & sdrReader.GetString(2)
                    Return If(sdrReader.IsDBNull(1), "PENDING", sdrReader.GetString(1))
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs the processor until every job has left PENDING, or the timeout passes.
    ''' </summary>
    Public Shared Sub RunProcessor(ParamArray arrJobs() As Guid)
        ' The processor only runs inside this Using, so it is stopped once every job leaves
        ' PENDING or 90 seconds pass. WaitFor's result is ignored; callers assert the states
        ' afterwards.
        Using empspProcessor As New LanlaToServiceProcessor()
            WaitFor(Function() arrJobs.All(Function(g) JobState(g) <> "PENDING"), 90000)
        End Using
    End Sub

    ''' <summary>
    ''' Label data from a table on the SMS database (ConnectionIndex 1).
    ''' </summary>
    Private Shared Function AddItemsTable() As String
        ' The table lives only in the SMS database, so a label type reading it needs
        ' ConnectionIndex 1.
        Sql(g_Settings.ConnectionStringSMS, "CREATE TABLE [Items] ([Code] varchar(20), [Name] nvarchar(50), [Qty] int)")
        Sql(g_Settings.ConnectionStringSMS, "INSERT INTO [Items] ([Code], [Name], [Qty]) VALUES ('12345', 'Blue widget', 4)")
        ' The @Code row value 12345 matches the default primary key that AddJob stores.
        Return "SELECT [Code], [Name], [Qty] FROM [Items] WHERE [Code] = @Code"
    End Function

    <Fact>
    Public Sub ThermalLabelJobPrintsFromTheSmsDatabase()
        UseNewDatabases()
        ' UseNewDatabases gives LabelPath a fresh folder, so label files must be written after it.
        File.WriteAllText(Path.Combine(g_Settings.LabelPath, "item.tl"), LABEL_TL)
        Dim gJob As Guid = AddJob(AddPrinter("Dock 1"), AddLabelType("item.tl", AddItemsTable(), 1))
        ' The baseline is taken before processing because other tests may already have left PDFs
        ' in the folder.
        Dim intPdfs As Integer = PdfCount()

        RunProcessor(gJob)

        Assert.Equal("PRINTED by TESTPC", JobState(gJob))
        ' The PDF can land after the job is marked printed, hence a separate wait.
        Assert.True(WaitFor(Function() PdfCount() > intPdfs, 60000), "no PDF was printed")
    End Sub

    <Fact>
    Public Sub ReportAndExLabelJobsPrint()
        UseNewDatabases()
        ' Report and ex-label files are plain text with {Field} placeholders filled from the SQL
        ' columns.
        File.WriteAllText(Path.Combine(g_Settings.LabelPath, "note.rpt"), "Delivery note for {Name}" & vbLf & "Quantity: {Qty}")
        File.WriteAllText(Path.Combine(g_Settings.LabelPath, "parcel.etl"), "TO: {Name}" & vbLf & "Code {Code}")
        Dim strSql As String = "SELECT 'Ann' AS [Name], 3 AS [Qty], @Code AS [Code]"
        Dim intPrinter As Integer = AddPrinter("Dock 1")
        Dim gReport As Guid = AddJob(intPrinter, AddLabelType("note.rpt", strSql))
        Dim gExLabel As Guid = AddJob(intPrinter, AddLabelType("parcel.etl", strSql))
        Dim intPdfs As Integer = PdfCount()

        RunProcessor(gReport, gExLabel)

        Assert.Equal("PRINTED by TESTPC", JobState(gReport))
        Assert.Equal("PRINTED by TESTPC", JobState(gExLabel))
        ' At least two new files are required rather than exactly two, since the folder is shared.
        Assert.True(WaitFor(Function() PdfCount() >= intPdfs + 2, 60000), "the two PDFs were not printed")
    End Sub

    <Fact>
    Public Sub FailingStagesMarkTheirOwnErrorAndAreNotPickedUpAgain()
        UseNewDatabases()
        File.WriteAllText(Path.Combine(g_Settings.LabelPath, "empty.etl"), "TO: {Name}")
        File.WriteAllText(Path.Combine(g_Settings.LabelPath, "item.tl"), LABEL_TL)
        Dim intPrinter As Integer = AddPrinter("Dock 1")
        ' Each job fails at a different stage. The .doc extension is unknown, missing.tl is never
        ' written, empty.etl's query returns no rows, and the SQL is invalid. Finally, 'many'
        ' cannot become the Qty that the stylesheet declares as System.Int32.
        Dim gUnknown As Guid = AddJob(intPrinter, AddLabelType("item.doc", "SELECT 1 AS [A]"))
        Dim gMissingFile As Guid = AddJob(intPrinter, AddLabelType("missing.tl", "SELECT 'x' AS [Name], '1' AS [Code], 1 AS [Qty]"))
        Dim gNoRows As Guid = AddJob(intPrinter, AddLabelType("empty.etl", "SELECT 'x' AS [Name] WHERE 1 = 0"))
        Dim gBadSql As Guid = AddJob(intPrinter, AddLabelType("item.tl", "SELECT FROM nowhere"))
        Dim gBadData As Guid = AddJob(intPrinter, AddLabelType("item.tl", "SELECT 'x' AS [Name], 'many' AS [Qty], '1' AS [Code]"))

        RunProcessor(gUnknown, gMissingFile, gNoRows, gBadSql, gBadData)

        Assert.Equal("Unknown label format extension.", JobState(gUnknown))
        Assert.StartsWith("Failed to load label format.", JobState(gMissingFile))
        Assert.StartsWith("Failed to load label data.", JobState(gNoRows))
        Assert.StartsWith("Failed to load label data.", JobState(gBadSql))
        Assert.StartsWith("Failed to transform label data.", JobState(gBadData))
        Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)
            scConnection.Open()
            ' Jobs carrying a PrintError must no longer count as pending, or they would be retried
            ' on every poll.
            Assert.Empty(PrintJob.GetPendingPrintJobs(scConnection))
        End Using
    End Sub

    <Fact>
    Public Sub TransformTakesEachDataElementsRecordsOnce()
        UseNewDatabases()
        ' The stylesheet ignores its input and emits two Data elements plus a Record directly
        ' under Label. Only the Records inside Data may become rows, giving 1 then 2.
        AddJob(AddPrinter("Dock 1"), AddLabelType("item.tl", "SELECT 1 AS [A]", 0,
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:template match=""/"">" &
            "<Label><Data><Record><N>1</N></Record></Data><Data><Record><N>2</N></Record></Data><Record><N>stray</N></Record></Label>" &
            "</xsl:template></xsl:stylesheet>"))
        Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)
            scConnection.Open()
            ' No processor runs here, so the only job is fetched and its data and transform stages
            ' are called directly.
            Dim pjJob As PrintJob = PrintJob.GetPendingPrintJobs(scConnection).Single()
            Dim dtLabels As DataTable = pjJob.TransformLabelData(pjJob.GetLabelData())
            Assert.Equal({"1", "2"}, dtLabels.Rows.Cast(Of DataRow)().Select(Function(drRow) CStr(drRow("N"))))
        End Using
    End Sub

    <Fact>
    Public Sub PrinterLocationLimitsTheJobsPrinted()
        UseNewDatabases()
        ' This is set after UseNewDatabases, which replaces g_Settings, and before the processor
        ' starts.
        g_Settings.UsePrinterLocation = "Dock 1"
        Dim intType As Integer = AddLabelType("item.doc", "SELECT 1 AS [A]")
        Dim gHere As Guid = AddJob(AddPrinter("Dock 1"), intType)
        Dim gElsewhere As Guid = AddJob(AddPrinter("Dock 2"), intType)

        ' The wait covers only gHere, because gElsewhere is expected to stay pending.
        RunProcessor(gHere)

        Assert.Equal("Unknown label format extension.", JobState(gHere))
        Assert.Equal("PENDING", JobState(gElsewhere))
    End Sub

End Class
