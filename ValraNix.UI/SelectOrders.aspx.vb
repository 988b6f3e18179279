#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports BaseClasses
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports ValraNix.Factories

Imports ValraNix.UI.Controls.SelectOrders

Imports System.Web.Services

#End Region
  

#Region "Section 1: Do not modify this section."

''' <summary>
''' Code-behind for the Orders selection page, which hosts one OrdersRecordControl and an
''' Order_DetailsTableControl. Each public or shared entry point (LoadData, SaveData, PreInit, the
''' web methods and postback registration) passes straight to a matching _Base member, so page
''' behaviour lives in the _Base members.
''' </summary>
Public Class SelectOrders
    Inherits BaseApplicationPage

    ''' <summary>
    ''' ASP.NET fills these WithEvents fields from the controls with the same ID in the page markup.
    ''' WithEvents lets Handles clauses in this class attach to their events.
    ''' </summary>
    Public WithEvents CreatedOn As System.Web.UI.WebControls.Literal

    Public WithEvents CreatedOnLabel As System.Web.UI.WebControls.Literal

    Public WithEvents CustomerID As System.Web.UI.WebControls.LinkButton

    Public WithEvents CustomerIDLabel As System.Web.UI.WebControls.Literal

    Public WithEvents CustomerIDLabel1 As System.Web.UI.WebControls.Literal

    Public WithEvents DiscountLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents EmployeeID As System.Web.UI.WebControls.Literal

    Public WithEvents EmployeeIDLabel As System.Web.UI.WebControls.Literal

    Public WithEvents EmployeeIDLabel1 As System.Web.UI.WebControls.Literal

    Public WithEvents ExtendedPriceLabel As System.Web.UI.WebControls.Label

    Public WithEvents Freight As System.Web.UI.WebControls.Literal

    Public WithEvents FreightLabel As System.Web.UI.WebControls.Literal

    Public WithEvents Order_DetailsDeleteButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsExportCSVButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsExportExcelButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsImportButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsPagination As ValraNix.UI.Pagination

    Public WithEvents Order_DetailsPDFButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsRefreshButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents Order_DetailsResetButton As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Grid of order detail rows. Its pagination, export, import and toggle-all controls are
    ''' declared beside it as the Order_Details* fields.
    ''' </summary>
    Public WithEvents Order_DetailsTableControl As ValraNix.UI.Controls.SelectOrders.Order_DetailsTableControl

    Public WithEvents Order_DetailsToggleAll As System.Web.UI.WebControls.CheckBox

    Public WithEvents Order_DetailsWordButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrderDate As System.Web.UI.WebControls.Literal

    Public WithEvents OrderDateLabel As System.Web.UI.WebControls.Literal

    Public WithEvents OrdersCopyButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersDeleteButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersEditButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersFilterButton As ValraNix.UI.ThemeButton

    Public WithEvents OrdersNewButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersPagination As ValraNix.UI.PaginationShort

    ''' <summary>
    ''' Record control that owns the single order shown on the page. LoadData_Base and SaveData_Base
    ''' pass loading and saving to it.
    ''' </summary>
    Public WithEvents OrdersRecordControl As ValraNix.UI.Controls.SelectOrders.OrdersRecordControl

    Public WithEvents OrdersRefreshButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersResetButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents OrdersSearch As System.Web.UI.WebControls.TextBox

    Public WithEvents OrdersSearchButton As ValraNix.UI.ThemeButton

    Public WithEvents OrdersTitle As System.Web.UI.WebControls.Literal

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents ProductIDLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents QuantityLabel As System.Web.UI.WebControls.LinkButton

    Public WithEvents RequiredDate As System.Web.UI.WebControls.Literal

    Public WithEvents RequiredDateLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipAddress As System.Web.UI.WebControls.Literal

    Public WithEvents ShipAddressLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipCity As System.Web.UI.WebControls.Literal

    Public WithEvents ShipCityLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipCountry As System.Web.UI.WebControls.Literal

    Public WithEvents ShipCountryLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipName As System.Web.UI.WebControls.Literal

    Public WithEvents ShipNameLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShippedDate As System.Web.UI.WebControls.Literal

    Public WithEvents ShippedDateLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipPostalCode As System.Web.UI.WebControls.Literal

    Public WithEvents ShipPostalCodeLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipRegion As System.Web.UI.WebControls.Literal

    Public WithEvents ShipRegionLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ShipVia As System.Web.UI.WebControls.Literal

    Public WithEvents ShipViaLabel As System.Web.UI.WebControls.Literal

    Public WithEvents TotalLabel As System.Web.UI.WebControls.Label

    Public WithEvents TotalQuantity As System.Web.UI.WebControls.Literal

    Public WithEvents UnitPriceLabel1 As System.Web.UI.WebControls.LinkButton

    Public WithEvents UpdatedOn As System.Web.UI.WebControls.Literal

    Public WithEvents UpdatedOnLabel As System.Web.UI.WebControls.Literal

    Public WithEvents TotalExtendedPrice As System.Web.UI.WebControls.Literal

    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

    ''' <summary>
    ''' Registers the focus scripts on the page first and only then requests focus on load, so the
    ''' focus request has its scripts in place.
    ''' </summary>
    Public Sub SetPageFocus()
        Me.LoadFocusScripts(Me.Page)
        Me.SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Called from Page_Load on the first request or on a child-window postback; the work is in
    ''' LoadData_Base.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Returns the formula's value as text, or an empty string when the evaluator yields Nothing
    ''' (see EvaluateFormula_Base).
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Saving is handed to OrdersRecordControl through SaveData_Base; the page itself holds no
    ''' field values to save.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    ''' <summary>
    ''' If PreInit_Base throws, the page falls back to a fixed master page file. Any error from that
    ''' fallback is also swallowed, so PreInit never stops the request.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            PreInit_Base()
        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch innerEx As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Script-callable method for a field popup; returns the array built by
    ''' GetRecordFieldValue_Base.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Script-callable method for an image popup; returns the array built by GetImage_Base.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Runs the base page's PreRender first, then registers postback controls, so registration
    ''' happens after the base work for the request.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Script-callable method that supplies suggestions for the OrdersSearch text box.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetAutoCompletionList_OrdersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_OrdersSearch_Base(prefixText, count)
    End Function

    ''' <summary>
    ''' Runs at Init and copies the page's Enctype to the form only when one is set, leaving the
    ''' form's default encoding otherwise.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        If Not String.IsNullOrEmpty(Me.Enctype) Then Me.Page.Form.Enctype = Me.Enctype
    End Sub

    Private Sub Base_RegisterPostback()


    End Sub


    ''' <summary>
    ''' Order of steps: set focus, authorize, set the validation header on the first request only,
    ''' mark the client-side postback flag, load data when required, then set the title on every
    ''' request.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetPageFocus()
        Me.Authorize("")
        If (Not Me.IsPostBack) Then
            ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        ' The hidden field is "Y" for an ordinary postback and "N" for the first request or a
        ' child-window postback. Nothing is set if the field is not found.
        Dim pbh As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If pbh IsNot Nothing Then
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                pbh.Value = "Y"
            Else
                pbh.Value = "N"
            End If
        End If

        ' Data is reloaded only on the first request or when a child window posts back with the
        ' "ChildWindowPostBack" event target. Other postbacks keep the control state restored from
        ' view state.
        If (Not Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
            Me.LoadData()
        End If
        ' The title is built as the "Title:Select" resource text followed by " Orders".
        Me.Page.Title = GetResourceValue("Title:Select") & " Orders"
    End Sub

    ''' <summary>
    ''' URL-decodes the record ID when one is given, reads the column value, HTML-encodes it for
    ''' display, and packs it with the popup settings. Width goes in slot 3 and height in slot 4,
    ''' the reverse of the parameter order: height 300 and width 400 give slot 3 = 400 and slot 4 =
    ''' 300.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName AS System.String, ByVal recordID AS System.String, ByVal columnName AS System.String, ByVal fieldName AS System.String, ByVal title AS System.String, ByVal persist AS System.Boolean, ByVal popupWindowHeight As Integer, _
ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        Dim value AS string 
        value = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

        value = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(value)
        ' Declared with upper bound 6, so the array has seven slots; slot 6 is never set and stays
        ' Nothing.
        Dim returnValue(6) As Object
        returnValue(0) = title
        returnValue(1) = value
        returnValue(2) = persist
        returnValue(3) = popupWindowWidth
        returnValue(4) = popupWindowHeight
        returnValue(5) = popupWindowScrollBar
        Return returnValue
    End Function

    'Common Image Viewer for all tables
    Public Shared Function GetImage_Base(ByVal tableName AS System.String, ByVal recordID AS System.String, ByVal columnName AS System.String, ByVal title AS System.String, ByVal persist AS System.Boolean,ByVal popupWindowHeight As Integer, _
        ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Dim value As String
        Dim returnValue(6) As Object
        ' Builds an IMG tag whose source is ExportFieldValue.aspx with the table, field and record
        ' passed as query values. Each value is attribute-encoded before it is put into the tag.
        value = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
    
        returnValue(0) = title
        returnValue(1) = value
        returnValue(2) = persist
        returnValue(3) = popupWindowWidth
        returnValue(4) = popupWindowHeight
        returnValue(5) = popupWindowScrollBar
        Return returnValue
    End Function

    Public Sub SaveData_Base()
        Me.OrdersRecordControl.SaveData()
    End Sub

    Public Sub PreInit_Base()
    End Sub
      
    ''' <summary>
    ''' A shared method has no page instance, so a new OrdersRecordControl is created only to run
    ''' its suggestion lookup.
    ''' </summary>
    Public Shared Function GetAutoCompletionList_OrdersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim container As New Controls.SelectOrders.OrdersRecordControl
        Return container.GetAutoCompletionList_OrdersSearch(prefixText, count)
    End Function

    ''' <summary>
    ''' The transaction is started and ended only on the first request, and both checks test
    ''' IsPostBack, so every StartTransaction is paired with an EndTransaction in Finally, even when
    ''' loading throws.
    ''' </summary>
    Public Sub LoadData_Base()
                  
        Try
            If Not Me.IsPostBack Then
                DbUtils.StartTransaction
            End If

            Me.OrdersRecordControl.LoadData()
            Me.DataBind()
          
        Catch ex As Exception
            ' A failure during loading or binding does not end the request. The exception message
            ' is shown to the user as a script alert, and the Finally block still runs.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack Then
                DbUtils.EndTransaction
            End If
        End Try
    End Sub
    

    ''' <summary>
    ''' A FormulaEvaluator is created for each call and bound to the given record, so no evaluation
    ''' state carries over between calls.
    ''' </summary>
    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim evaluator As New FormulaEvaluator
        evaluator.DataSource = dataSourceForEvaluate
        Dim result As Object = evaluator.Evaluate(formula)
        If (result Is Nothing) Then
            Return ""
        Else
            Return result.ToString
        End If
    End Function
End Class

#End Region

  
