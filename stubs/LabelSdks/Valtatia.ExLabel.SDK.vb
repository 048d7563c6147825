' Stand-in for Valtatia's ExLabel SDK, for LanlaTo under Mono: only the members that
' LanlaToServiceProcessor.PrintExLabel calls. It is not the vendor's label engine: a .etl file
' here is this stand-in's own plain text template, in which {Column} names a column of the data.
' Each label prints as one page holding the template with its placeholders filled, drawn as text
' through System.Drawing.Printing.PrintDocument. For example:
'
'   TO: {Name}
'   {Street}
'   {PostCode} {City}
'   Parcel {ParcelNo}

Imports System.Drawing
Imports System.IO

Namespace Valtatia.ExLabel.SDK

    Public Class ExLabelPrinting

        Public Property ExLabelFilePath As String
        ''' <summary>Nothing or empty prints on the system default printer.</summary>
        Public Property PrinterName As String
        Public Property NumberOfCopies As Integer = 1

        ''' <summary>
        ''' Prints the template at ExLabelFilePath filled from dtData, NumberOfCopies times.
        ''' strPrinterName, when not empty, overrides PrinterName for this call. blnAllRows True
        ''' prints a label for every row, False only for the first row. Throws when dtData has no
        ''' rows or a placeholder names a column it lacks.
        ''' </summary>
        Public Sub PrintLabel(dtData As DataTable, strPrinterName As String, blnAllRows As Boolean)
            If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then Throw New ArgumentException("There is no row of data to print.", "dtData")
            Dim strTemplate As String = File.ReadAllText(ExLabelFilePath)

            Dim lstLabels As New List(Of String)
            For Each drRow As DataRow In dtData.Rows
                lstLabels.Add(Fill(strTemplate, drRow))
                If Not blnAllRows Then Exit For
            Next

            TextPages.Print(lstLabels, If(String.IsNullOrEmpty(strPrinterName), PrinterName, strPrinterName), NumberOfCopies, False, FontFamily.GenericSansSerif)
        End Sub

    End Class

End Namespace
