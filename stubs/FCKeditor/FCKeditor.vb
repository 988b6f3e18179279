' Stand-in for the FCKeditor rich-text box (FredCK.FCKeditorV2): a textarea whose Value round-trips on postback.
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace FredCK.FCKeditorV2
    ''' <summary>
    ''' Always renders a plain textarea with Value, unlike FCKeditor.Net, which for supported
    ''' browsers renders a hidden field and an editor iframe; DefaultLanguage only becomes the lang
    ''' attribute, not the editor's interface language.
    ''' </summary>
    <ValidationProperty("Value")>
    Public Class FCKeditor
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Textarea)
        End Sub

        Public Property Value As String
            Get
                Return If(CStr(ViewState("Value")), "")
            End Get
            Set(v As String)
                ViewState("Value") = v
            End Set
        End Property

        Public Property DefaultLanguage As String
            Get
                Return CStr(ViewState("DefaultLanguage"))
            End Get
            Set(v As String)
                ViewState("DefaultLanguage") = v
            End Set
        End Property

        ' The pages call FCKUpdateLinkedField(id) on submit, also while the box is hidden (e.g. before a search shows its
        ' record); the textarea needs no copying, so it does nothing.
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ScriptManager.RegisterClientScriptBlock(Me, GetType(FCKeditor), "FCKUpdateLinkedField", "function FCKUpdateLinkedField(id) {}", True)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute("rows", "10")
            If Not String.IsNullOrEmpty(DefaultLanguage) Then writer.AddAttribute("lang", DefaultLanguage)
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.Write(vbLf)
            HttpUtility.HtmlEncode(Value, writer)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            If posted Is Nothing OrElse posted = Value Then Return False
            Value = posted
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class
End Namespace
