' Shared by the Crystal Reports and ExLabel stand-ins: filling a plain text template's {Column}
' placeholders from a data row, and printing the filled pages as text, one page each.

Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Friend Module TextPages

    Friend ReadOnly Placeholder As New Regex("\{([^{}]+)\}")

    Friend Function Fill(strTemplate As String, drRow As DataRow) As String
        Return Placeholder.Replace(strTemplate, Function(m) drRow(m.Groups(1).Value.Trim()).ToString())
    End Function

    ''' <summary>
    ''' Prints each page as text on the named printer (Nothing or empty: the default printer).
    ''' </summary>
    Friend Sub Print(lstPages As List(Of String), strPrinter As String, intCopies As Integer, blnCollate As Boolean, ffFamily As FontFamily)
        Using pdDocument As New PrintDocument()
            If Not String.IsNullOrEmpty(strPrinter) Then
                ' Mono throws a NullReferenceException for a printer it does not know, so ask first.
                If Not PrinterSettings.InstalledPrinters.Cast(Of String)().Contains(strPrinter) Then Throw New ArgumentException("No printer named '" & strPrinter & "' is installed.")
                pdDocument.PrinterSettings.PrinterName = strPrinter
            End If
            If Not pdDocument.PrinterSettings.IsValid Then Throw New InvalidPrinterException(pdDocument.PrinterSettings)
            pdDocument.PrinterSettings.Copies = CShort(intCopies)
            pdDocument.PrinterSettings.Collate = blnCollate
            Dim intPage As Integer = 0
            AddHandler pdDocument.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    Using fntPage As New Font(ffFamily, 10)
                        e.Graphics.DrawString(lstPages(intPage), fntPage, Brushes.Black, e.MarginBounds)
                    End Using
                    intPage += 1
                    e.HasMorePages = intPage < lstPages.Count
                End Sub
            pdDocument.Print()
        End Using
    End Sub

End Module
