Imports BaseClasses
Imports Microsoft.VisualBasic
Imports System
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports WebControls = System.Web.UI.WebControls
Imports ValraNix.Business

Partial Class Footer
	Inherits BaseApplicationUserControl


	Implements IFooter


#Region "Page Load"
	''' <summary>
	''' Delegates to LoadData_Base; Page_Load calls this only on the first request or on a
	''' child-window postback.
	''' </summary>
	Public Sub LoadData()
		LoadData_Base()
	End Sub

	''' <summary>
	''' Delegates to EvaluateFormula_Base, which maps a Nothing result to an empty string.
	''' </summary>
	Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
	
		Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
	End Function 'EvaluateFormula

  
#End Region


#Region "GetRecordFieldValue Method"

	''' <summary>
	''' Exposed as a web method for script calls; its result follows the array layout built in
	''' GetRecordFieldValue_Base.
	''' </summary>
	<System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
		Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
	End Function

#End Region


#Region "GetImage Method"

	<System.Web.Services.WebMethod()> _
	Public Shared Function GetImage(tableName As String, recordID As String, columnName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
		Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
	End Function

#End Region

	
  Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

		' To customize, override this method in Footer.ascx.vb
  
	End Sub
	
	Private Sub Base_RegisterPostback()


	End Sub

	Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		Dim wasPostBack As Boolean = Me.IsPostBack
		' Binding happens on the first request, or when __EVENTTARGET equals
		' "ChildWindowPostBack"; any other postback skips LoadData.
		If Not (Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
			LoadData()
  		End If
	 	
	End Sub

	Public Shared Function GetRecordFieldValue_Base(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
		' The record ID comes URL-encoded; a Nothing ID skips decoding and goes to GetFieldData as
		' is.
		If Not IsNothing(recordID) Then
			recordID = System.Web.HttpUtility.UrlDecode(recordID)
  		End If
  		
		Dim fieldValue As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
		' HTML-encoded because the caller renders the value as markup.
		fieldValue = NetUtils.EncodeStringForHtmlDisplay(fieldValue)
		' Index 3 holds the width and index 4 the height, the reverse of the parameter order;
		' index 6 is always Nothing.
		Return New Object() { title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing }
	End Function

	Public Shared Function GetImage_Base(tableName As String, recordID As String, columnName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
	
		Dim fieldValue As String
		' The tag points at ExportFieldValue.aspx, which serves the field; decoding before
		' encoding keeps an already-encoded ID such as "x%2Fy" from being double-encoded.
		fieldValue = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.UrlEncode(tableName) & "&Field=" & System.Web.HttpUtility.UrlEncode(columnName) & "&Record=" & System.Web.HttpUtility.UrlEncode(System.Web.HttpUtility.UrlDecode(recordID)) & """/>"
  		
		Return New Object() { title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing }
	End Function
  
	
	Public Sub LoadData_Base()
  		Try
  			' The transaction is started only on the first request, and the Finally block ends it
  			' under the same condition.
  			If Not (Me.IsPostBack) Then
				' if this is the first time the page is accessed, create 
				' the transaction and add it to the TransactionsCollection.
				DbUtils.StartTransaction
    		End If
    		
			DataBind()

		Catch ex As Exception
			' Errors are not rethrown but shown in the browser as a JavaScript alert.
			MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally
			If Not (Me.IsPostBack) Then
				' Runs even after an exception, so a transaction opened on the first request is
				' always ended.
				DbUtils.EndTransaction
    		End If
		End Try
	End Sub

	Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
  		Dim evaluator As New FormulaEvaluator()
  		evaluator.DataSource = dataSourceForEvaluate
  		' Evaluates the formula against the supplied record; Nothing becomes "", any other value
  		' its ToString text.
  		Dim result As Object = evaluator.Evaluate(formula)
  		If result Is Nothing Then
  			Return ""
  		End If
  		Return result.ToString()
	End Function
  
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
		Get
			' The cast throws if the hosting page is not a BaseApplicationPage.
			Return CType(MyBase.Page, BaseApplicationPage)
		End Get
	End Property

	''' <summary>
	''' Forwards to the base Visible so the footer can be toggled through IFooter.
	''' </summary>
	Public Overrides Property Visible() As Boolean Implements IFooter.Visible
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal value As Boolean)
			MyBase.Visible = value
		End Set
	End Property

	<System.ComponentModel.Bindable(True), _
	 System.ComponentModel.Category("Behavior"), _
	 System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
	 System.ComponentModel.NotifyParentProperty(True), _
	 System.ComponentModel.DefaultValue("")> _
	Public ReadOnly Property Copyright() As WebControls.Literal Implements IFooter.Copyright
		Get
			' Searches all descendants for ID "_Copyright"; the cast throws if that control is not
			' a Literal.
			Return CType(MiscUtils.FindControlRecursively(Me, "_Copyright"), WebControls.Literal)
		End Get
	End Property


End Class
