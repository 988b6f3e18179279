' Stand-in for the report writer library (ReportTools): the column layout and "${Token}" rows that both reports share.
Imports ReportTools.Shared

Namespace ReportTools.ReportCreator
    Public MustInherit Class BaseReport
        Protected Class Column
            Public Header, Template As String
            Public HeaderAlign, DataAlign As ReportEnum.Align
            Public Width As Integer
        End Class

        Protected Columns As New List(Of Column)
        Protected Rows As New List(Of String())
        Private ReadOnly data As New Dictionary(Of String, String)
        Protected Bytes As Byte()

        Public Property SpecificReportFileName As String
        Public Property Title As String = ""
        Public Property Page As String = "Page"
        Public Property ApplicationPath As String

        Public ReadOnly Property ReportInByteArray As Byte()
            Get
                Return Bytes
            End Get
        End Property

        Public Sub AddColumn(header As String, headerAlign As ReportEnum.Align, template As String, dataAlign As ReportEnum.Align, width As Integer)
            Columns.Add(New Column With {.Header = header, .HeaderAlign = headerAlign, .Template = template, .DataAlign = dataAlign, .Width = Math.Max(width, 1)})
        End Sub

        Public Sub AddData(token As String, text As String, align As ReportEnum.Align, Optional maxLength As Integer = 0)
            If text Is Nothing Then text = ""
            If maxLength > 0 AndAlso text.Length > maxLength Then text = text.Substring(0, maxLength)
            data(token) = text
        End Sub

        ' Each column's template with the tokens given since the last row replaced by their texts.
        Public Sub WriteRow()
            Dim cells(Columns.Count - 1) As String
            For i As Integer = 0 To Columns.Count - 1
                Dim s As String = If(Columns(i).Template, "")
                For Each kv In data
                    s = s.Replace(kv.Key, kv.Value)
                Next
                cells(i) = s
            Next
            Rows.Add(cells)
            data.Clear()
        End Sub

        Protected ReadOnly Property TotalWidth As Integer
            Get
                Return Columns.Sum(Function(c) c.Width)
            End Get
        End Property
    End Class
End Namespace
