#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
  
''' <summary>
''' Code-behind for a page that shows an orders table, with most work handed to OrdersTableControl.
''' Page_Load checks authorization, sets a hidden client-side postback flag and, on the first
''' request or a child-window postback, calls LoadData; LoadData_Base wraps the table control's load
''' and the page DataBind in a transaction, but only on the first request. SaveData goes through the
''' same table control. Shared WebMethods let client script fetch a field value or an image tag for
''' a popup, and autocomplete entries for the search box. If PreInit_Base throws, PreInit falls back
''' to a fixed relative master page file.
''' </summary>
Public Class ShowOrdersTableInTable
        Inherits BaseApplicationPage

        ''' <summary>
        ''' Called first in Page_Load, so the focus scripts are in place before authorization and
        ''' data loading run.
        ''' </summary>
        Public Sub SetPageFocus()
            LoadFocusScripts(Me.Page)
            '  Please call this method in the PreRender event of your page or in the Page Load event after your controls have been loaded.
    
            SetFocusOnLoad()
            'This call must be after LoadFocusScrips and after your controls have already been created.
  
        End Sub
    
        ''' <summary>
        ''' Page_Load calls this only on the first request or on a ChildWindowPostBack; ordinary
        ''' postbacks do not reload.
        ''' </summary>
        Public Sub LoadData()
            LoadData_Base
        End Sub
        
        ''' <summary>
        ''' Returns an empty string, not Nothing, when the formula evaluates to Nothing.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
        End Function
        
        ''' <summary>
        ''' Writes through OrdersTableControl.SaveData; unlike LoadData_Base, no transaction is
        ''' opened here.
        ''' </summary>
        Public Overrides Sub SaveData()
            SaveData_Base
            
        End Sub
    
        
        Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
            Try
                PreInit_Base
        
                
            Catch ex As Exception
                ' If PreInit_Base throws, the master's own master page is pointed at a fixed
                ' relative path. The empty Catch swallows any error from this step, including
                ' Me.Master being Nothing, so the page still continues.
                Try
                    Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
                Catch
                End Try
        
            End Try
        End Sub
        
        
        ''' <summary>
        ''' Reachable from client script as a page method; all work is in GetRecordFieldValue_Base.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist as Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function
        
        ''' <summary>
        ''' Page method for image popups; GetImage_Base builds the markup.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist as Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function
            
        ''' <summary>
        ''' The base PreRender runs before postback registration, so the registration comes after
        ''' the base page's own work.
        ''' </summary>
        Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            MyBase.BasePage_PreRender(sender, e)
            RegisterPostback()
        End Sub
        
        ''' <summary>
        ''' Base_RegisterPostback has an empty body, so this call currently registers nothing.
        ''' </summary>
        Protected Sub RegisterPostback()
            'Register your button/control here to cause a postback to the
            'server.
            Base_RegisterPostback()
        End Sub
        
        ''' <summary>
        ''' Page method behind the search box autocompletion;
        ''' GetAutoCompletionList_OrdersSearch_Base does the work.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetAutoCompletionList_OrdersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
            Return GetAutoCompletionList_OrdersSearch_Base(prefixText, count)
        End Function
        

        ''' <summary>
        ''' These WithEvents fields let Handles clauses attach to the page's controls; ASP.NET
        ''' assigns them from the markup controls whose IDs match.
        ''' </summary>
        Public WithEvents AuditTrailLabel As System.Web.UI.WebControls.Label
  
        Public WithEvents ChildTableLabel As System.Web.UI.WebControls.Literal
  
        Public WithEvents CustomerIDLabel1 As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents Date1Label As System.Web.UI.WebControls.Label
  
        Public WithEvents DiscountLabel As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents EmployeeIDLabel1 As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents FreightLabel As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents OrdersCopyButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersDeleteButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersEditButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersExportCSVButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersExportExcelButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersFilterButton As ThemeButton
  
        Public WithEvents OrdersImportButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersNewButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersPagination As Pagination
  
        Public WithEvents OrdersPDFButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersRefreshButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersResetButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents OrdersSearch As System.Web.UI.WebControls.TextBox
  
        Public WithEvents OrdersSearchButton As ThemeButton
  
        ''' <summary>
        ''' The single table control that LoadData_Base and SaveData_Base delegate to.
        ''' </summary>
        Public WithEvents OrdersTableControl As ValraNix.UI.Controls.ShowOrdersTableInTable.OrdersTableControl
  
        Public WithEvents OrdersTitle As System.Web.UI.WebControls.Literal
  
        Public WithEvents OrdersToggleAll As System.Web.UI.WebControls.CheckBox
  
        Public WithEvents OrdersWordButton As System.Web.UI.WebControls.ImageButton
  
        Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
  
        Public WithEvents ProductIDLabel1 As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents QuantityLabel As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents RequiredDateLabel As System.Web.UI.WebControls.Literal
  
        Public WithEvents ShipAddressLabel As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents ShipCountryLabel As System.Web.UI.WebControls.Literal
  
        Public WithEvents ShipViaLabel As System.Web.UI.WebControls.LinkButton
  
        Public WithEvents UnitPriceLabel1 As System.Web.UI.WebControls.LinkButton
  
        ''' <summary>
        ''' Its header text is set only on the first request, so postbacks rely on view state to
        ''' keep it.
        ''' </summary>
        Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
  
        ''' <summary>
        ''' Runs at Init. The form's Enctype is changed only when the inherited Enctype is
        ''' non-empty; otherwise the form keeps its default encoding.
        ''' </summary>
        Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            If Not Enctype Is Nothing AndAlso Enctype <> "" Then
                Me.Page.Form.Enctype = Enctype
            End If
        End Sub
          
        
        Private Sub Base_RegisterPostback()
        End Sub
  
        Protected Overridable Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            SetPageFocus()
            
            ' The authorization check comes before the header text, flag and data loading below.
            Authorize("")
            
            If Not IsPostBack Then
                ' The header text is loaded from the page's resources.
                Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")

            End If
            
            ' The hidden field is searched for recursively through the control tree; if it is not
            ' found, the flag step is skipped.
            Dim hiddenControl As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
            If Not hiddenControl Is Nothing Then
                
                    ' A plain GET gives "N". A postback whose __EVENTTARGET is ChildWindowPostBack
                    ' also gives "N". Any other postback, such as a button click, gives "Y". The
                    ' condition matches the one that decides whether data is reloaded below.
                    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
                        hiddenControl.Value = "N"
                    Else
                        hiddenControl.Value = "Y" 
                    End If
                
            End If
        
            ' Other postbacks keep the table state from view state and leave the work to event
            ' handlers, so loading here would overwrite that state.
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
                    LoadData()
            End If
            ' Set on every request: the resource prefix is followed by the literal page name.
            Me.Page.Title = Me.GetResourceValue("Title:Show") & " Orders Table in Table"

        End Sub
        
        
        ''' <summary>
        ''' recordID is URL-decoded only when it is not Nothing. The field text is HTML-encoded
        ''' before it is returned, so markup stored in the column is shown as text.
        ''' </summary>
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName AS String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist as Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, ByVal popupWindowScrollBar As Boolean) As Object()
            If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            Dim fieldValue As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
            fieldValue = NetUtils.EncodeStringForHtmlDisplay(fieldValue)
            ' Element order is title, value, persist, width, height, scrollbar, Nothing. Width
            ' comes before height, which is the reverse of the parameter order, so client code
            ' must read index 3 as width and index 4 as height.
            Return New Object(6) {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function
        
        Public Shared Function GetImage_Base(ByVal tableName AS String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist as Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, ByVal popupWindowScrollBar As Boolean) As Object()
            ' Each query value is attribute-encoded into the src of an IMG tag pointing at
            ' ExportFieldValue.aspx. Unlike GetRecordFieldValue_Base, recordID is not URL-decoded
            ' first.
            Dim fieldValue as String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
            Return New Object(6) {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function
        
        Public Sub SaveData_Base()
            Me.OrdersTableControl.SaveData()
        End Sub
        
        Public Sub PreInit_Base()
        End Sub
        
        Public Shared Function GetAutoCompletionList_OrdersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
            ' A Shared method has no page instance, so a new OrdersTableControl is created. It
            ' carries none of the current page's control state.
            Dim contl As ValraNix.UI.Controls.ShowOrdersTableInTable.OrdersTableControl = New ValraNix.UI.Controls.ShowOrdersTableInTable.OrdersTableControl()
            Return contl.GetAutoCompletionList_OrdersSearch(prefixText, count)
        End Function
        
        
        ''' <summary>
        ''' The transaction opens and closes only on the first request. A ChildWindowPostBack reload
        ''' runs without one.
        ''' </summary>
        Public Sub LoadData_Base()
            Try
                
                If NOT IsPostBack Then
                    DbUtils.StartTransaction
                End If
                
                ' The table loads before DataBind, so binding expressions see the loaded records.
                Me.OrdersTableControl.LoadData()
                
                Me.DataBind()
                
            Catch ex As Exception
                ' Errors are shown to the user as a script alert instead of being rethrown. The
                ' Finally block still ends the transaction.
                MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If NOT IsPostBack Then
                    DbUtils.EndTransaction
                End If
            End Try
        End Sub
        
        Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            ' A fresh evaluator per call, with the given record as its data source.
            Dim calc As FormulaEvaluator = New FormulaEvaluator()
            calc.DataSource = dataSourceForEvaluate
            Dim retValue As Object = calc.Evaluate(formula)
            If retValue Is Nothing Then
                return ""
            End If
            return retValue.ToString()
        end function
        
End Class
  
