Imports System.Web
Imports System.Web.UI
Imports System.Web.Services

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data

''' <summary>
''' Code-behind for the customers listing page. Most public members are thin wrappers that forward
''' to a matching _Base method further down, so the wrapper signatures stay fixed while the work
''' lives in the _Base bodies.
''' </summary>
Public Class ShowCustomersTable
    Inherits BaseApplicationPage

    ''' <summary>
    ''' Called first in Page_Load. It loads the focus scripts onto the page before asking for focus
    ''' on load, so the scripts exist when focus is set.
    ''' </summary>
    Public Sub SetPageFocus()
        Me.LoadFocusScripts(Me.Page)
        SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Page_Load calls this only on the first request or on a ChildWindowPostBack. Ordinary
    ''' postbacks keep the table's existing state instead of reloading it.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Forwards to EvaluateFormula_Base, which returns an empty string when the formula evaluates
    ''' to Nothing.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        ' This method is used when evaluation of the formula is requested
        ' SampleFormula: mypage.FormatDateField(mypage.CurrentRecord.DoB)
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Saving is handled by the customers table control; the page itself stores nothing.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            PreInit_Base()
        Catch ex As Exception
            ' This fallback runs only if PreInit_Base throws. It then switches the master page to
            ' the SharePoint master.
            Try
                ' A failure here is swallowed too, so a PreInit error never stops the request.
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex0 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' A shared WebMethod has no page instance, so it can be called from client script. The
    ''' returned array describes a popup showing one field's value.
    ''' </summary>
    <WebMethod()> Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Returns the same seven-slot popup array as GetRecordFieldValue, with an image tag in place
    ''' of the text value.
    ''' </summary>
    <WebMethod()> Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' The base PreRender runs before the postback registration.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Shared entry point for the search box's auto-complete. It forwards the typed prefix and the
    ''' maximum number of suggestions.
    ''' </summary>
    <WebMethod()> Public Shared Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_CustomersSearch_Base(prefixText, count)
    End Function

    ''' <summary>
    ''' The control fields below are filled from the markup controls with the same ID. WithEvents
    ''' lets Handles clauses attach to them.
    ''' </summary>
    Public WithEvents AddressLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents CityLabel As System.Web.UI.WebControls.Literal

    Public WithEvents CityLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents CompanyNameLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents ContactNameLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents ContactTitleLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents CountryLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents CountryLabel1 As System.Web.UI.WebControls.Literal

    Public WithEvents CustomerIDLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents CustomersDeleteButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents CustomersExportCSVButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents CustomersExportExcelButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents CustomersImportButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents CustomersPagination As Global.ValraNix.UI.Pagination

    Public WithEvents CustomersPDFButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents CustomersRefreshButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents CustomersResetButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents CustomersSearch As System.Web.UI.WebControls.TextBox

    Public WithEvents CustomersSearchButton As Global.ValraNix.UI.ThemeButton

    Public WithEvents CustomersTableControl As Global.ValraNix.UI.Controls.ShowCustomersTable.CustomersTableControl

    Public WithEvents CustomersTitle As System.Web.UI.WebControls.Literal

    Public WithEvents CustomersToggleAll As System.Web.UI.WebControls.CheckBox

    Public WithEvents CustomersWordButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents EmailAddressLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents FaxLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents OrdersPlacedLabel As System.Web.UI.WebControls.Label

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents PhoneLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents PostalCodeLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents RegionLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        ' The form's encoding is overridden only when Enctype() returns a non-empty value;
        ' otherwise the form keeps its default.
        If Not String.IsNullOrEmpty(Me.Enctype()) Then
            Me.Page.Form.Enctype = Me.Enctype()
        End If
    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Order matters: focus scripts, then authorization, then the first-request header text, then
    ''' the hidden postback flag, then data loading, then the title.
    ''' </summary>
    Protected Overridable Overloads Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.SetPageFocus()
        ' Verify that the current user has access to access this page
        Me.Authorize("")
        If Not Me.IsPostBack Then
            ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If
        ' Set the isPostBack flag
        Dim isPostBackElem As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        ' The hidden field may be absent from the markup, so it is only set when found.
        If (Not (isPostBackElem) Is Nothing) Then
            ' "Y" marks a real user postback. A first request or a ChildWindowPostBack gets "N",
            ' which matches the cases that reload data below.
            If Me.IsPostBack AndAlso (Me.Request("__EVENTTARGET") <> "ChildWindowPostBack") Then
                isPostBackElem.Value = "Y"
            Else
                isPostBackElem.Value = "N"
            End If
        End If

        ' For example, a sort click is a normal postback and skips the reload, while a child
        ' window posting back with __EVENTTARGET = "ChildWindowPostBack" reloads the table.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            LoadData()
        End If

        ' The title is rebuilt on every request from the resource text plus a fixed suffix.
        Me.Page.Title = Me.GetResourceValue("Title:Show") & " Customers Table"
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' DecodeURL
        If Not IsNothing(recordID) Then
            ' The client sends the record ID URL-encoded. A Nothing ID is passed on unchanged.
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        ' The field value is read directly by table, record and column name, without going through
        ' the table control.
        Dim fieldData As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

        ' Encode the value.
        fieldData = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldData)

        ' The slot order is title, data, persist, width, height, scrollbar, Nothing. Width comes
        ' before height here even though the parameters arrive as height then width.
        Return (New Object() {title, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing})
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Each query value is attribute-encoded before it goes into the src attribute. Unlike
        ' GetRecordFieldValue_Base, the record ID is not URL-decoded first.
        Dim fieldData As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"

        Return (New Object() {title, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing})
    End Function

    Public Sub SaveData_Base()
        Me.CustomersTableControl.SaveData()
    End Sub

    Public Sub PreInit_Base()

    End Sub

    Public Shared Function GetAutoCompletionList_CustomersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A shared method cannot reach the page's own control, so a fresh instance is created on
        ' each call to run the lookup.
        Dim ctl As Controls.ShowCustomersTable.CustomersTableControl = New Controls.ShowCustomersTable.CustomersTableControl()
        Return ctl.GetAutoCompletionList_CustomersSearch(prefixText, count)
    End Function

    Public Sub LoadData_Base()

        Try
            ' The transaction is opened only on the first request. The Finally block tests the
            ' same IsPostBack condition, so a transaction opened here is ended even when loading
            ' throws.
            If Not Me.IsPostBack Then
                DbUtils.StartTransaction()
            End If

            Me.CustomersTableControl.LoadData()
            ' DataBind runs after the table has loaded so that binding expressions see the loaded
            ' records.
            Me.DataBind()

        Catch ex As Exception
            ' Load errors are shown to the user as a script alert instead of propagating, so the
            ' page still renders.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

        Finally
            If Not Me.IsPostBack Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        ' This method is used when evaluation of the formula is requested
        ' SampleFormula: mypage.FormatDateField(mypage.CurrentRecord.DoB)
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
        ' Set the record control's datasource as the datasource for the evaluation
        evaluator.DataSource = dataSourceForEvaluate
        ' The evaluator reads its fields from the record set as DataSource, as in the sample
        ' formula above.
        Dim returnValue As Object = evaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers never receive Nothing.
        If (returnValue Is Nothing) Then
            Return ""
        End If
        Return returnValue.ToString()
    End Function

End Class
