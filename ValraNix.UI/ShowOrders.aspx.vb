#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
	
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data
Imports ValraNix.UI.Controls.ShowOrders

#End Region

  
#Region "Section 1: Do not modify this section."
  
Partial Public Class ShowOrders
        Inherits BaseApplicationPage
#Region "Methods:"

    ''' <summary>
    ''' Loads the focus scripts into the page before asking for focus on load; Page_Load calls this
    ''' first on every request, postbacks included.
    ''' </summary>
    Public Sub SetPageFocus()
        LoadFocusScripts(Me.Page)
        SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Page_Load calls this only on the first request or on a ChildWindowPostBack, so ordinary
    ''' postbacks keep the values the user posted instead of reloading them.
    ''' </summary>
    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub


    Private Function EvaluateFormula(ByVal formula As String, _
                                     ByVal dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function


    Public Overrides Sub SaveData()
        Me.SaveData_Base()
    End Sub

    ''' <summary>
    ''' If PreInit_Base throws, the page switches its master to the SharePoint master page; a
    ''' failure there is swallowed too, so PreInit never stops the request.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            PreInit_Base()

        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex2 As Exception
            End Try

        End Try
    End Sub

    ''' <summary>
    ''' Exposed as a page web method so client script can fetch a field's display data for a popup;
    ''' the work is done in GetRecordFieldValue_Base.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' The base PreRender runs first, then RegisterPostback, so the postback script is registered
    ''' after the base page has finished its own pre-render work.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        RegisterPostback()
    End Sub

    ' Shortcut to declare a javascript function that causes postbacks to happen
    Protected Sub RegisterPostback()
        Base_RegisterPostback()

    End Sub

#End Region

#Region "Event Handlers:"

    Sub EditButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.EditButton_Click_Base(sender, args)
    End Sub

    Sub OKButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.OKButton_Click_Base(sender, args)
    End Sub

#End Region

#Region "Event Handler Delegation:"

    ''' <summary>
    ''' Runs at Init so the click handlers are attached before postback events are raised; without
    ''' them EditButton and OKButton clicks would not reach their handlers.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' The form's Enctype is overwritten only when this page sets one, so an empty value leaves
        ' the form's own setting in place.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Page.Form.Enctype = Me.Enctype
        End If
            AddHandler Me.EditButton.Button.Click, AddressOf EditButton_Click
            AddHandler Me.OKButton.Button.Click, AddressOf OKButton_Click
    End Sub

#End Region


#Region "Helper Functions"

    Private Sub Base_RegisterPostback()

    End Sub

#End Region

#Region "Page Load and PreRender"

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetPageFocus()

        Authorize("")

        If Not IsPostBack Then
			' The header text is set only on the first request, not on postbacks.
			Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If


        ' The hidden field tells client script whether this response comes from a real postback; a
        ' ChildWindowPostBack is reported as a first load ("N") because the data is reloaded for
        ' it, as below.
        Dim _clientSideIsPostBackControl As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If _clientSideIsPostBackControl IsNot Nothing Then
            If Me.IsPostBack AndAlso Request.Item("__EVENTTARGET") <> "ChildWindowPostBack" Then
                ' Indicate on the client side that the page has been posted back to the server.
                _clientSideIsPostBackControl.Value = "Y"
            Else
                ' Indicate on the client side that the page is being loaded for the first time.
                _clientSideIsPostBackControl.Value = "N"
            End If
        End If

        ' Example: a first GET has IsPostBack False, so data loads; a postback whose __EVENTTARGET
        ' is "ChildWindowPostBack" also loads; any other postback skips loading.
        If Not IsPostBack OrElse Request.Item("__EVENTTARGET") = "ChildWindowPostBack" Then
            LoadData()
        End If

        ' The title is rebuilt on every request from the "Title:Show" resource followed by "
        ' Orders".
        Page.Title = GetResourceValue("Title:Show") & " Orders"

    End Sub

    ''' <summary>
    ''' A non-null recordID is URL-decoded, the field is read, and the text is HTML-encoded before
    ''' return. The array order is title, data, persist, width, height, scrollbar, Nothing, so width
    ''' comes before height, the reverse of the parameter order.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If
        Dim Data As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        Data = NetUtils.EncodeStringForHtmlDisplay(Data)
        Return New Object() {title, Data, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Instead of reading the image, this builds an IMG tag whose source is
        ' ExportFieldValue.aspx. Table, field and record are attribute-encoded, and the query
        ' separators are written as &amp; because the URL sits inside an HTML attribute.
        Dim Data As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&amp;Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&amp;Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ' The returned array uses the same seven-slot layout as GetRecordFieldValue_Base, so
        ' client code can read both results the same way.
        Return New Object() {title, Data, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

#End Region

End Class
      
#End Region
