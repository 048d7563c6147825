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
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Valtatia.ExLabel.SDK

    Public Class ExLabelPrinting

        Private Shared ReadOnly s_rxPlaceholder As New Regex("\{([^{}]+)\}")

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
                lstLabels.Add(s_rxPlaceholder.Replace(strTemplate, Function(m) drRow(m.Groups(1).Value.Trim()).ToString()))
                If Not blnAllRows Then Exit For
            Next

            Using pdDocument As New PrintDocument()
                Dim strPrinter As String = If(String.IsNullOrEmpty(strPrinterName), PrinterName, strPrinterName)
                If Not String.IsNullOrEmpty(strPrinter) Then
                    ' Mono throws a NullReferenceException for a printer it does not know, so ask first.
                    If Not PrinterSettings.InstalledPrinters.Cast(Of String)().Contains(strPrinter) Then Throw New ArgumentException("No printer named '" & strPrinter & "' is installed.")
                    pdDocument.PrinterSettings.PrinterName = strPrinter
                End If
                If Not pdDocument.PrinterSettings.IsValid Then Throw New InvalidPrinterException(pdDocument.PrinterSettings)
                pdDocument.PrinterSettings.Copies = CShort(NumberOfCopies)
                Dim intLabel As Integer = 0
                AddHandler pdDocument.PrintPage,
                    Sub(sender As Object, e As PrintPageEventArgs)
                        Using fntLabel As New Font(FontFamily.GenericSansSerif, 10)
                            e.Graphics.DrawString(lstLabels(intLabel), fntLabel, Brushes.Black, e.MarginBounds)
                        End Using
                        intLabel += 1
                        e.HasMorePages = intLabel < lstLabels.Count
                    End Sub
                pdDocument.Print()
            End Using
        End Sub

    End Class

End Namespace
