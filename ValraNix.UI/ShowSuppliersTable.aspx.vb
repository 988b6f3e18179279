#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
#Region "Section 1: Do not modify this section."

''' <summary>
''' Code-behind for a page that lists suppliers in SuppliersTableControl, with a products table and
''' export, import, search and pagination controls declared alongside. Each public member hands off
''' to a matching _Base method. Page_Load sets focus, authorizes, and calls LoadData only on the
''' first request or on a child-window postback. LoadData_Base loads the suppliers table and
''' data-binds the page, inside a database transaction on the first request. Shared web methods
''' serve client-side popups (a field value or an image tag) and autocompletion for the search box,
''' and need no page instance.
''' </summary>
Public Class ShowSuppliersTable
        Inherits BaseApplicationPage
  
    ''' <summary>
    ''' Runs first in Page_Load. It registers the focus scripts before asking for focus on load.
    ''' </summary>
    Public Sub SetPageFocus()
                LoadFocusScripts(Me.Page)
                Me.SetFocusOnLoad()
    
    End Sub
  
            ''' <summary>
            ''' Page_Load calls this only when the request is not a postback, or when __EVENTTARGET
            ''' is "ChildWindowPostBack", so ordinary postbacks keep their control state rather than
            ''' reloading.
            ''' </summary>
            Public Sub LoadData()
                ' LoadData reads database data and assigns it to UI controls.
        ' Customize by adding code before or after the call to LoadData_Base()
        ' or replace the call to LoadData_Base().
                Me.LoadData_Base()
      End Sub
    
    
    ''' <summary>
    ''' Hands off to EvaluateFormula_Base, which returns an empty string rather than Nothing when
    ''' the formula yields no value.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Saving goes through SaveData_Base, which saves SuppliersTableControl only.
    ''' </summary>
    Public Overrides Sub SaveData()
                Me.SaveData_Base()
    End Sub
  
    ''' <summary>
    ''' If PreInit_Base throws, the handler falls back to pointing the master's own master page at
    ''' the SharePoint master. Any error from that fallback is swallowed, so PreInit never fails the
    ''' request.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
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
      ''' Popup field-value endpoint. The returned array holds, in order, title, value, persist,
      ''' width, height, scrollbar and Nothing, so width comes before height, the reverse of the
      ''' parameter order.
      ''' </summary>
      <System.Web.Services.WebMethodAttribute()>  _
      Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
              Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
      End Function
      ''' <summary>
      ''' Returns an array shaped like GetRecordFieldValue's, except that the value slot holds IMG
      ''' markup instead of field text.
      ''' </summary>
      <System.Web.Services.WebMethodAttribute()>  _
      Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
              Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
      End Function
  
      ''' <summary>
      ''' The base pre-render runs first, then postback registration, which ends in the empty
      ''' Base_RegisterPostback.
      ''' </summary>
      Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)

              Me.RegisterPostback()

    End Sub
    
      ' Register Postback
      Protected Sub RegisterPostback()
            Me.Base_RegisterPostback()
      End Sub
  
    ''' <summary>
    ''' Shared endpoint for the search box's autocompletion. It returns at most what
    ''' SuppliersTableControl's own list method yields for the prefix and count.
    ''' </summary>
    <System.Web.Services.WebMethodAttribute()> _
    Public Shared Function GetAutoCompletionList_SuppliersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_SuppliersSearch_Base(prefixText, count)
    End Function


#Region "Helper Properties"
    
        ''' <summary>
        ''' These WithEvents fields are tied to controls of the same ID in the page markup. Names
        ''' ending in "1" belong to controls distinct from the similarly named ones, and some of
        ''' those have a different control type.
        ''' </summary>
        Public WithEvents AddressLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents CategoryIDLabel1 As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents CityLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents CityLabel1 As System.Web.UI.WebControls.Literal
        
        Public WithEvents CompanyNameLabel1 As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents ContactNameLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents ContactTitleLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents CountryLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents CountryLabel1 As System.Web.UI.WebControls.Literal
        
        Public WithEvents DiscontinuedLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents FaxLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents HomePageLabel As System.Web.UI.WebControls.Literal
        
        Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
        
        Public WithEvents PhoneLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents PostalCodeLabel1 As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents ProductNameLabel1 As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents ProductsCopyButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsDeleteButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsEditButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsExportCSVButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsExportExcelButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsImportButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsNewButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsPagination As Global.ValraNix.UI.Pagination
        
        Public WithEvents ProductsPDFButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsRefreshButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents ProductsResetButton As System.Web.UI.WebControls.ImageButton
        
        ''' <summary>
        ''' ProductsTableControl is declared here, but LoadData_Base and SaveData_Base only work
        ''' with SuppliersTableControl directly.
        ''' </summary>
        Public WithEvents ProductsTableControl As Global.ValraNix.UI.Controls.ShowSuppliersTable.ProductsTableControl
        
        Public WithEvents ProductsToggleAll As System.Web.UI.WebControls.CheckBox
        
        Public WithEvents ProductsWordButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents QuantityPerUnitLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents RegionLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents ReorderLevelLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents SuppliersDeleteButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersEditButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersExportCSVButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersExportExcelButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersImportButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersPagination As Global.ValraNix.UI.Pagination
        
        Public WithEvents SuppliersPDFButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersRefreshButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersResetButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents SuppliersSearch As System.Web.UI.WebControls.TextBox
        
        Public WithEvents SuppliersSearchButton As Global.ValraNix.UI.ThemeButton
        
        Public WithEvents SuppliersTableControl As Global.ValraNix.UI.Controls.ShowSuppliersTable.SuppliersTableControl
        
        Public WithEvents SuppliersTitle As System.Web.UI.WebControls.Literal
        
        Public WithEvents SuppliersToggleAll As System.Web.UI.WebControls.CheckBox
        
        Public WithEvents SuppliersWordButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents UnitPriceLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents UnitsInStockLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents UnitsOnOrderLabel As System.Web.UI.WebControls.LinkButton
        
        Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
        
#End Region

#Region "Helper Functions"
        
      ''' <summary>
      ''' Runs at Init, before Load, and copies a non-empty Enctype onto the form so uploads are
      ''' encoded correctly from the first render.
      ''' </summary>
      Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
          If (Not String.IsNullOrEmpty(Me.Enctype)) Then
              Me.Page.Form.Enctype = Me.Enctype
          End If
      End Sub
        
      Private Sub Base_RegisterPostback()

    End Sub
  
        ''' <summary>
        ''' The steps run in this order: focus, authorization with an empty argument, the validation
        ''' header, the postback flag, data load, and page title.
        ''' </summary>
        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
                  Me.SetPageFocus()
                Me.Authorize("")

                ' establish validation summary header text on first render
            if not IsPostBack then
          ' The header is assigned only on the first request and is not reassigned on postbacks.
          Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
              end if

        
              ' Set the Is Postback Flag
              ' Used for control initialization in LoadData
        Dim isPostbackHiddenField As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        ' The hidden flag mirrors the LoadData condition below. It is "Y" only for an ordinary
        ' postback, and "N" on the first request or a child-window postback, which are exactly the
        ' cases where LoadData runs.
        If Not isPostbackHiddenField Is Nothing Then
            If Me.IsPostBack AndAlso Me.Request.Item("__EVENTTARGET") <> "ChildWindowPostBack" Then
                isPostbackHiddenField.Value = "Y"
            Else
                isPostbackHiddenField.Value = "N"
            End If
        End If

              If Not Me.IsPostBack OrElse Me.Request.Item("__EVENTTARGET") = "ChildWindowPostBack" Then
                      Me.LoadData()
              End If
            
            ' The title is the resource text for "Title:Show" followed by " Suppliers Table". For
            ' example, a resource value of "Show" gives "Show Suppliers Table".
            Me.Page.Title = Me.GetResourceValue("Title:Show") + " Suppliers Table"
        
      End Sub
   
        ''' <summary>
        ''' A non-Nothing recordID is URL-decoded before lookup. The fetched field text is
        ''' HTML-encoded so the popup shows it as literal text.
        ''' </summary>
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
                If Not IsNothing(recordID) Then
                    recordID = System.Web.HttpUtility.UrlDecode(recordID)
                End If
                Dim fieldValue As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
                fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
                Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
          End Function
          Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
                ' Builds an IMG tag whose src points at the shared ExportFieldValue page with
                ' Table, Field and Record query values. Each value is attribute-encoded so quotes
                ' cannot break out of the src attribute.
                Dim fieldValue As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
                Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
          End Function
        
        
        ''' <summary>
        ''' Only SuppliersTableControl is saved here, and no transaction is opened around the save.
        ''' </summary>
        Public Sub SaveData_Base()

                Me.SuppliersTableControl.SaveData()
            
    End Sub

        
      ''' <summary>
      ''' Empty, so Page_PreInit's fallback master-page path is reached only if this method throws.
      ''' </summary>
      Public Sub PreInit_Base()

    End Sub
  
        ''' <summary>
        ''' A shared method has no page instance, so a fresh, unbound SuppliersTableControl is
        ''' created just to run its autocompletion query.
        ''' </summary>
        Public Shared Function GetAutoCompletionList_SuppliersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
            Dim myTableControl As New Controls.ShowSuppliersTable.SuppliersTableControl
            Return myTableControl.GetAutoCompletionList_SuppliersSearch(prefixText, count)
        End Function

        ''' <summary>
        ''' The transaction is started and ended under the same not-IsPostBack test, so every start
        ''' is paired with an end. A child-window postback loads data without one.
        ''' </summary>
        Public Sub LoadData_Base()

            Try

                If Not Me.IsPostBack Then
                    BaseClasses.Utils.DbUtils.StartTransaction
                End If

                ' The table loads its records before the page-wide DataBind, so bound expressions
                ' see loaded data.
                Me.SuppliersTableControl.LoadData()
                Me.DataBind()
            Catch ex As Exception
                ' Load failures do not propagate. They are shown to the user as a JavaScript alert
                ' registered under the "Page_Load_Error_Message" key.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If Not Me.IsPostBack Then
                    ' Sits in Finally so the transaction opened on the first request is closed
                    ' even when loading throws.
                    BaseClasses.Utils.DbUtils.EndTransaction
                End If
            End Try

        End Sub
    
        ''' <summary>
        ''' A new evaluator is made per call with the given record as its data source. A Nothing
        ''' result becomes "", and any other result is converted with ToString.
        ''' </summary>
        Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Dim evaluator As FormulaEvaluator = New FormulaEvaluator
            evaluator.DataSource = dataSourceForEvaluate
            Dim resultObj As Object = evaluator.Evaluate(formula)
            If resultObj Is Nothing Then
                Return ""
            End If
            Return resultObj.ToString()
        End Function

#End Region

End Class
  
#End Region
