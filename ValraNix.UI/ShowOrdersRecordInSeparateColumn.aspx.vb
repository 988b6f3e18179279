''' <summary>
''' Displays orders records through a table control, with each page lifecycle event handing off to a
''' matching *_Base method. At PreInit, a failure switches the master page's own master file to a
''' SharePoint master. At Init, the form encoding is set. At Load, the page sets focus, authorizes,
''' flags the postback state in a hidden field, and loads data on the first request or after a
''' child-window postback. LoadData_Base wraps the table control's load in a database transaction on
''' the first request only. Shared web methods build popup content for field values and images, and
''' serve search autocompletion, without a page instance.
''' </summary>
Public Class ShowOrdersRecordInSeparateColumn
    Inherits BaseApplicationPage
	
    ''' <summary>
    ''' Loads the focus scripts before asking for focus on load, and is called first thing in
    ''' Page_Load.
    ''' </summary>
    Public Sub SetPageFocus()
        Me.LoadFocusScripts(Me.Page)
        Me.SetFocusOnLoad()
    End Sub
    
    ''' <summary>
    ''' Reached from Page_Load only on the first request or a child-window postback, so ordinary
    ''' postbacks keep the state posted back by the controls.
    ''' </summary>
    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub
    
    ''' <summary>
    ''' Gives back an empty string when the formula evaluates to Nothing, so callers never receive
    ''' Nothing.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function
    
    ''' <summary>
    ''' Saving is delegated to the table control through SaveData_Base.
    ''' </summary>
    Public Overrides Sub SaveData()
        Me.SaveData_Base()
    End Sub
    
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        ' If PreInit_Base throws, the master page's MasterPageFile is redirected to the SharePoint
        ' master, and any error from that is swallowed, so PreInit itself never raises.
        Try
            Me.PreInit_Base()
        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex2 As Exception
            End Try
        End Try
    End Sub
    
    ''' <summary>
    ''' A shared web method, so client script can call it without a page instance or view state; it
    ''' only forwards its arguments.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    
    ''' <summary>
    ''' Forwards the typed prefix and the maximum count to a fresh table control instance.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_OrdersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return ShowOrdersRecordInSeparateColumn.GetAutoCompletionList_OrdersSearch_Base(prefixText, count)
    End Function
    
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The base PreRender runs first, and the postback registration hook runs after it.
        MyBase.BasePage_PreRender(sender, e)
		
        Me.RegisterPostback()
    End Sub
    
    Protected Sub RegisterPostback()
        Me.Base_RegisterPostback()
    End Sub
    
    ''' <summary>
    ''' Each WithEvents field is bound to the markup control that has the same ID, and the fields
    ''' are only read or changed from code through these references.
    ''' </summary>
    Public WithEvents Address As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Address1 As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents AuditTrailLabel As Global.System.Web.UI.WebControls.Label
    
    Public WithEvents BirthDate As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents City As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents City1 As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents CompanyName As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents CompanyName1 As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents ContactName As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents ContactTitle As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Country As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Country1 As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents CustomerID As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents CustomersRecordControlLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Date1Label As Global.System.Web.UI.WebControls.Label
    
    Public WithEvents EmployeesRecordControlLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Extension As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Fax As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents FirstName As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents FreightLabel As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents HireDate As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents HomePhone As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents LastName As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Notes As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents OrdersCopyButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersDeleteButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersEditButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersExportCSVButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersExportExcelButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersFilterButton As ThemeButton
    
    Public WithEvents OrdersImportButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersNewButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersPagination As Pagination
    
    Public WithEvents OrdersPDFButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersRefreshButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersResetButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents OrdersSearch As Global.System.Web.UI.WebControls.TextBox
    
    Public WithEvents OrdersSearchButton As ThemeButton
    
    ''' <summary>
    ''' The table control that LoadData_Base loads and SaveData_Base saves.
    ''' </summary>
    Public WithEvents OrdersTableControl As Global.ValraNix.UI.Controls.ShowOrdersRecordInSeparateColumn.OrdersTableControl
    
    Public WithEvents OrderStatusLabel As Global.System.Web.UI.WebControls.Label
    
    Public WithEvents OrdersTitle As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents OrdersToggleAll As Global.System.Web.UI.WebControls.CheckBox
    
    Public WithEvents OrdersWordButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Phone1 As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Photo As Global.System.Web.UI.WebControls.Image
    
    Public WithEvents PostalCode As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents PostalCode1 As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents Region1 As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents RequiredDateLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents ShipCountryLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents ShipDetailsLabel As Global.System.Web.UI.WebControls.Label
    
    Public WithEvents ShippersRecordControlLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents TitleOfCourtesy As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
    
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        
        ' Only a non-empty Enctype overrides the form's encoding; when it is empty or Nothing, the
        ' form keeps its default.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        
    End Sub
    
    Private Sub Base_RegisterPostback()
        
    End Sub
    
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		
        Me.SetPageFocus()
        Me.Authorize("")
        
        ' The validation header text is looked up from resources only on the initial request.
        If (Not Me.IsPostBack) Then
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If
        
        ' Use this hidden field to determine whether the page load is a normal
        ' load or a postback (::_clientSideIsPostBack.Value == "Y")
        
        Dim _clientSideField As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        ' The hidden field is set only when the page contains it. For example, a postback whose
        ' __EVENTTARGET is a grid button gives "Y", while a first request or a
        ' "ChildWindowPostBack" gives "N", so client script treats a child-window refresh like a
        ' fresh load.
        If (_clientSideField IsNot Nothing) Then
            If (Me.IsPostBack _
                        AndAlso (Me.Request("__EVENTTARGET") <> "ChildWindowPostBack")) Then
                _clientSideField.Value = "Y"
            Else
                _clientSideField.Value = "N"
            End If
        End If
        
        ' This uses the same event-target test as the flag above, so data is reloaded exactly when
        ' the flag reads "N", for instance after a popup window posts back to refresh this page.
        If ((Not Me.IsPostBack) _
                    OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack")) Then
            Me.LoadData()
        End If
        
        ' The localized "Title:Show" prefix is joined to fixed English text, so only the first
        ' part follows the resource culture.
        Me.Page.Title = Me.GetResourceValue("Title:Show") & " Orders Record in Separate Column"
		
    End Sub
    
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        
        ' The record ID arrives URL-encoded from the client and is decoded only when present; for
        ' example "a%2Fb" becomes "a/b" before the lookup.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is HTML-encoded so that markup stored in the field shows as plain text in
        ' the popup.
        content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)
        ' The seven-element array keeps a fixed order of title, content, persist, width, height,
        ' scrollbar and Nothing, so width comes before height even though the parameters take them
        ' the other way round.
        Return New Object() {title, content, persist, CType(popupWindowWidth, Object), CType(popupWindowHeight, Object), CType(popupWindowScrollBar, Object), Nothing}
        
    End Function
    
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        
        ' The parameters are joined into the query string as given, and the whole URL is then
        ' attribute-encoded on the next line, so quotes and ampersands become entities inside src.
        Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
        Dim content As String = "<IMG src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
        ' This array has the same seven-slot layout as GetRecordFieldValue_Base, so both popups
        ' can be handled alike.
        Return New Object() {title, content, persist, CType(popupWindowWidth, Object), CType(popupWindowHeight, Object), CType(popupWindowScrollBar, Object), Nothing}
        
    End Function
    
    Public Sub SaveData_Base()
        
        Me.OrdersTableControl.SaveData()
        
    End Sub
    
    Public Sub PreInit_Base()
        
    End Sub
    
    Public Shared Function GetAutoCompletionList_OrdersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        
        ' A shared method has no page controls, so a new table control is built just to run its
        ' autocompletion lookup.
        Dim tc As New Global.ValraNix.UI.Controls.ShowOrdersRecordInSeparateColumn.OrdersTableControl()
        Return tc.GetAutoCompletionList_OrdersSearch(prefixText, count)
        
    End Function
    
    Public Sub LoadData_Base()
		
        Try 
            ' The transaction is opened only on the first request; the matching test in Finally
            ' keeps every StartTransaction paired with one EndTransaction.
            If (Not Me.IsPostBack) Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If
		
            ' The table control loads before DataBind so that the page's binding expressions see
            ' the loaded records.
            Me.OrdersTableControl.LoadData()
			
            Me.DataBind()
            
            
        Catch ex As Exception
            ' Any load error is shown as a script alert rather than rethrown, so the page still
            ' renders, perhaps with an empty table.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If (Not Me.IsPostBack) Then
                ' Finally ends the transaction even when loading threw, so a failed first request
                ' does not leave it open.
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try
		
    End Sub
    
    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        
        ' A new evaluator is created on each call, with the given record as the data source that
        ' the formula is evaluated against.
        Dim e As New FormulaEvaluator()
        e.DataSource = dataSourceForEvaluate
        
        Dim result As Object = e.Evaluate(formula)
        
        If (result Is Nothing) Then
            Return ""
        End If
        
        Return result.ToString
        
    End Function
    
End Class
