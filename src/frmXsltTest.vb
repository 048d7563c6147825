' Clicking Process opens a SQL Server connection, runs a query read from a file for pallet 10, and
' shows the rows in the input grid. Each row is turned into a Records/Record XML document and
' passed through an XSLT stylesheet, also read from a file, which can call LabelXsltExtensions.
' The transformed XML is shown as text, and its Fields and Data sections are turned back into a
' DataTable for the output grid. Both tables are kept in the form's fields and replaced on every
' click.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl

Public Class frmXsltTest

    Private Const CONNECTION_STRING As String = "Data Source=(local)\SQLEXPRESS17;User Id=sa;Password=YOUR_PASSWORD;Initial Catalog=DBC_BL_PCS"

    Private m_dtInput As DataTable
    Private m_dtOutput As DataTable

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub butProcess_Click(sender As System.Object, e As System.EventArgs) Handles butProcess.Click

        Using cnConnection As New SqlClient.SqlConnection(CONNECTION_STRING)
            cnConnection.Open()

            m_dtInput = GetLabelData(cnConnection)
            dgvInput.DataSource = m_dtInput

            ' Runs only after the query has filled m_dtInput, because the transform reads from
            ' that table.
            m_dtOutput = TransformLabelData(m_dtInput)
            dgvOutput.DataSource = m_dtOutput

            cnConnection.Close()

        End Using

    End Sub

    Private Function GetLabelData(scConnection As SqlClient.SqlConnection) As DataTable

        Dim dtResult As New DataTable("Label")

        Dim sSql As String = File.ReadAllText("C:\Label Files\LabelPallet.sql")

        Using scCommand As New SqlClient.SqlCommand(sSql, scConnection)

            ' The pallet ID is fixed at 10, so the query file must use the @PalletID parameter.
            scCommand.Parameters.Add("@PalletID", SqlDbType.BigInt).Value = 10

            Using sdaAdapter As New SqlClient.SqlDataAdapter(scCommand)

                sdaAdapter.Fill(dtResult)

            End Using

        End Using

        Return dtResult

    End Function

    Private Function TransformLabelData(dtData As DataTable) As DataTable

        Dim xdSource As XmlDocument
        Dim xdResult As New XmlDocument
        Dim xtTransform As XslCompiledTransform

        Dim sXslt As String = File.ReadAllText("C:\Label Files\LabelPallet.xslt")

        Using srReader As New StringReader(sXslt)
            Using xrReader As New XmlTextReader(srReader)

                ' The reader resolves no external references while it reads the stylesheet text.
                xrReader.XmlResolver = Nothing

                xtTransform = New XslCompiledTransform()

                ' TrustedXslt allows the document() function and script blocks. Because the
                ' resolver passed here is Nothing, xsl:import and xsl:include cannot be resolved.
                xtTransform.Load(xrReader, XsltSettings.TrustedXslt, Nothing)

            End Using
        End Using

        xdSource = LoadXmlData(dtData)

        Using xrSource As New XmlNodeReader(xdSource.DocumentElement)

            ' This writer appends the transform output directly into the empty xdResult document.
            Using xwResult = xdResult.CreateNavigator.AppendChild

                Dim xaList As New XsltArgumentList

                ' The stylesheet reaches the methods of LabelXsltExtensions through the namespace
                ' urn:LabelXsltExtensions.
                xaList.AddExtensionObject("urn:LabelXsltExtensions", New LabelXsltExtensions)

                xtTransform.Transform(xrSource, xaList, xwResult)

                ' Pushes any buffered output into xdResult before its XML is read below.
                xwResult.Flush()

            End Using

        End Using

        txtXml.Text = xdResult.OuterXml

        Return SaveXmlData(xdResult)

    End Function

    Private Function LoadXmlData(dtData As DataTable) As XmlDocument

        Dim xdDocument As New XmlDocument
        Dim xeRecords As XmlElement = xdDocument.CreateElement("Records")
        Dim xeRecord As XmlElement
        Dim xeColumn As XmlElement
        Dim sValue As String

        ' Each row becomes one Record, with one child element per column named after that column.
        ' A null value leaves out the element entirely rather than writing an empty one. A column
        ' name that is not a valid XML name makes CreateElement throw.
        For Each drRow As DataRow In dtData.Rows

            xeRecord = xdDocument.CreateElement("Record")

            For Each dcColumn As DataColumn In dtData.Columns

                If Not (drRow.IsNull(dcColumn)) Then

                    xeColumn = xdDocument.CreateElement(dcColumn.ColumnName)

                    Select Case dcColumn.DataType
                        Case GetType(String)
                            sValue = drRow(dcColumn)
                        Case GetType(Single), GetType(Double), GetType(Decimal)
                            ' Floating-point values are converted through Decimal, so a Double
                            ' outside Decimal's range throws. For example, 1.5 is written as
                            ' "1.5".
                            sValue = CDec(drRow(dcColumn)).ToString("G99")
                        Case GetType(Byte), GetType(Int16), GetType(Int32), GetType(Int64)
                            ' Integers are widened to Long and written as plain digits, so -42
                            ' becomes "-42".
                            sValue = CLng(drRow(dcColumn)).ToString("D")
                        Case GetType(UInt16), GetType(UInt32), GetType(UInt64)
                            sValue = CULng(drRow(dcColumn)).ToString("D")
                        Case GetType(Boolean)
                            sValue = If(CBool(drRow(dcColumn)), "1", "0")
                        Case GetType(Date)
                            ' "O" writes the round-trip ISO 8601 form, which keeps the full
                            ' precision and the kind.
                            sValue = CDate(drRow(dcColumn)).ToString("O")
                        Case Else
                            ' Any other type, such as Guid or a byte array, stops the whole
                            ' transform.
                            Throw New ApplicationException("Unsupported type for source column """ & dcColumn.ColumnName & """: " & dcColumn.DataType.FullName)
                    End Select

                    xeColumn.AppendChild(xdDocument.CreateTextNode(sValue))
                    xeRecord.AppendChild(xeColumn)

                End If

            Next

            xeRecords.AppendChild(xeRecord)

        Next

        xdDocument.AppendChild(xeRecords)

        Return xdDocument

    End Function

    Private Function SaveXmlData(xdDocument As XmlDocument) As DataTable

        Dim dtResult As New DataTable("Label")

        ' The check looks only for a Fields element directly under the root. The loop below then
        ' collects Fields elements at any depth. When a name is repeated, the first one wins. Each
        ' Type attribute is resolved without regard to case, and an unknown type throws.
        If xdDocument.DocumentElement.SelectSingleNode("Fields") IsNot Nothing Then

            For Each xeFields As XmlElement In xdDocument.DocumentElement.GetElementsByTagName("Fields")

                For Each xeColumn As XmlElement In xeFields.ChildNodes

                    If Not dtResult.Columns.Contains(xeColumn.LocalName) Then
                        dtResult.Columns.Add(xeColumn.LocalName, Type.GetType(xeColumn.GetAttribute("Type"), True, True))
                    End If

                Next

            Next

        End If

        ' Each Record under a Data element becomes one row. Columns that were not declared in
        ' Fields are added as String. If the XML has no Data element, the table ends up with only
        ' its typed columns and no rows.
        For Each xeData As XmlElement In xdDocument.DocumentElement.GetElementsByTagName("Data")

            For Each xeRecord As XmlElement In xeData.GetElementsByTagName("Record")

                Dim drRow As DataRow = dtResult.NewRow

                For Each xeColumn As XmlElement In xeRecord.ChildNodes
                    If Not dtResult.Columns.Contains(xeColumn.LocalName) Then
                        dtResult.Columns.Add(xeColumn.LocalName, GetType(String))
                    End If

                    ' Assigning the text converts it to the column's type, so text that does not
                    ' fit the type throws.
                    drRow(xeColumn.LocalName) = xeColumn.InnerText

                Next

                dtResult.Rows.Add(drRow)

            Next
        Next

        Return dtResult

    End Function

End Class
