' Stand-in for the generated code's runtime library (BaseClasses): HTML encoding and file downloads.
Imports System.Web

Namespace BaseClasses.Utils
    Public Class NetUtils
        ' HTML-encoded text with its line breaks kept as <br />.
        Public Shared Function EncodeStringForHtmlDisplay(s As String) As String
            If s Is Nothing Then Return ""
            Return HttpUtility.HtmlEncode(s).Replace(vbCrLf, vbLf).Replace(vbLf, "<br />")
        End Function

        ' Sends data(startIndex..) as a download named fileName; endResponse stops the page from rendering after it.
        Public Shared Sub WriteResponseBinaryAttachment(response As HttpResponse, fileName As String, data As Byte(), startIndex As Integer, endResponse As Boolean)
            response.Clear()
            response.ClearHeaders()
            response.ContentType = MimeMapping.GetMimeMapping(fileName)
            response.AddHeader("Content-Disposition", "attachment; filename=""" & fileName.Replace("""", "") & """")
            If data IsNot Nothing Then response.OutputStream.Write(data, startIndex, data.Length - startIndex)
            ' Mono's End() may only complete the request without stopping the page: keep its rendering out of the file.
            If endResponse Then response.Flush() : response.SuppressContent = True : response.End()
        End Sub
    End Class
End Namespace
