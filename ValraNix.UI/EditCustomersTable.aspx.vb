Option Strict On
Option Explicit On

#Region "Imports statements"

Imports System
Imports System.Web.UI
Imports System.Web
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls

#End Region

#Region "Section 1: Do not modify this section."

Partial Public Class EditCustomersTable
        Inherits BaseApplicationPage

#Region "Shortcut functions"

    ''' <summary>
    ''' Loads the focus scripts into the page first, so the focus request made by SetFocusOnLoad on
    ''' the next line has scripts to act on.
    ''' </summary>
    Public Overloads Sub SetPageFocus()
        LoadFocusScripts(Page)
        Me.SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Page_Load calls this on the first request and on a child-window postback; the work is done
    ''' in LoadData_Base.
    ''' </summary>
    Public Overloads Sub LoadData()
        ' This sub is defined in the this file and calls the function LoadData_Base.
        Me.LoadData_Base()
    End Sub 'LoadData

    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        ' This function defined in the this file and calls the function EvaluateFormula_Base.
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Saves through SaveData_Base, which passes the save to the customers table control.
    ''' </summary>
    Public Overrides Sub SaveData()
        ' This sub is defined in the this file and calls the function SaveData_Base.
        Me.SaveData_Base()
    End Sub

    ''' <summary>
    ''' Runs on PreInit, before the master page is applied, which is the stage where the master page
    ''' file can still be changed.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

        Try
            PreInit_Base()
        Catch ex As Exception
            ' Fall back to the master page used when the site is hosted inside another application.
            Try
                ' Runs only if PreInit_Base throws; the empty inner Catch ignores any failure to
                ' switch the master page, so PreInit itself never raises.
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex2 As Exception
            End Try
        End Try

    End Sub


#End Region

#Region "WebMethods"

    ''' <summary>
    ''' Page method that client script can call; the array it returns comes from
    ''' GetRecordFieldValue_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Page method that returns popup data whose content is an image tag, built by GetImage_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Page method that returns auto-completion suggestions for the customers search box.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_CustomersSearch_Base(prefixText, count)
    End Function


#End Region

#Region "Helper Functions"

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        ' Runs after the base PreRender, so the registration happens once the page's controls are
        ' ready to render.
        Me.RegisterPostback()
    End Sub

    Protected Overloads Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

#End Region

End Class

#End Region

#Region "Section 2: It is recommended that you do not modify this section."

Namespace Controls.EditCustomersTable

    Public Class CustomersTableControlRow
        Inherits BaseCustomersTableControlRow

    End Class

    Public Class CustomersTableControl
        Inherits BaseCustomersTableControl

    End Class
End Namespace

#End Region

#Region "Section 3: Do not modify this section."

#Region "Section 4: This section contains helper  functions used by this page."

Partial Public Class EditCustomersTable

    ''' <summary>
    ''' Copies the page's Enctype to the form during Init, but only when it is non-empty, so an
    ''' empty value leaves the form's default encoding as it is.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If Not String.IsNullOrEmpty(Enctype) Then
            Me.Page.Form.Enctype = Enctype
        End If
    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetPageFocus()
        ' Checked on every request, before any data is loaded.
        Authorize("")

        If Not Me.IsPostBack Then
            ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        ' The hidden field is optional; when it is not found, no flag is set.
        Dim clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden = CType(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If clientSideIsPostBack IsNot Nothing Then
            ' Sets the flag to "Y" only for an ordinary postback; on the first request and on a
            ' "ChildWindowPostBack" it is set to "N".
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                clientSideIsPostBack.Value = "Y"
            Else
                clientSideIsPostBack.Value = "N"
            End If
        End If

        ' Data loads on the first GET, and again when the event target is "ChildWindowPostBack";
        ' any other postback keeps the state the controls already have.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            LoadData()
        End If

        Me.Page.Title = GetResourceValue("Title:Edit") & " Customers Table"
    End Sub

    ''' <summary>
    ''' Shared, so it needs no page instance; the record ID arrives URL-encoded and is decoded
    ''' before the lookup.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If (Not IsNothing(recordID)) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If

        Dim fieldValue As String
        fieldValue = MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The value is HTML-encoded because the client shows it as markup in a popup.
        fieldValue = NetUtils.EncodeStringForHtmlDisplay(fieldValue)
        ' The order of the array is fixed for the client: title, value, persist, width, height,
        ' scrollbar, then Nothing; width comes before height even though the parameters take
        ' height first.
        Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim fieldValue As String
        If (Not IsNothing(recordID)) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If
        ' The ID is decoded, then encoded again for the URL, e.g. "a%2Fb" becomes "a/b" and then
        ' "a%2fb"; the table and column names are also encoded so the query string stays well
        ' formed.
        fieldValue = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" + HttpUtility.UrlEncode(tableName) + "&Field=" + HttpUtility.UrlEncode(columnName) + "&Record=" + HttpUtility.UrlEncode(recordID) + """/>"
        Return New Object() {title, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function


    Public Sub SaveData_Base()
        ' This sub calls the SaveData subs on each contained control.
        Me.CustomersTableControl.SaveData()
    End Sub


    Public Sub PreInit_Base()
    End Sub

    Public Shared Function GetAutoCompletionList_CustomersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A shared method has no page, so a new control instance handles the lookup instead of the
        ' page's own control.
        Return New Global.ValraNix.UI.Controls.EditCustomersTable.CustomersTableControl().GetAutoCompletionList_CustomersSearch(prefixText, count)
    End Function

    Public Sub LoadData_Base()
        ' This sub calls the LoadData of each contained controls.  The contained controls are then
        '  responsible for loading their data.

        Try
            ' A transaction is opened only on the first request; the Finally block checks the same
            ' condition, so each transaction that is started is also ended.
            If (Not Me.IsPostBack) Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If

            Me.CustomersTableControl.LoadData()

            ' Binding runs after the control has loaded, so data-binding expressions see the
            ' loaded records.
            Me.DataBind()

        Catch ex As Exception
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            ' Runs even when loading fails, so a transaction opened on the first request is never
            ' left open.
            If (Not Me.IsPostBack) Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Evaluates the formula against the given record; a Nothing result becomes "", so callers
    ''' always get a string.
    ''' </summary>
    Private Function EvaluateFormula_Base(formula As String, dataSourceForEvaluate As BaseRecord) As String
        Dim formulaEvaluator As New FormulaEvaluator()
        formulaEvaluator.DataSource = dataSourceForEvaluate
        Dim result As Object = formulaEvaluator.Evaluate(formula)
        If result Is Nothing Then
            Return ""
        Else
            Return result.ToString()
        End If
    End Function

End Class

#End Region

#End Region
