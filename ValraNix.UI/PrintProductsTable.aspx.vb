#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region


Partial Public Class PrintProductsTable
    Inherits BaseApplicationPage

#Region "Main Functions"

    
    
    
    
    ''' <summary>
    ''' Loads the base page's focus scripts for this page and then applies the on-load focus;
    ''' Page_Load calls this first, before authorization and data loading.
    ''' </summary>
    Public Sub SetPageFocus()
        MyBase.LoadFocusScripts(Me.Page)
        Me.SetFocusOnLoad()
    End Sub

    
    
    
    
    ''' <summary>
    ''' Runs on the first request and on child-window postbacks (see Page_Load); the work happens in
    ''' LoadData_Base.
    ''' </summary>
    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub

    
    
    
    ''' <summary>
    ''' Evaluates a formula against one record through LoadData's sibling EvaluateFormula_Base,
    ''' which turns a Nothing result into an empty string.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    
    
    
    
    ''' <summary>
    ''' Saving goes through SaveData_Base to the products table control's own SaveData.
    ''' </summary>
    Public Overrides Sub SaveData()
        Me.SaveData_Base()
    End Sub

    
    
    
    
    
    
    
    ''' <summary>
    ''' Handles PreInit by running PreInit_Base inside a Try block.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
    Try
        
        Me.PreInit_Base()

    Catch ex As Exception
        Try 
            
       ' Runs only if PreInit_Base throws; the master page is then switched to the SharePoint
       ' master, and any failure of that assignment is swallowed so page setup continues.
       Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
        Catch ex2 As Exception
        
        End Try
    End Try 

        
    End Sub


    
    
    
    ''' <summary>
    ''' Page method callable from client script; it returns a field value for a popup as a
    ''' seven-element array built by GetRecordFieldValue_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    
    
    
    ''' <summary>
    ''' Page method callable from client script; it returns an image tag for a popup, built by
    ''' GetImage_Base in the same seven-element array layout.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    

#End Region

#Region "Event Handlers"






    ''' <summary>
    ''' The base pre-render runs first, and postback registration is done after it.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Me.RegisterPostback()
    End Sub

    
    
    
    Protected Sub RegisterPostback()
        Me.Base_RegisterPostback()
    End Sub

#End Region


#Region "Control Methods"

    Private Sub Base_RegisterPostback()
        
    End Sub
    

            
    
    
    
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
        
        ' Runs during Init so the form's encoding type is set before rendering; an empty or null
        ' Enctype leaves the form's own setting unchanged.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        
    End Sub

    
    
    
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetPageFocus()
        
        
        Me.Authorize("")
        
        
        If Not Me.IsPostBack Then
            
            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
            
        End If
        
        
        ' The hidden field tells client script whether this request was a real postback: "Y" for
        ' an ordinary postback, "N" for the first request or a postback raised by a child window.
        Dim _clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If Not _clientSideIsPostBack Is Nothing Then
            If IsPostBack AndAlso Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                _clientSideIsPostBack.Value = "Y"
            Else
                _clientSideIsPostBack.Value = "N"
            End If
        End If
        
        
        ' Data is reloaded only on the first request or when a child window posts back with the
        ' event target "ChildWindowPostBack"; other postbacks skip the reload.
        If (Not IsPostBack) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            
            Me.LoadData()
            
        End If
        
        Me.Page.Title = "Print Products Table"
    End Sub

    
    
    
    
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        'Decode the recordID value
        If Not IsNothing(recordID) Then
            ' The client sends the ID URL-encoded, so it is decoded before the lookup; a Nothing
            ' ID is passed on unchanged.
            recordID = HttpUtility.UrlDecode(recordID)
        End If
        Dim fieldValue As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The value is HTML-encoded so the popup shows the field's text as text rather than as
        ' markup.
        fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
        ' The array order is title, value, persist, width, height, scrollbar, Nothing; width comes
        ' before height, the reverse of the parameter order.
        Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    
    
    
    
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The ID is decoded and then re-encoded so an already-encoded ID is not encoded twice. For
        ' example, "a%20b" decodes to "a b" and is then encoded to "a+b" in the query string.
        Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.UrlEncode(tableName) & "&Field=" & HttpUtility.UrlEncode(columnName) & "&Record=" & HttpUtility.UrlEncode(HttpUtility.UrlDecode(recordID))
        ' The URL is attribute-encoded before it is placed inside the src attribute.
        Dim fieldValue As String = "<IMG src =""" & HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
        Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    
    
    
    
    Public Sub SaveData_Base()
        Me.ProductsTableControl.SaveData()
    End Sub

    
    
    
    
    
    
    
    Public Sub PreInit_Base()


    End Sub

    
    
    
    
    Public Sub LoadData_Base()

        
        ' The transaction is started and ended under the same non-postback test, so the two calls
        ' stay paired. Any load or bind error is shown as a script alert instead of propagating.
        Try
        If Not Me.IsPostBack Then
            DbUtils.StartTransaction
        End If

        Me.ProductsTableControl.LoadData()
        Me.DataBind()
        Catch ex As Exception
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
        If Not Me.IsPostBack Then

            DbUtils.EndTransaction
        End If
        End Try


    End Sub

    
    
    
    
    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' The evaluator reads its field values from the record passed in as DataSource.
        Dim __FormulaEvaluator As New FormulaEvaluator()
        __FormulaEvaluator.DataSource = dataSourceForEvaluate

        Dim result As Object = __FormulaEvaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers never receive Nothing.
        If (result Is Nothing) Then
            Return ""
        Else
            Return result.ToString()
        End If
    End Function

#End Region

End Class
