#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports System.Web.Services

#End Region


#Region "Section 1: Do not modify this section."


''' <summary>
''' Page code-behind for a customers web report whose only data work is done by one
''' CustomersTableControl. Public methods pass straight through to matching _Base methods. Init
''' copies Enctype to the form. Load sets focus, calls Authorize, writes a client-side postback flag
''' and loads data only on the first request or a child-window postback. Loading on the first
''' request runs inside a transaction. PreRender calls an empty registration hook. Two shared web
''' methods return seven-element arrays describing popup content for client script.
''' </summary>
Public Class CustomersWebReport
        Inherits BaseApplicationPage

        Public Sub SetPageFocus()
            LoadFocusScripts(Page)
            SetFocusOnLoad()
        End Sub


        ''' <summary>
        ''' Page_Load calls this only on the first request or when the event target is
        ''' ChildWindowPostBack.
        ''' </summary>
        Public Sub LoadData()
            Me.LoadData_Base()
        End Sub

        
        ''' <summary>
        ''' Returns an empty string when the formula evaluates to Nothing.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
        End Function


        Public Overrides Sub SaveData()
            Me.SaveData_Base()
        End Sub


        Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
            Try
                ' PreInit_Base is empty, so this line does not throw.
                Me.PreInit_Base()
            Catch ex As Exception
                Try
                    ' If it did throw, the master's master page is switched instead, and any error
                    ' from that is swallowed, so PreInit never fails from here.
                    Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
                Catch ex2 As Exception
                End Try
            End Try
        End Sub


		
		''' <summary>
		''' Shared, so client script can call it through the page without a page instance.
		''' </summary>
		<WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, _
             ByVal columnName As String, ByVal fieldName As String, _
             ByVal title As String, ByVal persist As Boolean, _
             ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
             ByVal popupWindowScrollBar As Boolean) _
                As Object()
            Return CustomersWebReport.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, _
                        title, persist, _
                        popupWindowHeight, popupWindowWidth, _
                        popupWindowScrollBar)

        End Function


		''' <summary>
		''' Unlike GetRecordFieldValue, the value returned is an image tag that points at the
		''' field's export URL, not the field text.
		''' </summary>
		<WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, _
             ByVal columnName As String, _
             ByVal title As String, ByVal persist As Boolean, _
             ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
             ByVal popupWindowScrollBar As Boolean) _
                As Object()
            Return CustomersWebReport.GetImage_Base(tableName, recordID, columnName, _
                        title, persist, _
                        popupWindowHeight, popupWindowWidth, _
                        popupWindowScrollBar)

        End Function


       Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
			' The base PreRender runs before the postback registration hook.
			MyBase.BasePage_PreRender(sender, e)
			
			RegisterPostback()
       End Sub

       Protected Sub RegisterPostback()
           Me.Base_RegisterPostback()
       End Sub

#End Region

#Region "Section 2: Do not modify this section."
    
	#Region "Event Handlers"


    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        ' An empty or null Enctype leaves the form's encoding at its default.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
           Me.Page.Form.Enctype = Me.Enctype
        End If
    End Sub

	''' <summary>
	''' Has no body, so RegisterPostback has no effect.
	''' </summary>
	Private Sub Base_RegisterPostback()
	End Sub

    Protected Overridable Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		Me.SetPageFocus()
        Me.Authorize("")
        
        If Not Me.IsPostBack Then
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
		End If
		
		' If no control has this ID, the result is Nothing and the flag is skipped. DirectCast
		' throws if the control found is not an HtmlInputHidden.
		Dim clientSideIsPostBackHidden As System.Web.UI.HtmlControls.HtmlInputHidden = DirectCast(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
		If clientSideIsPostBackHidden IsNot Nothing Then
			' "Y" marks ordinary postbacks. "N" marks the first request and child-window
			' postbacks, which are exactly the cases where LoadData runs below.
			If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
				clientSideIsPostBackHidden.Value = "Y"
			Else
				clientSideIsPostBackHidden.Value = "N"
			End If
		End If
			
		If Me.IsPostBack = False OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
			Me.LoadData()
		End If

        Me.Page.Title = "Customers " + Me.GetResourceValue("Title:WebReport") 
	End Sub

	#End Region


	
	Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
				   ByVal columnName As String, ByVal fieldName As String, _
					 ByVal title As String, ByVal persist As Boolean, _
					 ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
					 ByVal popupWindowScrollBar As Boolean) _
						 As Object()

		' The record ID is URL-decoded before lookup. The field text is then HTML-encoded so it
		' can be shown as markup.
		If Not IsNothing(recordID) Then
			recordID = System.Web.HttpUtility.UrlDecode(recordID)
		End If
		Dim value As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
		value = NetUtils.EncodeStringForHtmlDisplay(value)
		' Array layout is title, value, persist, width, height, scrollbar, Nothing. Width comes
		' before height here, the reverse of the parameter order.
		Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
	End Function


	Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
				   ByVal columnName As String, _
					 ByVal title As String, ByVal persist As Boolean, _
					 ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, _
					 ByVal popupWindowScrollBar As Boolean) _
						 As Object()

		' Each part is attribute-encoded but not URL-decoded. For example, table Customers, column
		' Photo and record 7 give <IMG src
		' ="../Shared/ExportFieldValue.aspx?Table=Customers&Field=Photo&Record=7"/>.
		Dim value As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & _
			"&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & _
			"&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
		' Uses the same seven-element layout as GetRecordFieldValue_Base.
		Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
	End Function


	Public Sub SaveData_Base() 

		Me.CustomersTableControl.SaveData()
 
	End Sub

    Public Sub PreInit_Base()
    End Sub

	Public Sub LoadData_Base() 
		Try
			' A transaction is opened only on the first request. Child-window postbacks load
			' without one.
			If Not Me.IsPostBack Then
				DbUtils.StartTransaction
			End If
			Me.CustomersTableControl.LoadData()
			' Skipped if the control's LoadData throws.
			Me.DataBind()
		Catch ex As Exception
	        ' The exception message is shown to the user as a script alert instead of failing the
	        ' page.
	        Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally
			' This uses the same condition as the start, so every transaction opened above is
			' ended, even after an error.
			If Not Me.IsPostBack Then
				DbUtils.EndTransaction
			End If
		End Try
	End Sub

	Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
		evaluator.DataSource = dataSourceForEvaluate
		Dim result As Object = evaluator.Evaluate(formula)
		If result Is Nothing  Then 
			Return ""
		Else
			Return result.ToString()
		End If
	End Function


		Public WithEvents AddressLabel As Global.System.Web.UI.WebControls.Literal

		Public WithEvents CompanyNameLabel1 As Global.System.Web.UI.WebControls.Literal

		Public WithEvents ContactNameLabel As Global.System.Web.UI.WebControls.Literal

		Public WithEvents ContactTitleLabel As Global.System.Web.UI.WebControls.Literal

		Public WithEvents CustomerIDLabel As Global.System.Web.UI.WebControls.Literal

		''' <summary>
		''' This control does all of the page's loading and saving.
		''' </summary>
		Public WithEvents CustomersTableControl As Global.ValraNix.UI.Controls.CustomersWebReport.CustomersTableControl

		Public WithEvents CustomersTitle As Global.System.Web.UI.WebControls.Literal

		Public WithEvents EmailAddressLabel As Global.System.Web.UI.WebControls.LinkButton

		Public WithEvents FaxLabel As Global.System.Web.UI.WebControls.Literal

		Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

		Public WithEvents PhoneLabel As Global.System.Web.UI.WebControls.Literal

		''' <summary>
		''' Its header text is set from a resource only on the first request.
		''' </summary>
		Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

#End Region


End Class
