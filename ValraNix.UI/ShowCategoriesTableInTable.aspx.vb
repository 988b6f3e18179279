#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data


#End Region  

  
  
''' <summary>
''' Page code-behind whose Page_Load authorizes, then loads the categories table only on the first
''' request or a child-window postback. The shared web methods work without a page instance, so they
''' forward to shared _Base helpers.
''' </summary>
Public Class ShowCategoriesTableInTable
        Inherits BaseApplicationPage

    ''' <summary>
    ''' Declared WithEvents so handlers can attach with Handles; ASP.NET binds each field to the
    ''' markup control with the same ID.
    ''' </summary>
    Public WithEvents ArticleLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents CategoriesDeleteButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoriesExportCSVButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoriesExportExcelButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoriesImportButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoriesPagination As Pagination
    
    Public WithEvents CategoriesPDFButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoriesRefreshButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoriesResetButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoriesSearch As Global.System.Web.UI.WebControls.TextBox
    
    Public WithEvents CategoriesSearchButton As ThemeButton
    
    Public WithEvents CategoriesTableControl As ValraNix.UI.Controls.ShowCategoriesTableInTable.CategoriesTableControl
    
    Public WithEvents CategoriesTitle As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents CategoriesToggleAll As Global.System.Web.UI.WebControls.CheckBox
    
    Public WithEvents CategoriesWordButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents CategoryNameLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents CategoryNameLabel1 As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents DescriptionLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents DiscontinuedLabel As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents PictureLabel As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents ProductNameLabel1 As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents QuantityPerUnitLabel As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents ReorderLevelLabel As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents SupplierIDLabel1 As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents UnitPriceLabel As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents UnitsInStockLabel As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents UnitsOnOrderLabel As Global.System.Web.UI.WebControls.LinkButton
    
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

#Region "Section 1: Do not modify this section."
    
        ''' <summary>
        ''' Runs first in Page_Load: it registers the focus scripts on this page before asking for
        ''' focus on load.
        ''' </summary>
        Public Sub SetPageFocus()
    LoadFocusScripts(Me.Page)
    SetFocusOnLoad()
  End Sub

    ''' <summary>
    ''' Page_Load calls this only on the first request or a child-window postback, so other
    ''' postbacks keep the controls' posted state.
    ''' </summary>
    Public Sub LoadData()
    Me.LoadData_Base()
  End Sub

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
  End Function
  
    ''' <summary>
    ''' Overrides the base save so that the page saves through the categories table control by way
    ''' of SaveData_Base.
    ''' </summary>
    Public Overrides Sub SaveData()
    Me.SaveData_Base()
  End Sub

  
    ''' <summary>
    ''' If PreInit_Base throws, the page falls back to the SharePoint master file for its master; a
    ''' failure there is swallowed so the request continues.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
    Try
      Me.PreInit_Base()
    Catch ex As System.Exception  
      Try
        Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
      Catch ex1 As Exception
      End Try
    End Try
  End Sub

    
    ''' <summary>
    ''' Shared WebMethod, so client script can call it as a page method without a page instance;
    ''' every argument is passed through unchanged.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetRecordFieldValue_Base( tableName ,  recordID ,  columnName ,  fieldName ,  title ,  persist ,  popupWindowHeight ,  popupWindowWidth ,  popupWindowScrollBar)
  End Function

      ''' <summary>
      ''' Shared WebMethod that returns popup data for an image field, passing every argument
      ''' through to GetImage_Base.
      ''' </summary>
      <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base( tableName ,  recordID ,  columnName ,  title ,  persist ,  popupWindowHeight ,  popupWindowWidth ,  popupWindowScrollBar)
  End Function
      
  
    ''' <summary>
    ''' The base pre-render runs first, so postback registration happens after the base work is
    ''' done.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    
  
    RegisterPostback()
  End Sub
    
    Protected Sub RegisterPostback()
    Base_RegisterPostback()
  End Sub
  
  
    ''' <summary>
    ''' Shared WebMethod that feeds search-box autocompletion; prefixText is the typed text and
    ''' count is passed on as the requested number of suggestions.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
  Public Shared Function GetAutoCompletionList_CategoriesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
    
    Return GetAutoCompletionList_CategoriesSearch_Base(prefixText, count)
    
  End Function
  

  ''' <summary>
  ''' Runs on Init, before any postback data is read; when Enctype is Nothing or empty the form
  ''' keeps its default encoding.
  ''' </summary>
  Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
  
    If Not String.IsNullOrEmpty(Enctype) Then
      Page.Form.Enctype = Enctype
    End If
  
  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  
  
  
  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
  
    
    SetPageFocus()
    
          
  

        ' Runs before any data is loaded for the request.
        Me.Authorize("")
     
    If Not Me.IsPostBack Then      
      
         ' Set only on the first request; view state carries the header text across postbacks.
         Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
         
    End If
               
    ' The hidden field is searched for through nested controls; if it is absent, no flag is
    ' written.
    Dim _clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
  
    If Not _clientSideIsPostBack Is Nothing Then
      ' Ordinary postback gives "Y"; the first request, or a postback whose __EVENTTARGET is
      ' "ChildWindowPostBack", gives "N".
      If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
        _clientSideIsPostBack.Value = "Y"
      Else
        _clientSideIsPostBack.Value = "N"
      End If
    End If    
    
    ' A child window's postback forces a reload, so data it changed shows up; any other postback
    ' skips LoadData.
    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then      
      Me.LoadData()
    End If
            
    ' Built from the "Title:Show" resource plus a fixed suffix on every request, postbacks
    ' included.
    Me.Page.Title = GetResourceValue("Title:Show") & " Categories Table in Table"
            
  End Sub
    
        ''' <summary>
        ''' URL-decodes recordID unless it is Nothing, reads the column through GetFieldData and
        ''' HTML-encodes the result. The array it returns has seven slots: title, value, persist,
        ''' width, height, scrollbar, Nothing. Width comes before height, the reverse of the
        ''' parameter order.
        ''' </summary>
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    If Not IsNothing(recordID) Then
      recordID = HttpUtility.UrlDecode(recordID)
    End If
    Dim value As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
    value = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(value)
    Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
  End Function
      
         Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    ' Each value is HTML-attribute-encoded before it goes into the img src, so quotes in a table,
    ' column or record ID cannot end the attribute.
    Dim value As String = String.Format("<IMG src =""../Shared/ExportFieldValue.aspx?Table={0}&Field={1}&Record={2}""/>", HttpUtility.HtmlAttributeEncode(tableName), HttpUtility.HtmlAttributeEncode(columnName), HttpUtility.HtmlAttributeEncode(recordID))
    ' Uses the same seven-slot layout as GetRecordFieldValue_Base, so the client can handle both
    ' replies alike.
    Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
  End Function
      
    Public Sub SaveData_Base()      
    CategoriesTableControl.SaveData()
  End Sub
  
    Public Sub PreInit_Base()
   End Sub
     
    ''' <summary>
    ''' A shared method has no page, so it builds a new, unattached CategoriesTableControl just to
    ''' run the completion lookup.
    ''' </summary>
    Public Shared Function GetAutoCompletionList_CategoriesSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()      
    Dim ctl As UI.Controls.ShowCategoriesTableInTable.CategoriesTableControl = New UI.Controls.ShowCategoriesTableInTable.CategoriesTableControl
    Return ctl.GetAutoCompletionList_CategoriesSearch(prefixText, count)
  End Function
      
    ''' <summary>
    ''' On the first request, loading runs inside a transaction. Its start and end are gated by the
    ''' same IsPostBack test, so they always pair up. The Finally block ends the transaction even
    ''' when loading throws.
    ''' </summary>
    Public Sub LoadData_Base()
  
    Try
      If Not IsPostBack Then
        DbUtils.StartTransaction()
      End If      
      
      
      
      
    
      Me.CategoriesTableControl.LoadData()
      
  
  
         
      ' Binds after the table has loaded, so page binding expressions see the loaded records.
      Me.DataBind()
    Catch ex As Exception
      ' Errors are not rethrown; the message is shown as a script alert registered under a fixed
      ' key.
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally        
      If Not IsPostBack Then
        DbUtils.EndTransaction()
      End If      
    End Try    
  End Sub
  
  ''' <summary>
  ''' A new evaluator is created on each call with the given record as its data source; a Nothing
  ''' result is returned as Nothing, not as an empty string.
  ''' </summary>
  Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Dim fe As FormulaEvaluator = New FormulaEvaluator
    fe.DataSource = dataSourceForEvaluate 
    Dim result As Object = fe.Evaluate(formula)    
    If (result Is Nothing) Then 
      Return Nothing
    End If    
    Return result.ToString()
  End Function
#End Region
  
    
  
End Class
  
