' Prints a thermal label template as a pure black-and-white bitmap through a standard Windows
' print job. Print finds the printer's highest resolution and starts a PrintDocument. BeginPrint
' then renders and thresholds the label into m_bPrintImage, QueryPageSettings sizes the paper from
' it, PrintPage draws it and EndPrint disposes it. The DPI must be set before PrintDocument.Print
' raises these events, and the bitmap lives only between BeginPrint and EndPrint.
Imports Neodynamic.SDK.Printing
Imports System.Drawing.Printing
Imports System.IO
Imports Valtatia.Logging

Public Class LabelPrinting
    Private m_tlLabel As ThermalLabel
    Private WithEvents m_pdPrintDoc As PrintDocument
    Private m_bPrintImage As Bitmap
    Private m_intInternalDpi As Integer
    ''' <summary>
    ''' Applied by the rendering job in RenderLabelBitmap, not by the printer's page settings.
    ''' </summary>
    Public Property Orientation As PrintOrientation = PrintOrientation.Landscape90
    Public Property Copies As Integer = 1
    Public Property Printer As String = Nothing
    Public Property DataSource As DataTable
        Get
            Return m_tlLabel.DataSource
        End Get
        Set(value As DataTable)
            m_tlLabel.DataSource = value
        End Set
    End Property
    Public Sub New(strLabelFile As String)
        m_tlLabel = ThermalLabel.CreateFromXmlTemplate(File.ReadAllText(strLabelFile))
    End Sub
    Public Sub New(tlLabel As ThermalLabel)
        m_tlLabel = tlLabel
    End Sub
    Public Sub Print()
        ' Must come before m_pdPrintDoc.Print, since the BeginPrint and QueryPageSettings handlers
        ' read this value.
        m_intInternalDpi = GetPrinterDPI(Printer)
        Log.LogDebug("Printer DPI: " & m_intInternalDpi)

        m_pdPrintDoc = New PrintDocument()
        If Not Printer Is Nothing Then m_pdPrintDoc.PrinterSettings.PrinterName = Printer
        ' Copies are left to the printer, so the label image is rendered only once; CShort throws
        ' for counts above 32767.
        m_pdPrintDoc.PrinterSettings.Copies = CShort(Copies)

        m_pdPrintDoc.Print()
    End Sub
    ''' <summary>
    ''' Returns the X value of the entry with the largest X, with ties broken by the larger Y, or -1
    ''' when no resolutions are reported; entries 203x203 and 300x300 give 300.
    ''' </summary>
    Private Shared Function GetPrinterDPI(strPrinterName As String) As Integer
        'Open a temporary printersettings to get the list of printer resolutions
        Dim printerSettings As New PrinterSettings
        printerSettings.PrinterName = strPrinterName

        'Choose the highest resolution printer.
        Dim resolutions = From prRes As PrinterResolution In printerSettings.PrinterResolutions
                           Order By prRes.X Descending, prRes.Y Descending
                           Select prRes

        Dim resolution As PrinterResolution = resolutions.FirstOrDefault()
        If Not resolution Is Nothing Then
            Return resolution.X
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Field order matches a Format32bppArgb pixel in memory, blue first, so Marshal copies the
    ''' four bytes straight in and out of locked bitmap data.
    ''' </summary>
    Private Structure COLOR
        Public B As Byte
        Public G As Byte
        Public R As Byte
        Public A As Byte
        Public Property Grey() As Single
            Get
                ' Weighted luminance; R=200, G=100, B=50 gives 60 + 59 + 5.5 = 124.5, which the
                ' threshold later turns black.
                Return 0.3 * R + 0.59 * G + 0.11 * B
            End Get
            Set(ByVal Value As Single)
                ' Clamped first because CByte throws outside 0 to 255; all three channels get the
                ' same value and alpha is untouched.
                R = CByte(Math.Min(255, Math.Max(0, Value)))
                G = R
                B = R
            End Set
        End Property
    End Structure
    Private Sub m_pdPrintDoc_BeginPrint(sender As Object, e As PrintEventArgs) Handles m_pdPrintDoc.BeginPrint
        Using bLabel = RenderLabelBitmap(m_intInternalDpi)
            m_bPrintImage = CreateBitmapNearest(bLabel)
        End Using
    End Sub
    Private Sub m_pdPrintDoc_EndPrint(sender As Object, e As PrintEventArgs) Handles m_pdPrintDoc.EndPrint
        m_bPrintImage.Dispose()
        m_bPrintImage = Nothing
    End Sub
    Private Sub m_pdPrintDoc_PrintPage(sender As Object, e As PrintPageEventArgs) Handles m_pdPrintDoc.PrintPage
        e.PageSettings.Margins = New Margins(0, 0, 0, 0)
        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
        ' The bitmap's resolution is the render DPI, so unscaled drawing gives it the physical
        ' size used for the paper in QueryPageSettings.
        e.Graphics.DrawImageUnscaled(m_bPrintImage, New Rectangle(0, 0, m_bPrintImage.Width, m_bPrintImage.Height))
        e.HasMorePages = False
    End Sub
    Private Sub m_pdPrintDoc_QueryPageSettings(sender As Object, e As QueryPageSettingsEventArgs) Handles m_pdPrintDoc.QueryPageSettings
        e.PageSettings.Margins = New Margins(CInt(e.PageSettings.HardMarginX), CInt(e.PageSettings.HardMarginY), 0, 0)
        ' PaperSize is in hundredths of an inch: an 812 by 406 pixel image at 203 DPI with zero
        ' hard margins gives 400 by 200, a 4 by 2 inch label.
        e.PageSettings.PaperSize = New PaperSize("USER", CInt(m_bPrintImage.Width / m_intInternalDpi * 100 + e.PageSettings.HardMarginX), CInt(m_bPrintImage.Height / m_intInternalDpi * 100 + e.PageSettings.HardMarginY))
        e.PageSettings.PrinterResolution.X = m_intInternalDpi
        e.PageSettings.PrinterResolution.Y = m_intInternalDpi
    End Sub
    ''' <summary>
    ''' Reads each pixel's grey value, thresholds it at 128 (below becomes 0, the rest 255), then
    ''' writes it back as an opaque R=G=B pixel, so no grey remains.
    ''' </summary>
    Private Function CreateBitmapNearest(bSource As Bitmap) As Bitmap
        Dim intX As Integer
        Dim intY As Integer
        Dim bmNew As Bitmap
        Dim bdData As System.Drawing.Imaging.BitmapData
        Dim cPixel As COLOR
        Dim intByteOffset As Integer
        Dim fGray(,) As Single

        ReDim fGray(bSource.Width - 1, bSource.Height - 1)

        bmNew = New Bitmap(bSource.Width, bSource.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        bdData = bSource.LockBits(New Rectangle(0, 0, bSource.Width, bSource.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        For intY = 0 To bdData.Height - 1
            ' Rows start at multiples of Stride, which may include padding beyond Width * 4.
            intByteOffset = intY * bdData.Stride
            For intX = 0 To bdData.Width - 1
                cPixel = Runtime.InteropServices.Marshal.PtrToStructure(Of COLOR)(bdData.Scan0 + intByteOffset + intX * 4)
                fGray(intX, intY) = cPixel.Grey
            Next
        Next
        bSource.UnlockBits(bdData)
        For intY = 0 To bSource.Height - 1
            For intX = 0 To bSource.Width - 1
                If fGray(intX, intY) < 128 Then
                    fGray(intX, intY) = 0
                Else
                    fGray(intX, intY) = 255
                End If
            Next
        Next

        bdData = bmNew.LockBits(New Rectangle(0, 0, bmNew.Width, bmNew.Height), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        For intY = 0 To bdData.Height - 1
            intByteOffset = intY * bdData.Stride
            For intX = 0 To bdData.Width - 1
                cPixel.Grey = fGray(intX, intY)
                ' cPixel still holds the alpha of the last pixel read, so the output is forced
                ' opaque here.
                cPixel.A = 255
                Runtime.InteropServices.Marshal.StructureToPtr(Of COLOR)(cPixel, bdData.Scan0 + intByteOffset + intX * 4, False)
            Next
        Next
        bmNew.UnlockBits(bdData)

        bmNew.SetResolution(bSource.HorizontalResolution, bSource.VerticalResolution)

        Return bmNew
    End Function
    ''' <summary>
    ''' The export may be a PNG or a zip archive, possibly behind a header starting with THERMAL;
    ''' each form is unwrapped, and the result gets the requested DPI as its resolution.
    ''' </summary>
    Private Function RenderLabelBitmap(intDpi As Integer) As Bitmap
        Dim iImageSettings As New ImageSettings
        iImageSettings.ImageFormat = ImageFormat.PNG
        iImageSettings.AntiAlias = True
        Dim bOut As Bitmap
        Dim imgBuf() As Byte
        Using pjJob As New Neodynamic.SDK.Printing.PrintJob
            pjJob.Copies = 1
            pjJob.PrintOrientation = Orientation
            pjJob.ThermalLabel = m_tlLabel
            Using msStream = New MemoryStream
                pjJob.ExportToImage(msStream, iImageSettings, intDpi)
                imgBuf = msStream.ToArray()
            End Using
        End Using
        If imgBuf.Length = 0 Then Throw New Exception("Failed to generate label image.")
        ' Drops the first 14 bytes by shifting the rest to index 0 and cutting the array to Length
        ' - 14, so 100 bytes become 86.
        If System.Text.Encoding.ASCII.GetString(imgBuf, 0, 7) = "THERMAL" Then
            Array.Copy(imgBuf, 14, imgBuf, 0, imgBuf.Length - 14)
            ReDim Preserve imgBuf(imgBuf.Length - 15)
        End If

        ' A leading P and K marks a zip archive; only its first entry is decoded.
        If imgBuf(0) = AscW("P") AndAlso imgBuf(1) = AscW("K") Then
            'Zip
            Using msStream = New MemoryStream(imgBuf)
                Using zaArchive = New IO.Compression.ZipArchive(msStream)
                    If zaArchive.Entries.Count = 0 Then Throw New Exception("Failed to generate label image.")
                    Using zseStream = zaArchive.Entries(0).Open()
                        Dim intLen As Integer = 0
                        Dim intRead As Integer
                        Dim imgEntryBuf(CInt(zaArchive.Entries(0).Length - 1)) As Byte
                        Do
                            ' Read may return fewer bytes than asked, so the loop runs until the
                            ' entry's length is reached or the stream ends.
                            intRead = zseStream.Read(imgEntryBuf, intLen, imgEntryBuf.Length - intLen)
                            intLen += intRead
                        Loop Until intLen = zaArchive.Entries(0).Length OrElse intRead = 0
                        ' GDI+ reads a bitmap's stream while the bitmap lives, so the stream is left open.
                        bOut = Bitmap.FromStream(New MemoryStream(imgEntryBuf))
                    End Using
                End Using
            End Using
        Else
            'PNG
            bOut = Bitmap.FromStream(New MemoryStream(imgBuf))
        End If
        ' Overrides whatever resolution the image file stored, since QueryPageSettings and
        ' PrintPage rely on it matching the render DPI.
        bOut.SetResolution(intDpi, intDpi)
        Return bOut
    End Function
End Class
