#Region "Imports statements"

Option Strict Off
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data


#End Region


''' <summary>
''' Page that shows orders in OrdersTableControl alongside Order_DetailsTableControl. Page_Load
''' loads data only on the first request or on a child-window postback, and SaveData saves through
''' OrdersTableControl alone. The shared web methods serve popup field values, image markup and
''' search autocompletion to client script without creating a page instance.
''' </summary>
Public Class [ShowOrdersDetailTableBelow]
        Inherits BaseApplicationPage

#Region "Web Form Designer Generated Code"

    ''' <summary>
    ''' Runs on every request. Focus scripts and authorization come first, then the client-side
    ''' postback flag is set, then data is loaded only when needed, and finally the browser title is
    ''' set.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Me.SetPageFocus()

		Authorize("")
    
If Not IsPostBack Then
    ' Set only on the first request, since HeaderText is kept in view state across postbacks.
    ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
End If
' The hidden field tells client script how this response was produced. It gets "Y" for an ordinary
' postback and "N" for the first load or a postback whose __EVENTTARGET is "ChildWindowPostBack".
' If the control is not found, nothing is written.
Dim clientSideHiddenField As System.Web.UI.HtmlControls.HtmlInputHidden = CType(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
If clientSideHiddenField IsNot Nothing Then
   If IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
      CType(clientSideHiddenField, HtmlControls.HtmlInputHidden).Value = "Y"
   Else 
      CType(clientSideHiddenField, HtmlControls.HtmlInputHidden).Value = "N"
   End If
End If

    
' Data is reloaded on the first request and when a child window posts back with event target
' "ChildWindowPostBack". For example, a postback raised by OrdersSearchButton skips this block.
If Not IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then

            ' Load data for each record and table UI control.
            ' Ordering is important because child controls get 
            ' their parent ids from their parent UI controls.
            
            Me.LoadData()
End If


			' The resource text for "Title:Show" is concatenated with fixed text and reassigned on
			' every request, postbacks included.
			Me.Page.Title = Me.GetResourceValue("Title:Show") & " Orders Detail Table Below"


    End Sub

    ''' <summary>
    ''' Handled at Init, so the form's encoding type is in place before the page renders. An empty
    ''' or Nothing Enctype leaves the form's own setting unchanged.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
    End Sub


#End Region

#Region "Page Refresh"

    ''' <summary>
    ''' Called first in Page_Load on every request. The focus scripts are loaded before
    ''' SetFocusOnLoad uses them.
    ''' </summary>
    Public Sub SetPageFocus()
        LoadFocusScripts(Page)
        SetFocusOnLoad()
    End Sub

#End Region

#Region "Data Access"

    
    ''' <summary>
    ''' Delegates to LoadData_Base, which wraps the orders table load and DataBind in error
    ''' handling.
    ''' </summary>
    Public Sub LoadData()
                Me.LoadData_Base()
    End Sub
    
    ''' <summary>
    ''' Returns "" when the formula evaluates to Nothing, so callers always receive a string.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
                Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function
    
    ''' <summary>
    ''' Delegates to SaveData_Base, which saves only OrdersTableControl.
    ''' </summary>
    Public Overrides Sub SaveData()
                Me.SaveData_Base()
    End Sub

    ''' <summary>
    ''' If PreInit_Base throws, the master page falls back to the SharePoint master file. Any error
    ''' from that assignment is also swallowed, so PreInit never fails from this handler.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
        Try
                Me.PreInit_Base()
        Catch exc As Exception
            ' a page may not have specific PreInit code, in which case, this code will trigger. It is fine
            ' we just suppress this exception.
            Try
            Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch exc1 As Exception
            End Try
       End Try
    End Sub

#End Region

#Region "Get Handlers"

    ''' <summary>
    ''' Exposed as a page method so client script can fetch one field for a popup. The returned
    ''' array comes from GetRecordFieldValue_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
     Public Shared Function GetRecordFieldValue( _
        ByVal tableName As String, _
        ByVal recordID As string, _
        ByVal columnName As String, _
        ByVal fieldName As String, _
        ByVal title As String, _
        ByVal persist As Boolean, _
        ByVal popupWindowHeight As integer, _
        ByVal popupWindowWidth As integer, _
        ByVal popupWindowScrollBar As [Boolean]) As Object ()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    
    ''' <summary>
    ''' Page method for image popups. The array carries markup pointing at the export page, not the
    ''' image bytes themselves.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
     Public Shared Function GetImage( _
        ByVal tableName As String, _
        ByVal recordID As string, _
        ByVal columnName As String, _
         ByVal title As String, _
        ByVal persist As Boolean, _
        ByVal popupWindowHeight As integer, _
        ByVal popupWindowWidth As integer, _
        ByVal popupWindowScrollBar As [Boolean]) As Object()

      Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
  
#End Region

#Region "Postback Handler"

    ''' <summary>
    ''' The base PreRender runs first so the controls' ids are published before RegisterPostback
    ''' uses them.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            MyBase.BasePage_PreRender(sender, e)

			' Setup handlers for any postbacks.
			' The controls should have had their ids published.
			' This step is unecessary if there are no controls.

			Me.RegisterPostback()

    End Sub

    ''' <summary>
    ''' Delegates to Base_RegisterPostback, which contains no statements here.
    ''' </summary>
    Protected Sub RegisterPostback()

                Base_RegisterPostback()

    End Sub

#End Region

#Region " AutoCompletion"

    ''' <summary>
    ''' A shared page method has no page instance, so the work is done on a freshly created table
    ''' control in GetAutoCompletionList_OrdersSearch_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_OrdersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        return GetAutoCompletionList_OrdersSearch_Base(prefixText, count)
    End Function

#End Region


#Region "Page Controls"

    ''' <summary>
    ''' These fields are matched by name to the controls declared in the markup. WithEvents lets
    ''' Handles clauses attach to their events.
    ''' </summary>
    Public WithEvents AuditTrailLabel As System.Web.UI.WebControls.Label

    Public WithEvents CustomerIDLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents DiscountLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents EmployeeIDLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents ExtendedPriceLabel As System.Web.UI.WebControls.Label

    Public WithEvents FreightLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents Order_DetailsDeleteButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsExportCSVButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsExportExcelButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsImportButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsPagination As Pagination

    Public WithEvents Order_DetailsPDFButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsRefreshButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsResetButton As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' LoadData_Base and SaveData_Base in this file reach only OrdersTableControl directly, never
    ''' this control.
    ''' </summary>
    Public WithEvents Order_DetailsTableControl As Controls.ShowOrdersDetailTableBelow.Order_DetailsTableControl

    Public WithEvents Order_DetailsToggleAll As System.Web.UI.WebControls.CheckBox

    Public WithEvents Order_DetailsWordButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrderDateLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents OrderDateLabel1 As System.Web.UI.WebControls.Literal

    Public WithEvents OrdersCopyButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersDeleteButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersEditButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersExportCSVButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersExportExcelButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersFilterButton As ThemeButton

    Public WithEvents OrdersImportButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersNewButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersPagination As Pagination

    Public WithEvents OrdersPDFButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersRefreshButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersResetButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersSearch As System.Web.UI.WebControls.TextBox

    Public WithEvents OrdersSearchButton As ThemeButton

    Public WithEvents OrdersTableControl As Controls.ShowOrdersDetailTableBelow.OrdersTableControl

    Public WithEvents OrdersTitle As System.Web.UI.WebControls.Literal

    Public WithEvents OrdersToggleAll As System.Web.UI.WebControls.CheckBox

    Public WithEvents OrdersWordButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents ProductIDLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents QuantityLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents RequiredDateLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents ShipAddressLabel As System.Web.UI.WebControls.Label

    Public WithEvents ShipCountryLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipNameLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents ShippedDateLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents ShipViaLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents TotalLabel As System.Web.UI.WebControls.Label

    Public WithEvents TotalQuantityOrdered As System.Web.UI.WebControls.Literal

    Public WithEvents UnitPriceLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents TotalExtendedPrice As System.Web.UI.WebControls.Literal

    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

#Region "Helper Properties"
    
    Private Sub Base_RegisterPostback()

    End Sub

''' <summary>
''' URL-decodes recordID, reads the column value through MiscUtils.GetFieldData, and HTML-encodes it
''' for display. The result array places width before height, the reverse of the parameter order.
''' For example, height 300 and width 500 produce {title, value, persist, 500, 300, scrollBar,
''' Nothing}.
''' </summary>
Public Shared Function GetRecordFieldValue_Base( _
        ByVal tableName As String, _
        ByVal recordID As string, _
        ByVal columnName As String, _
        ByVal fieldName As String, _
         ByVal title As String, _
        ByVal persist As Boolean, _
        ByVal popupWindowHeight As integer, _
        ByVal popupWindowWidth As integer, _
        ByVal popupWindowScrollBar As [Boolean]) As Object ()

        Dim fieldValue As String
        ' A Nothing recordID skips decoding and is passed to GetFieldData unchanged.
        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If        
        fieldValue = BaseClasses.Utils.MiscUtils.GetFieldData(tableName,recordID, columnName)
        ' Encoding lets the value be placed into popup HTML as text rather than markup.
        fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
        Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}        
    End Function
    
    Public Shared Function GetImage_Base( _
        ByVal tableName As String, _
        ByVal recordID As string, _
        ByVal columnName As String, _
        ByVal title As String, _
        ByVal persist As Boolean, _
        ByVal popupWindowHeight As integer, _
        ByVal popupWindowWidth As integer, _
        ByVal popupWindowScrollBar As [Boolean]) As Object()

        ' Builds an IMG tag whose source is ExportFieldValue.aspx, with Table, Field and Record
        ' query values. HtmlAttributeEncode escapes quotes and ampersands for the src attribute.
        ' Unlike GetRecordFieldValue_Base, recordID is not URL-decoded here. The returned array
        ' uses the same layout, with width before height.
        Dim fieldValue2 As string = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" + HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + HttpUtility.HtmlAttributeEncode(recordID) + """/>"
        Return New Object() {title, fieldValue2, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing} 
    End Function
    
    ''' <summary>
    ''' Only the orders table is saved. Whatever that control does for its own children is handled
    ''' inside its SaveData.
    ''' </summary>
    Public Sub SaveData_Base()

		    Me.OrdersTableControl.SaveData()
    End Sub

    Public Sub PreInit_Base()

    End Sub

    Public Shared Function GetAutoCompletionList_OrdersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A new, unbound control instance answers the query. The prefixText and count values are
        ' passed through unchanged.
        Dim tc As New Controls.ShowOrdersDetailTableBelow.OrdersTableControl()
        Return tc.GetAutoCompletionList_OrdersSearch(prefixText, count)
    End Function
    
    ''' <summary>
    ''' A transaction brackets the load only on the first request. On a child-window postback, the
    ''' load and bind run without StartTransaction.
    ''' </summary>
    Public Sub LoadData_Base()

            ' Any exception from loading or binding is caught and shown as a script alert
            ' registered under "Page_Load_Error_Message", so the request still completes.
            Try
                If Not (Me.IsPostBack) Then
                    ' Load data for each record and table UI control.
                    ' Ordering is important because child controls get 
                    ' their parent ids from their parent UI controls.
                    BaseClasses.Utils.DbUtils.StartTransaction
                End If

                ' The table load runs before DataBind, so binding expressions evaluate against
                ' records that are already loaded.
                Me.OrdersTableControl.LoadData()

                Me.DataBind()
 
            Catch ex As Exception
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                ' Same IsPostBack condition as at StartTransaction, so EndTransaction runs exactly
                ' when a transaction was started, even after an exception.
                If Not (Me.IsPostBack) Then
                    BaseClasses.Utils.DbUtils.EndTransaction
                End If
            End Try

    End Sub
	
    ''' <summary>
    ''' Creates a new evaluator for each call and sets DataSource before Evaluate. A Nothing result
    ''' becomes "", and any other result is converted with ToString, so a numeric result follows the
    ''' current culture's formatting.
    ''' </summary>
    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Dim evaluator As New FormulaEvaluator()

            evaluator.DataSource = dataSourceForEvaluate
            Dim result = evaluator.Evaluate(formula)
            If result Is Nothing Then return "" else return result.ToString()            
    End Function

#End Region


End Class
