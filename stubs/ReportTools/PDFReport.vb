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

        ' Landscape A4 pages: title and column headers on each, each row as tall as its most wrapped cell, "<Page> n / N" at the foot.
        Public Sub Close()
            UseDejaVu()
            Dim doc As New PdfDocument()
            doc.Info.Title = Title
            Dim font As New XFont("DejaVu Sans", 8, XFontStyleEx.Regular)
            Dim bold As New XFont("DejaVu Sans", 8, XFontStyleEx.Bold)
            Dim titleFont As New XFont("DejaVu Sans", 14, XFontStyleEx.Bold)
            Dim gfx As XGraphics = Nothing, y As Double = 0, top As Double = 0, pageWidth As Double = 0, pageHeight As Double = 0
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
                    y += DrawLine(gfx, bold, y, pageWidth - 2 * Margin, Wrap(gfx, bold, pageWidth - 2 * Margin, Columns.Select(Function(c) c.Header).ToArray()), True)
                    gfx.DrawLine(XPens.Black, Margin, y, pageWidth - Margin, y)
                    y += 3 : top = y
                End If
                If rowIndex >= Rows.Count Then Exit Do
                ' A row that does not fit below the rows already on the page starts the next page.
                Dim cells As List(Of String)() = Wrap(gfx, font, pageWidth - 2 * Margin, Rows(rowIndex))
                If y > top AndAlso y + cells.Max(Function(c) c.Count) * LineHeight > pageHeight - Margin - LineHeight Then
                    gfx.Dispose() : gfx = Nothing
                    Continue Do
                End If
                y += DrawLine(gfx, font, y, pageWidth - 2 * Margin, cells, False)
                rowIndex += 1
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

        ' Draws one row, each cell's lines under each other in its column; returns the row's height.
        Private Function DrawLine(gfx As XGraphics, font As XFont, y As Double, width As Double, lines As List(Of String)(), header As Boolean) As Double
            Dim x As Double = Margin
            For i As Integer = 0 To Columns.Count - 1
                Dim w As Double = width * Columns(i).Width / TotalWidth
                Dim align As ReportEnum.Align = If(header, Columns(i).HeaderAlign, Columns(i).DataAlign)
                For j As Integer = 0 To lines(i).Count - 1
                    gfx.DrawString(lines(i)(j), font, XBrushes.Black, New XRect(x + 2, y + j * LineHeight, w - 4, LineHeight),
                                   If(align = ReportEnum.Align.Right, XStringFormats.TopRight, XStringFormats.TopLeft))
                Next
                x += w
            Next
            Return lines.Max(Function(c) c.Count) * LineHeight
        End Function

        ' Each cell's text in lines that fit its column: broken at the last space that fits, or inside a longer word.
        Private Function Wrap(gfx As XGraphics, font As XFont, width As Double, cells As String()) As List(Of String)()
            Dim lines(Columns.Count - 1) As List(Of String)
            For i As Integer = 0 To Columns.Count - 1
                Dim w As Double = width * Columns(i).Width / TotalWidth - 4
                Dim text As String = If(cells(i), "").Replace(vbCr, " ").Replace(vbLf, " ")
                lines(i) = New List(Of String)
                Do
                    Dim n As Integer = text.Length
                    If gfx.MeasureString(text, font).Width > w Then
                        n = 1
                        Do While gfx.MeasureString(text.Substring(0, n + 1), font).Width <= w
                            n += 1
                        Loop
                        If text.LastIndexOf(" "c, n) > 0 Then n = text.LastIndexOf(" "c, n)
                    End If
                    lines(i).Add(text.Substring(0, n))
                    text = text.Substring(n).TrimStart()
                Loop While text.Length > 0
            Next
            Return lines
        End Function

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
