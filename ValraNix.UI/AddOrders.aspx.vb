Imports System
Imports ValraNix.UI.Controls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls

#Region "Code Customization Instructions"

' This is the code-behind class for the AddOrders Add page.
' This page is used to add a single new record to the Orders table.
'
' There are two ways you can customize the behavior of this web page:
'
'  1) By adding your code to this file (AddOrders.aspx.vb)
'
'  2) By making changes in the aspx file (AddOrders.aspx)
'
' There are several techniques you can use in the aspx file.
' For example, you can add view controls for different roles,  modify the
' layout of the components, add extra components, change the validation or remove
' any of the existing components.
'
'   To hide a field control, you can set it's Visible property to false in code
'   or add the Visible="false" attribute on the control's tag in the aspx.
'
'   You can add your own content in the aspx file outside of the field tags provided.
'

#End Region


''' <summary>
''' Runs the page that adds a single Orders record and returns to the caller afterwards. Init
''' attaches the button click handlers, and Load checks authorization, sets a hidden postback flag
''' and loads data only on the first request or on a child-window postback. The save handlers wrap
''' SaveData in a transaction, then commit, or roll back and show a script alert on error. When the
''' query string carries Target, the page closes the popup instead of redirecting back, after
''' registering a script with the new record's ID and display value. The public members delegate to
''' the matching _Base methods.
''' </summary>
Public Class AddOrders
    Inherits BaseApplicationPage

#Region "Control Methods"

    ''' <summary>
    ''' Page_Load calls this first, so the focus scripts are registered on every request, including
    ''' postbacks.
    ''' </summary>
    Public Sub SetPageFocus()
        Me.LoadFocusScripts(Me.Page)
        Me.SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Page_Load calls this only on the first request or on a ChildWindowPostBack, so ordinary
    ''' postbacks keep the values the user posted.
    ''' </summary>
    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub

    ''' <summary>
    ''' The Save handler uses this to turn a Formula query-string value into the text sent back to
    ''' the opener.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' Both save handlers call this inside their transaction, and they skip it when IsPageRefresh
    ''' is set.
    ''' </summary>
    Public Overrides Sub SaveData()
        Me.SaveData_Base()
    End Sub

    ''' <summary>
    ''' If PreInit_Base throws, the handler falls back to the SharePoint master page. A failure
    ''' while setting it is also swallowed, so no exception ever leaves PreInit.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            Me.PreInit_Base()
        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
                ' If control is being loaded into Sharepoint, then Master page will have been rendered read only - so will get error on setting Master page in catch block
            Catch ex2 As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' As a WebMethod, this can be called from client script without a postback. It returns the
    ''' seven-item array built by GetRecordFieldValue_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' This is the client-callable entry point that returns an image tag for a field, in the same
    ''' seven-item array shape.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' The base PreRender runs first, and then the save buttons are registered as postback triggers
    ''' on every render.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Me.RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        Me.Base_RegisterPostback()
    End Sub


    ''' <summary>
    ''' These click handlers have no Handles clause. Page_InitializeEventHandlers attaches them to
    ''' the inner Button of each ThemeButton.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.CancelButton_Click_Base(sender, args)
    End Sub


    Public Sub SaveAndNewButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.SaveAndNewButton_Click_Base(sender, args)
    End Sub


    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.SaveButton_Click_Base(sender, args)
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' This runs on Init, before Load, so the click handlers exist before postback events are
    ''' raised. When Enctype is set it is copied to the form, and both save buttons get a client
    ''' onclick that calls SubmitHRefOnce with the localized save text.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        AddHandler Me.CancelButton.Button.Click, AddressOf CancelButton_Click
        AddHandler Me.SaveAndNewButton.Button.Click, AddressOf SaveAndNewButton_Click
        Me.SaveAndNewButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")
        AddHandler Me.SaveButton.Button.Click, AddressOf SaveButton_Click
        Me.SaveButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")
    End Sub

    ''' <summary>
    ''' The controls are found by ID anywhere in the page's control tree, so the buttons can sit
    ''' inside nested containers.
    ''' </summary>
    Private Sub Base_RegisterPostback()

        RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveAndNewButton"))
        RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveButton"))
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetPageFocus()

        ' The authorization check runs before any record data is loaded.
        Authorize("")

        ' The validation header text is set only on the first request.
        If Not Me.IsPostBack Then
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        ' The hidden field reads "Y" for an ordinary postback. It reads "N" on the first load or
        ' when __EVENTTARGET is ChildWindowPostBack, which matches the cases where LoadData runs
        ' below.
        Dim _clientSideIsPostBackInputHidden As System.Web.UI.HtmlControls.HtmlInputHidden = CType(FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If _clientSideIsPostBackInputHidden IsNot Nothing Then
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                _clientSideIsPostBackInputHidden.Value = "Y"
            Else
                _clientSideIsPostBackInputHidden.Value = "N"
            End If
        End If
        ' A ChildWindowPostBack reloads the record control, so changes made in a popup show up in
        ' this form.
        If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
            Me.LoadData()
        End If

        ' The title is rebuilt on every request from the localized Title:Add text followed by "
        ' Orders".
        Me.Page.Title = Me.GetResourceValue("Title:Add") & " Orders"

    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' The record ID is URL-decoded, the column value is read and then HTML-encoded for display.
    ''' The returned array holds title, content, persist, width, height, scrollbar and Nothing in
    ''' that order. Width comes before height even though the parameters list height first, so the
    ''' client reader depends on this order.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName as String, ByVal fieldName as String, ByVal title as String, ByVal persist as Boolean, ByVal popupWindowHeight as Integer, ByVal popupWindowWidth as Integer, ByVal popupWindowScrollBar as Boolean) As Object()
        If Not(IsNothing(recordID)) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        Dim result As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        result = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(result)

        Return New Object(6) {title, result, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function


    ''' <summary>
    ''' The ID is decoded first and re-encoded when the URL is built, so an already-encoded value is
    ''' not encoded twice. For example, "12%2C3" becomes "12,3" and then "12%2c3" in the Record
    ''' parameter.
    ''' </summary>
    Public Shared Function GetImage_Base(
        ByVal tableName As String, ByVal recordID As String, ByVal columnName as String, ByVal title as String, ByVal persist as Boolean, ByVal popupWindowHeight as Integer, ByVal popupWindowWidth as Integer, ByVal popupWindowScrollBar as Boolean) As Object()

        If Not(IsNothing(recordID)) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        Dim url As String = "../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.UrlEncode(tableName) & "&Field=" & System.Web.HttpUtility.UrlEncode(columnName) & "&Record=" & System.Web.HttpUtility.UrlEncode(recordID)
        ' The URL is attribute-encoded, so each '&' between the query parameters is written as
        ' '&amp;' inside the src attribute.
        Dim result As String = "<IMG src =""" & System.Web.HttpUtility.HtmlAttributeEncode(url) & """/>"

        Return New Object(6) {title, result, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

    End Function

#End Region

#Region "Page Methods"

    ''' <summary>
    ''' The record control does the actual write. This method is the body that the SaveData override
    ''' calls.
    ''' </summary>
    Public Sub SaveData_Base()
        Me.OrdersRecordControl.SaveData()
    End Sub

    ''' <summary>
    ''' This is empty, so Page_PreInit's fallback runs only if code added here throws.
    ''' </summary>
    Public Sub PreInit_Base()
    End Sub

    ''' <summary>
    ''' A transaction is started and ended only on the first request. IsPostBack is the same at both
    ''' checks, so each StartTransaction pairs with an EndTransaction. Load errors become a client
    ''' alert instead of a thrown exception.
    ''' </summary>
    Public Sub LoadData_Base()
        Try
            If Not Me.IsPostBack Then
                DbUtils.StartTransaction()
            End If
            Me.OrdersRecordControl.LoadData()
            Me.DataBind()
        Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A new evaluator is bound to the given record. A Nothing result becomes "", and any other
    ''' result becomes its ToString text.
    ''' </summary>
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
    ''' With no Target in the query string, the page saves control state to session and redirects
    ''' back. With Target present, it closes the popup window instead. If reading the query string
    ''' throws, an alert is shown and neither happens.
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

    ''' <summary>
    ''' After a successful commit this handler neither redirects nor closes, so the user stays on
    ''' the add page. A refresh repost skips SaveData but still commits the empty transaction.
    ''' </summary>
    Public Sub SaveAndNewButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Try
            DbUtils.StartTransaction()
            If Not Me.IsPageRefresh Then
                Me.SaveData()
            End If
            Me.CommitTransaction(sender)
        Catch ex As Exception
            Me.RollBackTransaction(sender)
            Me.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' The transaction is ended in Finally, so it is ended after both a commit and a
            ' rollback.
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Without Target, a successful save redirects back. With Target, the new OrderID and a display
    ''' value are computed for the opener, a script is registered to pass them on, and the popup
    ''' closes.
    ''' </summary>
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Dim DFKA As String
        Dim id As String
        Dim shouldRedirect As Boolean = True
        Dim target As String = Nothing
        DFKA = Nothing
        id = Nothing
        Dim value As String = Nothing
        Try
            DbUtils.StartTransaction()
            If Not Me.IsPageRefresh Then
                Me.SaveData()
            End If
            Me.CommitTransaction(sender)
            ' Target is read only after the commit. An exception thrown before this point leaves
            ' target as Nothing, so the page stays open and shows its alert.
            target = Me.Page.Request.QueryString("Target")
            If target IsNot Nothing Then
                DFKA = Me.Page.Request.QueryString("DFKA")
                If Me.OrdersRecordControl IsNot Nothing AndAlso Me.OrdersRecordControl.DataSource IsNot Nothing Then
                    id = CType(Me.OrdersRecordControl.DataSource, ValraNix.Business.BaseOrdersRecord).OrderID.ToString()
                    ' The display value is the saved record's column named by DFKA, found by any
                    ' of its names. If that value is Nothing, the OrderID is used instead. For
                    ' example, when DFKA names the customer column and no Formula is given, the
                    ' opener receives the OrderID and that customer value.
                    value = CType(Me.OrdersRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetValue(CType(CType(Me.OrdersRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(DFKA)).ToString()
                    If value Is Nothing Then
                        value = id
                    End If
                    Dim formula As String = Me.Page.Request.QueryString("Formula")
                    ' When a Formula is given, its result replaces the DFKA value.
                    If formula IsNot Nothing Then
                        value = EvaluateFormula(formula, Me.OrdersRecordControl.DataSource)
                    End If
                    MiscUtils.RegisterAddButtonScript(Me, target, id, value)
                End If
                ' This is set whenever Target is present, even if the record control has no data
                ' source and no script was registered.
                shouldRedirect = False
            End If
        Catch ex As Exception
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        ' This runs after the transaction has ended. If an exception was caught after Target was
        ' read, target is still set and shouldRedirect is False, so the window is still closed.
        If shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.CloseWindow(True)
        End If
    End Sub

#End Region

#Region "Page Properties"

#Region "CancelButton"
    ''' <summary>
    ''' This control is matched by ID to a control in the aspx markup. Its inner Button gets its
    ''' click handler during Init.
    ''' </summary>
    Public WithEvents CancelButton As ThemeButton
#End Region

#Region "CreatedOnLabel"
    Public WithEvents CreatedOnLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "CustomerID"
    Public WithEvents CustomerID As System.Web.UI.WebControls.DropDownList
#End Region

#Region "CustomerIDLabel"
    Public WithEvents CustomerIDLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "DiscountLabel"
    Public WithEvents DiscountLabel As System.Web.UI.WebControls.LinkButton
#End Region

#Region "EmployeeID"
    Public WithEvents EmployeeID As System.Web.UI.WebControls.DropDownList
#End Region

#Region "EmployeeIDLabel"
    Public WithEvents EmployeeIDLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ExtendedPriceLabel"
    Public WithEvents ExtendedPriceLabel As System.Web.UI.WebControls.Label
#End Region

#Region "FreightLabel"
    Public WithEvents FreightLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "Order_DetailsAddButton"
    Public WithEvents Order_DetailsAddButton As System.Web.UI.WebControls.ImageButton
#End Region

#Region "Order_DetailsDeleteButton"
    Public WithEvents Order_DetailsDeleteButton As System.Web.UI.WebControls.ImageButton
#End Region

#Region "Order_DetailsPagination"
    Public WithEvents Order_DetailsPagination As Pagination
#End Region

#Region "Order_DetailsResetButton"
    Public WithEvents Order_DetailsResetButton As System.Web.UI.WebControls.ImageButton
#End Region

#Region "Order_DetailsTableControl"
    ''' <summary>
    ''' This table control type is nested under the AddOrders controls namespace, not the shared
    ''' one.
    ''' </summary>
    Public WithEvents Order_DetailsTableControl As ValraNix.UI.Controls.AddOrders.Order_DetailsTableControl
#End Region

#Region "Order_DetailsToggleAll"
    Public WithEvents Order_DetailsToggleAll As System.Web.UI.WebControls.CheckBox
#End Region

#Region "OrderDateLabel"
    Public WithEvents OrderDateLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "OrdersRecordControl"
    ''' <summary>
    ''' This control holds the record being added. SaveData_Base, LoadData_Base and the Save
    ''' handler's DataSource lookups all go through it.
    ''' </summary>
    Public WithEvents OrdersRecordControl As ValraNix.UI.Controls.AddOrders.OrdersRecordControl
#End Region

#Region "OrdersTitle"
    Public WithEvents OrdersTitle As System.Web.UI.WebControls.Literal
#End Region

#Region "PageTitle"
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
#End Region

#Region "ProductIDLabel1"
    Public WithEvents ProductIDLabel1 As System.Web.UI.WebControls.LinkButton
#End Region

#Region "QuantityLabel"
    Public WithEvents QuantityLabel As System.Web.UI.WebControls.LinkButton
#End Region

#Region "RequiredDateLabel"
    Public WithEvents RequiredDateLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "SaveAndNewButton"
    ''' <summary>
    ''' Both save buttons are looked up by these IDs in Base_RegisterPostback.
    ''' </summary>
    Public WithEvents SaveAndNewButton As ThemeButton
#End Region

#Region "SaveButton"
    Public WithEvents SaveButton As ThemeButton
#End Region

#Region "ShipAddressLabel"
    Public WithEvents ShipAddressLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ShipCityLabel"
    Public WithEvents ShipCityLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ShipCountryLabel"
    Public WithEvents ShipCountryLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ShipNameLabel"
    Public WithEvents ShipNameLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ShippedDateLabel"
    Public WithEvents ShippedDateLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ShipPostalCodeLabel"
    Public WithEvents ShipPostalCodeLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ShipRegionLabel"
    Public WithEvents ShipRegionLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "ShipVia"
    Public WithEvents ShipVia As System.Web.UI.WebControls.DropDownList
#End Region

#Region "ShipViaLabel"
    Public WithEvents ShipViaLabel As System.Web.UI.WebControls.Literal
#End Region

#Region "TotalLabel"
    Public WithEvents TotalLabel As System.Web.UI.WebControls.Label
#End Region

#Region "UnitPriceLabel1"
    Public WithEvents UnitPriceLabel1 As System.Web.UI.WebControls.LinkButton
#End Region

#Region "Total"
    Public WithEvents Total As System.Web.UI.WebControls.Literal
#End Region

#Region "ValidationSummary1"
    ''' <summary>
    ''' Its header text is filled from resources only on the first request.
    ''' </summary>
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
#End Region

#End Region

End Class
