' Stand-in for the report writer library (ReportTools): the PDF report, drawn with PDFsharp.
Imports System.IO
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports ReportTools.Shared

Namespace ReportTools.ReportCreator
    Public Class PDFReport
        Inherits BaseReport

        Private Const Margin As Double = 36, LineHeight As Double = 13

        Private Shared Sub UseDejaVu()
            SyncLock GetType(PDFReport)
                If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New DejaVuFontResolver()
            End SyncLock
        End Sub

        ' Landscape A4 pages: title and column headers on each, one line per row, "<Page> n / N" at the foot.
        Public Sub Close()
            UseDejaVu()
            Dim doc As New PdfDocument()
            doc.Info.Title = Title
            Dim font As New XFont("DejaVu Sans", 8, XFontStyleEx.Regular)
            Dim bold As New XFont("DejaVu Sans", 8, XFontStyleEx.Bold)
            Dim titleFont As New XFont("DejaVu Sans", 14, XFontStyleEx.Bold)
            Dim gfx As XGraphics = Nothing, y As Double = 0, pageWidth As Double = 0, pageHeight As Double = 0
            Dim rowIndex As Integer = 0
            Do
                If gfx Is Nothing Then
                    Dim pg As PdfPage = doc.AddPage()
                    pg.Size = PageSize.A4
                    pg.Orientation = PageOrientation.Landscape
                    pageWidth = pg.Width.Point : pageHeight = pg.Height.Point
                    gfx = XGraphics.FromPdfPage(pg)
                    gfx.DrawString(Title, titleFont, XBrushes.Black, New XRect(Margin, Margin, pageWidth - 2 * Margin, 20), XStringFormats.TopLeft)
                    y = Margin + 28
                    DrawLine(gfx, font:=bold, y:=y, width:=pageWidth - 2 * Margin, cells:=Columns.Select(Function(c) c.Header).ToArray(), header:=True)
                    y += LineHeight
                    gfx.DrawLine(XPens.Black, Margin, y, pageWidth - Margin, y)
                    y += 3
                End If
                If rowIndex >= Rows.Count Then Exit Do
                DrawLine(gfx, font, y, pageWidth - 2 * Margin, Rows(rowIndex), False)
                rowIndex += 1
                y += LineHeight
                If y + LineHeight > pageHeight - Margin - LineHeight AndAlso rowIndex < Rows.Count Then
                    gfx.Dispose() : gfx = Nothing
                End If
            Loop
            gfx.Dispose()
            For i As Integer = 0 To doc.PageCount - 1
                Using g As XGraphics = XGraphics.FromPdfPage(doc.Pages(i), XGraphicsPdfPageOptions.Append)
                    g.DrawString(Page & " " & (i + 1) & " / " & doc.PageCount, font, XBrushes.Black,
                                 New XRect(Margin, pageHeight - Margin, pageWidth - 2 * Margin, LineHeight), XStringFormats.TopRight)
                End Using
            Next
            Using ms As New MemoryStream()
                doc.Save(ms, False)
                Bytes = ms.ToArray()
            End Using
        End Sub

        Private Sub DrawLine(gfx As XGraphics, font As XFont, y As Double, width As Double, cells As String(), header As Boolean)
            Dim x As Double = Margin, total As Integer = TotalWidth
            For i As Integer = 0 To Columns.Count - 1
                Dim w As Double = width * Columns(i).Width / total
                Dim text As String = If(cells(i), "").Replace(vbCr, " ").Replace(vbLf, " ")
                ' Cut the text to the column so that it never runs into the next one.
                Do While text.Length > 0 AndAlso gfx.MeasureString(text, font).Width > w - 4
                    text = text.Substring(0, text.Length - 1)
                Loop
                Dim align As ReportEnum.Align = If(header, Columns(i).HeaderAlign, Columns(i).DataAlign)
                gfx.DrawString(text, font, XBrushes.Black, New XRect(x + 2, y, w - 4, LineHeight),
                               If(align = ReportEnum.Align.Right, XStringFormats.TopRight, XStringFormats.TopLeft))
                x += w
            Next
        End Sub

        ' Maps every font request to Debian's DejaVu Sans (fonts-dejavu-core).
        Private Class DejaVuFontResolver
            Implements IFontResolver
            Private Const Dir As String = "/usr/share/fonts/truetype/dejavu/"

            Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Return New FontResolverInfo(If(isBold, "DejaVuSans-Bold", "DejaVuSans"))
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
                Return File.ReadAllBytes(Dir & faceName & ".ttf")
            End Function
        End Class
    End Class
End Namespace
