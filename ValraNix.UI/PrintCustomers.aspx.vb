#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports ValraNix.Business
Imports ValraNix.Data

Imports ValraNix.UI.Controls.PrintCustomers

#End Region

  
  
Partial Public Class PrintCustomers
        Inherits ValraNix.UI.BaseApplicationPage
#Region "Section 1: Do not modify this section."

    ''' <summary>
    ''' Page_Load calls this first on every request, including postbacks; the focus scripts are
    ''' loaded before the focus request is made.
    ''' </summary>
    Public Sub SetPageFocus()

        LoadFocusScripts(Me.Page)
        
        SetFocusOnLoad()

    End Sub

    ''' <summary>
    ''' Thin wrapper over LoadData_Base; Page_Load calls it only on the first request or when the
    ''' event target is "ChildWindowPostBack".
    ''' </summary>
    Public Sub LoadData()

        ' Load data from the database.
        LoadData_Base()

    End Sub

    ''' <summary>
    ''' Delegates to EvaluateFormula_Base, so a formula that evaluates to Nothing comes back as an
    ''' empty string.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    ''' <summary>
    ''' PreInit_Base has an empty body, so the Catch branch is reached only if that call throws; any
    ''' failure while setting the master page there is swallowed so page setup continues.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
        ' Evalutate whether a master page is used during the generation of this page
        Try
            PreInit_Base()
        Catch ex As Exception
            ' Set master page
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Page method callable from client script that returns seven elements: title, encoded field
    ''' value, persist flag, width, height, scroll flag and Nothing; width comes before height in
    ''' the array, the reverse of the parameter order.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, _
                ByVal columnName As String, ByVal fieldName As String, _
                ByVal title As String, ByVal persist As Boolean, _
                ByVal popupWindowHeight As Integer, _
                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName,  _
                recordID, columnName , fieldName, title, persist, _
                popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Same array layout as GetRecordFieldValue, but the second element is an IMG tag pointing at
    ''' ExportFieldValue.aspx instead of the field's text.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, _
                ByVal columnName As String, _
                ByVal title As String, ByVal persist As Boolean, _
                ByVal popupWindowHeight As Integer, _
                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName,  _
                recordID, columnName, title, persist, _
                popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' The base PreRender runs first, then the postback registration; Base_RegisterPostback has an
    ''' empty body, so that call adds nothing to the page.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        ' Call the base page PreRender event.
        MyBase.BasePage_PreRender(sender, e)

        ' Register the event to send a postback so that the search form stays intact.
        RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        ' Used for search forms to send a postback to resend the search results

        ' This call adds the code to the page that will generate the postback.
        Base_RegisterPostback()
    End Sub


    ''' <summary>
    ''' Runs on Init and copies a non-empty Enctype from the base page to the form; when it is null
    ''' or empty, the form keeps its own value.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        If Not String.IsNullOrEmpty(MyBase.Enctype) Then
            Me.Page.Form.Enctype = MyBase.Enctype
        End If
    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Per request the order is focus scripts, authorization, a first-request resource lookup, the
    ''' client-side postback flag, conditional data loading, then the title.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SetPageFocus()
        Authorize("")


        If Not IsPostBack Then
            ' The header text is read from the ValidationSummaryHeaderText resource only on the
            ' first request.
            ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
            

        End If

        Dim clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden
        ' The hidden field is searched for anywhere in the control tree; if it is absent, the flag
        ' is simply not set.
        clientSideIsPostBack = CType(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If Not (clientSideIsPostBack Is Nothing) Then
            ' "Y" marks an ordinary postback; the first load and postbacks raised by a child
            ' window both get "N".
            If Me.IsPostBack AndAlso Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                clientSideIsPostBack.Value = "Y"
            Else
                clientSideIsPostBack.Value = "N"
            End If
        End If


        ' Data is loaded on the first request or on a child-window postback; other postbacks skip
        ' loading here.
        If Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            LoadData()
        End If

        Page.Title = "Print Customers"

        
            
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
                ByVal columnName As String, ByVal fieldName As String, _
                ByVal title As String, ByVal persist As Boolean, _
                ByVal popupWindowHeight As Integer, _
                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' The record ID is URL-decoded unless it is Nothing, in which case it goes to GetFieldData
        ' unchanged.
        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If
        Dim fieldValue As String
        fieldValue = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

        ' The field text is passed through EncodeStringForHtmlDisplay before it is returned; the
        ' seventh element is always Nothing.
        Return (New Object() {title, _
                BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue), _
                persist, _
                popupWindowWidth, _
                popupWindowHeight, _
                popupWindowScrollBar, _
                Nothing})

    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
                ByVal columnName As String, _
                ByVal title As String, ByVal persist As Boolean, _
                ByVal popupWindowHeight As Integer, _
                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' Each value is attribute-encoded into the src; for example, table Customers, column Photo
        ' and record 5 give ../Shared/ExportFieldValue.aspx?Table=Customers&Field=Photo&Record=5.
        Dim fieldValue As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"

        Return (New Object() {title, _
                        fieldValue, _
                persist, _
                popupWindowWidth, _
                popupWindowHeight, _
                popupWindowScrollBar, _
                Nothing})

    End Function

    Public Sub SaveData_Base()
        ' Saving is handed entirely to the record control.
        Me.CustomersRecordControl.SaveData()

    End Sub

    Public Sub PreInit_Base()
    End Sub

    ''' <summary>
    ''' Loads the record control, then data-binds the whole page; any exception is shown to the user
    ''' as a JavaScript alert with its message instead of propagating.
    ''' </summary>
    Public Sub LoadData_Base()

        Try
            ' A transaction is opened only on the first request; postbacks, including child-window
            ' postbacks, load without one.
            If Not Me.IsPostBack Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If

            
            ' Load data from each DataController

            ' Load the data in the table.
            Me.CustomersRecordControl.LoadData()
            ' Bind the table data to the controls on the page.
            Me.DataBind()
       
        Catch ex As Exception
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            ' This test matches the one that opened the transaction, so EndTransaction runs
            ' exactly when StartTransaction did, even after an exception.
            If Not Me.IsPostBack Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' A new FormulaEvaluator is built for each call with the given record as its data source; a
    ''' Nothing result becomes an empty string, and anything else is converted with ToString.
    ''' </summary>
    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim evaluator As FormulaEvaluator
        evaluator = New FormulaEvaluator()

        evaluator.DataSource = dataSourceForEvaluate
        Dim objectResult As Object
        objectResult = evaluator.Evaluate(formula)
        If (objectResult Is Nothing) Then
            Return ""
        End If

        Return objectResult.ToString()
    End Function


#End Region

  
End Class
  
