#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls

Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

#End Region

  
  
''' <summary>
''' Page that shows the products table. On Page_Load it authorizes the request, sets the hidden
''' client-side postback flag, and loads data only on the first request or on a ChildWindowPostBack.
''' LoadData_Base wraps the table control's load and the page data binding in a database
''' transaction. The shared WebMethods serve field values and image markup to client script as
''' seven-element arrays.
''' </summary>
Public Class EmailProductsTable
        Inherits BaseApplicationPage

#Region "Web Form Designer Generated Code"

    
    Public WithEvents CategoryIDLabel1 As System.Web.UI.WebControls.Literal

    
    Public WithEvents DiscontinuedLabel As System.Web.UI.WebControls.Literal

    
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    
    Public WithEvents ProductNameLabel As System.Web.UI.WebControls.Literal

    
    ''' <summary>
    ''' The only data control on the page; LoadData_Base and SaveData_Base simply forward to it.
    ''' </summary>
    Public WithEvents ProductsTableControl As ValraNix.UI.Controls.EmailProductsTable.ProductsTableControl

    
    Public WithEvents ProductsTitle As System.Web.UI.WebControls.Literal

    
    Public WithEvents QuantityPerUnitLabel As System.Web.UI.WebControls.Literal

    
    Public WithEvents ReorderLevelLabel As System.Web.UI.WebControls.Literal

    
    Public WithEvents SupplierIDLabel1 As System.Web.UI.WebControls.Literal

    
    Public WithEvents UnitPriceLabel As System.Web.UI.WebControls.Literal

    
    Public WithEvents UnitsInStockLabel As System.Web.UI.WebControls.Literal

    
    Public WithEvents UnitsOnOrderLabel As System.Web.UI.WebControls.Literal

    
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

    
    ''' <summary>
    ''' Runs first in Page_Load, ahead of authorization and data loading.
    ''' </summary>
    Public Sub SetPageFocus()
      LoadFocusScripts(Page)
      SetFocusOnLoad()
    End Sub

    
    Public Overloads Sub LoadData()
      LoadData_Base()
    End Sub

    
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    
    Public Overrides Sub SaveData()
      SaveData_Base()
    End Sub

    
    ''' <summary>
    ''' If PreInit_Base throws, the page falls back to a fixed master page file. Any failure in that
    ''' fallback is swallowed too, so PreInit never raises from here.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
      Try
        PreInit_Base()
      Catch ex As Exception
        Try
          Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
        Catch exIgnore As Exception
        End Try
      End Try
    End Sub

    
    ''' <summary>
    ''' Can be called from client script without a postback. The returned array orders width before
    ''' height, the reverse of the parameter order.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Overloads Shared Function GetRecordFieldValue(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
      Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    
    <System.Web.Services.WebMethod()> _
    Public Overloads Shared Function GetImage(tableName As String, recordID As String, columnName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
      Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' RegisterPostback runs only after the base pre-render work has finished.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
      MyBase.BasePage_PreRender(sender, e)
      RegisterPostback()
    End Sub

    
    Protected Sub RegisterPostback()
      Base_RegisterPostback()
    End Sub

#Region "Control Properties"

    
    ''' <summary>
    ''' Enctype is copied to the form only when it is non-empty, so the form keeps its default
    ''' encoding otherwise.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
      If (Not String.IsNullOrEmpty(Enctype)) Then
        Page.Form.Enctype = Enctype
      End If

    End Sub

#End Region

#Region "Event Handlers"

    
    Private Sub Base_RegisterPostback()
    End Sub

    
    ''' <summary>
    ''' Authorize runs before any data is loaded, so an unauthorized request never reaches LoadData.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      SetPageFocus()
      Authorize("")

      If (Not IsPostBack) Then
        ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
      End If

      ' Handling the Refresh event
      ' if the page is posted using a Refresh event
      ' then isPostBack will be true, but we should reload the page data.
      Dim ispostbackControl As HtmlControls.HtmlInputHidden = CType(FindControlRecursively("_clientSideIsPostBack"), HtmlControls.HtmlInputHidden)
      ' The flag is "Y" only on an ordinary postback. It is "N" on a first request or on a
      ' ChildWindowPostBack, so client script sees a child-window refresh the same way as a fresh
      ' load.
      If (ispostbackControl IsNot Nothing) Then
        If (IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack") Then
          ispostbackControl.Value = "Y"
        Else
          ispostbackControl.Value = "N"
        End If
      End If

      ' On any other postback the controls keep their posted state and are not reloaded.
      If (Not IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
        LoadData()
      End If

      ' Initialize page
      Page.Title = "Email Products Table"
    End Sub

#End Region

    
    ''' <summary>
    ''' A Nothing recordID skips decoding and is passed to GetFieldData as is. The fetched value is
    ''' HTML-encoded before it is returned, so special characters show as text in the popup.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
      ' decode the recordID value, since it was encoded during the transfer
      If (Not IsNothing(recordID)) Then
        recordID = HttpUtility.UrlDecode(recordID)
      End If

      ' Retrieve the field value from the dataBase
      Dim data As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

      ' encode this data so it displays correctly in javascript (special characters are encoded)
      data = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(data)

      ' return the field information and data
      Return New Object() {title, data, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    
    Public Shared Function GetImage_Base(tableName As String, recordID As String, columnName As String, title As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
      ' Table, column and record ID are each attribute-encoded before being placed inside the src
      ' attribute. The image bytes are served by ExportFieldValue.aspx, not by this method.
      Dim data As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"
      Return New Object() {title, data, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Sub SaveData_Base()
      ProductsTableControl.SaveData()
    End Sub

    Public Sub PreInit_Base()
    End Sub

    Public Sub LoadData_Base()

      ' The transaction starts and ends under the same Not IsPostBack test, and the end sits in
      ' Finally, so the two stay paired even when loading fails. On a postback no transaction is
      ' opened here.
      Try
        If (Not IsPostBack) Then
          BaseClasses.Utils.DbUtils.StartTransaction()
        End If

        ProductsTableControl.LoadData()

        Me.DataBind()

      Catch ex As Exception
        ' Load errors are shown to the user as a script alert instead of being thrown out of the
        ' page.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
      Finally
        If (Not IsPostBack) Then
          BaseClasses.Utils.DbUtils.EndTransaction()
        End If
      End Try

    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Dim eval As New FormulaEvaluator()
      eval.DataSource = dataSourceForEvaluate
      Dim result As Object = eval.Evaluate(formula)
      ' A Nothing result becomes an empty string, so callers never receive Nothing.
      If (result Is Nothing) Then
        Return ""
      End If
      Return result.ToString()
    End Function

End Class
  
