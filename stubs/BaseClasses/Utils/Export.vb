' Stand-in for the generated code's runtime library (BaseClasses): CSV and Excel (SpreadsheetML) exports of a table's filtered rows.
Imports System.Globalization
Imports System.Security
Imports System.Text
Imports System.Web
Imports BaseClasses.Data

Namespace BaseClasses.Utils
    Friend Module ExportRows
        ' The name of the table class without "Table", e.g. "Customers".
        Function FileBaseName(table As BaseTable) As String
            Dim n As String = table.GetType().Name
            Return If(n.EndsWith("Table") AndAlso n.Length > 5, n.Substring(0, n.Length - 5), n)
        End Function

        ' Every record the where clause selects, in the order by's order, read in batches.
        Iterator Function Records(table As BaseTable, wc As WhereClause, order As OrderBy) As IEnumerable(Of PrimaryKeyRecord)
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then Return
            Const batch As Integer = 1000
            Dim filter As BaseFilter = If(wc Is Nothing, Nothing, wc.GetFilter())
            Dim page As Integer = 0
            Do
                Dim list As ArrayList = CType(table, PrimaryKeyTable).GetRecordList(filter, order, page, batch)
                For Each r As PrimaryKeyRecord In list
                    Yield r
                Next
                If list.Count < batch Then Exit Do
                page += 1
            Loop
        End Function
    End Module

    Public Class ExportDataToCSV
        Private ReadOnly table As BaseTable, wc As WhereClause, order As OrderBy, cols As List(Of BaseColumn)

        Public Sub New(table As BaseTable, wc As WhereClause, orderBy As OrderBy, columns As BaseColumn())
            Me.table = table : Me.wc = wc : order = orderBy
            cols = columns.Where(Function(c) c IsNot Nothing).ToList()
        End Sub

        Public Sub Export(response As HttpResponse)
            Dim sb As New StringBuilder()
            sb.AppendLine(String.Join(",", cols.Select(Function(c) Quote(c.Name))))
            For Each rec In Records(table, wc, order)
                sb.AppendLine(String.Join(",", cols.Select(Function(c) Quote(rec.Format(c)))))
            Next
            NetUtils.WriteResponseBinaryAttachment(response, FileBaseName(table) & ".csv", New UTF8Encoding(True).GetPreamble().Concat(Encoding.UTF8.GetBytes(sb.ToString())).ToArray(), 0, True)
        End Sub

        Private Shared Function Quote(s As String) As String
            Return """" & If(s, "").Replace("""", """""") & """"
        End Function
    End Class

    Public Class ExcelColumn
        Friend ReadOnly Column As BaseColumn, Format As String

        ' format: an Excel number format ("Short Date", "$#,##0.00;($#,##0.00)" ...) or "Default".
        Public Sub New(col As BaseColumn, format As String)
            Column = col : Me.Format = format
        End Sub
    End Class

    Public Class ExportDataToExcel
        Private ReadOnly table As BaseTable, wc As WhereClause, order As OrderBy, cols As New List(Of ExcelColumn)

        Public Sub New(table As BaseTable, wc As WhereClause, orderBy As OrderBy)
            Me.table = table : Me.wc = wc : order = orderBy
        End Sub

        Public Sub AddColumn(col As ExcelColumn)
            cols.Add(col)
        End Sub

        ' Numbers and dates go out as typed cells with the column's number format; everything else, and a foreign key
        ' that shows another table's column, as formatted text.
        Public Sub Export(response As HttpResponse)
            Dim fmts(cols.Count - 1) As String
            For i As Integer = 0 To cols.Count - 1
                Dim f As String = If(cols(i).Format, "Default")
                If f = "Default" AndAlso TypeOf cols(i).Column Is DateColumn Then f = "General Date"
                fmts(i) = If(f = "Default", Nothing, f)
            Next
            Dim sb As New StringBuilder()
            sb.Append("<?xml version=""1.0"" encoding=""utf-8""?><?mso-application progid=""Excel.Sheet""?>")
            sb.Append("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
            sb.Append("<Styles><Style ss:ID=""h""><Font ss:Bold=""1""/></Style>")
            For i As Integer = 0 To cols.Count - 1
                If fmts(i) IsNot Nothing Then sb.Append("<Style ss:ID=""c").Append(i).Append("""><NumberFormat ss:Format=""").Append(SecurityElement.Escape(fmts(i))).Append("""/></Style>")
            Next
            sb.Append("</Styles><Worksheet ss:Name=""").Append(SecurityElement.Escape(FileBaseName(table))).Append("""><Table><Row>")
            For Each c In cols
                sb.Append("<Cell ss:StyleID=""h""><Data ss:Type=""String"">").Append(SecurityElement.Escape(c.Column.Name)).Append("</Data></Cell>")
            Next
            sb.Append("</Row>")
            For Each rec In Records(table, wc, order)
                sb.Append("<Row>")
                For i As Integer = 0 To cols.Count - 1
                    Dim col As BaseColumn = cols(i).Column
                    Dim v As ColumnValue = rec.GetValue(col)
                    sb.Append("<Cell").Append(If(fmts(i) Is Nothing, "", " ss:StyleID=""c" & i & """")).Append(">")
                    If v Is Nothing OrElse v.IsNull Then
                    ElseIf TypeOf col Is NumberColumn AndAlso String.IsNullOrEmpty(col.FKDisplay) Then
                        sb.Append("<Data ss:Type=""Number"">").Append(v.ToDecimal().ToString(CultureInfo.InvariantCulture)).Append("</Data>")
                    ElseIf TypeOf col Is DateColumn Then
                        sb.Append("<Data ss:Type=""DateTime"">").Append(v.ToDateTime().ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)).Append("</Data>")
                    Else
                        sb.Append("<Data ss:Type=""String"">").Append(SecurityElement.Escape(rec.Format(col))).Append("</Data>")
                    End If
                    sb.Append("</Cell>")
                Next
                sb.Append("</Row>")
            Next
            sb.Append("</Table></Worksheet></Workbook>")
            NetUtils.WriteResponseBinaryAttachment(response, FileBaseName(table) & ".xls", Encoding.UTF8.GetBytes(sb.ToString()), 0, True)
        End Sub
    End Class
End Namespace
