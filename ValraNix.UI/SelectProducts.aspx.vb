#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

#Region "Section 1: Do not modify this section."

''' <summary>
''' Serves a page that lists Products records through ProductsRecordControl, with search, paging and
''' record buttons, and exposes shared web methods for client script. On Init the form's encoding
''' type is set. On Load the page sets focus, authorizes, flags whether the client posted back, and
''' loads data on a first request or when a child window posts back. Loading runs inside a database
''' transaction only on a first request, and load errors surface as a JavaScript alert rather than
''' an exception. The public wrappers forward to _Base methods, which do the work, and PreRender
''' registers postback controls once the UI controls exist.
''' </summary>
Public Class SelectProducts
        Inherits BaseApplicationPage

    ''' <summary>
    ''' Called at the start of Page_Load, before authorization and data loading.
    ''' </summary>
    Public Sub SetPageFocus()
        LoadFocusScripts(Page)

        SetFocusOnLoad()
    End Sub

    ' Load data from database into the form controls
    ' Note: This will not re-load values into Validation, Security or
    ' some system controls
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Returns an empty string when the formula evaluates to Nothing.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Saving is delegated through SaveData_Base to ProductsRecordControl, so the page itself saves
    ''' no field values directly.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        ' If PreInit_Base throws, the page falls back to a fixed master page path. An error while
        ' setting that path is ignored, so PreInit never fails the request.
        Try
            PreInit_Base()
        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex2 As Exception
            End Try
        End Try
    End Sub ' Page_PreInit

    ''' <summary>
    ''' Shared web methods run without a page instance, so everything they need arrives as
    ''' parameters and the result is built by a shared _Base function.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, _
                                                   ByVal recordID As String, _
                                                   ByVal columnName As String, _
                                                   ByVal fieldName As String, _
                                                   ByVal title As String, _
                                                   ByVal persist As Boolean, _
                                                   ByVal popupWindowHeight As Integer, _
                                                   ByVal popupWindowWidth As Integer, _
                                                   ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    ''' <summary>
    ''' Returns the same array layout as GetRecordFieldValue, but with an image tag as the value
    ''' instead of field text.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, _
                            ByVal recordID As String, _
                            ByVal columnName As String, _
                            ByVal title As String, _
                            ByVal persist As Boolean, _
                            ByVal popupWindowHeight As Integer, _
                            ByVal popupWindowWidth As Integer, _
                            ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The base PreRender runs first, then postback registration, because by this stage the UI
        ' controls exist.
        MyBase.BasePage_PreRender(sender, e)
        RegisterPostback()
    End Sub

    ' This is here because at PreRender stage, the UI controls are available
    ' to register postback with
    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Takes the typed prefix and the maximum number of suggestions to return.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_ProductsSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_ProductsSearch_Base(prefixText, count)
    End Function

#Region "Helper Properties"

    ''' <summary>
    ''' These controls are declared WithEvents so that methods can attach to their events with
    ''' Handles clauses. Their names must match the control IDs in the page markup.
    ''' </summary>
    Public WithEvents CategoryID As System.Web.UI.WebControls.Literal
    Public WithEvents CategoryIDLabel As System.Web.UI.WebControls.Literal
    Public WithEvents CategoryIDLabel1 As System.Web.UI.WebControls.Literal
    Public WithEvents Discontinued As System.Web.UI.WebControls.Literal
    Public WithEvents DiscontinuedLabel As System.Web.UI.WebControls.Literal
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
    Public WithEvents ProductName As System.Web.UI.WebControls.Literal
    Public WithEvents ProductNameLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ProductsCopyButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsDeleteButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsEditButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsFilterButton As ValraNix.UI.ThemeButton
    Public WithEvents ProductsNewButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsPagination As ValraNix.UI.PaginationShort
    Public WithEvents ProductsRecordControl As ValraNix.UI.Controls.SelectProducts.ProductsRecordControl
    Public WithEvents ProductsRefreshButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsResetButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsSearch As System.Web.UI.WebControls.TextBox
    Public WithEvents ProductsSearchButton As ValraNix.UI.ThemeButton
    Public WithEvents ProductsTitle As System.Web.UI.WebControls.Literal
    Public WithEvents QuantityPerUnit As System.Web.UI.WebControls.Literal
    Public WithEvents QuantityPerUnitLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ReorderLevel As System.Web.UI.WebControls.Literal
    Public WithEvents ReorderLevelLabel As System.Web.UI.WebControls.Literal
    Public WithEvents SupplierID As System.Web.UI.WebControls.Literal
    Public WithEvents SupplierIDLabel As System.Web.UI.WebControls.Literal
    Public WithEvents SupplierIDLabel1 As System.Web.UI.WebControls.Literal
    Public WithEvents UnitPrice As System.Web.UI.WebControls.Literal
    Public WithEvents UnitPriceLabel As System.Web.UI.WebControls.Literal
    Public WithEvents UnitsInStock As System.Web.UI.WebControls.Literal
    Public WithEvents UnitsInStockLabel As System.Web.UI.WebControls.Literal
    Public WithEvents UnitsOnOrder As System.Web.UI.WebControls.Literal
    Public WithEvents UnitsOnOrderLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
#End Region

#Region "Event Handlers"

    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Only a non-empty Enctype overrides the form's encoding; otherwise the form keeps its
        ' default.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If

    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.SetPageFocus()


        ' Authorize is called with an empty string on every request, first-time or postback,
        ' before any data is loaded.
        Authorize("")
        If Not Me.IsPostBack Then

            ' The header text is set only on the first request.
            ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix") ' Shared message
        End If

        ' The hidden field may be absent, hence the Nothing check. It becomes "Y" on an ordinary
        ' postback and "N" on a first request or on a postback whose event target is
        ' ChildWindowPostBack, so client script can tell the two apart.
        Dim clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden = CType(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If (clientSideIsPostBack IsNot Nothing) Then
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                clientSideIsPostBack.Value = "Y"
            Else
                clientSideIsPostBack.Value = "N"
            End If
        End If

        ' Data is loaded on a first request and again when a child window posts back, which
        ' refreshes the list. Other postbacks leave the controls as they are.
        If Not IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            LoadData()
        End If

        Me.Page.Title = Me.GetResourceValue("Title:Select") & " Products"
    End Sub
#End Region

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, _
                                               ByVal recordID As String, _
                                               ByVal columnName As String, _
                                               ByVal fieldName As String, _
                                               ByVal title As String, _
                                               ByVal persist As Boolean, _
                                               ByVal popupWindowHeight As Integer, _
                                               ByVal popupWindowWidth As Integer, _
                                               ByVal popupWindowScrollBar As Boolean) As Object()


        ' Record IDs arrive URL-encoded from the client, so they are decoded first. A Nothing ID
        ' is passed on unchanged.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        Dim value As String = MiscUtils.GetFieldData(tableName, recordID, columnName)

        ' The field text is HTML-encoded because the result is meant for display as HTML.
        value = NetUtils.EncodeStringForHtmlDisplay(value)

        ' The caller expects this layout: title, value, persist, then width before height (the
        ' reverse of the parameter order), then scrollbar and a trailing Nothing. For example,
        ' height 300 and width 500 yield {title, value, persist, 500, 300, scrollbar, Nothing}.
        Dim result() As Object = {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

        Return result
    End Function
    Public Shared Function GetImage_Base(ByVal tableName As String, _
                                               ByVal recordID As String, _
                                               ByVal columnName As String, _
                                               ByVal title As String, _
                                               ByVal persist As Boolean, _
                                               ByVal popupWindowHeight As Integer, _
                                               ByVal popupWindowWidth As Integer, _
                                               ByVal popupWindowScrollBar As Boolean) As Object()

        ' Instead of reading the field, builds an IMG tag whose source asks ExportFieldValue.aspx
        ' for the table, field and record, each attribute-encoded. The record ID is used as
        ' received, without URL decoding.
        Dim value As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + System.Web.HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + System.Web.HttpUtility.HtmlAttributeEncode(recordID) + """/>"

        ' Uses the same seven-element layout as GetRecordFieldValue_Base, with the tag as the
        ' value.
        Dim result() As Object = {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

        Return result
    End Function

    Public Sub SaveData_Base()

        Me.ProductsRecordControl.SaveData()

    End Sub

    Public Sub PreInit_Base()
    End Sub

    Public Shared Function GetAutoCompletionList_ProductsSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A shared method cannot reach the page's own control, so a fresh ProductsRecordControl is
        ' created just to produce the suggestion list.
        Dim table As New ValraNix.UI.Controls.SelectProducts.ProductsRecordControl
        Return table.GetAutoCompletionList_ProductsSearch(prefixText, count)
    End Function

    Public Overloads Sub LoadData_Base()
        Try
            ' A transaction is started only on the first request. The matching EndTransaction in
            ' Finally checks the same condition, so the pair stays balanced whether loading
            ' succeeds or throws. Reloads caused by ChildWindowPostBack therefore run without one.
            If Not Me.IsPostBack Then
                DBUtils.StartTransaction()
            End If

            ' load Products table
            Me.ProductsRecordControl.LoadData()

            ' DataBind runs after loading so that data-binding expressions in the markup see the
            ' loaded values.
            Me.DataBind()
        Catch ex As Exception
            ' Errors are shown to the user as a script alert under a fixed key instead of
            ' propagating.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack Then
                DBUtils.EndTransaction()
            End If
        End Try
    End Sub

    ' Note: Requires reference to Ciloci.Flee.dll
    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim eval As New FormulaEvaluator
        eval.DataSource = dataSourceForEvaluate
        Dim result As Object = eval.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers never receive Nothing.
        If result Is Nothing Then
            Return ""
        End If
        Return result.ToString
    End Function

End Class
' End of class

#End Region
