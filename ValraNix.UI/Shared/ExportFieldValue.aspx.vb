' Streams one field of one record (a photo, a picture, a stored file): ?Table=&Field=&Record= encrypted as the pages
' build them (Page.Encrypt, FormatImageUrl); Record is the key's text (URL-encoded) or its XML form. A field whose
' table has a "<Field>Path" column holding a file name is sent as that file; any other as an image shown in place.
Imports BaseClasses.Data
Imports BaseClasses.Utils

Public Class ExportFieldValue
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim table As PrimaryKeyTable = CType(BaseTable.CreateInstance(CryptoUtils.Decrypt(Request.QueryString("Table"))), PrimaryKeyTable)
        Dim col As BaseColumn = table.TableDefinition.ColumnList.GetByAnyName(CryptoUtils.Decrypt(Request.QueryString("Field")))
        Dim id As String = CryptoUtils.Decrypt(Request.QueryString("Record"))
        If Not KeyValue.IsXmlKey(id) Then id = HttpUtility.UrlDecode(id)
        Dim rec As PrimaryKeyRecord = CType(table.GetRecordData(id, False), PrimaryKeyRecord)
        Dim data() As Byte = rec.GetValue(col).ToBinary()
        Dim pathCol As BaseColumn = table.TableDefinition.ColumnList.GetByAnyName(col.InternalName & "Path")
        Dim fileName As String = If(pathCol Is Nothing, "", rec.Format(pathCol))
        If fileName <> "" Then
            NetUtils.WriteResponseBinaryAttachment(Response, IO.Path.GetFileName(fileName), data, 0, True)
            Return
        End If
        Dim head As String = If(data Is Nothing, "", BitConverter.ToString(data, 0, Math.Min(4, data.Length)))
        Dim ext As String = If(head.StartsWith("89-50-4E-47"), ".png", If(head.StartsWith("FF-D8"), ".jpg", If(head.StartsWith("47-49-46"), ".gif", If(head.StartsWith("42-4D"), ".bmp", ""))))
        Response.Clear()
        Response.ContentType = MimeMapping.GetMimeMapping(col.InternalName & ext)
        Response.AddHeader("Content-Disposition", "inline; filename=""" & col.InternalName & ext & """")
        If data IsNot Nothing Then Response.BinaryWrite(data)
        Response.End()
    End Sub
End Class
