Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI
Imports BaseClasses.Utils.NetUtils

Imports ValraNix.Business
Imports ValraNix.Data
Imports ValraNix.UI.Controls.EditEmployeesTable


''' <summary>
''' Edit page for the employees table; the rows themselves live in EmployeesTableControl, and this
''' page only starts loading and saving on it and exposes shared web methods that client script
''' calls for autocomplete and popup content.
''' </summary>
Public Class EditEmployeesTable

  Inherits BaseApplicationPage

  ' Event Handler
  Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
    ' If PreInit_Base throws, the page falls back to setting its master's MasterPageFile to the
    ' SharePoint master page; a failure there is swallowed too, so PreInit never throws.
    Try
      Me.PreInit_Base()
    Catch ex As Exception
      Try
        Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
      Catch
      End Try
    End Try
  End Sub

  <WebMethod> _
  Public Shared Function GetAutoCompletionList_EmployeesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
    ' Shared web method, so no page instance exists; the _Base version builds its own table
    ' control to answer the request.
    Return GetAutoCompletionList_EmployeesSearch_Base(prefixText, count)
  End Function


  Protected Sub RegisterPostback()
    Me.Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    ' Multipart encoding is needed so that any file input on the page, such as one for a photo,
    ' posts its file contents with the form rather than just the file name.
    Me.Page.Form.Enctype = "multipart/form-data"
  End Sub

  Private Sub Base_RegisterPostback()
    ' Do not delete this method. It is required for proper generation and rendering of the page.
    ' This method contains calls to RegisterPostBack for controls wired up to FireServerEventOnClick
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Focus scripts are registered first, then the authorization check runs before any data is
    ' read.
    Me.SetPageFocus()

    Me.Authorize( _
      "" _
    )

    If Not Me.IsPostBack Then
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
    End If

    ' The hidden field tells client script whether this request counts as a user postback: "Y" for
    ' ordinary postbacks, "N" for the first request or a ChildWindowPostBack.
    Dim clientSideIsPostBack As HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), HtmlControls.HtmlInputHidden)
    If Not clientSideIsPostBack Is Nothing Then
      If Me.IsPostBack AndAlso Me.Request.Item("__EVENTTARGET") <> "ChildWindowPostBack" Then
        clientSideIsPostBack.Value = "Y"
      Else
        clientSideIsPostBack.Value = "N"
      End If
    End If

    ' Data is read from the database only on the first request or when a child window forces a
    ' postback; ordinary postbacks keep the table's view state so edits in progress are not
    ' overwritten.
    If Me.IsPostBack = False OrElse Me.Request.Item("__EVENTTARGET") = "ChildWindowPostBack" Then
      Me.LoadData()
    End If

    Me.Page.Title = GetResourceValue("Title:Edit") & " Employees Table"
  End Sub

  <WebMethod> _
  Public Shared Function GetRecordFieldValue( _
    ByVal tableName As String, _
    ByVal recordID As String, _
    ByVal columnName As String, _
    ByVal fieldName As String, _
    ByVal title As String, _
    ByVal persist As Boolean, _
    ByVal popupWindowHeight As Integer, _
    ByVal popupWindowWidth As Integer, _
    ByVal popupWindowScrollBar As Boolean _
  ) As Object()
    Return GetRecordFieldValue_Base( _
      tableName, _
      recordID, _
      columnName, _
      fieldName, _
      title, _
      persist, _
      popupWindowHeight, _
      popupWindowWidth, _
      popupWindowScrollBar _
    )
  End Function


  <WebMethod> _
  Public Shared Function GetImage( _
    ByVal tableName As String, _
    ByVal recordID As String, _
    ByVal columnName As String, _
    ByVal title As String, _
    ByVal persist As Boolean, _
    ByVal popupWindowHeight As Integer, _
    ByVal popupWindowWidth As Integer, _
    ByVal popupWindowScrollBar As Boolean _
  ) As Object()
    Return GetImage_Base( _
      tableName, _
      recordID, _
      columnName, _
      title, _
      persist, _
      popupWindowHeight, _
      popupWindowWidth, _
      popupWindowScrollBar _
    )
  End Function


  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The base PreRender runs first so that RegisterPostback acts on controls already prepared by
    ' the base page.
    MyBase.BasePage_PreRender(sender, e)

    Me.RegisterPostback()
  End Sub

#Region "Helper Functions"

  Public Sub SetPageFocus()
    LoadFocusScripts(Me.Page)
    SetFocusOnLoad()
  End Sub

  Public Overloads Sub LoadData()
    ' Load data from the database
    Me.LoadData_Base()

  End Sub
  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
  End Function

#End Region

  ''' <summary>
  ''' Saving is delegated wholesale to the table control through SaveData_Base.
  ''' </summary>
  Public Overrides Sub SaveData()
    ' Save user input to the database

    ' Save data to the database
    Me.SaveData_Base()

  End Sub

  ''' <summary>
  ''' Decodes the record id, reads one field, HTML-encodes it and packs it with the popup settings
  ''' for the client. For title "Notes", persist True, height 300, width 400, the result is
  ''' {"Notes", encodedText, True, 400, 300, scrollBar, Nothing}, so width comes before height,
  ''' unlike the parameter order.
  ''' </summary>
  Public Shared Function GetRecordFieldValue_Base( _
    ByVal tableName As String, _
    ByVal recordID As String, _
    ByVal columnName As String, _
    ByVal fieldName As String, _
    ByVal title As String, _
    ByVal persist As Boolean, _
    ByVal popupWindowHeight As Integer, _
    ByVal popupWindowWidth As Integer, _
    ByVal popupWindowScrollBar As Boolean _
  ) As Object()
    ' Only a non-null id is URL-decoded; a null id is passed on to GetFieldData unchanged.
    If Not IsNothing(recordID) Then
      recordID = HttpUtility.UrlDecode(recordID)
    End If
    Dim content As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
    content = NetUtils.EncodeStringForHtmlDisplay(content)

    ' An upper bound of 6 gives seven slots; index 6 is never set and stays Nothing.
    Dim returnValue(6) As Object
    returnValue(0) = title
    returnValue(1) = content
    returnValue(2) = persist
    returnValue(3) = popupWindowWidth
    returnValue(4) = popupWindowHeight
    returnValue(5) = popupWindowScrollBar
    Return returnValue
  End Function

  Public Shared Function GetImage_Base( _
    ByVal tableName As String, _
    ByVal recordID As String, _
    ByVal columnName As String, _
    ByVal title As String, _
    ByVal persist As Boolean, _
    ByVal popupWindowHeight As Integer, _
    ByVal popupWindowWidth As Integer, _
    ByVal popupWindowScrollBar As Boolean _
  ) As Object()
    Dim content As String
    Dim returnValue As Object()
    ' Rather than reading the field, this builds an image tag that the browser resolves through
    ' ExportFieldValue.aspx; each query value is attribute-encoded, and recordID is used as
    ' received, without the URL-decoding GetRecordFieldValue_Base applies.
    content = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"
    ' Same seven-slot layout as GetRecordFieldValue_Base, with width before height and index 6
    ' left Nothing, so client code can treat both results alike.
    ReDim returnValue(6)
    returnValue(0) = title
    returnValue(1) = content
    returnValue(2) = persist
    returnValue(3) = popupWindowWidth
    returnValue(4) = popupWindowHeight
    returnValue(5) = popupWindowScrollBar
    Return returnValue
  End Function

  Public Sub SaveData_Base()
    Me.EmployeesTableControl.SaveData()
  End Sub

  Public Sub PreInit_Base()
  End Sub

  Public Shared Function GetAutoCompletionList_EmployeesSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
    ' A fresh control that is not attached to any page; only its
    ' GetAutoCompletionList_EmployeesSearch is used here.
    Dim tableControl As ValraNix.UI.Controls.EditEmployeesTable.EmployeesTableControl = New ValraNix.UI.Controls.EditEmployeesTable.EmployeesTableControl()
    Return tableControl.GetAutoCompletionList_EmployeesSearch(prefixText, count)
  End Function

  ''' <summary>
  ''' The transaction is opened and closed under the same first-request condition, so on postbacks
  ''' (including ChildWindowPostBack reloads) no transaction is started and none is ended.
  ''' </summary>
  Public Sub LoadData_Base()
    Try
      If Not Me.IsPostBack Then
        DbUtils.StartTransaction()
      End If
      ' The table control loads its rows before DataBind, so bound expressions see the loaded
      ' records.
      Me.EmployeesTableControl.LoadData()
      Me.DataBind()
    Catch ex As Exception
      ' A load failure is not rethrown; its message is shown to the user as a JavaScript alert and
      ' the page still renders.
      MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      ' Runs in Finally so a transaction started above is ended even when loading fails.
      If Not Me.IsPostBack Then
        DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Evaluates the formula against the given record; a Nothing result becomes an empty string, so
  ''' callers never receive Nothing.
  ''' </summary>
  Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String

    Dim feval As FormulaEvaluator = New FormulaEvaluator()
    feval.DataSource = dataSourceForEvaluate

    Dim result As Object = feval.Evaluate(formula)
    If result Is Nothing Then
      Return ""
    Else
      Return result.ToString()
    End If

  End Function


  'Do not delete or alter following section.
  Public WithEvents EmployeesToggleAll As System.Web.UI.WebControls.CheckBox
  ''' <summary>
  ''' The control LoadData_Base and SaveData_Base work through; the page holds no row data of its
  ''' own.
  ''' </summary>
  Public WithEvents EmployeesTableControl As ValraNix.UI.Controls.EditEmployeesTable.EmployeesTableControl
  Public WithEvents EmployeesRefreshButton As System.Web.UI.WebControls.ImageButton
  Public WithEvents EmployeesResetButton As System.Web.UI.WebControls.ImageButton
  Public WithEvents EmployeesSaveButton As System.Web.UI.WebControls.ImageButton
  Public WithEvents EmployeesDeleteButton As System.Web.UI.WebControls.ImageButton
  Public WithEvents EmployeesAddButton As System.Web.UI.WebControls.ImageButton
  Public WithEvents LastNameLabel1 As System.Web.UI.WebControls.LinkButton
  Public WithEvents FirstNameLabel As System.Web.UI.WebControls.LinkButton
  Public WithEvents TitleLabel As System.Web.UI.WebControls.LinkButton
  Public WithEvents TitleOfCourtesyLabel As System.Web.UI.WebControls.LinkButton
  Public WithEvents BirthDateLabel As System.Web.UI.WebControls.LinkButton
  Public WithEvents HireDateLabel As System.Web.UI.WebControls.LinkButton
  Public WithEvents HireDateLabel1 As System.Web.UI.WebControls.Literal
  Public WithEvents AddressLabel As System.Web.UI.WebControls.LinkButton
  Public WithEvents ContactLabel As System.Web.UI.WebControls.Label
  Public WithEvents PhotoLabel As System.Web.UI.WebControls.Literal
  Public WithEvents NotesLabel As System.Web.UI.WebControls.Literal
  Public WithEvents ReportsToLabel1 As System.Web.UI.WebControls.LinkButton
  Public WithEvents ReportsToLabel As System.Web.UI.WebControls.Literal
  Public WithEvents EmployeesSearch As System.Web.UI.WebControls.TextBox
  Public WithEvents EmployeesSearchButton As ThemeButton
  Public WithEvents EmployeesFilterButton As ThemeButton
  Public WithEvents EmployeesPagination As Pagination
  Public WithEvents EmployeesTitle As System.Web.UI.WebControls.Literal
  Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
  Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
  'Do not delete or alter preceding section.

End Class
