' Stand-in for Neodynamic's ThermalLabel SDK, for LanlaTo under Mono: only the members that
' LabelPrinting, frmPrintLabel and LanlaToServiceProcessor call. It is not the vendor's renderer:
' it draws text and Code 39 bars plainly with System.Drawing and exports them as PNG images.
'
' A .tl label file is this stand-in's own plain XML, not the vendor's format. Sizes are in the
' label's unit (Mm, Cm or Inch), font sizes in points. On each DataSource row, an item with a
' dataField shows that column's value instead of its text (and a barcode with human readable
' text shows the value there too). The attributes alignment, font, size, bold, symbology,
' sizing and humanReadableText are optional:
'
'   <label unit="Mm" width="100" height="50">
'     <text x="5" y="10" width="90" height="8" text="Name" dataField="Name"
'           alignment="Center" font="Arial" size="14" bold="true" />
'     <barcode x="10" y="20" width="80" height="25" text="12345" dataField="Code"
'              symbology="Code39Extended" sizing="FitProportional"
'              humanReadableText="12345" font="Arial" size="8" />
'   </label>
'
' There is no licence: LicenseOwner and LicenseKey are kept but never read, and every label is
' rendered as an unlicensed copy would be, with a TRIAL mark in its top left corner.

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Xml

Namespace Neodynamic.SDK.Printing

    Public Enum UnitType
        Inch
        Mm
        Cm
    End Enum

    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum

    Public Enum BarcodeSymbology
        Code39Extended
    End Enum

    ''' <summary>
    ''' None draws bars 0.01 inch per narrow bar from the item's left edge; FitProportional
    ''' stretches the bars to the item's width, keeping narrow to wide at 1 to 3.
    ''' </summary>
    Public Enum BarcodeSizing
        None
        FitProportional
    End Enum

    ''' <summary>
    ''' Keep this order: frmPrintLabel casts a combo box index to it and the print job table
    ''' stores it as an integer. Each value turns the label that many degrees clockwise.
    ''' </summary>
    Public Enum PrintOrientation
        Portrait
        Landscape90
        Portrait180
        Landscape270
    End Enum

    Public Enum ImageFormat
        PNG
    End Enum

    Public Class ImageSettings
        Public Property ImageFormat As ImageFormat
        Public Property AntiAlias As Boolean
    End Class

    Public Class ItemFont
        Public Property Name As String = "Arial"
        ''' <summary>In points.</summary>
        Public Property Size As Double = 10
        Public Property Bold As Boolean

        Friend Function ToDrawingFont(intDpi As Integer) As Font
            Return New Font(Name, CSng(Size * intDpi / 72), If(Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Pixel)
        End Function
    End Class

    ''' <summary>
    ''' An item's position and size are in its label's unit. DataField names the DataSource column
    ''' whose value the item shows on each row.
    ''' </summary>
    Public MustInherit Class Item
        Public Property X As Double
        Public Property Y As Double
        Public Property Width As Double
        Public Property Height As Double
        Public Property DataField As String

        Protected Sub New(dblX As Double, dblY As Double, dblWidth As Double, dblHeight As Double)
            X = dblX
            Y = dblY
            Width = dblWidth
            Height = dblHeight
        End Sub

        ''' <summary>
        ''' Draws the item in rcBox (pixels). strValue is the row's value, or Nothing to draw the
        ''' item's own text.
        ''' </summary>
        Friend MustOverride Sub Draw(g As Graphics, rcBox As RectangleF, intDpi As Integer, strValue As String)
    End Class

    Public Class TextItem
        Inherits Item

        Public Property Text As String
        Public Property TextAlignment As TextAlignment
        Public Property Font As New ItemFont

        Public Sub New(dblX As Double, dblY As Double, dblWidth As Double, dblHeight As Double, strText As String)
            MyBase.New(dblX, dblY, dblWidth, dblHeight)
            Text = strText
        End Sub

        Friend Overrides Sub Draw(g As Graphics, rcBox As RectangleF, intDpi As Integer, strValue As String)
            Using fntText = Font.ToDrawingFont(intDpi), sfFormat As New StringFormat()
                Select Case TextAlignment
                    Case TextAlignment.Center : sfFormat.Alignment = StringAlignment.Center
                    Case TextAlignment.Right : sfFormat.Alignment = StringAlignment.Far
                    Case Else : sfFormat.Alignment = StringAlignment.Near
                End Select
                g.DrawString(If(strValue, Text), fntText, Brushes.Black, rcBox, sfFormat)
            End Using
        End Sub
    End Class

    Public Class BarcodeItem
        Inherits Item

        ' The standard Code 39 table: for each character, its 9 elements (bar, space, bar, ...)
        ' with 1 for a wide element and 0 for a narrow one.
        Private Const CODE39_CHARS As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%*"
        Private Shared ReadOnly CODE39_PATTERNS() As String = {
            "000110100", "100100001", "001100001", "101100000", "000110001",
            "100110000", "001110000", "000100101", "100100100", "001100100",
            "100001001", "001001001", "101001000", "000011001", "100011000",
            "001011000", "000001101", "100001100", "001001100", "000011100",
            "100000011", "001000011", "101000010", "000010011", "100010010",
            "001010010", "000000111", "100000110", "001000110", "000010110",
            "110000001", "011000001", "111000000", "010010001", "110010000",
            "011010000", "010000101", "110000100", "011000100", "010101000",
            "010100010", "010001010", "000101010", "010010100"}

        Public Property Symbology As BarcodeSymbology
        Public Property Code As String
        ''' <summary>Shown under the bars when not empty.</summary>
        Public Property HumanReadableText As String
        Public Property TextFont As New ItemFont
        Public Property Sizing As BarcodeSizing

        Public Sub New(dblX As Double, dblY As Double, dblWidth As Double, dblHeight As Double, bsSymbology As BarcodeSymbology, strCode As String)
            MyBase.New(dblX, dblY, dblWidth, dblHeight)
            Symbology = bsSymbology
            Code = strCode
        End Sub

        Friend Overrides Sub Draw(g As Graphics, rcBox As RectangleF, intDpi As Integer, strValue As String)
            Dim strCode As String = If(strValue, Code)
            Dim strHuman As String = HumanReadableText
            If strValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(strHuman) Then strHuman = strValue

            Using fntText = TextFont.ToDrawingFont(intDpi), sfCentre As New StringFormat()
                sfCentre.Alignment = StringAlignment.Center
                Dim rcBars As RectangleF = rcBox
                If Not String.IsNullOrEmpty(strHuman) Then
                    Dim sngTextHeight As Single = fntText.GetHeight(g)
                    rcBars.Height = Math.Max(0, rcBox.Height - sngTextHeight)
                    g.DrawString(strHuman, fntText, Brushes.Black, New RectangleF(rcBox.X, rcBars.Bottom, rcBox.Width, sngTextHeight), sfCentre)
                End If

                DrawCode39(g, rcBars, intDpi, ToCode39(strCode))
            End Using
        End Sub

        ''' <summary>
        ''' Draws "*text*" with a narrow gap between characters. Bar edges are rounded to whole
        ''' pixels so the bars stay solid black.
        ''' </summary>
        Private Sub DrawCode39(g As Graphics, rcBars As RectangleF, intDpi As Integer, strText As String)
            Dim strSymbol As String = "*" & strText & "*"
            ' Each character is 6 narrow and 3 wide elements of 3 narrows, plus the gap.
            Dim intNarrows As Integer = strSymbol.Length * 16 - 1
            Dim dblNarrow As Double
            If Sizing = BarcodeSizing.FitProportional Then
                dblNarrow = rcBars.Width / intNarrows
            Else
                dblNarrow = Math.Max(1, Math.Round(intDpi / 100))
            End If

            Dim intPosition As Integer = 0
            For Each chChar As Char In strSymbol
                Dim strPattern As String = CODE39_PATTERNS(CODE39_CHARS.IndexOf(chChar))
                For intElement As Integer = 0 To 8
                    Dim intWidth As Integer = If(strPattern(intElement) = "1"c, 3, 1)
                    If intElement Mod 2 = 0 Then
                        Dim intLeft As Integer = CInt(Math.Round(rcBars.X + intPosition * dblNarrow))
                        Dim intRight As Integer = CInt(Math.Round(rcBars.X + (intPosition + intWidth) * dblNarrow))
                        g.FillRectangle(Brushes.Black, intLeft, CInt(Math.Round(rcBars.Y)), intRight - intLeft, CInt(Math.Round(rcBars.Height)))
                    End If
                    intPosition += intWidth
                Next
                intPosition += 1
            Next
        End Sub

        ''' <summary>
        ''' Turns text into Code 39 characters the standard full ASCII way: the 40 characters
        ''' Code 39 has (other than $ / + % and *) stand for themselves, the rest become two.
        ''' </summary>
        Private Shared Function ToCode39(strText As String) As String
            Dim sbCode As New System.Text.StringBuilder()
            For Each chChar As Char In If(strText, "")
                Dim intCode As Integer = AscW(chChar)
                Select Case intCode
                    Case 48 To 57, 65 To 90, 32, 45, 46 ' 0-9, A-Z, space, - and .
                        sbCode.Append(chChar)
                    Case 0
                        sbCode.Append("%U")
                    Case 1 To 26
                        sbCode.Append("$"c).Append(ChrW(64 + intCode))
                    Case 27 To 31
                        sbCode.Append("%"c).Append(ChrW(65 + intCode - 27))
                    Case 33 To 47 ' ! to /, less - and .
                        sbCode.Append("/"c).Append(ChrW(65 + intCode - 33))
                    Case 58
                        sbCode.Append("/Z")
                    Case 59 To 63
                        sbCode.Append("%"c).Append(ChrW(70 + intCode - 59))
                    Case 64
                        sbCode.Append("%V")
                    Case 91 To 95
                        sbCode.Append("%"c).Append(ChrW(75 + intCode - 91))
                    Case 96
                        sbCode.Append("%W")
                    Case 97 To 122
                        sbCode.Append("+"c).Append(Char.ToUpperInvariant(chChar))
                    Case 123 To 127
                        sbCode.Append("%"c).Append(ChrW(80 + intCode - 123))
                    Case Else
                        Throw New ArgumentException("Code 39 cannot encode the character '" & chChar & "'.")
                End Select
            Next
            Return sbCode.ToString()
        End Function
    End Class

    Public Class ThermalLabel
        ''' <summary>Kept but never read: this stand-in has no licence to check.</summary>
        Public Shared Property LicenseOwner As String
        ''' <summary>Kept but never read: this stand-in has no licence to check.</summary>
        Public Shared Property LicenseKey As String

        Public Property UnitType As UnitType
        Public Property Width As Double
        Public Property Height As Double
        Public ReadOnly Property Items As New List(Of Item)
        ''' <summary>One label per row; Nothing gives one label of the items' own text.</summary>
        Public Property DataSource As DataTable

        Public Sub New(utUnit As UnitType, dblWidth As Double, dblHeight As Double)
            UnitType = utUnit
            Width = dblWidth
            Height = dblHeight
        End Sub

        Friend ReadOnly Property UnitsPerInch As Double
            Get
                Select Case UnitType
                    Case UnitType.Mm : Return 25.4
                    Case UnitType.Cm : Return 2.54
                    Case Else : Return 1
                End Select
            End Get
        End Property

        ''' <summary>Reads the plain .tl XML described at the top of this file.</summary>
        Public Shared Function CreateFromXmlTemplate(strXml As String) As ThermalLabel
            Dim xdTemplate As New XmlDocument()
            xdTemplate.XmlResolver = Nothing
            xdTemplate.LoadXml(strXml)
            Dim xeLabel As XmlElement = xdTemplate.DocumentElement
            If xeLabel.Name <> "label" Then Throw New FormatException("A .tl file's root element must be <label>, not <" & xeLabel.Name & ">.")

            Dim tlLabel As New ThermalLabel(ReadEnum(xeLabel, "unit", UnitType.Mm), ReadNumber(xeLabel, "width"), ReadNumber(xeLabel, "height"))
            For Each xeItem As XmlElement In xeLabel.SelectNodes("*")
                Dim dblX As Double = ReadNumber(xeItem, "x")
                Dim dblY As Double = ReadNumber(xeItem, "y")
                Dim dblWidth As Double = ReadNumber(xeItem, "width")
                Dim dblHeight As Double = ReadNumber(xeItem, "height")
                Dim itItem As Item
                Select Case xeItem.Name
                    Case "text"
                        Dim tiText As New TextItem(dblX, dblY, dblWidth, dblHeight, xeItem.GetAttribute("text"))
                        tiText.TextAlignment = ReadEnum(xeItem, "alignment", TextAlignment.Left)
                        ReadFont(xeItem, tiText.Font)
                        itItem = tiText
                    Case "barcode"
                        Dim biBarcode As New BarcodeItem(dblX, dblY, dblWidth, dblHeight, ReadEnum(xeItem, "symbology", BarcodeSymbology.Code39Extended), xeItem.GetAttribute("text"))
                        biBarcode.Sizing = ReadEnum(xeItem, "sizing", BarcodeSizing.None)
                        biBarcode.HumanReadableText = xeItem.GetAttribute("humanReadableText")
                        ReadFont(xeItem, biBarcode.TextFont)
                        itItem = biBarcode
                    Case Else
                        Throw New FormatException("A .tl file has no <" & xeItem.Name & "> item; use <text> or <barcode>.")
                End Select
                If xeItem.HasAttribute("dataField") Then itItem.DataField = xeItem.GetAttribute("dataField")
                tlLabel.Items.Add(itItem)
            Next
            Return tlLabel
        End Function

        Private Shared Function ReadNumber(xeElement As XmlElement, strName As String) As Double
            If Not xeElement.HasAttribute(strName) Then Throw New FormatException("<" & xeElement.Name & "> in a .tl file needs a " & strName & " attribute.")
            Return Double.Parse(xeElement.GetAttribute(strName), CultureInfo.InvariantCulture)
        End Function

        Private Shared Function ReadEnum(Of T As Structure)(xeElement As XmlElement, strName As String, tDefault As T) As T
            If Not xeElement.HasAttribute(strName) Then Return tDefault
            Return CType([Enum].Parse(GetType(T), xeElement.GetAttribute(strName), True), T)
        End Function

        Private Shared Sub ReadFont(xeElement As XmlElement, ifFont As ItemFont)
            If xeElement.HasAttribute("font") Then ifFont.Name = xeElement.GetAttribute("font")
            If xeElement.HasAttribute("size") Then ifFont.Size = ReadNumber(xeElement, "size")
            If xeElement.HasAttribute("bold") Then ifFont.Bold = XmlConvert.ToBoolean(xeElement.GetAttribute("bold"))
        End Sub
    End Class

    Public Class PrintJob
        Implements IDisposable

        ''' <summary>ExportToImage writes each label this many times.</summary>
        Public Property Copies As Integer = 1
        Public Property PrintOrientation As PrintOrientation
        Public Property ThermalLabel As ThermalLabel

        ''' <summary>
        ''' Renders one label per DataSource row (one label when there is no DataSource) at intDpi
        ''' and writes a single label as PNG bytes, several as a zip of PNG entries, none as
        ''' nothing.
        ''' </summary>
        Public Sub ExportToImage(stmOutput As Stream, isSettings As ImageSettings, intDpi As Integer)
            If ThermalLabel Is Nothing Then Throw New InvalidOperationException("The print job has no ThermalLabel.")
            If intDpi <= 0 Then Throw New ArgumentOutOfRangeException("intDpi", intDpi, "The resolution must be above 0.")

            Dim lstRows As New List(Of DataRow)
            If ThermalLabel.DataSource Is Nothing Then
                lstRows.Add(Nothing)
            Else
                lstRows.AddRange(ThermalLabel.DataSource.Rows.Cast(Of DataRow)())
            End If
            Dim lstImages As New List(Of Byte())
            For Each drRow As DataRow In lstRows
                Dim bytImage() As Byte = RenderPng(drRow, isSettings.AntiAlias, intDpi)
                For intCopy As Integer = 1 To Copies
                    lstImages.Add(bytImage)
                Next
            Next

            If lstImages.Count = 1 Then
                stmOutput.Write(lstImages(0), 0, lstImages(0).Length)
            ElseIf lstImages.Count > 1 Then
                Using zaArchive As New ZipArchive(stmOutput, ZipArchiveMode.Create, True)
                    For intIndex As Integer = 0 To lstImages.Count - 1
                        Using stmEntry = zaArchive.CreateEntry("label" & (intIndex + 1) & ".png").Open()
                            stmEntry.Write(lstImages(intIndex), 0, lstImages(intIndex).Length)
                        End Using
                    Next
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Black on white, each item clipped to its box, the TRIAL mark last, then turned by
        ''' PrintOrientation.
        ''' </summary>
        Private Function RenderPng(drRow As DataRow, blnAntiAlias As Boolean, intDpi As Integer) As Byte()
            Dim dblScale As Double = intDpi / ThermalLabel.UnitsPerInch
            Dim intWidth As Integer = Math.Max(1, CInt(Math.Round(ThermalLabel.Width * dblScale)))
            Dim intHeight As Integer = Math.Max(1, CInt(Math.Round(ThermalLabel.Height * dblScale)))
            Using bmLabel As New Bitmap(intWidth, intHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                bmLabel.SetResolution(intDpi, intDpi)
                Using g As Graphics = Graphics.FromImage(bmLabel)
                    g.PageUnit = GraphicsUnit.Pixel
                    g.Clear(Color.White)
                    g.SmoothingMode = If(blnAntiAlias, SmoothingMode.AntiAlias, SmoothingMode.None)
                    g.TextRenderingHint = If(blnAntiAlias, TextRenderingHint.AntiAlias, TextRenderingHint.SingleBitPerPixelGridFit)
                    For Each itItem As Item In ThermalLabel.Items
                        Dim rcBox As New RectangleF(CSng(itItem.X * dblScale), CSng(itItem.Y * dblScale), CSng(itItem.Width * dblScale), CSng(itItem.Height * dblScale))
                        Dim strValue As String = Nothing
                        If drRow IsNot Nothing AndAlso Not String.IsNullOrEmpty(itItem.DataField) Then strValue = drRow(itItem.DataField).ToString()
                        g.SetClip(rcBox)
                        itItem.Draw(g, rcBox, intDpi, strValue)
                        g.ResetClip()
                    Next
                    DrawTrialMark(g, intWidth, intHeight)
                End Using

                Select Case PrintOrientation
                    Case PrintOrientation.Landscape90 : bmLabel.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    Case PrintOrientation.Portrait180 : bmLabel.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    Case PrintOrientation.Landscape270 : bmLabel.RotateFlip(RotateFlipType.Rotate270FlipNone)
                End Select
                Using msImage As New MemoryStream()
                    bmLabel.Save(msImage, System.Drawing.Imaging.ImageFormat.Png)
                    Return msImage.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' What an unlicensed copy does: "TRIAL" in black on a white, framed patch in the top left
        ''' corner, an eighth of the label's shorter side high. Nothing turns it off.
        ''' </summary>
        Private Shared Sub DrawTrialMark(g As Graphics, intWidth As Integer, intHeight As Integer)
            Using fntMark As New Font(FontFamily.GenericSansSerif, Math.Max(8, Math.Min(intWidth, intHeight) \ 8), FontStyle.Bold, GraphicsUnit.Pixel)
                Dim szMark As SizeF = g.MeasureString("TRIAL", fntMark)
                g.FillRectangle(Brushes.White, 0, 0, szMark.Width, szMark.Height)
                g.DrawRectangle(Pens.Black, 0, 0, szMark.Width, szMark.Height)
                g.DrawString("TRIAL", fntMark, Brushes.Black, 0, 0)
            End Using
        End Sub

        ''' <summary>Nothing to release; here because callers dispose print jobs.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
