' Stand-in for SAP Crystal Reports' ReportDocument, for LanlaTo under Mono: only the members that
' ReportPrinting calls. It is not the vendor's report engine: a .rpt file here is this stand-in's
' own plain text template, in which {Column} names a column of the data source. Each data row
' prints as one page holding the template with its placeholders filled, drawn as fixed-pitch
' text through System.Drawing.Printing.PrintDocument. For example:
'
'   Delivery note {OrderNo}
'   Customer: {Customer}
'   Quantity: {Quantity}

Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class PrintOptions
        ''' <summary>Nothing or empty prints on the system default printer.</summary>
        Public Property PrinterName As String
    End Class

    Public Class ReportDocument
        Implements IDisposable

        Private m_strTemplate As String
        Private m_dtData As DataTable

        Public ReadOnly Property PrintOptions As New PrintOptions

        Public Sub Load(strFileName As String)
            m_strTemplate = File.ReadAllText(strFileName)
        End Sub

        Public Sub SetDataSource(dtData As DataTable)
            m_dtData = dtData
        End Sub

        ''' <summary>
        ''' Throws when a placeholder names a column the data source lacks, or when the template
        ''' has placeholders and there is no data source.
        ''' </summary>
        Public Sub VerifyDatabase()
            For Each mPlaceholder As Match In Placeholder.Matches(Template)
                Dim strColumn As String = mPlaceholder.Groups(1).Value.Trim()
                If m_dtData Is Nothing Then Throw New InvalidOperationException("The report uses {" & strColumn & "} but has no data source.")
                If Not m_dtData.Columns.Contains(strColumn) Then Throw New InvalidOperationException("The report uses {" & strColumn & "}, which is not a column of the data source.")
            Next
        End Sub

        ''' <summary>
        ''' Prints a page per data row (the bare template when there is no data source, nothing
        ''' when it has no rows). Pages are numbered from 1; a start and end of 0 print them all,
        ''' otherwise pages startPageN to endPageN.
        ''' </summary>
        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
            Dim lstPages As New List(Of String)
            If m_dtData Is Nothing Then
                lstPages.Add(Template)
            Else
                For Each drRow As DataRow In m_dtData.Rows
                    lstPages.Add(Fill(Template, drRow))
                Next
            End If
            If startPageN <> 0 OrElse endPageN <> 0 Then
                If startPageN < 1 OrElse endPageN < startPageN OrElse startPageN > lstPages.Count Then
                    Throw New ArgumentOutOfRangeException("startPageN", "Pages " & startPageN & " to " & endPageN & " are not in a report of " & lstPages.Count & " pages.")
                End If
                lstPages = lstPages.GetRange(startPageN - 1, Math.Min(endPageN, lstPages.Count) - startPageN + 1)
            End If
            If lstPages.Count = 0 Then Return

            TextPages.Print(lstPages, PrintOptions.PrinterName, nCopies, collated, FontFamily.GenericMonospace)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_strTemplate = Nothing
            m_dtData = Nothing
        End Sub

        Private ReadOnly Property Template As String
            Get
                If m_strTemplate Is Nothing Then Throw New InvalidOperationException("No report is loaded.")
                Return m_strTemplate
            End Get
        End Property
    End Class

End Namespace
