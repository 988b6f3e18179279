#Region "Imports statements"

' You may freely add your own imports in the following region.
Imports System.Web
Imports System.Web.HttpUtility
Imports BaseClasses
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports System.Web.UI

#End Region


''' <summary>
''' Page for searching and editing employees. Loading and saving go to EmployeesRecordControl, and
''' the page supplies the lifecycle: PreInit, Init (multipart form), Load (focus, authorization,
''' data), then PreRender (postback registration). It also supplies the shared page methods that
''' client script calls without a page instance.
''' </summary>
Public Class SearchEditEmployees
    Inherits BaseApplicationPage

#Region "Helper Methods"

    ''' <summary>
    ''' Called from Page_Load on every request, including postbacks. The focus scripts are loaded
    ''' into the page before the focus-on-load call that relies on them.
    ''' </summary>
    Public Sub SetPageFocus()

        LoadFocusScripts(Me.Page)

        Me.SetFocusOnLoad()

    End Sub

#Region "Section 9"

    ''' <summary>
    ''' Runs from Page_Load only on the first request or after a child-window postback, so ordinary
    ''' postbacks keep what the user typed instead of reloading it from the database.
    ''' </summary>
    Public Sub LoadData()
        ' This is the first function called on the page.
        ' Code your statements in the following partial methods:
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Yields an empty string when the formula evaluates to Nothing, so callers never get a null
    ''' back.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Saves only EmployeesRecordControl through SaveData_Base; the orders table is not saved here.
    ''' </summary>
    Public Overrides Sub SaveData()
        ' This function is called by one of the button or events.
        ' Code your statements in the following partial methods:
        SaveData_Base()
    End Sub



    ''' <summary>
    ''' PreInit_Base is empty at present, so the fallback runs only if it later throws. The fallback
    ''' points the master page at the SharePoint master, and any error from that is swallowed so the
    ''' page still initializes.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

        Try
            Me.PreInit_Base()
        Catch ex As Exception
            ' Handle or report error here
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex2 As Exception
            End Try
        End Try

    End Sub

    ' Ajax Web Methods
    
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, _
        ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean _
        , ByVal popupWindowHeight As Integer _
        , ByVal popupWindowWidth As Integer _
        , ByVal popupWindowScrollBar As Boolean) As Object()
        'This is defined in the region below. (For cases where the custom 
        'code generated has an parse error, we need to ensure a compiled
        'version exists.)
        Return GetRecordFieldValue_Base(tableName, recordID, _
        columnName, fieldName, title, persist, popupWindowHeight _
        , popupWindowWidth _
        , popupWindowScrollBar)
    End Function

    
    
    ''' <summary>
    ''' Page method returning the same six-value array as GetRecordFieldValue, but its content is an
    ''' image tag the browser resolves itself, so no field data is read on this call.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, _
        ByVal columnName As String, ByVal title As String, ByVal persist As Boolean _
        , ByVal popupWindowHeight As Integer _
        , ByVal popupWindowWidth As Integer _
        , ByVal popupWindowScrollBar As Boolean) As Object()
        'This is defined in the region below. (For cases where the custom 
        'code generated has an parse error, we need to ensure a compiled
        'version exists.)
        Return GetImage_Base(tableName, recordID, _
        columnName, title, persist, popupWindowHeight _
        , popupWindowWidth _
        , popupWindowScrollBar)
    End Function


    ''' <summary>
    ''' The base PreRender runs before RegisterPostback, so anything registered there sees the page
    ''' after the base preparation.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    
        MyBase.BasePage_PreRender(sender, e)
        Me.RegisterPostback()

    End Sub

    ''' <summary>
    ''' Has no effect at present, because Base_RegisterPostback is empty.
    ''' </summary>
    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub
    
    ''' <summary>
    ''' Shared page method for the search box's suggestions; prefixText is what the user typed and
    ''' count caps the list the record control returns.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_EmployeesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_EmployeesSearch_Base(prefixText, count)
    End Function

#End Region

#End Region
#Region "Accessor Methods"

    ''' <summary>
    ''' Each field is filled from the markup control with the same ID, so renaming one requires
    ''' renaming the ID in the .aspx too; WithEvents lets Handles clauses attach to them.
    ''' </summary>
    Public WithEvents AddressLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents AddressLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents BirthDateLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents BirthDateLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents CityLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CityLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents CountryLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents CountryLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents CreatedOnLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents CustomerIDLabel3 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents EmailAddressLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents EmailAddressLabel2 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents EmployeeIDLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents EmployeesAddButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents EmployeesDeleteButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents EmployeesDeleteButton1 As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents EmployeesFilterButton As Global.ValraNix.UI.ThemeButton
    Public WithEvents EmployeesPagination As Global.ValraNix.UI.PaginationShort
    Public WithEvents EmployeesPagination1 As Global.ValraNix.UI.Pagination
    ''' <summary>
    ''' Owns the employee record and its search; the page's LoadData and SaveData work only through
    ''' this control.
    ''' </summary>
    Public WithEvents EmployeesRecordControl As Global.ValraNix.UI.Controls.SearchEditEmployees.EmployeesRecordControl
    Public WithEvents EmployeesRefreshButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents EmployeesResetButton As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents EmployeesResetButton1 As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents EmployeesSaveButton As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Text box whose suggestions come from GetAutoCompletionList_EmployeesSearch.
    ''' </summary>
    Public WithEvents EmployeesSearch As Global.System.Web.UI.WebControls.TextBox
    Public WithEvents EmployeesSearchButton As Global.ValraNix.UI.ThemeButton
    Public WithEvents EmployeesTableControl As Global.ValraNix.UI.Controls.SearchEditEmployees.EmployeesTableControl
    Public WithEvents EmployeesTitle As Global.System.Web.UI.WebControls.Literal
    Public WithEvents EmployeesToggleAll1 As Global.System.Web.UI.WebControls.CheckBox
    Public WithEvents ExtensionLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents ExtensionLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents FirstNameLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents FirstNameLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents FreightLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents HireDateLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents HireDateLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents HireDateLabel2 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents HomePhoneLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents HomePhoneLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents LastNameLabel1 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents LastNameLabel3 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents NotesLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents NotesLabel1 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents OrderDateLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents OrdersAddButton1 As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersDeleteButton1 As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersEditButton1 As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersPagination1 As Global.ValraNix.UI.Pagination
    Public WithEvents OrdersResetButton1 As Global.System.Web.UI.WebControls.ImageButton
    Public WithEvents OrdersTableControl1 As Global.ValraNix.UI.Controls.SearchEditEmployees.OrdersTableControl1
    Public WithEvents OrdersToggleAll1 As Global.System.Web.UI.WebControls.CheckBox
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PasswordLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PasswordLabel1 As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' File uploads through this control reach the server only because Page_InitializeEventHandlers
    ''' sets the form to multipart.
    ''' </summary>
    Public WithEvents Photo As Global.System.Web.UI.WebControls.FileUpload
    Public WithEvents PhotoImage As Global.System.Web.UI.WebControls.Image
    Public WithEvents PhotoLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PhotoLabel1 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PostalCodeLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents PostalCodeLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents RegionLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents RegionLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ReportsTo As Global.System.Web.UI.WebControls.DropDownList
    Public WithEvents ReportsToLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents ReportsToLabel1 As Global.System.Web.UI.WebControls.Literal
    Public WithEvents RequiredDateLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipAddressLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipCityLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipCountryLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipNameLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShippedDateLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipPostalCodeLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipRegionLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents ShipViaLabel2 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents TitleLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents TitleLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents TitleOfCourtesy As Global.System.Web.UI.WebControls.DropDownList
    Public WithEvents TitleOfCourtesyLabel As Global.System.Web.UI.WebControls.Literal
    Public WithEvents TitleOfCourtesyLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents UpdatedByLabel1 As Global.System.Web.UI.WebControls.LinkButton
    Public WithEvents UpdatedOnLabel1 As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Its header text is set in Page_Load on the first request only.
    ''' </summary>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
#End Region

#Region "Event Handler Methods"

    ''' <summary>
    ''' Runs at Init, before any postback data is read. Without the multipart encoding the browser
    ''' would not send the contents of the Photo upload.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Allow file uploads from this page.
        Me.Page.Form.Enctype = "multipart/form-data"
    
    End Sub

    ''' <summary>
    ''' Empty, so RegisterPostback and the PreRender step that calls it change nothing.
    ''' </summary>
    Private Sub Base_RegisterPostback()
        
    End Sub

    ''' <summary>
    ''' Runs on every request after Init. The steps run in this order: focus scripts, authorization,
    ''' the validation header on first load, the client postback flag, data loading, then the title.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Add functions to be called on every view or postback of the page.
        ' Examples would be setting focus or showing messages. 
        ' Do not put data retrieval functions as all controls are not loaded at this point.
       
        Me.SetPageFocus()
        Me.Authorize("")

        If Not Me.IsPostBack Then
            ' Read from the application's resources and assigned only when the page is first
            ' requested.
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        ' The hidden field tells client script whether the current response comes from an ordinary
        ' postback. It is searched for recursively because it may sit inside a naming container,
        ' and it is skipped if absent.
        Dim ctl1 As System.Web.UI.HtmlControls.HtmlInputHidden = Me.FindControlRecursively("_clientSideIsPostBack")
        If Not ctl1 Is Nothing Then
            ' "Y" only for a postback not raised by a child window. For example, a postback whose
            ' __EVENTTARGET is "ChildWindowPostBack" gets "N", just like a first request.
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                ctl1.Value = "Y"
            Else
                ctl1.Value = "N"
            End If
        End If
        
        ' The same two cases that set the flag to "N" also reload the data, so changes made in a
        ' child window appear on the page.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            LoadData()
        End If
        
        ' Set on every request, combining the localized prefix with the fixed word "Employees".
        Me.Page.Title = Me.GetResourceValue("Title:SearchAndEdit") & " " & "Employees"
    End Sub

#End Region

#Region "Base Methods"

    ''' <summary>
    ''' Reads a single field value for a popup. The record ID is URL-decoded first when present, and
    ''' the value is HTML-encoded before it is returned so it can be shown as text.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
        ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean _
        , ByVal popupWindowHeight As Integer _
        , ByVal popupWindowWidth As Integer _
        , ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)
        ' Dim with upper bound 6 gives seven slots, and index 6 is left Nothing. Slot order: 0
        ' title, 1 content, 2 persist, 3 width, 4 height, 5 scrollbar; note width comes before
        ' height, the reverse of the parameter order.
        Dim returnValue(6) As Object
        returnValue(0) = title
        returnValue(1) = content
        returnValue(2) = persist
        returnValue(3) = popupWindowWidth
        returnValue(4) = popupWindowHeight
        returnValue(5) = popupWindowScrollBar
        Return returnValue
    End Function

    ''' <summary>
    ''' Each query value is attribute-encoded, so quotes or angle brackets in the table, column or
    ''' record ID cannot break out of the src attribute. Unlike GetRecordFieldValue_Base, recordID
    ''' is not URL-decoded here.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
        ByVal columnName As String, ByVal title As String, ByVal persist As Boolean _
        , ByVal popupWindowHeight As Integer _
        , ByVal popupWindowWidth As Integer _
        , ByVal popupWindowScrollBar As Boolean) As Object()
        Dim content As String
        Dim returnValue As Object()
        content = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ' Same seven-slot layout and order as in GetRecordFieldValue_Base, so client code can
        ' handle both replies alike.
        ReDim returnValue(6)
        returnValue(0) = title
        returnValue(1) = content
        returnValue(2) = persist
        returnValue(3) = popupWindowWidth
        returnValue(4) = popupWindowHeight
        returnValue(5) = popupWindowScrollBar
        Return returnValue
    End Function

    ''' <summary>
    ''' Only the employee record is saved. Any transaction handling is left to the record control or
    ''' to its caller.
    ''' </summary>
    Public Sub SaveData_Base()
        Me.EmployeesRecordControl.SaveData()
    End Sub

    ''' <summary>
    ''' Empty; Page_PreInit calls it and falls back to its master-page assignment only if this
    ''' throws.
    ''' </summary>
    Public Sub PreInit_Base()
    End Sub

    ''' <summary>
    ''' A shared method has no page, so a new, unattached record control is created on each call to
    ''' produce the suggestions.
    ''' </summary>
    Public Shared Function GetAutoCompletionList_EmployeesSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim recordControl As Global.ValraNix.UI.Controls.SearchEditEmployees.EmployeesRecordControl = New Global.ValraNix.UI.Controls.SearchEditEmployees.EmployeesRecordControl()
        Return recordControl.GetAutoCompletionList_EmployeesSearch(prefixText, count)
    End Function

    ''' <summary>
    ''' On the first request the record load and DataBind run inside one database transaction.
    ''' EndTransaction is in Finally so the transaction is closed even when loading fails. On a
    ''' child-window postback no transaction is started or ended here.
    ''' </summary>
    Public Sub LoadData_Base()
        Try
            If Not Me.IsPostBack Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If
            ' The record control must load before DataBind so binding expressions on the page see
            ' its data.
            Me.EmployeesRecordControl.LoadData()
            Me.DataBind()
        Catch ex As Exception
            ' A load error is not rethrown; its message is shown to the user as a script alert,
            ' and the rest of the page still renders.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the formula with the given record as its data source, so field references in the
    ''' formula resolve against that record.
    ''' </summary>
    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
        evaluator.DataSource = dataSourceForEvaluate
        Dim resultObj As Object = evaluator.Evaluate(formula)
        If resultObj Is Nothing Then
            Return ""
        End If
        Return resultObj.ToString()
    End Function

#End Region

End Class
