Imports System
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.MiscUtils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI.WebControls
Imports ValraNix.Business
Imports ValraNix.Data
Imports ValraNix.UI.Controls.SearchAndShowCustomersTable
Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine

Public Partial Class SearchAndShowCustomersTable
        Inherits BaseApplicationPage

#Region "Section 1: Do not modify this section."

    ''' <summary>
    ''' Registers focus scripts on the page before asking for focus on load. Page_Load calls this
    ''' first on every request, postbacks included.
    ''' </summary>
    Public Sub SetPageFocus()
        ' Load focus script when the page is loaded
        LoadFocusScripts(Page)
        SetFocusOnLoad()
    End Sub



    ''' <summary>
    ''' Page_Load calls this wrapper to reload data. The transaction and error handling live in
    ''' LoadData_Base.
    ''' </summary>
    Public Sub LoadData()
        ' Load data from the database into the input controls on the form.
        LoadData_Base()

    End Sub

    ''' <summary>
    ''' Delegates to EvaluateFormula_Base, which yields an empty string when the formula evaluates
    ''' to Nothing.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' Evaluate the formula and return the result.
        return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    Public Overrides Sub SaveData()
        ' Save data from the input controls to the database.
        SaveData_Base()
    End Sub


    ''' <summary>
    ''' If PreInit_Base throws, the page falls back to a fixed master page file.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.PreInit
        ' Fall back to the default master page if the page setup fails.
        Try
            PreInit_Base()
        Catch err As System.Exception
            ' The inner Try discards any error from assigning the master page, so no exception
            ' escapes PreInit from here.
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch
            End Try
        End Try
        
    End Sub

    ''' <summary>
    ''' Page method callable from client script. Both the field lookup and the image lookup return
    ''' the same positional array layout.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, _
            ByVal recordID As String, ByVal columnName As String, _
            ByVal fieldName As String, ByVal title As String, _
            ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
            ByVal popupWindowWidth As Integer, _
            ByVal popupWindowScrollBar As Boolean) As Object()
        ' Return the value for a specific record field.
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, _
            title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, _
            ByVal recordID As String, ByVal columnName As String, _
            ByVal title As String, _
            ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
            ByVal popupWindowWidth As Integer, _
            ByVal popupWindowScrollBar As Boolean) As Object()
        ' Return the image that is stored in the specified field and record.
        Return GetImage_Base(tableName, recordID, columnName, title, persist, _
            popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Runs on Init, before Load, so the form encoding is in place before any control renders.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Init
        ' Set the encoding type of the form if one is given.

        If Not String.IsNullOrEmpty(Enctype) Then
            Page.Form.Enctype = Enctype
        End If
    End Sub


    ''' <summary>
    ''' Base pre-render work runs first, then the postback registration, which reaches the empty
    ''' Base_RegisterPostback.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object,  ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)

        ' Register postback.
        RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Static page method with no page instance. The _Base version builds a fresh table control to
    ''' answer.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_CustomersSearch_Base(prefixText, count)
    End Function

#End Region

#Region "Section 2: You can modify the methods in this section."

    Private Sub Base_RegisterPostback()
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Load
        ' Focus setup and authorization run on every request, before any data is loaded.
        SetPageFocus()
        Authorize("")

        If Not Me.IsPostBack Then
            ' Header text is only set on the first request, since view state carries it across
            ' postbacks.
            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        Dim clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden = _
            CType(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        ' The hidden field is optional; without it this flag step is skipped.
        If clientSideIsPostBack IsNot Nothing Then
            ' Sets "Y" for ordinary postbacks and "N" for the first load or a postback raised as
            ' ChildWindowPostBack, so the client can tell them apart.
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                clientSideIsPostBack.Value = "Y"
            Else
                clientSideIsPostBack.Value = "N"
            End If
        End If

        ' Data is reloaded on the first request and on a ChildWindowPostBack; other postbacks keep
        ' the controls' current state.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            LoadData()
        End If

        ' The title is a localized prefix followed by a fixed English suffix.
        Me.Page.Title = GetResourceValue("Title:Search") & " and Show Customers Table"
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, _
            ByVal recordID As String, ByVal columnName As String, _
            ByVal fieldName As String, ByVal title As String, _
            ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
            ByVal popupWindowWidth As Integer, _
            ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record ID is URL-decoded before the lookup; a Nothing ID skips decoding and is
        ' passed on as is.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' Field data is HTML-encoded because the result is returned as markup content.
        content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

        ' Declares seven slots, 0 to 6. Slots 0 to 5 carry title, content, persist, width, height
        ' and scrollbar, and slot 6 stays Nothing. Width precedes height here, the reverse of the
        ' parameter order.
        Dim values(6) As Object
        values(0) = title
        values(1) = content
        values(2) = persist
        values(3) = popupWindowWidth
        values(4) = popupWindowHeight
        values(5) = popupWindowScrollBar
        Return values
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, _
            ByVal recordID As String, ByVal columnName As String, _
            ByVal title As String, _
            ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
            ByVal popupWindowWidth As Integer, _
            ByVal popupWindowScrollBar As Boolean) As Object()
        Dim content As String
        Dim values As Object()
        ' No database read happens here. The content is an IMG tag whose src points at the shared
        ' export page, with table, column and record attribute-encoded. For example, table
        ' Customers gives ../Shared/ExportFieldValue.aspx?Table=Customers&Field=...&Record=....
        content = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"

        ' Same seven-slot layout as GetRecordFieldValue_Base, so a caller can treat both results
        ' alike.
        ReDim values(6)
        values(0) = title
        values(1) = content
        values(2) = persist
        values(3) = popupWindowWidth
        values(4) = popupWindowHeight
        values(5) = popupWindowScrollBar
        Return values
    End Function

    Public Sub SaveData_Base()
        Me.CustomersTableControl.SaveData()
    End Sub

    Public Sub PreInit_Base()
    End Sub

    Public Shared Function GetAutoCompletionList_CustomersSearch_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' The method is shared, so a new control is constructed rather than using the page's own
        ' instance.
        Dim customersControl As New Global.ValraNix.UI.Controls.SearchAndShowCustomersTable.CustomersTableControl()
        Return customersControl.GetAutoCompletionList_CustomersSearch(prefixText, count)
    End Function

    ' Load the database values.
    Public Sub LoadData_Base()
        ' The transaction only opens on the first request. On a ChildWindowPostBack, data loads
        ' without one.
        Try
            If Not Me.IsPostBack Then
              DbUtils.StartTransaction()
            End If

                ' The table control loads first, then DataBind binds the whole page.
                Me.CustomersTableControl.LoadData()
            Me.DataBind()
        Catch ex As Exception
            ' Errors do not propagate; they surface as a script alert carrying the exception
            ' message.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            ' This repeats the IsPostBack test used at the start, so EndTransaction pairs with
            ' StartTransaction even when loading fails.
            If Not Me.IsPostBack Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' Each call gets a new evaluator bound to the given record.
        Dim fev As FormulaEvaluator = New FormulaEvaluator()
        fev.DataSource = dataSourceForEvaluate

        Dim result As Object = fev.Evaluate(formula)

        ' A Nothing result becomes an empty string, so callers always receive a string.
        If result Is Nothing then
           Return ""
        End If

        Return result.ToString()
    End Function

#End Region

End Class
