#Region "Imports statements"
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses.Utils
#End Region


#Region "Page class"
''' <summary>
''' An ASP.NET page for editing one Products record, built around ProductsRecordControl. On a first
''' load, or when a child window posts back, it loads the record control and data-binds the page.
''' Save writes through the record control inside a database transaction and commits it. After Save
''' or Cancel the page either redirects back or, when the query string has a Target value, closes
''' the window, and Save first hands the saved record's values to the opener by script. Two shared
''' web methods return a field's value or an image tag as a seven-element array for popup display,
''' and most public methods delegate to a matching _Base method.
''' </summary>
Public Class EditProducts
        Inherits BaseApplicationPage


#Region "javascripts"

#End Region

#Region "Web Form Designer Fields"

	
	Public WithEvents CancelButton As ThemeButton
	
	Public WithEvents CategoryID As System.Web.UI.WebControls.DropDownList
	
	Public WithEvents CategoryIDLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents Discontinued As System.Web.UI.WebControls.CheckBox
	
	Public WithEvents DiscontinuedLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
	
	Public WithEvents ProductNameLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents ProductsRecordControl As ValraNix.UI.Controls.EditProducts.ProductsRecordControl
	
	Public WithEvents ProductsTitle As System.Web.UI.WebControls.Literal
	
	Public WithEvents QuantityPerUnitLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents ReorderLevelLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents SaveButton As ThemeButton
	
	Public WithEvents SupplierID As System.Web.UI.WebControls.DropDownList
	
	Public WithEvents SupplierIDLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents UnitPriceLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents UnitsInStockLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents UnitsOnOrderLabel As System.Web.UI.WebControls.Literal
	
	Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

#Region "Setup the event handlers."

	''' <summary>
	''' This runs at Init so the click handlers are attached before ASP.NET raises postback events;
	''' a click on a button with no handler attached would do nothing.
	''' </summary>
	Protected Overridable Sub Page_InitializeEventHandlers (ByVal sender as Object, ByVal e As System.EventArgs) Handles Me.Init
		If Len(Enctype) > 0 Then
			Me.Page.Form.Enctype = Enctype
		End If
		AddHandler CancelButton.Button.Click, AddressOf CancelButton_Click
		AddHandler SaveButton.Button.Click, AddressOf SaveButton_Click

		SaveButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")
	End Sub

#End Region

#Region "Setup the page."
#Region "Base_RegisterPostback"
	
	''' <summary>
	''' The control is found by ID anywhere in the control tree. This is called on every request
	''' through RegisterPostback during PreRender.
	''' </summary>
	Private Sub Base_RegisterPostback ()
		RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SaveButton"))
	End Sub

#End Region

	Public Sub SetPageFocus()
		LoadFocusScripts(Me.Page)
		SetFocusOnLoad()
	End Sub

	Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		SetPageFocus()
		' Authorization runs on every load, before any data is loaded.
		Authorize("")
		If Not IsPostBack Then
			Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
		End If


		' The hidden field reports a real postback as "Y", while a first load or a
		' ChildWindowPostBack request is reported as "N".
		Dim clientSideIsPostBackInput As System.Web.UI.HtmlControls.HtmlInputHidden = FindControlRecursively("_clientSideIsPostBack")
		If Not clientSideIsPostBackInput Is Nothing Then
		  If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
			clientSideIsPostBackInput.Value = "Y"
		  Else
			clientSideIsPostBackInput.Value = "N"
		  End If
		End If

		' Ordinary postbacks skip the reload, so the user's edits held by the controls survive; a
		' child window postback reloads to pick up data changed elsewhere.
		If Not IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
			LoadData()
		End If
		' The title is rebuilt on each request from the localized "Title:Edit" text; if that text
		' is "Edit", the title becomes "Edit Products".
		Me.Page.Title = GetResourceValue("Title:Edit") & " Products"
	End Sub
	
	
#End Region

#Region "GetRecordFieldValue"
<WebMethod()>
Public Shared Function GetRecordFieldValue (ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
	Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
End Function
	
Public Shared Function GetRecordFieldValue_Base (ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
	' The record ID arrives URL-encoded from the client; Nothing is passed on unchanged.
	If Not IsNothing(recordID) Then recordID = System.Web.HttpUtility.UrlDecode(recordID)

	Dim value As String = MiscUtils.GetFieldData(tableName, recordID, columnName)

	'HTML encode the retrieved value so it can be used on the edit page.
	value = NetUtils.EncodeStringForHtmlDisplay(value)

	' The array holds title, value, persist, width, height, scrollbar and a trailing Nothing;
	' width comes before height here, the reverse of the parameter order.
	Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
End Function
#End Region

#Region "GetImage"
<WebMethod()>
Public Shared Function GetImage (ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
	Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
End Function
	
Public Shared Function GetImage_Base (ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
	' Each query value is HTML-attribute encoded. Table "Products", column "Picture" and record
	' "5" give src "../Shared/ExportFieldValue.aspx?Table=Products&Field=Picture&Record=5".
	Dim value As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & _
		System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
	Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
End Function
#End Region

	Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
		MyBase.BasePage_PreRender(sender, e)
		' The base PreRender runs first, then SaveButton is registered as a postback trigger
		' again.
		RegisterPostback()
	End Sub

	Protected Sub RegisterPostback()
		Base_RegisterPostback()
	End Sub


#Region "Event Handlers"

	Public Overrides Sub SaveData()
		SaveData_Base()
	End Sub

	Public Sub SaveData_Base()
		' All field reading and writing for the product is done by the record control.
		Me.ProductsRecordControl.SaveData()
		End Sub

	Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
		Try
			'SharePoint master page support
			PreInit_Base()
		Catch ex As Exception
			' A failure in PreInit_Base switches the page to the SharePoint master, and any error
			' raised by that switch is swallowed.
			Try
				Me.Master.MasterPageFile = _
					"../Master Pages/SharePointMaster.master"
			Catch ex1 As Exception
			End Try
		End Try
		End Sub

	Public Sub PreInit_Base()

	End Sub

	Public Sub LoadData()
		LoadData_Base()
	End Sub

	Public Sub LoadData_Base()
		Try
			' Load data for each record and table UI control.
			' Ordering is important because child controls get 
			' their parent ids from their parent UI controls.
			If Not IsPostBack Then
				' A transaction is opened only on first load, and Finally ends it under the same
				' test, so start and end stay paired; a child window postback loads without one.
				BaseClasses.Utils.DbUtils.StartTransaction
			End If
			' The record control loads before DataBind so that binding expressions on the page see
			' the loaded record.
			Me.ProductsRecordControl.LoadData()

			'The following code helps populate data in the page title and other elements
				Me.DataBind()

		Catch ex As Exception
			' Report the error message to the end user
			BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally
			If Not IsPostBack Then
				BaseClasses.Utils.DbUtils.EndTransaction
			End If
		End Try
	End Sub

#End Region

#Region "Helper Functions"

Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord) As String
	Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
End Function

Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord) As String
	Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
	evaluator.DataSource = dataSourceForEvaluate
	Dim result As Object = evaluator.Evaluate(formula)
	' A formula that evaluates to Nothing yields an empty string rather than an exception.
	If result Is Nothing Then
		Return ""
	End If
	Return result.ToString()
End Function

#End Region

#Region "Event Handlers"

	Public Sub CancelButton_Click(ByVal sender As Object, ByVal args As EventArgs)
		CancelButton_Click_Base(sender, args)
	End Sub

	Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As EventArgs)
		SaveButton_Click_Base(sender, args)
		End Sub
	
	Public Sub CancelButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
			Dim formStateIsValid As Boolean = True
			Dim targetUrl As String = Nothing
			Dim primaryKeyValues As String = Nothing
			Dim fKValues As String = Nothing
			Dim evalFormulas As String = Nothing
			Dim currentPKValue As String = Nothing
			Try
				' Target url
				targetUrl = Me.Page.Request.QueryString("Target")
				' When a Target value is present, Cancel closes the window instead of redirecting
				' back.
				If Not (targetUrl Is Nothing) Then formStateIsValid = False
				
			Catch ex As Exception
				formStateIsValid = False
				ErrorOnPage = True
				MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
			Finally
			End Try

			' With no Target and no error, the page redirects back; with a Target, it closes the
			' window. After an error with no Target, it stays on the page and shows the alert.
			If formStateIsValid Then
				ShouldSaveControlsToSession = True
				RedirectBack()
			ElseIf (Not targetUrl Is Nothing) AndAlso (Not formStateIsValid) Then
				ShouldSaveControlsToSession = True
				CloseWindow(True)
			Else
			End If

	End Sub
	
	Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
			Dim formStateIsValid As Boolean = True
			Dim targetUrl As String = Nothing			
			Dim primaryKeyValues As String = Nothing
			Dim fKValues As String = Nothing			
			Dim evalFormulas As String = Nothing
			Dim currentPKValue As String = Nothing
			Try
				' This transaction is always ended in Finally, whether the save succeeds or fails.
				DbUtils.StartTransaction
				' On a page refresh the save is skipped, but the transaction is still committed
				' and the exit logic still runs.
				If Not Me.IsPageRefresh Then
					Me.SaveData()
				End If
				Me.CommitTransaction(sender)
				
				' Target url
				targetUrl = Me.Page.Request.QueryString("Target")
				If Not (targetUrl Is Nothing) Then
					' DFKA names a column of the saved record, looked up by any of its names,
					' whose value is returned to the opener.
					Dim fkValue As String = Me.Page.Request.QueryString("DFKA")
					If Not Me.ProductsRecordControl Is Nothing AndAlso Not Me.ProductsRecordControl.DataSource Is Nothing Then
						' primaryKeyValues is always the ProductID as text, whatever DFKA names.
						primaryKeyValues = CType(Me.ProductsRecordControl.DataSource, ValraNix.Business.BaseProductsRecord).ProductID.ToString()
						currentPKValue = CType(Me.ProductsRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetValue(CType(Me.ProductsRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess.TableDefinition.ColumnList.GetByAnyName(fkValue)).ToString()
						If currentPKValue Is Nothing Then
							currentPKValue = primaryKeyValues
						End If
						
						' When a Formula value is present, its result replaces the DFKA column
						' value sent to the opener.
						Dim formula As String = Me.Page.Request.QueryString("Formula")
						If Not formula Is Nothing Then
							currentPKValue = Me.EvaluateFormula(formula, Me.ProductsRecordControl.DataSource)
							
						End If
						
						' This registers client script that passes the primary key and the chosen
						' display value back to the window that opened this one.
						MiscUtils.RegisterAddButtonScript(Me, targetUrl, primaryKeyValues, currentPKValue)

					End If
					' The state is forced invalid so the code below closes the window instead of
					' redirecting.
					formStateIsValid = False
				End If
				
			Catch ex As Exception
				' The save is rolled back and the error is shown as an alert. If the exception
				' happens after targetUrl was read, the window still closes, because targetUrl is
				' not Nothing.
				Me.RollBackTransaction(sender)
				formStateIsValid = False
				ErrorOnPage = True
				MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
			Finally
				DbUtils.EndTransaction
			End Try

			If formStateIsValid Then
				ShouldSaveControlsToSession = True
				RedirectBack()
			ElseIf (Not targetUrl Is Nothing) AndAlso (Not formStateIsValid) Then
				ShouldSaveControlsToSession = True
				CloseWindow(True)
			Else
			End If

	End Sub

#End Region

End Class
#End Region
