#Region "Namespaces"

Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.Security

#End Region

#Region "Section 1: Begin Class"

Partial Public Class SelectCategories
    Inherits BaseApplicationPage

    ''' <summary>
    ''' Runs at PreInit, before the master page is fixed; if PreInit_Base throws, it tries to point
    ''' the master at a set file instead, and any failure of that attempt is swallowed too.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit

        Try
            PreInit_Base()
        Catch err As Exception
            ' now, try setting the mastepage
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex As Exception
            End Try
        End Try
    End Sub
#End Region

#Region "Section 2: Include Base Methods"

    ''' <summary>
    ''' Called first in Page_Load; the focus scripts are registered before focus-on-load is
    ''' requested.
    ''' </summary>
    Public Sub SetPageFocus()
        LoadFocusScripts(Me.Page)
        SetFocusOnLoad()
    End Sub

    ' to customize, create a override in the Custom_Methods section below
    Protected Sub RegisterPostback()
        ' Reached from BasePage_PreRender, after the base pre-render has run.
        Base_RegisterPostback()

    End Sub

#End Region

    ''' <summary>
    ''' Page_Load calls this only on the first request or when __EVENTTARGET is ChildWindowPostBack;
    ''' other postbacks keep the state posted back by the controls.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Returns the evaluator's result as text, or an empty string when it yields Nothing.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim Result As String

        Result = EvaluateFormula_Base(formula, dataSourceForEvaluate)

        Return Result
    End Function

    ''' <summary>
    ''' Saving is done by the page's record control.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    ''' <summary>
    ''' Page method callable from client script; the array order is title, HTML-encoded value,
    ''' persist, width, height, scrollbar, Nothing, so width comes before height although the
    ''' parameters take height first.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Returns the same seven-slot array as GetRecordFieldValue, but the value slot holds an IMG
    ''' tag that points at ExportFieldValue.aspx instead of the field text.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Serves auto-completion for the categories search box; prefixText and count go to the record
    ''' control unchanged.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_CategoriesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_CategoriesSearch_Base(prefixText, count)
    End Function

#Region "Section 3: Page_Load Handlers"

    ''' <summary>
    ''' Runs at Init, so a non-empty Enctype is on the form before rendering; a null or empty one
    ''' leaves the form's own setting.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetPageFocus()
        Authorize("")
        If (Not IsPostBack) Then
            ' The header text is set only on the first request.
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        ' Set a hidden field so that it can be read by the onevent javascript
        ' function in order to run in non-postback mode.
        Dim hiddenIsPostBack As HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), HtmlInputHidden)
        If (hiddenIsPostBack IsNot Nothing) Then
            ' An ordinary postback gives "Y"; a first request, or a postback whose __EVENTTARGET
            ' is ChildWindowPostBack, gives "N", which are the same cases in which LoadData runs
            ' below.
            If (Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack") Then
                hiddenIsPostBack.Value = "Y"
            Else
                hiddenIsPostBack.Value = "N"
            End If
        End If

        ' If there is postback data, the dependent dropdownlist event handlers will automatically
        ' fire between Init and Load, and the following load_data call can be skipped.
        If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
            LoadData()
        End If

        ' The title is the "Title:Select" resource text followed by " Categories".
        Me.Page.Title = Me.GetResourceValue("Title:Select") & " Categories"
    End Sub

#End Region

#Region "Section 4: Custom Methods"

#Region "Section 5: Other Methods"


#End Region

#Region "Section 6: Helper Methods"


#End Region

#Region "Section 7: Base Methods"

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)

        MyBase.BasePage_PreRender(sender, e)
        ' The base pre-render runs first, then RegisterPostback.
        RegisterPostback()
    End Sub
    Private Sub Base_RegisterPostback()

    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' A null recordID is passed on as is; otherwise it is URL-decoded before the lookup.
        If (Not IsNothing(recordID)) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If
        Dim value As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is HTML-encoded so the client can insert it as markup without it being
        ' read as tags.
        value = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(value)
        Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Table, column and record are each attribute-encoded for the quoted src; here recordID is
        ' not URL-decoded as it is in GetRecordFieldValue_Base.
        Dim value As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" + HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + HttpUtility.HtmlAttributeEncode(recordID) + """/>"
        Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Sub SaveData_Base()
        CategoriesRecordControl.SaveData()
    End Sub

    Public Sub PreInit_Base()
    End Sub

    Public Shared Function GetAutoCompletionList_CategoriesSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A shared method has no page instance, so a new control is built just to run its search.
        Dim rc As Global.ValraNix.UI.Controls.SelectCategories.CategoriesRecordControl = New Global.ValraNix.UI.Controls.SelectCategories.CategoriesRecordControl
        Return rc.GetAutoCompletionList_CategoriesSearch(prefixText, count)
    End Function

    Public Sub LoadData_Base()
        ' On a first request the load runs inside a transaction that the Finally block ends even
        ' when loading fails; postbacks load without one.
        Try
            If (Not Me.IsPostBack) Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If
            Me.CategoriesRecordControl.LoadData()
            ' DataBind runs after the record control has loaded, so bindings see the loaded
            ' record.
            Me.DataBind()
        Catch ex As Exception
            ' Errors do not propagate; the exception message is shown to the user as a script
            ' alert.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If (Not Me.IsPostBack) Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try
    End Sub


    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

        Dim evaluator As FormulaEvaluator = New FormulaEvaluator
        evaluator.DataSource = dataSourceForEvaluate
        Dim resultObj As Object = evaluator.Evaluate(formula)

        ' A Nothing result becomes an empty string rather than failing on ToString.
        If (resultObj Is Nothing) Then
            Return ""
        End If

        Return resultObj.ToString()
    End Function

#End Region

End Class
#End Region
