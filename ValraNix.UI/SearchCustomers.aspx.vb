#Region "Imports statements"

Imports System.Collections.Generic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses.Utils.StringUtils
Imports System.Web
Imports System.Web.UI.HtmlControls

#End Region

    
    
''' <summary>
''' Drives a search page built around a customer record control. Page_Load sets focus and authorizes
''' the user. On the first request, or on a child-window postback, it calls LoadData, which loads
''' that control inside a transaction and then data-binds the whole page. SaveData likewise hands
''' the save to the record control. Shared web methods answer client calls without a page instance:
''' they return a seven-element array for field-value or image popups and a string array for search
''' auto-completion. Several public methods are thin wrappers over a matching _Base method, where
''' the real work sits.
''' </summary>
Public Class SearchCustomers
        Inherits BaseApplicationPage

    ''' <summary>
    ''' Each control field is declared WithEvents so handlers can attach through a Handles clause;
    ''' ASP.NET assigns it from the markup control with the same ID.
    ''' </summary>
    Public WithEvents Address As Global.System.Web.UI.WebControls.Literal
    Public WithEvents AddressLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents AuditLabel As Global.System.Web.UI.WebControls.Label
    Public WithEvents City As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CityLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CityLabel1 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CompanyName As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CompanyNameLabel1 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents ContactName As Global.System.Web.UI.WebControls.Literal
    Public WithEvents ContactNameLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents ContactTitle As Global.System.Web.UI.WebControls.Literal
    Public WithEvents ContactTitleLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents Country As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CountryLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CountryLabel1 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CustomerID As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CustomerIDLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CustomersDeleteButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents CustomersFilterButton As Global.ValraNix.UI.ThemeButton
    Public WithEvents CustomersPagination As Global.ValraNix.UI.PaginationShort
    ''' <summary>
    ''' LoadData_Base and SaveData_Base both work only through this control, so loading and saving
    ''' the page's record means loading and saving this control.
    ''' </summary>
    Public WithEvents CustomersRecordControl As Global.ValraNix.UI.Controls.SearchCustomers.CustomersRecordControl
    Public WithEvents CustomersRefreshButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents CustomersResetButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents CustomersSearch As Global.System.Web.UI.WebControls.TextBox
    Public WithEvents CustomersSearchButton As Global.ValraNix.UI.ThemeButton
    Public WithEvents CustomersTitle As Global.System.Web.UI.WebControls.Literal
    Public WithEvents EmailAddress As Global.System.Web.UI.WebControls.Literal
    Public WithEvents EmailAddressLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents EmployeeIDLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents Fax As Global.System.Web.UI.WebControls.Literal
    Public WithEvents FaxLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents FreightLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents OrderDateLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents OrdersCopyButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersDeleteButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersEditButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersExportCSVButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersExportExcelButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersImportButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersNewButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersPagination As Global.ValraNix.UI.Pagination
    Public WithEvents OrdersPDFButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersRefreshButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersResetButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersTableControl As Global.ValraNix.UI.Controls.SearchCustomers.OrdersTableControl
    Public WithEvents OrdersToggleAll As Global.System.Web.UI.WebControls.CheckBox
    Public WithEvents OrdersWordButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal
    Public WithEvents Phone As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PhoneLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PostalCode As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PostalCodeLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents Region As Global.System.Web.UI.WebControls.Literal
    Public WithEvents RegionLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents RequiredDateLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipAddressLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipCityLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipCountryLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipNameLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShippedDateLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipPostalCodeLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipRegionLabel As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipViaLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

#Region "Helper Properties"
    
#Region "Public Methods"

    ''' <summary>
    ''' Loads the focus scripts before asking for focus on load; Page_Load calls this first, ahead
    ''' of authorization and data loading.
    ''' </summary>
    Public Sub SetPageFocus()

        ' Load the focus script for the <body> element based on focus code in
        ' the command item dispatch and load process.

        Me.LoadFocusScripts(Page)
        Me.SetFocusOnLoad()
        
    End Sub

    
    ''' <summary>
    ''' Called from Page_Load only on the first request or on a child-window postback, so ordinary
    ''' postbacks do not reload data.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ' evaluate the formula like "CaptainName: [Captain.Name]" with custom evaluator and returns "Pike"
    Private Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' The result is never Nothing, because the base method maps a Nothing evaluation to an
        ' empty string.
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Overrides the base page's save hook; the record control does the actual save inside
    ''' SaveData_Base.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub
        
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        ' If PreInit_Base throws, the page falls back to pointing its master page's own master
        ' file at the shared master path. A failure there is swallowed too, so PreInit never stops
        ' the request.
        Try
            PreInit_Base()
        Catch
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch
            End Try
        End Try
    End Sub
        
#End Region
    
    ''' <summary>
    ''' Shared and marked as a web method so client script can fetch one field for a popup without a
    ''' postback or a page instance.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, _
                ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
                ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, _
                    title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Same calling pattern as GetRecordFieldValue, but the popup receives an image tag instead of
    ''' field text.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, _
                ByVal columnName As String, ByVal title As String, _
                ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Protected Overrides Sub BasePage_PreRender(sender As Object, e As System.EventArgs)

        ' Base pre-render handling runs first; RegisterPostback then runs, but it reaches the
        ' empty Base_RegisterPostback and does nothing.
        MyBase.BasePage_PreRender(sender, e)

        RegisterPostback()

    End Sub

    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

    
    ''' <summary>
    ''' Shared web method for the search box's suggestions; the actual lookup is delegated to a
    ''' record control instance.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_CustomersSearch_Base(prefixText, count)
    End Function

#End Region

#Region "Event Handlers"

    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        ' Only a non-empty Enctype replaces the form's encoding; Nothing or an empty string leaves
        ' the form's default in place. Doing this in Init sets it well before rendering.
        If Not String.IsNullOrEmpty(Enctype) Then
            Me.Page.Form.Enctype = Enctype
        End If

    End Sub

    
    ''' <summary>
    ''' Has no body, so RegisterPostback has no effect during PreRender.
    ''' </summary>
    Private Sub Base_RegisterPostback()
    End Sub
    

#End Region

    
#Region "Page Event Handlers"

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    
        ' Focus scripts are loaded before authorization and before any data is loaded.
        Me.SetPageFocus()

        ' Authorize the user for accessing the Page
        Authorize("")
        
            
        If Not Me.IsPostBack Then
            ' Construct the validation summary header text override with the translated resource string.
            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If
        
        Dim isPostBackHiddenField As HtmlInputHidden = _
           CType(FindControlRecursively("_clientSideIsPostBack"), HtmlInputHidden)

        ' The hidden field tells the client side whether this is a real postback. It is Y for any
        ' postback except one whose __EVENTTARGET is ChildWindowPostBack, and N otherwise. So a
        ' child-window postback gets N, the same as a first request.
        If Not (isPostBackHiddenField Is Nothing) Then
            If Me.IsPostBack AndAlso Not ( _
                    Request("__EVENTTARGET") = "ChildWindowPostBack") Then
                isPostBackHiddenField.Value = "Y"
            Else
                isPostBackHiddenField.Value = "N"
            End If
        End If

        ' Data loads on the first request and on a child-window postback, which are exactly the
        ' two cases that set the hidden field to N above. Every other postback skips LoadData.
        If Not Me.IsPostBack OrElse _
                (Request("__EVENTTARGET") = "ChildWindowPostBack") Then
            Me.LoadData()
        End If


        ' set the page title from the resouce 
        Me.Page.Title = Me.GetResourceValue("Title:Search") & " Customers"
    
    End Sub
    

#End Region

    
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
                                ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
                                ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        
        If Not IsNothing(recordID) Then
            ' The record ID is URL-decoded before lookup, so an ID sent as A%2FB is looked up as
            ' A/B. A Nothing ID is passed on as is.
            recordID = HttpUtility.UrlDecode(recordID)
        End If
            
        Dim fieldValue As String = Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The value is HTML-encoded so characters such as < or & in the stored data show as text
        ' in the popup.
        fieldValue = Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
        
        ' The element order is fixed: title, value, persist, width, height, scroll-bar flag, then
        ' Nothing. Width comes before height here, the reverse of the parameter order.
        Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

    End Function

        
    
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
                                ByVal columnName As String, ByVal title As String, _
                                ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If

        ' The ID is decoded above and encoded again here, so A%2FB becomes A/B and is then
        ' re-escaped for the query string. Table and column names are escaped the same way.
        Dim imgUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.UrlEncode(tableName) & _
                    "&Field=" & HttpUtility.UrlEncode(columnName) & "&Record=" & HttpUtility.UrlEncode(recordID)
        ' Attribute-encoding turns the & separators of the URL into &amp; inside the quoted src
        ' value.
        Dim imgTag As String = "<IMG src =" & ControlChars.Quote & HttpUtility.HtmlAttributeEncode(imgUrl) & ControlChars.Quote & "/>"
            
        ' Same seven-element shape as GetRecordFieldValue_Base, with the image tag in the value
        ' position.
        Return New Object() {title, imgTag, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

    End Function

        

        
    ' This event handler is executed when the save data component executes the SaveDataComponent method.
    ' Page-specific actions for saving the record may be implemented here.
    
    Public Sub SaveData_Base()

        ' Call the Set methods for each controls on the panels
            Me.CustomersRecordControl.SaveData()
        
    End Sub


#Region "Page Preinit"

    ''' <summary>
    ''' Empty, so the call from Page_PreInit cannot throw and its fallback branch is not reached
    ''' through this method.
    ''' </summary>
    Public Sub PreInit_Base()

    End Sub
    
    
#End Region
        
    '  Functionality for loading Choice List data
    
    Public Shared Function GetAutoCompletionList_CustomersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' Builds a fresh record control for each call, because a shared web method has no page or
        ' control tree to take one from. The prefix and count go straight to that control's
        ' lookup.
        Return New Global.ValraNix.UI.Controls.SearchCustomers.CustomersRecordControl().GetAutoCompletionList_CustomersSearch(prefixText, count)

    End Function
    
    ' This routine loads the data in the components on the page.
    

    Public Sub LoadData_Base()

        Try
            ' Open the database connection and start a transaction.
            If Not Me.IsPostBack Then
                ' A transaction is opened only on the first request, so a child-window postback
                ' loads data without one. The Finally block repeats the same IsPostBack test, so
                ' EndTransaction is paired with StartTransaction.
                DbUtils.StartTransaction()
            End If
                
                
            ' Load data for each record and table UI control.
            ' Ordering is important because child controls get
            ' their parent ids from their parent UI controls.
            
            Me.CustomersRecordControl.LoadData()
                
            ' DataBind runs only after the record control has loaded, so bound expressions see the
            ' loaded values. If loading throws, DataBind is skipped and the catch block shows the
            ' exception message in a script alert instead.
            Me.DataBind()
            
                
        Catch ex As Exception
            ' Report the error and end processing
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
        
            ' Runs even when loading failed, so a transaction opened on the first request is still
            ' ended.
            If Not Me.IsPostBack Then
                ' Close the database connection.
                DbUtils.EndTransaction()
            End If
                
        End Try

    End Sub

        
    ' evaluate the formula like "CaptainName: [Captain.Name]" with custom evaluator and returns "Pike"
    Private Function EvaluateFormula_Base(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

        ' The evaluator reads field references in the formula from the record given as its data
        ' source.
        Dim oFormulaEvaluator As New FormulaEvaluator()
        oFormulaEvaluator.DataSource = dataSourceForEvaluate
        Dim result = oFormulaEvaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string rather than an error, so callers can
        ' concatenate the returned text directly.
        If result Is Nothing Then
            Return ""
        Else
            Return result.ToString()
        End If

    End Function
        
End Class
    
