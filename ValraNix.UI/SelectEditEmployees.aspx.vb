Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils

Imports BaseClasses.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine
Imports ValraNix.Business
Imports ValraNix.Data
Imports System.Web.UI.WebControls
Imports Resources



''' <summary>
''' Serves an employee select-and-edit page: it loads and saves an `EmployeesRecordControl`, and
''' exposes page methods for client script (popup field values, image markup and search
''' auto-completion). Most public members hand their work to a matching `_Base` method. Across a
''' request, `PreInit` runs `PreInit_Base` and `Init` switches the form to multipart. `Load` then
''' sets focus, authorizes, sets the hidden postback flag and loads data only on the first request
''' or a child-window postback. `PreRender` finishes by calling `RegisterPostback`.
''' </summary>
Public Class SelectEditEmployees
        Inherits BaseApplicationPage

#Region "Section 1: Do not modify this section."

        ''' <summary>
        ''' Called first in `Page_Load`, so the focus scripts are registered before focus is
        ''' requested for the page load.
        ''' </summary>
        Public Sub SetPageFocus()
            Me.LoadFocusScripts(Me.Page)
            Me.SetFocusOnLoad()
        End Sub

        ''' <summary>
        ''' `Page_Load` calls this only when the request is not a postback or its event target is
        ''' "ChildWindowPostBack"; on ordinary postbacks the controls keep their posted state
        ''' instead of being reloaded.
        ''' </summary>
        Public Sub LoadData()
            LoadData_Base()

        End Sub

        ''' <summary>
        ''' Evaluates a formula against a record through `EvaluateFormula_Base`; a null evaluation
        ''' result comes back as an empty string.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
        End Function

    ''' <summary>
    ''' Saving covers only `EmployeesRecordControl`, because `SaveData_Base` calls that control
    ''' alone.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub


    ''' <summary>
    ''' If `PreInit_Base` throws, the master page's own master file is switched to the SharePoint
    ''' master, and any error from that fallback is swallowed. `PreInit_Base` has an empty body, so
    ''' the fallback only runs if it is given code that can throw.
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
        ''' Page method called from client script. It returns a seven-slot array built by
        ''' `GetRecordFieldValue_Base`.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        ''' <summary>
        ''' Page method returning `&lt;IMG&gt;` markup for a stored image field, packed in the same
        ''' seven-slot layout as the field-value popup.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

    ''' <summary>
    ''' The base `PreRender` runs first; then `RegisterPostback` runs, which ends in the empty
    ''' `Base_RegisterPostback`.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) 
        MyBase.BasePage_PreRender(sender, e)
        RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

        ''' <summary>
        ''' Supplies suggestions for the `EmployeesSearch` text box by delegating to a fresh record
        ''' control in the `_Base` method.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_EmployeesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_EmployeesSearch_Base(prefixText, count)
    End Function


#End Region

#Region "Section 2: Modify these methods for auto-completion functionality."


#End Region

#Region "Section 3: Do not modify this section."


        ''' <summary>
        ''' Controls declared `WithEvents` so that `Handles` clauses can bind to their events. Most
        ''' columns have a `Literal` caption and a numbered `LinkButton` counterpart.
        ''' </summary>
        Public WithEvents AddressLabel As System.Web.UI.WebControls.Literal

        Public WithEvents AddressLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents BirthDateLabel As System.Web.UI.WebControls.Literal

        Public WithEvents BirthDateLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents CityLabel As System.Web.UI.WebControls.Literal

        Public WithEvents CityLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents CountryLabel As System.Web.UI.WebControls.Literal

        Public WithEvents CountryLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents CountryLabel2 As System.Web.UI.WebControls.Literal

        Public WithEvents CreatedOnLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents CustomerIDLabel3 As System.Web.UI.WebControls.LinkButton

        Public WithEvents EmailAddressLabel As System.Web.UI.WebControls.Literal

        Public WithEvents EmailAddressLabel2 As System.Web.UI.WebControls.LinkButton

        Public WithEvents EmployeeIDLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents EmployeesAddButton As System.Web.UI.WebControls.ImageButton

        Public WithEvents EmployeesDeleteButton As System.Web.UI.WebControls.ImageButton

        Public WithEvents EmployeesDeleteButton1 As System.Web.UI.WebControls.ImageButton

        Public WithEvents EmployeesFilterButton As ThemeButton

        Public WithEvents EmployeesPagination As PaginationShort

        Public WithEvents EmployeesPagination1 As Pagination

        ''' <summary>
        ''' The single record control this page loads in `LoadData_Base` and saves in
        ''' `SaveData_Base`.
        ''' </summary>
        Public WithEvents EmployeesRecordControl As ValraNix.UI.Controls.SelectEditEmployees.EmployeesRecordControl

        Public WithEvents EmployeesRefreshButton As System.Web.UI.WebControls.ImageButton

        Public WithEvents EmployeesResetButton As System.Web.UI.WebControls.ImageButton

        Public WithEvents EmployeesResetButton1 As System.Web.UI.WebControls.ImageButton

        Public WithEvents EmployeesSaveButton As System.Web.UI.WebControls.ImageButton

        Public WithEvents EmployeesSearch As System.Web.UI.WebControls.TextBox

        Public WithEvents EmployeesSearchButton As ThemeButton

        Public WithEvents EmployeesTableControl As ValraNix.UI.Controls.SelectEditEmployees.EmployeesTableControl

        Public WithEvents EmployeesTitle As System.Web.UI.WebControls.Literal

        Public WithEvents EmployeesToggleAll1 As System.Web.UI.WebControls.CheckBox

        Public WithEvents ExtensionLabel As System.Web.UI.WebControls.Literal

        Public WithEvents ExtensionLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents FirstNameLabel As System.Web.UI.WebControls.Literal

        Public WithEvents FirstNameLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents FreightLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents HireDateLabel As System.Web.UI.WebControls.Literal

        Public WithEvents HireDateLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents HireDateLabel2 As System.Web.UI.WebControls.Literal

        Public WithEvents HomePhoneLabel As System.Web.UI.WebControls.Literal

        Public WithEvents HomePhoneLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents LastNameLabel1 As System.Web.UI.WebControls.Literal

        Public WithEvents LastNameLabel3 As System.Web.UI.WebControls.LinkButton

        Public WithEvents NotesLabel As System.Web.UI.WebControls.Literal

        Public WithEvents NotesLabel1 As System.Web.UI.WebControls.Literal

        Public WithEvents OrderDateLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents OrdersAddButton1 As System.Web.UI.WebControls.ImageButton

        Public WithEvents OrdersDeleteButton1 As System.Web.UI.WebControls.ImageButton

        Public WithEvents OrdersEditButton1 As System.Web.UI.WebControls.ImageButton

        Public WithEvents OrdersPagination1 As Pagination

        Public WithEvents OrdersResetButton1 As System.Web.UI.WebControls.ImageButton

        ''' <summary>
        ''' Orders grid shown alongside the employee data; this page neither loads nor saves it
        ''' directly.
        ''' </summary>
        Public WithEvents OrdersTableControl1 As ValraNix.UI.Controls.SelectEditEmployees.OrdersTableControl1

        Public WithEvents OrdersToggleAll1 As System.Web.UI.WebControls.CheckBox

        Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

        Public WithEvents PasswordLabel As System.Web.UI.WebControls.Literal

        Public WithEvents PasswordLabel1 As System.Web.UI.WebControls.Literal

        ''' <summary>
        ''' File input for the photo; its contents only reach the server because
        ''' `Page_InitializeEventHandlers` makes the form multipart.
        ''' </summary>
        Public WithEvents Photo As System.Web.UI.WebControls.FileUpload

        Public WithEvents PhotoImage As System.Web.UI.WebControls.Image

        Public WithEvents PhotoLabel As System.Web.UI.WebControls.Literal

        Public WithEvents PhotoLabel1 As System.Web.UI.WebControls.Literal

        Public WithEvents PostalCodeLabel As System.Web.UI.WebControls.Literal

        Public WithEvents PostalCodeLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents RegionLabel As System.Web.UI.WebControls.Literal

        Public WithEvents RegionLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ReportsTo As System.Web.UI.WebControls.DropDownList

        Public WithEvents ReportsToLabel1 As System.Web.UI.WebControls.Literal

        Public WithEvents RequiredDateLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShipAddressLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShipCityLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShipCountryLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShipNameLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShippedDateLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShipPostalCodeLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShipRegionLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ShipViaLabel2 As System.Web.UI.WebControls.LinkButton

        Public WithEvents TitleLabel As System.Web.UI.WebControls.Literal

        Public WithEvents TitleLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents TitleOfCourtesy As System.Web.UI.WebControls.DropDownList

        Public WithEvents TitleOfCourtesyLabel As System.Web.UI.WebControls.Literal

        Public WithEvents TitleOfCourtesyLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents UpdatedByLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents UpdatedOnLabel1 As System.Web.UI.WebControls.LinkButton

        Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

        ''' <summary>
        ''' Runs at `Init` on every request. Without the multipart encoding, browsers post only the
        ''' file name from the `Photo` `FileUpload` and not its bytes.
        ''' </summary>
        Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
            Me.Page.Form.Enctype = "multipart/form-data"
        End Sub

        ''' <summary>
        ''' Empty body; `RegisterPostback` calls it on every `PreRender`, so anything added here
        ''' runs on each request.
        ''' </summary>
        Private Sub Base_RegisterPostback()

        End Sub

        ''' <summary>
        ''' Order matters here: focus and authorization come first, then the hidden flag, then data
        ''' loading, and the title last.
        ''' </summary>
        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Me.SetPageFocus()
            Me.Authorize("")

            ' The validation header is set only on the first request; on postbacks
            ' `ValidationSummary` keeps `HeaderText` from view state.
            If Not Me.IsPostBack Then
                Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
            End If

            ' The hidden field is searched recursively because it may sit inside nested
            ' containers; if it is absent, the flag step is skipped.
            Dim clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
            If clientSideIsPostBack IsNot Nothing Then
                ' The flag is "Y" for an ordinary postback and "N" otherwise. For example, a
                ' postback whose `__EVENTTARGET` is "ChildWindowPostBack" gets "N", the same as a
                ' first request.
                If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                    clientSideIsPostBack.Value = "Y"
                Else
                    clientSideIsPostBack.Value = "N"
                End If
            End If


            ' This is the exact complement of the "Y" case above, so the data is reloaded exactly
            ' when the flag is "N".
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
                Me.LoadData()
            End If
            ' Set on every request, postbacks included, from a resource prefix plus the literal "
            ' Employees".
            Me.Page.Title = Me.GetResourceValue("Title:SelectAndEdit") & " Employees"
        End Sub

        ''' <summary>
        ''' Shared, so it has no page instance; it works only from its arguments. A non-null
        ''' `recordID` is URL-decoded before lookup, and the fetched text is HTML-encoded for
        ''' display.
        ''' </summary>
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            Dim fieldValue As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
            fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
            ' Note the slot order differs from the parameter order: width sits at index 3 before
            ' height at 4. For example, height 300 and width 500 give `{title, value, persist,
            ' 500, 300, scrollbar, Nothing}`.
            Return New Object(6) {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function

        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' No database read happens here. The markup points at `ExportFieldValue.aspx` with
            ' table, field and record in the query string, each passed through
            ' `HtmlAttributeEncode` before being placed inside the quoted `src` attribute.
            Dim fieldValue As String = "<IMG src =" & Chr(34) & "../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & Chr(34) & "/>"
            ' Same seven-slot layout as `GetRecordFieldValue_Base`, so client code can treat both
            ' results alike.
            Return New Object(6) {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function

        Public Sub SaveData_Base() 
            EmployeesRecordControl.SaveData()
        End Sub

        ''' <summary>
        ''' Empty body, so the fallback in `Page_PreInit` is not triggered by anything here.
        ''' </summary>
        Public Sub PreInit_Base() 
        End Sub

        ''' <summary>
        ''' A new, unbound `EmployeesRecordControl` is created because a shared page method has no
        ''' page or control tree; the suggestion lookup must not depend on page state.
        ''' </summary>
        Public Shared Function GetAutoCompletionList_EmployeesSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
            Dim rc As ValraNix.UI.Controls.SelectEditEmployees.EmployeesRecordControl = New ValraNix.UI.Controls.SelectEditEmployees.EmployeesRecordControl()
            Return rc.GetAutoCompletionList_EmployeesSearch(prefixText, count)
        End Function

        ''' <summary>
        ''' The transaction is started and ended under the same not-postback condition, so every
        ''' start pairs with an end in `Finally`, even when loading throws.
        ''' </summary>
        Public Sub LoadData_Base() 
            Try
                If Not Me.IsPostBack Then
                    BaseClasses.Utils.DbUtils.StartTransaction()
                End If

                ' The record control loads its data before `DataBind`, so bound expressions see
                ' the loaded record.
                Me.EmployeesRecordControl.LoadData()
                Me.DataBind()
            Catch ex As Exception
                ' Errors are not rethrown; their message is shown to the user as a script alert
                ' and the page still renders.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If Not Me.IsPostBack Then
                    BaseClasses.Utils.DbUtils.EndTransaction()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' A new evaluator is created per call and given the record as its data source. Any
        ''' non-null result is converted with `ToString`, so a number such as 12.5 comes back as its
        ''' string form.
        ''' </summary>
        Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

            Dim fe As FormulaEvaluator = New FormulaEvaluator()
            fe.DataSource = dataSourceForEvaluate
            Dim result As Object = fe.Evaluate(formula)

            If result Is Nothing Then
                Return ""
            End If

            Return result.ToString()

        End Function


#End Region


End Class
