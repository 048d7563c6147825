' Form that prints a thermal label identifying a printer. The caller sets the printer ID, name and
' device, and each setter also shows the value in a label. The Print button builds a label of the
' size entered in millimetres and sends it to that device. The label shows the name in bold text
' above a Code 39 Extended barcode of the ID.
Imports System.Data.SqlClient
Imports Valtatia.Logging
Imports Neodynamic.SDK.Printing

Public Class frmPrintLabel

    Private m_intPrinterID As Integer
    Public Property PrinterID() As Integer
        Get
            Return Me.m_intPrinterID
        End Get
        Set(ByVal value As Integer)
            Me.m_intPrinterID = value
            Me.lblPrinterID.Text = value.ToString
        End Set
    End Property

    Private m_strPrinterName As String
    Public Property PrinterName() As String
        Get
            Return Me.m_strPrinterName
        End Get
        Set(ByVal value As String)
            Me.m_strPrinterName = value
            Me.lblPrinterName.Text = value
        End Set
    End Property

    Private m_strPrinterDevice As String
    Public Property PrinterDevice() As String
        Get
            Return Me.m_strPrinterDevice
        End Get
        Set(ByVal value As String)
            Me.m_strPrinterDevice = value
            Me.lblPrinterDevice.Text = value
        End Set
    End Property

    Private Sub frmPrintLabel_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Index 0 is selected so the orientation cast in butPrint_Click starts from a listed item
        ' rather than -1.
        Me.cmbLabelOrientation.SelectedIndex = 0
    End Sub

    Private Sub butPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butPrint.Click
        Try
            Dim lpLabel As New LabelPrinting(CreateLabel())
            lpLabel.Copies = 1
            ' The combo box index is cast straight to PrintOrientation, so its items must be
            ' listed in the enum's value order.
            lpLabel.Orientation = CType(Me.cmbLabelOrientation.SelectedIndex, PrintOrientation)
            ' The device, not the display name, selects the printer.
            lpLabel.Printer = Me.m_strPrinterDevice
            lpLabel.Print()
        Catch ex As Exception
            ' Any failure building or printing the label is reported to the user rather than
            ' propagated.
            MsgBox("Error printing printer label." & vbNewLine & vbNewLine & ex.GetType.ToString & ": " & ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub

    Private Function CreateLabel() As ThermalLabel
        Dim width As Double = Convert.ToDouble(Me.nudWidth.Value)
        Dim height As Double = Convert.ToDouble(Me.nudHeight.Value)

        ' Create a new ThermalLabel of the chosen size in mm
        Dim tlLabel As New ThermalLabel(UnitType.Mm, width, height)
        ' Add some items to it

        Dim tiName As TextItem = New TextItem(0, height / 2 - 10, width, 10, Me.m_strPrinterName)
        ' The name box spans the full width and ends at the vertical middle. On a 40 mm high label
        ' it runs from y 10 to y 20 mm.
        tiName.TextAlignment = TextAlignment.Center
        tiName.Font.Name = "Arial"
        tiName.Font.Size = 12
        tiName.Font.Bold = True


        ' The barcode fills the lower half and spans the middle half of the width. A 100 mm wide
        ' label gives x 25 mm and width 50 mm.
        Dim biBarcode As BarcodeItem = New BarcodeItem(width / 4, height / 2, _
            width / 2, height / 2, BarcodeSymbology.Code39Extended, Me.m_intPrinterID.ToString)
        biBarcode.HumanReadableText = Me.m_intPrinterID.ToString
        biBarcode.TextFont.Name = "Arial"
        biBarcode.TextFont.Size = 8
        biBarcode.TextFont.Bold = True
        ' FitProportional scales the barcode to fit its box while keeping its proportions.
        biBarcode.Sizing = BarcodeSizing.FitProportional


        tlLabel.Items.Add(tiName)
        tlLabel.Items.Add(biBarcode)

        Return tlLabel
    End Function

End Class
