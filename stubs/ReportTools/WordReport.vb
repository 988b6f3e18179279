' Stand-in for the report writer library (ReportTools): the Word report, written as an RTF document with a table.
Imports System.Text
Imports ReportTools.Shared

Namespace ReportTools.ReportCreator
    Public Class WordReport
        Inherits BaseReport

        ' Landscape A4 in twips, 0.5 inch margins; the header row repeats on each page.
        Public Sub Save()
            Const usable As Integer = 16838 - 2 * 720
            Dim sb As New StringBuilder()
            sb.Append("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\paperw16838\paperh11906\landscape\margl720\margr720\margt720\margb720")
            sb.Append("{\footer\pard\qr\fs16 ").Append(Esc(Page)).Append(" \chpgn\par}")
            sb.Append("\pard\fs28\b ").Append(Esc(Title)).Append("\b0\par\fs18")
            AppendRow(sb, Columns.Select(Function(c) c.Header).ToArray(), True, usable)
            For Each r In Rows
                AppendRow(sb, r, False, usable)
            Next
            sb.Append("\pard\par}")
            Bytes = Encoding.ASCII.GetBytes(sb.ToString())
        End Sub

        Private Sub AppendRow(sb As StringBuilder, cells As String(), header As Boolean, usable As Integer)
            sb.Append("\trowd\trgaph60").Append(If(header, "\trhdr", ""))
            Dim x As Integer = 0, total As Integer = TotalWidth
            For Each c In Columns
                x += CInt(usable * c.Width / total)
                sb.Append("\clbrdrt\brdrs\clbrdrb\brdrs\clbrdrl\brdrs\clbrdrr\brdrs\cellx").Append(x)
            Next
            For i As Integer = 0 To Columns.Count - 1
                Dim align As ReportEnum.Align = If(header, Columns(i).HeaderAlign, Columns(i).DataAlign)
                sb.Append("\pard\intbl").Append(If(align = ReportEnum.Align.Right, "\qr", "\ql")).Append(If(header, "\b ", " "))
                sb.Append(Esc(cells(i))).Append(If(header, "\b0", "")).Append("\cell")
            Next
            sb.Append("\row")
        End Sub

        Private Shared Function Esc(s As String) As String
            Dim sb As New StringBuilder()
            For Each ch As Char In If(s, "")
                Select Case ch
                    Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(ch)
                    Case vbLf(0) : sb.Append("\line ")
                    Case vbCr(0)
                    Case Else
                        If AscW(ch) < 128 Then sb.Append(ch) Else sb.Append("\u").Append(CShort(AscW(ch) - If(AscW(ch) > 32767, 65536, 0))).Append("?")
                End Select
            Next
            Return sb.ToString()
        End Function
    End Class
End Namespace
