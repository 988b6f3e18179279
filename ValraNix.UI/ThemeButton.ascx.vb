#Region "Imports statements"

Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports System.Web
Imports System.Web.Services

#End Region

''' <summary>
''' A user control wraps a LinkButton that it finds by the id "_Button" among its children, and its
''' public and private members hand off to matching *_Base methods. On Init it attaches the button's
''' click handler. On Load it binds data on the first request, or when the posted event target is
''' "ChildWindowPostBack", inside a transaction that is opened only on that first request. Two
''' shared web methods build arrays for a client popup: one holds an HTML-encoded field value, the
''' other an image tag that points at an export page. Errors are shown to the user as script alerts.
''' </summary>
Public Class ThemeButton
	Inherits BaseApplicationUserControl
	Implements ValraNix.UI.IThemeButton


#Region "Control Methods"

	''' <summary>
	''' Called from Page_Load; the work lives in LoadData_Base.
	''' </summary>
	Public Sub LoadData()
		Me.LoadData_Base()
	End Sub
		

	Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
	End Function

	
	''' <summary>
	''' Callable from client script; the result array is built by GetRecordFieldValue_Base.
	''' </summary>
	<WebMethod()> _
	Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, _
	ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
	ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
	ByVal popupWindowScrollBar As Boolean) As Object()

		Return ThemeButton.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

	End Function

	
	<WebMethod()> _
	Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, _
	ByVal columnName As String, ByVal title As String, _
	ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
	ByVal popupWindowScrollBar As Boolean) As Object()

		Return ThemeButton.GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

	End Function

	
	Public Sub Button_Click(ByVal sender As Object, ByVal args As EventArgs)

		Me.Button_Click_Base(sender, args)

	End Sub

#End Region

#Region "Base Class Support"

	''' <summary>
	''' Runs on Init so the handler is attached before postback events fire; the Button lookup needs
	''' the "_Button" child to exist by then.
	''' </summary>
	Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
		AddHandler Button.Click, AddressOf Me.Button_Click

	End Sub


	Private Sub Base_RegisterPostback()
	End Sub


	Protected Overridable Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

		Dim currentPostback As Boolean = Me.IsPostBack

		' For example, a first GET loads data, and a postback whose __EVENTTARGET is
		' "ChildWindowPostBack" reloads it; any other postback skips loading.
		If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
			LoadData()
		End If

	End Sub



	Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
	ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
	ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
	ByVal popupWindowScrollBar As Boolean) As Object()

		' The id arrives URL-encoded from the client; decoding is skipped when it is Nothing.
		If Not IsNothing(recordID) Then
			recordID = HttpUtility.UrlDecode(recordID)
		End If

		Dim fieldValueString As String = Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
		' The value is encoded because the client displays it as markup.
		fieldValueString = Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValueString)

		' The slot order is what the client reads: title, value, persist, width, height,
		' scrollbar; width comes before height, the reverse of the parameter order.
		Dim result(6) As Object
		result(0) = title
		result(1) = fieldValueString
		result(2) = persist
		result(3) = popupWindowWidth
		result(4) = popupWindowHeight
		result(5) = popupWindowScrollBar
		Return result

	End Function

	
	Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
	ByVal columnName As String, ByVal title As String, _
	ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
	ByVal popupWindowScrollBar As Boolean) As Object()

		' Decoding and then re-encoding stops a client-encoded id from being encoded twice in the
		' query string.
		Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.UrlEncode(tableName) & _
			"&Field=" & HttpUtility.UrlEncode(columnName) & _
			"&Record=" & HttpUtility.UrlEncode(HttpUtility.UrlDecode(recordID))
		' Attribute encoding keeps the & separators valid inside the quoted src value.
		Dim fieldValueString As String = "<IMG src =""" & HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"

		Dim result(6) As Object
		result(0) = title
		result(1) = fieldValueString
		result(2) = persist
		result(3) = popupWindowWidth
		result(4) = popupWindowHeight
		result(5) = popupWindowScrollBar
		Return result

	End Function

	Public Sub LoadData_Base()

		Try
			' The same IsPostBack test guards the Finally block, so EndTransaction pairs with
			' StartTransaction even when DataBind throws.
			If Not Me.IsPostBack Then

				' Start Transaction for the page
				Utils.DbUtils.StartTransaction()
			End If

			Me.DataBind()


		Catch ex As Exception
			' Errors are reported as a JavaScript alert and are not rethrown.
			Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally
			If Not Me.IsPostBack Then
				Utils.DbUtils.EndTransaction()
			End If

		End Try

	End Sub

	
	Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
	
		Dim ev As New FormulaEvaluator
		ev.DataSource = dataSourceForEvaluate
		Dim result As Object = ev.Evaluate(formula)
		' A null result becomes an empty string, so callers always get a String.
		If result Is Nothing Then
			Return ""
		End If
		Return result.ToString()

	End Function

	
	Public Sub Button_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
		Try

		Catch ex As Exception
			' Flags the typed page so it can tell that this click failed.
			Me.Page.ErrorOnPage = True

			Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally

		End Try
	End Sub


#End Region

#Region "Helper Properties"

	<System.ComponentModel.NotifyParentProperty(True)> _
	<System.ComponentModel.Category("Behavior")> _
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
	<System.ComponentModel.Bindable(True)> _
	<System.ComponentModel.DefaultValue("")> _
	Public ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton Implements IThemeButton.Button
		Get
			' The control is searched for on every access; the cast throws if "_Button" is not a
			' LinkButton.
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_Button"), System.Web.UI.WebControls.LinkButton)
		End Get
	End Property

	Public Overrides Property Visible() As Boolean Implements IThemeButton.Visible
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal Value As Boolean)
			MyBase.Visible = Value
		End Set
	End Property

	''' <summary>
	''' Hides the base Page to return the typed BaseApplicationPage; the cast throws on any other
	''' host page.
	''' </summary>
	Public Shadows ReadOnly Property [Page]() As BaseApplicationPage
		Get
			Return CType(MyBase.Page, BaseApplicationPage)
		End Get
	End Property

#End Region

End Class
