' The base of the application's pages: resources, transactions, refresh detection, redirect URLs, focus, popups.
Imports System.Text.RegularExpressions

Public Class BaseApplicationPage
    Inherits System.Web.UI.Page

    Private _isPageRefresh As Boolean

    ' Set when an event handler failed, so the controls keep the posted values instead of reloading.
    Public Property ErrorOnPage As Boolean

    ' Set before leaving the page (redirect, closing a popup): the record and table controls then save their
    ' search, filter, sort and paging state to the session when they unload, and restore it when the page is next opened.
    Public Property ShouldSaveControlsToSession As Boolean

    ' True when the browser posted the same form a second time (refresh after a postback).
    Public ReadOnly Property IsPageRefresh As Boolean
        Get
            Return _isPageRefresh
        End Get
    End Property

    ' True during an UpdatePanel (partial) postback.
    Public ReadOnly Property IsAjaxCall As Boolean
        Get
            Dim sm As ScriptManager = ScriptManager.GetCurrent(Me)
            Return sm IsNot Nothing AndAlso sm.IsInAsyncPostBack
        End Get
    End Property

    ' The form's encoding: multipart, which carries file uploads and plain fields alike. (Searching the tree for upload
    ' boxes at Init would make the repeaters build their rows before their view state is loaded.)
    Public ReadOnly Property Enctype As String
        Get
            Return "multipart/form-data"
        End Get
    End Property

    ' Each rendered form carries a new ticket; a posted ticket that the session has already seen is a refresh.
    Protected Overrides Sub OnPreLoad(e As EventArgs)
        If IsPostBack Then
            Dim key As String = "RefreshTicket " & AppRelativeVirtualPath
            Dim ticket As String = CStr(ViewState("RefreshTicket"))
            _isPageRefresh = ticket IsNot Nothing AndAlso ticket = CStr(Session(key))
        End If
        MyBase.OnPreLoad(e)
    End Sub

    ' The posted ticket is used up only by a response that draws the form again: after a file (an export) the browser
    ' still holds the old form, and its next post is no refresh.
    Protected Overrides Function SaveViewState() As Object
        If IsPostBack AndAlso Not Response.SuppressContent Then Session("RefreshTicket " & AppRelativeVirtualPath) = ViewState("RefreshTicket")
        ViewState("RefreshTicket") = Guid.NewGuid().ToString("N")
        Return MyBase.SaveViewState()
    End Function

    Protected Overridable Sub BasePage_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Remember where the user came from, for RedirectBack.
        If Not IsPostBack AndAlso Request.UrlReferrer IsNot Nothing Then ViewState("ReturnUrl") = Request.UrlReferrer.ToString()
    End Sub

    ' A button's click is not acted on while the validators fail (as the browser's script would not post the form).
    Protected Overrides Sub RaisePostBackEvent(sourceControl As IPostBackEventHandler, eventArgument As String)
        Dim b As IButtonControl = TryCast(sourceControl, IButtonControl)
        If b IsNot Nothing AndAlso b.CausesValidation Then
            Validate(b.ValidationGroup)
            If Not IsValid Then Return
        End If
        MyBase.RaisePostBackEvent(sourceControl, eventArgument)
    End Sub

    ' Pages that save records override this.
    Public Overridable Sub SaveData()
    End Sub

    ' Drawn without indentation: the indent before a text area's text would come back as part of its value.
    Protected Overrides Function CreateHtmlTextWriter(tw As System.IO.TextWriter) As HtmlTextWriter
        Return New HtmlTextWriter(tw, "")
    End Function

    Public Sub Authorize(roles As String)
        If String.IsNullOrEmpty(roles) Then Return
        If Not BaseClasses.Utils.SecurityControls.IsUserInRole(Context, roles.Split(";"c)) Then Throw New HttpException(403, "Access denied")
    End Sub

    ' A string of the global resource file App_GlobalResources/<appName>.resx; the key itself when it has none.
    Public Function GetResourceValue(key As String, Optional appName As String = "ValraNix") As String
        Dim o As Object = HttpContext.GetGlobalResourceObject(If(String.IsNullOrEmpty(appName), "ValraNix", appName), key)
        Return If(o Is Nothing, key, o.ToString())
    End Function

    ' Replaces each {Resource:Key} in s by that resource string, e.g. "{Txt:PleaseSelect}".
    Public Function ExpandResourceValue(s As String) As String
        If s Is Nothing Then Return Nothing
        Return Regex.Replace(s, "\{(\w+:\w+)\}", Function(m) GetResourceValue(m.Groups(1).Value))
    End Function

    Public Shadows Sub CommitTransaction(sender As Object)
        BaseClasses.Utils.DbUtils.CommitTransaction()
    End Sub

    Public Shadows Sub RollBackTransaction(sender As Object)
        BaseClasses.Utils.DbUtils.RollBackTransaction()
    End Sub

    Public Function FindControlRecursively(id As String) As Control
        Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, id)
    End Function

    ' Fills the URL's {Control:PK}, {Control:FK:Name} and {Control:FV:Field} tokens from the controls' records:
    ' tokens without a control name are for ctl itself; named ones for that control, looked for among ctl's
    ' ancestors and then on the whole page.
    Public Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, ctl As Control) As String
        Dim own As BaseApplicationControl = TryCast(ctl, BaseApplicationControl)
        ' On the page itself, tokens without a control name are for the page's record: its first record control.
        If own Is Nothing AndAlso ctl Is Me Then own = FirstRecordControl(Me)
        If own IsNot Nothing Then url = own.EvaluateExpressions(url, arg, bEncrypt)
        For Each m As Match In BaseApplicationControl.UrlToken.Matches(url)
            Dim name As String = m.Groups(1).Value
            If name = "" OrElse (own IsNot Nothing AndAlso String.Equals(name, own.ID, StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim target As Control = ctl
            Do While target IsNot Nothing AndAlso Not String.Equals(target.ID, name, StringComparison.OrdinalIgnoreCase)
                target = target.Parent
            Loop
            If target Is Nothing Then target = FindControlRecursively(name)
            If TypeOf target Is BaseApplicationControl Then url = CType(target, BaseApplicationControl).EvaluateExpressions(url, arg, bEncrypt)
        Next
        Return url
    End Function

    Private Shared Function FirstRecordControl(parent As Control) As BaseApplicationRecordControl
        For Each c As Control In parent.Controls
            Dim r As BaseApplicationRecordControl = If(TryCast(c, BaseApplicationRecordControl), FirstRecordControl(c))
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    Public Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Function Encrypt(s As String) As String
        Return BaseClasses.Utils.CryptoUtils.Encrypt(s)
    End Function

    ' The URL with each query parameter value encrypted (and URL-encoded).
    Public Function EncryptUrlParameter(url As String) As String
        Dim q As Integer = url.IndexOf("?"c)
        If q < 0 Then Return url
        Dim pairs() As String = url.Substring(q + 1).Split("&"c)
        For i As Integer = 0 To pairs.Length - 1
            Dim eq As Integer = pairs(i).IndexOf("="c)
            If eq >= 0 Then pairs(i) = pairs(i).Substring(0, eq + 1) & HttpUtility.UrlEncode(Encrypt(HttpUtility.UrlDecode(pairs(i).Substring(eq + 1))))
        Next
        Return url.Substring(0, q + 1) & String.Join("&", pairs)
    End Function

    ' Export buttons inside an UpdatePanel must post the whole page back to send a file.
    Public Sub RegisterPostBackTrigger(ctl As Control)
        Dim sm As ScriptManager = ScriptManager.GetCurrent(Me)
        If sm IsNot Nothing AndAlso ctl IsNot Nothing Then sm.RegisterPostBackControl(ctl)
    End Sub

    ' Input boxes under ctl note in __LASTFOCUS which of them had the focus, so that SetFocusOnLoad can put it back.
    Public Sub LoadFocusScripts(ctl As Control)
        If ctl Is Nothing Then Return
        ClientScript.RegisterHiddenField("__LASTFOCUS", "")
        For Each c As Control In ctl.Controls
            Dim w As WebControl = TryCast(c, WebControl)
            If w IsNot Nothing AndAlso IsControlEditable(w, False) AndAlso w.Attributes("onfocus") Is Nothing Then
                w.Attributes("onfocus") = "var f=document.getElementById('__LASTFOCUS');if(f)f.value=this.id;"
            End If
            If c.HasControls() Then LoadFocusScripts(c)
        Next
    End Sub

    Public Sub SetFocusOnLoad()
        Dim id As String = Request.Form("__LASTFOCUS")
        If IsPostBack AndAlso Not String.IsNullOrEmpty(id) Then SetFocus(id)
    End Sub

    ' True for an enabled input box, list or check box (and for buttons too when includeButtons).
    Public Function IsControlEditable(ctl As Control, includeButtons As Boolean) As Boolean
        Dim w As WebControl = TryCast(ctl, WebControl)
        If w Is Nothing OrElse Not w.Enabled Then Return False
        If TypeOf ctl Is TextBox Then Return Not CType(ctl, TextBox).ReadOnly
        Return TypeOf ctl Is ListControl OrElse TypeOf ctl Is CheckBox OrElse TypeOf ctl Is FileUpload OrElse (includeButtons AndAlso TypeOf ctl Is IButtonControl)
    End Function

    ' Closes a popup window; with refreshOpener the page that opened it reloads its data ("ChildWindowPostBack").
    Public Sub CloseWindow(refreshOpener As Boolean)
        Dim js As String = If(refreshOpener, "var o=window.opener;if(o&&!o.closed&&o.__doPostBack)o.__doPostBack('ChildWindowPostBack','');", "") & "window.close();"
        ScriptManager.RegisterStartupScript(Me, GetType(BaseApplicationPage), "CloseWindow", js, True)
    End Sub

    ' Back to the page the user came from.
    Public Sub RedirectBack()
        Dim url As String = CStr(ViewState("ReturnUrl"))
        Response.Redirect(If(String.IsNullOrEmpty(url), "~/", url))
    End Sub

    ' The foreign key display values are read with each record; nothing needs fetching beforehand.
    Public Sub PregetDfkaRecords(col As BaseClasses.Data.BaseColumn, records As Object)
    End Sub
End Class
