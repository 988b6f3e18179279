Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports ValraNix.Business
Imports BaseClasses.Utils
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports System.Data.SqlClient
Imports System.Web.Services

Partial Public Class AddProducts
    Inherits BaseApplicationPage

#Region "Section 1: Do not modify this section."


    ''' <summary>
    ''' Registers the focus scripts on the page before asking for focus on load, so the focus
    ''' request has script to act on; Page_Load calls this first.
    ''' </summary>
    Public Sub SetPageFocus()
        Me.LoadFocusScripts(Me.Page)
        Me.SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Load data into the controls on the page.
    ''' </summary>
    Public Sub LoadData()
        ' Runs on the first request and on a child-window postback (see Page_Load), loading the
        ' record control inside a transaction on the first request only.
        Me.LoadData_Base()
    End Sub

    ''' <summary>
    ''' Turns a formula into display text against the given record; a formula that evaluates to
    ''' Nothing yields an empty string rather than an exception.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function


    ''' <summary>
    ''' Save data from the controls on the page.
    ''' </summary>
    Public Overrides Sub SaveData()
        ' Called by the Save and Save-and-New handlers inside their transaction, and skipped when
        ' the request is a page refresh.
        SaveData_Base()
    End Sub


    ''' <summary>
    ''' If the base pre-init throws, the page falls back to the SharePoint master page path; if
    ''' setting that path also throws, the error is swallowed and the default master page stays in
    ''' effect.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
        Try
            Me.PreInit_Base()

        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex1 As Exception
                'default master page will be used
            End Try
        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Page GetRecordFieldValue event handler.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Exposed as a page web method so client script can fetch one field's value for a popup
        ' without a full postback.
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Page GetImage event handler.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Web method returning popup data whose content is an image tag rather than field text.
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function


    ''' <summary>
    ''' Base pre-render runs first, then the save buttons are registered as postback triggers so
    ''' their clicks post the whole page.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Me.RegisterPostback()
    End Sub


    Protected Sub RegisterPostback()
        Base_RegisterPostback()
    End Sub
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        CancelButton_Click_Base(sender, args)
    End Sub

    Public Sub SaveAndNewButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        SaveAndNewButton_Click_Base(sender, args)
    End Sub

    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        SaveButton_Click_Base(sender, args)
    End Sub


#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Returns popup data as an array: title, HTML-encoded field content, persist flag, then width
    ''' before height (the reverse of the parameter order), then the scrollbar flag.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            ' The record ID arrives URL-encoded from the client, so it is decoded before the
            ' lookup; a missing ID is passed on unchanged.
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim content As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' Field text is HTML-encoded so stored markup shows as text in the popup instead of being
        ' rendered.
        content = NetUtils.EncodeStringForHtmlDisplay(content)
        Dim values(6) As Object
        values(0) = title
        values(1) = content
        values(2) = persist
        values(3) = popupWindowWidth
        values(4) = popupWindowHeight
        values(5) = popupWindowScrollBar
        Return values
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim content As String
        Dim values As Object()
        ' The image is served by ExportFieldValue.aspx; table, field and record are
        ' attribute-encoded so they cannot break out of the src attribute, and the record ID is
        ' not URL-decoded here.
        content = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ReDim values(6)
        values(0) = title
        values(1) = content
        values(2) = persist
        values(3) = popupWindowWidth
        values(4) = popupWindowHeight
        values(5) = popupWindowScrollBar
        Return values
    End Function

    ''' <summary>
    ''' All field values come from the single record control on the page.
    ''' </summary>
    Public Sub SaveData_Base()
        Me.ProductsRecordControl.SaveData()
    End Sub

    Public Sub PreInit_Base()
    End Sub

    ''' <summary>
    ''' A transaction is opened only on the first request, and the Finally block closes it under the
    ''' same condition, so each start is paired with an end even when loading fails.
    ''' </summary>
    Public Sub LoadData_Base()
        Try
            If Not Me.IsPostBack Then
                DbUtils.StartTransaction()
            End If
            Me.ProductsRecordControl.LoadData()
            Me.DataBind()
        Catch ex As Exception
            ' Load errors are shown to the user as a script alert rather than propagated, so the
            ' page still renders.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
        evaluator.DataSource = dataSourceForEvaluate
        Dim resultObj As Object = evaluator.Evaluate(formula)
        If resultObj Is Nothing Then
            Return ""
        End If
        Return resultObj.ToString()
    End Function

    ''' <summary>
    ''' With a Target query value the popup window is closed; without one the user is sent back to
    ''' the previous page. If reading the query string fails, an alert is shown and no navigation
    ''' happens.
    ''' </summary>
    Public Sub CancelButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Dim shouldRedirect As Boolean = True
        Dim target As String = Nothing
        Try
            target = Me.Page.Request.QueryString("Target")
            If target IsNot Nothing Then
                shouldRedirect = False
            End If
        Catch ex As Exception
            shouldRedirect = False
            Me.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
        If shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.CloseWindow(True)
        End If
    End Sub

    Public Sub SaveAndNewButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        ' After saving, the page reloads itself empty so another product can be entered.
        Dim url As String = "../Products/AddProducts.aspx"
        Dim shouldRedirect As Boolean = True
        Dim target As String = Nothing
        Try
            DbUtils.StartTransaction()
            If Not Me.IsPageRefresh Then
                ' Skipping the save on a page refresh keeps a resubmitted form from inserting the
                ' same record twice.
                Me.SaveData()
            End If
            url = Me.ModifyRedirectUrl(url, "", False)
            ' The commit comes after the redirect URL is built, so a failure in either step rolls
            ' back the save.
            Me.CommitTransaction(sender)
        Catch ex As Exception
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        If shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            ' The redirect sits outside the Try so the thread abort raised by Response.Redirect is
            ' not caught as a save failure and rolled back.
            Me.Response.Redirect(url)
        ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.CloseWindow(True)
        End If
    End Sub

    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        ' Same flow as Save-and-New, but a successful save goes to the product list page.
        Dim url As String = "../Products/SelectProducts.aspx"
        Dim shouldRedirect As Boolean = True
        Dim target As String = Nothing
        Try
            DbUtils.StartTransaction()
            If Not Me.IsPageRefresh Then
                Me.SaveData()
            End If
            url = Me.ModifyRedirectUrl(url, "", False)
            Me.CommitTransaction(sender)
        Catch ex As Exception
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        If shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.Response.Redirect(url)
        ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.CloseWindow(True)
        End If
    End Sub

#End Region

#Region "Handlers for page level events"

    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' The form encoding is overridden only when the page supplies one, for example for file
        ' uploads.
        If (Not System.String.IsNullOrEmpty(Enctype)) Then
            Page.Form.Enctype = Enctype
        End If
        AddHandler CancelButton.Button.Click, AddressOf CancelButton_Click
        AddHandler SaveAndNewButton.Button.Click, AddressOf SaveAndNewButton_Click
        ' Before the server Click, the client onclick calls SubmitHRefOnce with the localized
        ' Txt:SaveRecord text.
        SaveAndNewButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")
        AddHandler SaveButton.Button.Click, AddressOf SaveButton_Click
        SaveButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")
    End Sub

    Private Sub Base_RegisterPostback()
        ' The buttons are located by ID anywhere in the control tree because they sit inside
        ' nested controls.
        RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveAndNewButton"))
        RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveButton"))
    End Sub

    ''' <summary>
    ''' Page level Load event for source file to perform page specific control initializations and 
    ''' to load the data from controls from database
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetPageFocus()
        ' Authorization runs before any data is loaded.
        Me.Authorize("")
        If (Not Me.IsPostBack) Then
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If
        ' The hidden field tells client script whether this is an ordinary postback ("Y") or a
        ' first load or child-window postback ("N").
        Dim host As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If (Not (host Is Nothing)) Then
            If (Me.IsPostBack = True AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack") Then
                host.Value = "Y"
            Else
                host.Value = "N"
            End If
        End If
        ' Data is loaded only on the first request or when a child window posts back; other
        ' postbacks keep the values the user typed.
        If (Not IsPostBack OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack")) Then
            Me.LoadData()
        End If
        Me.Page.Title = GetResourceValue("Title:Add") & " Products"
    End Sub

#End Region
End Class
