' Imports a CSV file into the table that ?TableName= names (encrypted by the Import buttons' script, or plain): the
' first row names the table's columns, each further row becomes a new record; rows the table refuses are listed.
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Init makes the form multipart. The click handler then maps the CSV header to columns and saves
''' each data row in its own transaction, collecting the rows that fail.
''' </summary>
Public Class SelectFileToImport
    Inherits BaseApplicationPage

    Public WithEvents PageTitle As Literal
    Public WithEvents ImportFile As FileUpload
    Public WithEvents ImportButton As Button
    Public WithEvents BackButton As Button
    Public WithEvents Result As Literal

    Private ReadOnly Property TableName As String
        Get
            ' DecryptIfEncrypted accepts both the encrypted and the plain form. The query string
            ' is read again on every use.
            Return CryptoUtils.DecryptIfEncrypted(Request.QueryString("TableName"))
        End Get
    End Property

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        ' This must happen before the form renders; otherwise the browser posts no file and
        ' ImportFile.HasFile is False.
        Form.Enctype = Enctype
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Title = "Import " & TableName
        ' The title is HTML-encoded because TableName comes from the query string.
        PageTitle.Text = HttpUtility.HtmlEncode(Title)
    End Sub

    Protected Sub ImportButton_Click(sender As Object, e As EventArgs) Handles ImportButton.Click
        ' The table is created before the file check, so an unknown TableName fails even when no
        ' file was chosen.
        Dim table As PrimaryKeyTable = CType(BaseTable.CreateInstance(TableName), PrimaryKeyTable)
        If Not ImportFile.HasFile Then Result.Text = "Choose a CSV file to import." : Return
        Using csv As New TextFieldParser(ImportFile.FileContent, Text.Encoding.UTF8)
            csv.SetDelimiters(",")
            csv.HasFieldsEnclosedInQuotes = True
            ' An empty file gives no names; this is reported below as "the file is empty".
            Dim names() As String = If(csv.EndOfData, New String() {}, csv.ReadFields())
            Dim cols() As BaseColumn = names.Select(Function(n) table.TableDefinition.ColumnList.GetByAnyName(n.Trim())).ToArray()
            ' Header cells match columns by position. If any cell names no column, the import
            ' stops before any row is read.
            Dim unknown = names.Where(Function(n, i) cols(i) Is Nothing).ToArray()
            If names.Length = 0 OrElse unknown.Length > 0 Then
                Result.Text = HttpUtility.HtmlEncode("Nothing was imported: " & If(names.Length = 0, "the file is empty.", "the table " & TableName & " has no column " & String.Join(", ", unknown) & "."))
                Return
            End If
            ' row starts at 1 for the header. The first data row is therefore reported as Row 2,
            ' matching the file's line numbers while no field spans lines.
            Dim added As Integer, row As Integer = 1, refused As New List(Of String)
            Do Until csv.EndOfData
                row += 1
                ' Each row gets its own transaction. A refused row rolls back only itself, and
                ' rows already saved stay committed. EndTransaction runs after either commit or
                ' rollback.
                DbUtils.StartTransaction()
                Try
                    ' ReadFields is inside the Try, so a line the parser cannot split is listed as
                    ' refused like a failed save.
                    Dim values() As String = csv.ReadFields()
                    Dim rec As PrimaryKeyRecord = CType(table.CreateRecord(), PrimaryKeyRecord)
                    For i As Integer = 0 To cols.Length - 1
                        ' A short row fills its missing columns with "", and fields beyond the
                        ' header's count are ignored.
                        rec.Parse(If(i < values.Length, values(i), ""), cols(i))
                    Next
                    rec.Save()
                    DbUtils.CommitTransaction()
                    added += 1
                Catch ex As Exception
                    DbUtils.RollBackTransaction()
                    refused.Add("<li>Row " & row & ": " & NetUtils.EncodeStringForHtmlDisplay(ex.Message) & "</li>")
                Finally
                    DbUtils.EndTransaction()
                End Try
            Loop
            ' Only the table name and each message are encoded. The refused list is HTML built
            ' above and shown as markup by the Literal.
            Result.Text = added & " record(s) added to " & HttpUtility.HtmlEncode(TableName) & "." &
                If(refused.Count = 0, "", " " & refused.Count & " row(s) refused:<ul>" & String.Join("", refused) & "</ul>")
        End Using
    End Sub

    ' Back to the list, which reloads to show the new records.
    Protected Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click
        ' The opener's postback as ChildWindowPostBack is what makes the list reload.
        CloseWindow(True)
    End Sub
End Class
