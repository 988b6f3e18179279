' The common base of the application's record and table controls: their page, their session state and the
' tokens of the redirect URLs they build.
Imports System.Text.RegularExpressions

Public Class BaseApplicationControl
    Inherits Control

    ' {PK}, {FK:Name} or {FV:Field}, optionally led by the ID of the control whose record fills it:
    ' {OrdersTableControlRow:FK:CustomersOrders}.
    Friend Shared ReadOnly UrlToken As New Regex("\{(?:(\w+):)?(PK|FK|FV)(?::(\w+))?\}", RegexOptions.IgnoreCase)

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#Region "Redirect URLs"

    Public Overridable Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ' The generated controls override this to fill the URL from their own record.
    Public Overridable Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Return url
    End Function

    ' Fills the URL's tokens meant for this control (no control name, or this control's ID) from rec.
    Public Function EvaluateExpressions(url As String, arg As String, rec As BaseClasses.IRecord, bEncrypt As Boolean) As String
        If rec Is Nothing OrElse url Is Nothing Then Return url
        Return UrlToken.Replace(url, Function(m As Match) If(IsForMe(m), UrlValue(m, rec, bEncrypt), m.Value))
    End Function

    Public Function AreAnyUrlParametersForMe(url As String, arg As String) As Boolean
        If url Is Nothing Then Return False
        For Each m As Match In UrlToken.Matches(url)
            If IsForMe(m) Then Return True
        Next
        Return False
    End Function

    Private Function IsForMe(m As Match) As Boolean
        Return m.Groups(1).Value = "" OrElse String.Equals(m.Groups(1).Value, ID, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function UrlValue(m As Match, rec As BaseClasses.IRecord, bEncrypt As Boolean) As String
        Dim value As String
        Select Case m.Groups(2).Value.ToUpperInvariant()
            Case "PK" : value = rec.GetID().ToString() ' a one-column key bare, a composite one as XML
            Case "FK" : value = RecordValues.ForeignKeyText(rec, m.Groups(3).Value)
            Case Else : value = RecordValues.FieldText(rec, m.Groups(3).Value)
        End Select
        If bEncrypt Then value = Page.Encrypt(value)
        Return HttpUtility.UrlEncode(value)
    End Function

#End Region

#Region "Session state"

    ' Keys are per page and control, so a control finds its own state again when its page is next opened.
    Private Shared Function Key(ctl As Control, name As String) As String
        Return ctl.Page.AppRelativeVirtualPath & "|" & ctl.UniqueID & If(name Is Nothing, "", "|" & name)
    End Function

    Public Function InSession(ctl As Control, Optional name As String = Nothing) As Boolean
        Return HttpContext.Current.Session(Key(ctl, name)) IsNot Nothing
    End Function

    Public Function GetFromSession(ctl As Control) As String
        Return GetFromSession(ctl, Nothing, Nothing)
    End Function

    Public Function GetFromSession(ctl As Control, name As String, defaultValue As String) As String
        Dim v As Object = HttpContext.Current.Session(Key(ctl, name))
        Return If(v Is Nothing, defaultValue, v.ToString())
    End Function

    Public Sub SaveToSession(ctl As Control, value As Object)
        SaveToSession(ctl, Nothing, value)
    End Sub

    Public Sub SaveToSession(ctl As Control, name As String, value As Object)
        HttpContext.Current.Session(Key(ctl, name)) = value
    End Sub

    ' Values that the page methods read back (search suggestions): keyed by session, page path and name.
    Public Sub SaveToSession(name As String, value As Object)
        Dim s As SessionState.HttpSessionState = HttpContext.Current.Session
        s(s.SessionID & Page.AppRelativeVirtualPath & name) = value
    End Sub

    Public Sub RemoveFromSession(ctl As Control, Optional name As String = Nothing)
        HttpContext.Current.Session.Remove(Key(ctl, name))
    End Sub

    ' Overridden by the controls that have search, filter, sort or paging state to keep.
    Protected Overridable Sub SaveControlsToSession()
    End Sub

    Protected Overridable Sub ClearControlsFromSession()
    End Sub

    Private Sub Control_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        If Page IsNot Nothing AndAlso Page.ShouldSaveControlsToSession Then SaveControlsToSession()
    End Sub

#End Region

End Class
