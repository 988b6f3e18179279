Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils.ColumnFormat
Imports BaseClasses.Web.UI
Imports BaseClasses.Utils
Imports ValraNix.Business

Partial Public Class SelectEditOrders
    Inherits BaseApplicationPage

#Region "Section 1: Do not modify this section."

    ''' <summary>
    ''' Registers the focus scripts on this page before the base page sets focus on load; Page_Load
    ''' calls this first on every request.
    ''' </summary>
    Public Sub SetPageFocus()
        MyBase.LoadFocusScripts(Me.Page)
        MyBase.SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Page_Load calls this entry point; LoadData_Base does the work and wraps it in a transaction
    ''' on the first request only.
    ''' </summary>
    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub

    ''' <summary>
    ''' Called by the save handler to evaluate a Formula query-string value against a record;
    ''' EvaluateFormula_Base turns a null result into an empty string.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ''' <summary>
    ''' SaveButton_Click_Base calls this inside an open transaction; it forwards to SaveData_Base,
    ''' which saves only the Orders record control.
    ''' </summary>
    Public Overrides Sub SaveData()
        Me.SaveData_Base()

    End Sub

    ''' <summary>
    ''' Runs at PreInit, before the master page is applied. If PreInit_Base throws, the master page
    ''' is switched to the SharePoint master file, and any error from that switch is swallowed, so
    ''' no exception leaves this handler.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            Me.PreInit_Base()
        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch e1 As Exception
            End Try
        End Try
    End Sub

  
    ''' <summary>
    ''' Static page method that client script can call; it returns the popup payload built by
    ''' GetRecordFieldValue_Base.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    
    
    ''' <summary>
    ''' Static page method whose popup payload carries an image tag instead of field text; see
    ''' GetImage_Base.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function


    ''' <summary>
    ''' The base PreRender runs first, then the Save button is registered again as a postback
    ''' trigger, so the trigger is bound to the button instance that will be rendered.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        
        Me.RegisterPostback()
    End Sub
    
    Protected Sub RegisterPostback()
        Me.Base_RegisterPostback
        
    End Sub
    
    
    ''' <summary>
    ''' Wired to the Cancel button in Page_InitializeEventHandlers; the logic is in
    ''' CancelButton_Click_Base.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.CancelButton_Click_Base(sender, args)
    End Sub
    
     
    ''' <summary>
    ''' Wired to the Save button in Page_InitializeEventHandlers; the logic is in
    ''' SaveButton_Click_Base.
    ''' </summary>
    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.SaveButton_Click_Base(sender, args)
    End Sub

    
    
    ''' <summary>
    ''' Static page method for the search box's auto-completion. It has no page instance, so the
    ''' _Base method builds its own record control.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetAutoCompletionList_OrdersSearch(ByVal prefixText as String, ByVal count as Integer) As String()
        Return SelectEditOrders.GetAutoCompletionList_OrdersSearch_Base(prefixText, count)
    End Function
    
            
#Region "Init Event Handlers"

    ''' <summary>
    ''' Runs at Init, so the click handlers are attached before ASP.NET raises postback events; a
    ''' handler added after that point would miss the click.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        ' The form's encoding type is replaced only when Enctype is set; null or empty keeps the
        ' form's default.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        
        AddHandler Me.CancelButton.Button.Click, AddressOf CancelButton_Click
        
        AddHandler Me.SaveButton.Button.Click, AddressOf SaveButton_Click
        
        ' Adds a client onclick that passes the button and the localized Txt:SaveRecord text to
        ' SubmitHRefOnce before the postback is submitted.
        Me.SaveButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")
        
    End Sub
    
    ''' <summary>
    ''' Searches the whole control tree for the ID "SaveButton" and registers that control as a full
    ''' postback trigger. RegisterPostback calls this during every PreRender.
    ''' </summary>
    Private Sub Base_RegisterPostback()
        ' Everytime the page is processed the Save button is getting converted to an INPUT type=button control with an onclick
        ' event attribute attached to it. During the next page PreRender the trigger for the save button is registered.
        ' This registration of the trigger fails since the current  type=button control is not considered as a LinkButton  
        ' or IButtonControl type control. In order to synchronize the save trigger registration with the current instance
        ' of the save button, we are re-registering the control again during the page load.
        Me.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveButton"))
    End Sub
#End Region

#Region "Preprocess, Load and Postback event handlers"

    ''' <summary>
    ''' Steps run in a fixed order: focus scripts, authorization, the hidden postback flag, data
    ''' loading only when needed, then the page title.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetPageFocus()
        
        Me.Authorize("")
        
        ' The header text is set only on the first request; on later postbacks ValidationSummary
        ' keeps HeaderText in view state.
        If Not IsPostBack Then
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        ' The hidden field tells client script what kind of request this is. A postback whose
        ' __EVENTTARGET is anything other than "ChildWindowPostBack" gives "Y". A first view or a
        ' child-window postback gives "N". Nothing is set when the field is absent.
        Dim clientSideIsPostBack As System.Web.UI.HtmlControls.HtmlInputHidden = DirectCast(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If clientSideIsPostBack IsNot Nothing Then
            If (Me.IsPostBack AndAlso Not (Me.Request.Item("__EVENTTARGET") = "ChildWindowPostBack")) Then
                clientSideIsPostBack.Value = "Y"
            Else
                clientSideIsPostBack.Value = "N"
            End If
        End If

        ' Data is reloaded on the first view and when a child window posts back with __EVENTTARGET
        ' "ChildWindowPostBack". Ordinary postbacks skip the reload, so the values the user typed
        ' into the controls are not overwritten before the save handler reads them.
        If (Not Me.IsPostBack OrElse Me.Request.Item("__EVENTTARGET") = "ChildWindowPostBack") Then
        
            Me.LoadData()
            
        End If

        ' The title is the localized Title:SelectAndEdit text followed by " Orders".
        Me.Page.Title = Me.GetResourceValue("Title:SelectAndEdit") & " Orders"
        
    End Sub
#End Region

#End Region

#Region "Convert to Web Event, Locale, Format Methods"

    ''' <summary>
    ''' recordID is URL-decoded only when present. The field text is HTML-encoded before it is
    ''' returned. The array order is title, text, persist, width, height, scrollbar, Nothing, so
    ''' width comes before height, the reverse of the parameter order.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        
        
        Dim text As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        text = NetUtils.EncodeStringForHtmlDisplay(text)
        
        Return New Object() {title, text, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Table, column and record ID are attribute-encoded into the ExportFieldValue.aspx query
        ' string. Unlike GetRecordFieldValue_Base, recordID is not URL-decoded first. The returned
        ' array uses the same seven-slot layout.
        Dim text As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        Return New Object() {title, text, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function
    
#End Region

  
    Public Sub SaveData_Base()
        
        ' Only the Orders record control is saved here. The caller owns the transaction and
        ' handles commit or rollback.
        Me.OrdersRecordControl.SaveData()
    
    End Sub
    
	
    ''' <summary>
    ''' Empty hook. Page_PreInit calls it, and any exception thrown from here makes Page_PreInit
    ''' switch the master page.
    ''' </summary>
    Public Sub PreInit_Base()
        
    End Sub
    
    ''' <summary>
    ''' A new OrdersRecordControl is created on every call, because a shared method has no page
    ''' instance. prefixText and count are passed through unchanged.
    ''' </summary>
    Public Shared Function GetAutoCompletionList_OrdersSearch_Base(ByVal prefixText as String, ByVal count as Integer) As String()
        Dim rc As New ValraNix.UI.Controls.SelectEditOrders.OrdersRecordControl()
        Return rc.GetAutoCompletionList_OrdersSearch(prefixText, count)
    End Function
	    
    
    Public Sub LoadData_Base()
        Try
            ' start a transaction
            If Not Me.IsPostBack Then
                ' The transaction is opened only on the first view. The Finally block checks the
                ' same condition, so StartTransaction and EndTransaction always come in pairs.
                DbUtils.StartTransaction
            End If


            ' The record control loads its data before DataBind, so binding expressions see the
            ' loaded record.
            Me.OrdersRecordControl.LoadData()
            
            
            
            DataBind()
        Catch ex As Exception
            ' An error has occured. 
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            ' This mirrors the IsPostBack check above, so EndTransaction runs exactly when
            ' StartTransaction did, even when loading threw. A load error is shown as a client
            ' alert rather than rethrown.
            If Not Me.IsPostBack Then
                DbUtils.EndTransaction
            End If
        End Try
    End Sub
    
    
    ''' <summary>
    ''' The formula is evaluated against the given record. Nothing becomes String.Empty; any other
    ''' result is returned through ToString.
    ''' </summary>
    Private Function EvaluateFormula_Base(ByVal formula as String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord) As String
        Dim fe As FormulaEvaluator = New FormulaEvaluator
        fe.DataSource = dataSourceForEvaluate
        Dim returnValue As Object = fe.Evaluate(formula)
        If (returnValue Is Nothing) Then
            Return String.Empty
        Else
            Return returnValue.ToString()
        End If
    End Function

  
    ''' <summary>
    ''' The Target query-string value decides the outcome. With no Target, the page redirects back.
    ''' With a Target, the window is closed. If reading the query string throws, target stays
    ''' Nothing and shouldRedirect is False, so neither branch runs and the page re-renders with the
    ''' alert.
    ''' </summary>
    Public Sub CancelButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Dim shouldRedirect As Boolean = True
        Dim target As String = Nothing
        Dim arg As String = Nothing
        Dim firstName As String = Nothing
        Dim value As String = Nothing
        
        
        Try
            target = Me.Page.Request.QueryString.Item("Target")
            If target IsNot Nothing Then
                shouldRedirect = False
            End If
        Catch ex As Exception
            shouldRedirect = False
            Me.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
            
        End Try
        If shouldRedirect Then
            ' Control state is saved to the session before the page leaves, on both the redirect
            ' path and the close-window path.
            Me.ShouldSaveControlsToSession = True
            
            
            Me.RedirectBack()
            
        ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            
            Me.CloseWindow(True)
            
        End If
    End Sub
    
    ''' <summary>
    ''' Flow: start a transaction, save unless this request is a page refresh, commit, then handle
    ''' Target. Example: with no Target in the query string, shouldRedirect stays True and
    ''' RedirectBack runs. With Target present, CloseWindow(True) runs instead.
    ''' </summary>
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Dim shouldRedirect As Boolean = True
        Dim target As String = Nothing
        Dim arg As String = Nothing
        Dim firstName As String = Nothing
        Dim value As String = Nothing
        
        
        Try
            DbUtils.StartTransaction()
            
            ' On a page refresh the save is skipped, but the commit and the Target handling still
            ' run.
            If Not Me.IsPageRefresh Then
            
                Me.SaveData()
            
            End If
            Me.CommitTransaction(sender)
            ' Target is read only after the commit succeeds, so the add-button scripts below
            ' always describe data that has been committed.
            target = Me.Page.Request.QueryString.Item("Target")
            If target IsNot Nothing Then
            
                ' DFKA names a column, which is looked up by any of its names in the record's
                ' table definition. That column's value becomes the display text sent to the
                ' caller.
                arg = Me.Page.Request.QueryString.Item("DFKA")
                ' if Customers is the Page.ActiveRecord Control, then add the new record to the parent
                ' tables Customers record control's item.
                If Me.CustomersRecordControl IsNot Nothing AndAlso Me.CustomersRecordControl.DataSource IsNot Nothing Then
                    firstName = CType(Me.CustomersRecordControl.DataSource, BaseCustomersRecord).CustomerID.ToString
                    ' Display text comes from the DFKA column; a Formula query-string value
                    ' replaces it when present. The same pattern repeats for Employees, Orders and
                    ' Shippers, and every control with a DataSource registers its own add-button
                    ' script.
                    value = CType(Me.CustomersRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.CustomersRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(arg)).ToString()
                    If value Is Nothing Then
                        value = firstName
                    End If
                    Dim formulaParam As String = Me.Page.Request.QueryString.Item("Formula")
                    If formulaParam IsNot Nothing Then
                        value = Me.EvaluateFormula(formulaParam, Me.CustomersRecordControl.DataSource)
                    End If
                    MiscUtils.RegisterAddButtonScript(Me, target, firstName, value)
                End If
                ' This is set after each block whether or not the block ran. Once Target is
                ' present, the page always closes instead of redirecting.
                shouldRedirect = False
                arg = Me.Page.Request.QueryString.Item("DFKA")
                ' if Employees is the Page.ActiveRecord Control, then add the new record to the parent
                ' tables Employees record control's item.
                If Me.EmployeesRecordControl IsNot Nothing AndAlso Me.EmployeesRecordControl.DataSource IsNot Nothing Then
                    firstName = CType(Me.EmployeesRecordControl.DataSource, BaseEmployeesRecord).EmployeeID.ToString
                    value = CType(Me.EmployeesRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.EmployeesRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(arg)).ToString()
                    If value Is Nothing Then
                        value = firstName
                    End If
                    Dim formulaParam As String = Me.Page.Request.QueryString.Item("Formula")
                    If formulaParam IsNot Nothing Then
                        value = Me.EvaluateFormula(formulaParam, Me.EmployeesRecordControl.DataSource)
                    End If
                    MiscUtils.RegisterAddButtonScript(Me, target, firstName, value)
                End If
                shouldRedirect = False
                arg = Me.Page.Request.QueryString.Item("DFKA")
                ' if Orders is the Page.ActiveRecord Control, then add the new record to the parent
                ' tables Orders record control's item.
                If Me.OrdersRecordControl IsNot Nothing AndAlso Me.OrdersRecordControl.DataSource IsNot Nothing Then
                    firstName = CType(Me.OrdersRecordControl.DataSource, BaseOrdersRecord).OrderID.ToString
                    value = CType(Me.OrdersRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.OrdersRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(arg)).ToString()
                    If value Is Nothing Then
                        value = firstName
                    End If
                    Dim formulaParam As String = Me.Page.Request.QueryString.Item("Formula")
                    If formulaParam IsNot Nothing Then
                        value = Me.EvaluateFormula(formulaParam, Me.OrdersRecordControl.DataSource)
                    End If
                    MiscUtils.RegisterAddButtonScript(Me, target, firstName, value)
                End If
                shouldRedirect = False
                arg = Me.Page.Request.QueryString.Item("DFKA")
                ' if Shippers is the Page.ActiveRecord Control, then add the new record to the parent
                ' tables Shippers record control's item.
                If Me.ShippersRecordControl IsNot Nothing AndAlso Me.ShippersRecordControl.DataSource IsNot Nothing Then
                    firstName = CType(Me.ShippersRecordControl.DataSource, BaseShippersRecord).ShipperID.ToString
                    value = CType(Me.ShippersRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.ShippersRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(arg)).ToString()
                    If value Is Nothing Then
                        value = firstName
                    End If
                    Dim formulaParam As String = Me.Page.Request.QueryString.Item("Formula")
                    If formulaParam IsNot Nothing Then
                        value = Me.EvaluateFormula(formulaParam, Me.ShippersRecordControl.DataSource)
                    End If
                    MiscUtils.RegisterAddButtonScript(Me, target, firstName, value)
                End If
                shouldRedirect = False
                           
            End If
        Catch ex As Exception
            ' Any failure rolls back the transaction. If the failure happens after Target was
            ' read, the window still closes below. If it happens earlier, the page stays and shows
            ' the alert.
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
            ' EndTransaction runs on both success and failure, matching the StartTransaction at
            ' the top of the Try.
            DbUtils.EndTransaction
        End Try
        ' Decides how the page exits. shouldRedirect is True only when the save succeeded and no
        ' Target was given. A Target that was read, with shouldRedirect False, closes the popup
        ' window.
        If shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            
            
            Me.RedirectBack()
            
        ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            
            Me.CloseWindow(True)
            
        End If
    End Sub
    
        
End Class
