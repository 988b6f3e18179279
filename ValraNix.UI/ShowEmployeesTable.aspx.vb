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
Imports System.Data.SqlClient

#End Region

  
#Region "Section 1: Do not modify this section."

''' <summary>
''' Drives a page that lists employee records in a table control and exposes several web methods
''' that client script can call. On each load the page checks authorization and sets a hidden field
''' for client-side postback detection. Data loads only on the first request or when a child window
''' posts back. On the first request, loading runs inside a database transaction around the table
''' control's load and data binding. Most public methods delegate to a matching _Base method. The
''' shared web methods need no page state: they read a field value, build an image tag, or create a
''' fresh table control for search suggestions.
''' </summary>
Public Class ShowEmployeesTable
        Inherits BaseApplicationPage


#End Region

#Region "Section 2: These methods can be customized."

  Public Sub SetPageFocus()
    LoadFocusScripts(Page)
    SetFocusOnLoad()
  End Sub

  Public Sub LoadData()
    LoadData_Base()
  End Sub

  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
  End Function

  Public Overrides Sub SaveData()
    SaveData_Base()
  End Sub

  ''' <summary>
  ''' If PreInit_Base throws, its exception is discarded and a SharePoint master page is tried. Any
  ''' error from that attempt is also swallowed, so PreInit never fails the request.
  ''' </summary>
  Public Sub Page_PreInit( sender As Object,  e As System.EventArgs) Handles Me.PreInit
    Try
      PreInit_Base()
    Catch ex As Exception
      Try
        'try setting sharepoint master page.  if this fails, then we are running
        'in asp.net mode.
        Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
      Catch
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' Shared and marked as a web method, so client script can call it without a page instance. It
  ''' passes every argument through unchanged.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

    <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(tableName As String, recordID As String, columnName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_EmployeesSearch(prefixText As String, count As Integer) As String()
        Return GetAutoCompletionList_EmployeesSearch_Base(prefixText, count)
    End Function

#End Region

#Region "Section 3: Do not modify this section."

    Public WithEvents AddressLabel As LinkButton
    Public WithEvents Date1Label As Label
    Public WithEvents EmailAddressLabel As LinkButton
    Public WithEvents EmployeesDeleteButton As ImageButton
    Public WithEvents EmployeesExportCSVButton As ImageButton
    Public WithEvents EmployeesExportExcelButton As ImageButton
    Public WithEvents EmployeesFilterButton As ThemeButton
    Public WithEvents EmployeesImportButton As ImageButton
    Public WithEvents EmployeesPagination As Pagination
    Public WithEvents EmployeesPDFButton As ImageButton
    Public WithEvents EmployeesRefreshButton As ImageButton
    Public WithEvents EmployeesResetButton As ImageButton
    Public WithEvents EmployeesSearch As TextBox
    Public WithEvents EmployeesSearchButton As ThemeButton
    Public WithEvents EmployeesTableControl As ValraNix.UI.Controls.ShowEmployeesTable.EmployeesTableControl
    Public WithEvents EmployeesTitle As Literal
    Public WithEvents EmployeesToggleAll As CheckBox
    Public WithEvents EmployeesWordButton As ImageButton
    Public WithEvents ExtensionLabel As LinkButton
    Public WithEvents HireDateLabel As Literal
    Public WithEvents HomePhoneLabel As LinkButton
    Public WithEvents LastNameLabel As Literal
    Public WithEvents NameLabel As Label
    Public WithEvents NotesLabel As Literal
    Public WithEvents PageTitle As Literal
    Public WithEvents PhotoLabel As Literal
    Public WithEvents ReportsToLabel As Literal
    Public WithEvents ReportsToLabel1 As LinkButton
    Public WithEvents TitleLabel As LinkButton
    Public WithEvents TitleOfCourtesyLabel As LinkButton
    Public WithEvents ValidationSummary1 As ValidationSummary

    ''' <summary>
    ''' Runs at Init, before Load, so the form's encoding type is set before any data loads. An
    ''' empty Enctype leaves the form's default in place.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(sender As Object, e As System.EventArgs) Handles Me.Init
    If Enctype <> "" Then
      Page.Form.Enctype = Enctype
    End If
  End Sub

#End Region

#Region "Base Class Section: These methods are required by the Visual Studio .NET Designer."

  Private Sub Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_Load( sender As Object,  e As System.EventArgs) Handles Me.Load
    SetPageFocus()
    Authorize("")
    If Not IsPostBack Then
            ' The validation header is set only on the first request. On postbacks, the value
            ' restored from view state is kept.
            ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
    End If

    Dim cswPostBackCheck As System.Web.UI.HtmlControls.HtmlInputHidden = CType(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
    If cswPostBackCheck IsNot Nothing Then
      ' The hidden field gets Y for ordinary postbacks and N for the first request or a
      ' ChildWindowPostBack, so client script can tell these cases apart.
      If IsPostBack AndAlso Not (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
        cswPostBackCheck.Value = "Y"
      Else
        cswPostBackCheck.Value = "N"
      End If
    End If
    ' Data reloads on the first request and on a child-window postback. Other postbacks keep the
    ' controls' existing state instead of reloading.
    If Not IsPostBack OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
      LoadData()
    End If
        Page.Title = GetResourceValue("Title:Show") & " Employees Table"

  End Sub

#End Region

#Region "Helper Functions"

  Public Shared Function GetRecordFieldValue_Base(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    ' The ID arrives URL-encoded from client script. Nothing is passed to GetFieldData without
    ' decoding.
    If Not IsNothing(recordID)Then
      recordID = HttpUtility.UrlDecode(recordID)
    End If
    Dim fieldValue As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
    ' HTML-encoded before it is returned, because the result is displayed as HTML in the popup.
    fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
    ' The seven-element result puts width before height, which reverses the parameter order, and
    ' ends with Nothing. For example, height 300 and width 400 give {title, value, persist, 400,
    ' 300, scrollBar, Nothing}.
    Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
  End Function

  Public Shared Function GetImage_Base(tableName As String, recordID As String, columnName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    ' The URL points at the shared export page, with table and field URL-encoded. The record ID is
    ' appended as given.
    Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.UrlEncode(tableName) & "&Field=" & HttpUtility.UrlEncode(columnName) & "&Record=" & recordId
    ' The whole URL is attribute-encoded so its ampersands stay valid inside the src attribute.
    Dim imageStmt As String = "<IMG src =""" & HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
    Return New Object() {title, imageStmt, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
  End Function
  Public Sub SaveData_Base()
    EmployeesTableControl.SaveData()
  End Sub

  Public Sub PreInit_Base() 
  End Sub

  Public Shared Function GetAutoCompletionList_EmployeesSearch_Base(prefixText As String, count As Integer) As String()
    ' A shared method has no page instance, so a new, unloaded table control is created just to
    ' answer this call.
    Dim employeesTable As New ValraNix.UI.Controls.ShowEmployeesTable.EmployeesTableControl
    Return employeesTable.GetAutoCompletionList_EmployeesSearch(prefixText, count)
  End Function

    Public Sub LoadData_Base() 
        Try
        ' The transaction is opened and closed only on the first request. ChildWindowPostBack
        ' reloads run without one.
        If Not IsPostBack Then
            DbUtils.StartTransaction 
          End If
          
          EmployeesTableControl.LoadData()

          DataBind()
        Catch ex As Exception
          ' Any load or binding error is shown as a script alert carrying the exception message,
          ' and the page still renders.
          Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
          ' Uses the same IsPostBack test as the start, so EndTransaction pairs with
          ' StartTransaction even when loading throws.
          If Not IsPostBack Then
            DbUtils.EndTransaction
          End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        Dim autoEval As FormulaEvaluator
        autoEval = New FormulaEvaluator()
        autoEval.DataSource = dataSourceForEvaluate
        Dim result As Object
        result = autoEval.Evaluate(formula)
        ' A formula that evaluates to Nothing yields an empty string rather than a null reference.
        If result Is Nothing Then
            Return "" 
        End If

        Return result.ToString
    End Function


#End Region

End Class
