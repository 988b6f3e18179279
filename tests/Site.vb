' Starts the site with scripts/start.sh on a free loopback port, on a fresh database, and plays a browser:
' GET a page, post its form back with a button pressed, keeping the session cookie.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Xunit

' Each test class starts its own site on the one web root and database file: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Site
    Implements IDisposable
    Public ReadOnly Root As String = Path.GetDirectoryName(Path.GetDirectoryName(ThisFile()))
    Public ReadOnly Port As Integer

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start() : Port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        File.Delete(Path.Combine(Root, "ValraNix.UI", "App_Data", "ValraNix.db"))
        Run("start.sh")
    End Sub

    Private Sub Run(script As String)
        Dim psi As New ProcessStartInfo("/bin/sh", Path.Combine(Root, "scripts", script)) With {.UseShellExecute = False}
        psi.EnvironmentVariables("PORT") = Port.ToString()
        psi.EnvironmentVariables("NO_BUILD") = "1"
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
        End Using
    End Sub

    Public Function NewBrowser() As Browser
        Return New Browser("http://127.0.0.1:" & Port & "/")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("stop.sh")
    End Sub

    Private Shared Function ThisFile(<CallerFilePath> Optional f As String = "") As String
        Return f
    End Function
End Class

Public Class Browser
    Private ReadOnly client As HttpClient
    Public Url As String
    Public Html As String
    Public Response As HttpResponseMessage
    Public Body As Byte()

    Public Sub New(baseUrl As String)
        client = New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True}) With {
            .BaseAddress = New Uri(baseUrl), .Timeout = TimeSpan.FromMinutes(3)}
    End Sub

    Public Function [Get](relUrl As String) As String
        Return Take(client.GetAsync(relUrl).Result)
    End Function

    Private Function Take(r As HttpResponseMessage) As String
        Response = r
        Url = r.RequestMessage.RequestUri.ToString()
        Body = r.Content.ReadAsByteArrayAsync().Result
        Html = Text.Encoding.UTF8.GetString(Body)
        Return Html
    End Function

    ''' <summary>The form's fields as a browser would post them (hidden, text, checked boxes, selected options).</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(m.Value, "name"), type = If(Attr(m.Value, "type"), "text").ToLower()
            If name Is Nothing OrElse {"submit", "image", "button", "file"}.Contains(type) Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(m.Value, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            f(name) = WebUtility.HtmlDecode(If(Attr(m.Value, "value"), If(type = "checkbox", "on", "")))
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name")
            If name IsNot Nothing Then f(name) = WebUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "^\r?\n", "")) ' as a browser, without the newline after the tag
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name")
            If name Is Nothing Then Continue For
            Dim opts = Regex.Matches(m.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase).Cast(Of Match)().ToList()
            Dim sel = opts.FirstOrDefault(Function(o) Regex.IsMatch(o.Value, "\bselected\b", RegexOptions.IgnoreCase))
            If sel Is Nothing Then sel = opts.FirstOrDefault()
            If sel IsNot Nothing Then f(name) = WebUtility.HtmlDecode(Attr(sel.Value, "value"))
        Next
        Return f
    End Function

    ''' <summary>The name attribute of the element whose id ends with idEnd (ASP.NET prefixes naming containers); for a
    ''' link, the target its __doPostBack posts.</summary>
    Public Function NameOf_(idEnd As String) As String
        Dim m = Regex.Match(Html, "<[^>]*\bid=""([^""]*" & Regex.Escape(idEnd) & ")""[^>]*>", RegexOptions.IgnoreCase)
        Assert.True(m.Success, "no element " & idEnd & " on " & Url)
        Return If(Attr(m.Value, "name"), Regex.Match(m.Value, "__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value)
    End Function

    ''' <summary>Posts the form back: changes applied to its fields, then a button pressed (image button, submit
    ''' button, or an __EVENTTARGET for link buttons and auto-postback lists).</summary>
    Public Function Post(Optional changes As Dictionary(Of String, String) = Nothing, Optional imageButton As String = Nothing,
                         Optional eventTarget As String = Nothing, Optional submit As String = Nothing,
                         Optional fileField As String = Nothing, Optional fileName As String = Nothing, Optional fileText As String = Nothing) As String
        Dim f = Fields()
        If changes IsNot Nothing Then
            For Each kv In changes
                If kv.Value Is Nothing Then f.Remove(kv.Key) Else f(kv.Key) = kv.Value
            Next
        End If
        If imageButton IsNot Nothing Then f(imageButton & ".x") = "5" : f(imageButton & ".y") = "5"
        If submit IsNot Nothing Then f(submit) = "x"
        If eventTarget IsNot Nothing Then f("__EVENTTARGET") = eventTarget : f("__EVENTARGUMENT") = ""
        Dim action = WebUtility.HtmlDecode(Regex.Match(Html, "<form\b[^>]*\baction=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value)
        Dim target = New Uri(New Uri(Url), action)
        Dim body = String.Join("&", f.Select(Function(kv) WebUtility.UrlEncode(kv.Key) & "=" & WebUtility.UrlEncode(kv.Value)))
        If fileField Is Nothing Then Return Take(client.PostAsync(target, New StringContent(body, Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result)
        Dim m As New MultipartFormDataContent()
        For Each kv In f
            m.Add(New StringContent(kv.Value), kv.Key)
        Next
        m.Add(New ByteArrayContent(Text.Encoding.UTF8.GetBytes(fileText)), fileField, fileName)
        Return Take(client.PostAsync(target, m).Result)
    End Function

    ''' <summary>Calls a page method as the pages' client script does: a POST of JSON.</summary>
    Public Function PostJson(relUrl As String, json As String) As String
        Return Take(client.PostAsync(relUrl, New StringContent(json, Text.Encoding.UTF8, "application/json")).Result)
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, "\b" & name & "\s*=\s*""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function
End Class
