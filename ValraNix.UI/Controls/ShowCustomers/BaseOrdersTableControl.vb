' Shows a pageable, sortable grid of order records filtered to the customer whose record is shown
' by the page's CustomersRecordControl, and drives copy, edit, new, delete, import and export
' actions on it. State moves through one request in a fixed order: Init restores sort and paging
' from session, LoadViewState then overrides them on a postback, Load wires the event handlers,
' and click handlers only change PageIndex, CurrentSortOrder, DataChanged or ResetData. PreRender
' then reloads inside a transaction when a flag is set: LoadData builds the filter, counts rows,
' clamps the page index and fills DataSource, and DataBind pushes each record into a repeater row.
' Sort, page and deferred-delete state is kept in view state across postbacks and in session
' across redirects. The CSV, Excel, PDF and Word exports reuse the grid's filter and sort but read
' every matching row, not just the visible page.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
	
#End Region

  
Namespace Controls.ShowCustomers

#Region "Section 1: Do not modify this section."
    
''' <summary>
''' BaseOrdersTableControl class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class BaseOrdersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl
        
    ''' <summary>
    ''' Restores the sort order, page size and page index that SaveControlsToSession left in
    ''' session, then clears those keys so they are used only once. Init runs before LoadViewState,
    ''' so on a postback the view-state values replace these, and the session values only matter on
    ''' a first visit after a redirect.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
        ' Setup the filter and sort events.
          
                If Me.InSession(Me, "Order_By") Then
                    ' The session holds the sort as the XML written by OrderBy.ToXmlString, and
                    ' FromXmlString rebuilds the object from it.
                    Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                    ' Without a saved sort a fresh OrderBy is created. The sort click handlers,
                    ' ResetControl and the reset button all call methods on CurrentSortOrder
                    ' directly, so it must be given an object here.
                    Me.CurrentSortOrder = New OrderBy(True, True)
                End If
                
       
      
        ' The session stores both values as strings, and CInt converts them back. With nothing
        ' saved, the defaults passed in give 10 rows per page starting at page index 0.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0")) 
                
        ' Clear the table's session data.
        Me.ClearControlsFromSession()

    End Sub
  
    ''' <summary>
    ''' Handlers for these dynamically looked-up controls are attached on every request, because
    ''' ASP.NET does not keep AddHandler wiring between requests. Load runs before postback events
    ''' are raised, so the clicked button finds its handler in place.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Save the page path for Ajax calls.
        SaveControlsToSession_Ajax()
         
        ' Adds a browser confirm box using the DeleteConfirm resource text. Returning false from
        ' onClick cancels the postback, so OrdersDeleteButton_Click only runs after the user
        ' agrees.
        OrdersDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
        ' The pager's first, last, next, previous and page-size buttons only change PageIndex,
        ' PageSize or DisplayLastPage and set DataChanged. The actual reload happens later in
        ' Control_PreRender.
        AddHandler OrdersPagination.FirstPage.Click, AddressOf OrdersPagination_FirstPage_Click 
        AddHandler OrdersPagination.LastPage.Click, AddressOf OrdersPagination_LastPage_Click 
        AddHandler OrdersPagination.NextPage.Click, AddressOf OrdersPagination_NextPage_Click 
        AddHandler OrdersPagination.PageSizeButton.Click, AddressOf OrdersPagination_PageSizeButton_Click 
        AddHandler OrdersPagination.PreviousPage.Click, AddressOf OrdersPagination_PreviousPage_Click 
        ' Each column header link toggles the sort on its own column. See CreatedByLabel_Click for
        ' the rule every header follows.
        AddHandler CreatedByLabel.Click, AddressOf CreatedByLabel_Click 
        AddHandler CreatedOnLabel.Click, AddressOf CreatedOnLabel_Click 
        AddHandler EmployeeIDLabel1.Click, AddressOf EmployeeIDLabel1_Click 
        AddHandler FreightLabel.Click, AddressOf FreightLabel_Click 
        AddHandler OrderDateLabel.Click, AddressOf OrderDateLabel_Click 
        AddHandler RequiredDateLabel.Click, AddressOf RequiredDateLabel_Click 
        AddHandler ShipAddressLabel.Click, AddressOf ShipAddressLabel_Click 
        AddHandler ShipCityLabel.Click, AddressOf ShipCityLabel_Click 
        AddHandler ShipCountryLabel.Click, AddressOf ShipCountryLabel_Click 
        AddHandler ShipNameLabel.Click, AddressOf ShipNameLabel_Click 
        AddHandler ShippedDateLabel.Click, AddressOf ShippedDateLabel_Click 
        AddHandler ShipPostalCodeLabel.Click, AddressOf ShipPostalCodeLabel_Click 
        AddHandler ShipRegionLabel.Click, AddressOf ShipRegionLabel_Click 
        AddHandler ShipViaLabel1.Click, AddressOf ShipViaLabel1_Click 
        AddHandler UpdatedByLabel.Click, AddressOf UpdatedByLabel_Click 
        AddHandler UpdatedOnLabel.Click, AddressOf UpdatedOnLabel_Click 
        ' Toolbar buttons. Copy and edit need a selected row, delete works on all checked rows,
        ' and the four export buttons write a file into the response.
        AddHandler OrdersCopyButton.Click, AddressOf OrdersCopyButton_Click 
        AddHandler OrdersDeleteButton.Click, AddressOf OrdersDeleteButton_Click 
        AddHandler OrdersEditButton.Click, AddressOf OrdersEditButton_Click 
        AddHandler OrdersExportCSVButton.Click, AddressOf OrdersExportCSVButton_Click 
        AddHandler OrdersExportExcelButton.Click, AddressOf OrdersExportExcelButton_Click 
        ' The import page gets the table name in its query string. The server-side PostBackUrl is
        ' kept, but the client script below normally opens it in a popup instead.
        OrdersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Orders" 
        ' Opens the encrypted import URL in a 700 by 500 window centred on screen and returns
        ' false to stop the postback. For example, with availHeight 1000 and availWidth 1600 the
        ' window gets top 250 and left 450.
        OrdersImportButton.Attributes("onClick") = "window.open('" + Me.Page.EncryptUrlParameter(OrdersImportButton.PostBackUrl) _
            + "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;" 
        AddHandler OrdersImportButton.Click, AddressOf OrdersImportButton_Click 
        AddHandler OrdersNewButton.Click, AddressOf OrdersNewButton_Click 
        AddHandler OrdersPDFButton.Click, AddressOf OrdersPDFButton_Click 
        AddHandler OrdersRefreshButton.Click, AddressOf OrdersRefreshButton_Click 
        AddHandler OrdersResetButton.Click, AddressOf OrdersResetButton_Click 
        AddHandler OrdersWordButton.Click, AddressOf OrdersWordButton_Click 
    End Sub
        
#Region "Load Data Methods"

    ''' <summary>
    ''' Chooses one of three data sources. It uses an empty array when the filter says not to query,
    ''' the rows already on screen when blank rows are being added, or one page of records from
    ''' OrdersTable. In every case AddNewRecords then puts new rows in front. Any failure is
    ''' rethrown and caught by Control_PreRender, which shows it as an alert.
    ''' </summary>
    Public Overridable Sub LoadData()
    
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try
        
            ' CreateWhereClause sets RunQuery to False when no customer record is available. The
            ' table is then shown empty without touching the database.
            Dim wc As WhereClause = CreateWhereClause()
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                ' An empty typed array is used rather than Nothing, so that DataBind still binds
                ' the pager and rows and AddNewRecords can prepend blank rows to it.
                Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                ' Add records to the list if needed.
                Me.AddNewRecords()
    
                ' This early return skips the count, so TotalRecords and TotalPages keep whatever
                ' values they already had.
                Return
            End If
        
            ' Call OrdersTable's getRecords method.
            Dim orderByClause As OrderBy = CreateOrderBy()
           
            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()
            
            ' Get the total number of records to be displayed.
            Me.TotalRecords = OrdersTable.GetRecordCount(wc)
            
            ' Initialize page index to the last page if DisplayLastPage flag is set.
            If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                ' TotalPages was derived when TotalRecords was set just above, so the clamp uses
                ' the fresh count. For example, 23 records at 10 per page gives TotalPages 3: a
                ' PageIndex of 5, or a DisplayLastPage request, becomes 2, while a negative index
                ' or an empty result becomes 0.
                Me.PageIndex = 0
            ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                ' This branch also catches a PageIndex that has run past the end, such as after
                ' NextPage on the last page or after rows were deleted, and moves it to the last
                ' page.
                Me.PageIndex = Me.TotalPages - 1
            End If
            
            ' Get the records.
            If Me.TotalRecords <= 0 Then
                ' No records matching query. Initialize an empty array of records.
                Dim alist As New ArrayList(0)
                ' No matching rows, so no records query is run. AddNewRecords below can still add
                ' blank entry rows.
                Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
            
            ElseIf Me.AddNewRecord > 0 Then
                ' Save the previously entered data.
                
                Dim alist = New ArrayList    
                ' While blank rows are being added, the grid is rebuilt from the rows already on
                ' screen instead of from the database, so unsaved edits in existing rows survive.
                ' New rows are skipped here because AddNewRecords rebuilds them from their text
                ' boxes.
                Dim recCtl As OrdersTableControlRow
                For Each recCtl In Me.GetRecordControls()
                    If Not recCtl.IsNewRecord Then
                        ' Each row starts from its stored record. GetUIData then loads the row's
                        ' current input into it, and the row's preserved UI values are kept at the
                        ' same position in UIData so that DataBind can hand them back to the same
                        ' row.
                        recCtl.DataSource = recCtl.GetRecord 
                        recCtl.GetUIData() 
                        alist.Add(recCtl.DataSource)
                        Me.UIData.Add(recCtl.PreservedUIData())
                    End If
                Next  
            
                ' In this branch DataSource holds exactly the non-new rows from the previous
                ' render, in the same order.
                Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
            
            Else    
                
                ' Fetches only the current page, using the zero-based PageIndex and PageSize,
                ' ordered by CurrentSortOrder.
                Me.DataSource = OrdersTable.GetRecords(wc, orderByClause, Me.PageIndex, Me.PageSize)
            End If
            
            ' Add records to the list if needed.
            Me.AddNewRecords()
                
                               
            ' The select-all checkbox is cleared because the set of rows it applied to has just
            ' been replaced.
            Me.OrdersToggleAll.Checked = False
    
            
        Catch ex As Exception
            ' The message is flattened into one string so the alert in Control_PreRender shows
            ' both levels. The new exception carries ex.InnerException as its inner exception, not
            ' ex itself.
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(msg, ex.InnerException)
        End Try
            
    End Sub
        
    ' Populate the UI controls using the DataSource.
    Public Overrides Sub DataBind()
          
        ' The base binding runs first. Returning on a Nothing DataSource also skips the pager, so
        ' it keeps its previous text until LoadData has run.
        MyBase.DataBind()
        
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If
            
            
        ' Prefetch foreign key values 
        Me.PreFetchForeignKeyValues()
           
        ' setup the pagination controls.
        BindPaginationControls()
                
        ' Bind the repeater with the list of records to expand the UI.

        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        ' Without the repeater there are no rows to bind. The header label hooks and formula hook
        ' below are skipped as well.
        If (rep Is Nothing) Then
            Return
        End If
        ' Binding the repeater creates one item per record. The loop below then binds each row
        ' control itself, which relies on rep.Items being in the same order as DataSource.
        rep.DataSource = Me.DataSource
        rep.DataBind()
                
        Dim index As Integer = 0
        Dim repItem As System.Web.UI.WebControls.RepeaterItem
        For Each repItem In rep.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
            ' Row i receives DataSource(i). For example, after AddNewRecords has put two blank
            ' records first, the first two repeater rows become the blank entry rows.
            recControl.DataSource = Me.DataSource(index)
            ' UIData can be shorter than DataSource, for example after a plain database load. Only
            ' rows with a saved entry get their previous input back.
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If    
            recControl.DataBind()
            ' Rows marked for deferred deletion stay bound but hidden, so they disappear from view
            ' yet can still be found and deleted by SaveData.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next
                
        ' These per-column hooks are empty in this class. They run after all rows are bound, so an
        ' override can use both the records and the row controls.
        Me.SetCreatedByLabel()
                
        Me.SetCreatedOnLabel()
                
        Me.SetEmployeeIDLabel1()
                
        Me.SetFreightLabel()
                
        Me.SetOrderDateLabel()
                
        Me.SetRequiredDateLabel()
                
        Me.SetShipAddressLabel()
                
        Me.SetShipCityLabel()
                
        Me.SetShipCountryLabel()
                
        Me.SetShipNameLabel()
                
        Me.SetShippedDateLabel()
                
        Me.SetShipPostalCodeLabel()
                
        Me.SetShipRegionLabel()
                
        Me.SetShipViaLabel1()
                
        Me.SetUpdatedByLabel()
                
        Me.SetUpdatedOnLabel()
                
                
        'Setting Formula controls in Child Table Datagrid
        Me.SetFormulaControls()
            
    End Sub 

    'Setting Formula controls
    Public Overridable Sub SetFormulaControls()
        
    End Sub
        
    ' Retrieve foreign key values in bulk
    Public Sub PreFetchForeignKeyValues()
        ' Called from DataBind before the rows bind, so nothing is fetched when there are no
        ' records.
        If IsNothing(Me.DataSource) Then
            Return
        End If

        ' Each of the four columns is handed to the page once with the whole DataSource, instead
        ' of once per row, before the rows are bound.
        Page.PregetDfkaRecords(OrdersTable.CreatedBy, Me.DataSource)  
        Page.PregetDfkaRecords(OrdersTable.EmployeeID, Me.DataSource)  
        Page.PregetDfkaRecords(OrdersTable.ShipVia, Me.DataSource)  
        Page.PregetDfkaRecords(OrdersTable.UpdatedBy, Me.DataSource)  
    End Sub
    
    ''' <summary>
    ''' Called from Control_PreRender on every request. Each export button writes a file into the
    ''' response, so it must cause a full postback rather than a partial one.
    ''' </summary>
    Public Overridable Sub RegisterPostback() 
                
        ' Setup the export buttons
        ' Need to reset trigger here so that the export buttons will not cause
        ' updatepanel to postback
        ' This is the best place after the ajax-update panel has been created
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersWordButton"))
    End Sub
    
    ''' <summary>
    ''' Runs a formula against an optional record with this control as the calling context. A
    ''' Nothing result becomes an empty string, and the result is passed through
    ''' BaseFormulaUtils.Format only when a format string is supplied; otherwise ToString is used.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula as String, Optional dataSourceForEvaluate As BaseRecord = Nothing, Optional format As String = Nothing) As String
        Dim formulaEvaluatorObj as New FormulaEvaluator
        formulaEvaluatorObj.DataSource = dataSourceForEvaluate
        formulaEvaluatorObj.CallingControl = Me

        Dim evaluatedFormula as Object = formulaEvaluatorObj.Evaluate(formula)

        If evaluatedFormula Is Nothing Then 
            Return ""
        End If
        If format IsNot Nothing Then
            Return BaseFormulaUtils.Format(evaluatedFormula,format)
        End If

        Return evaluatedFormula.ToString()
    
    End Function    

    ''' <summary>
    ''' Restores the sort saved in session, or a fresh one, and goes back to the first page. It does
    ''' not set DataChanged, so the caller decides whether the grid reloads.
    ''' </summary>
    Public Overridable Sub ResetControl()
    
        Me.CurrentSortOrder.Reset()
                
       
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If
        
        Me.PageIndex = 0    
    
    End Sub

    ''' <summary>
    ''' Enables the pager buttons from PageIndex and TotalPages. For example, with 3 pages and
    ''' PageIndex 2, First and Previous are enabled, Next and Last are disabled, and the page box
    ''' shows 3.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        ' Bind the pagination labels.
        Me.OrdersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        ' With zero pages, TotalPages - 1 is -1, so PageIndex 0 would leave Last and Next enabled.
        ' The two zero-page checks that follow turn them off.
        Me.OrdersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.OrdersPagination.LastPage.Enabled = False
        End If
        Me.OrdersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.OrdersPagination.NextPage.Enabled = False
        End If
        Me.OrdersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        ' Bind the pagination labels.
        If Me.TotalPages > 0 Then
            ' The page box shows a one-based number. OrdersPagination_PageSizeButton_Click
            ' subtracts 1 when reading it back.
            Me.OrdersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.OrdersPagination.CurrentPage.Text = "0"
        End If
        ' These text boxes are also the input read by the page-size button handler, so whatever is
        ' written here is parsed back on that button's postback.
        Me.OrdersPagination.PageSize.Text = Me.PageSize.ToString()
        Me.OrdersPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.OrdersPagination.TotalPages.Text = Me.TotalPages.ToString()
    End Sub

    ''' <summary>
    ''' Persists the whole grid. Rows listed in DeletedRecordIds are deleted and visible rows are
    ''' saved. Hidden rows that are not in the list, such as new rows removed with deferred
    ''' deletion, are neither saved nor deleted.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Save the data from the entire table. Go through all rows and save each one.
        Dim recCtl As OrdersTableControlRow
        For Each recCtl In Me.GetRecordControls()
            ' The deleted-ids check comes before the visibility check because rows marked for
            ' deletion are also hidden by DataBind.
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            Else
                ' Only visible rows are saved, so a row hidden by DeleteSelectedRecords(True) is
                ' dropped even if it is new.
                If recCtl.Visible Then
                    recCtl.SaveData()
                End If
            End If
        Next

        ' Set DataChanged so that the table is reloaded and the records are refreshed.
        Me.DataChanged = True
        ' ResetData, on top of DataChanged, makes the reload skip carrying over new rows in
        ' AddNewRecords, since they have just been saved.
        Me.ResetData = True

        ' The saved rows are no longer new records.
        For Each recCtl In Me.GetRecordControls()
            ' Cleared so that a later AddNewRecords does not rebuild these rows as unsaved new
            ' records.
            recCtl.IsNewRecord = False
        Next

        ' The deferred deletions have been applied, so the list is emptied. SaveViewState then
        ' writes Nothing for it.
        Me.DeletedRecordIds = Nothing
    End Sub

#End Region

#Region "Control Property Keys"



#End Region


#Region "Public Properties"

    ''' <summary>
    ''' Holds deferred deletions as bracketed unique ids joined by commas, for example "[12],[15]".
    ''' It is kept in view state and session, and read by InDeletedRecordIds.
    ''' </summary>
    Private _DeletedRecordIds As String
    
    Public Property DeletedRecordIds As String
        Get
            Return _DeletedRecordIds
        End Get
        Set
            _DeletedRecordIds = value
        End Set
    End Property
    
    ''' <summary>
    ''' Saved row input, position-matched to DataSource, so that UIData(i) belongs to the row bound
    ''' from DataSource(i).
    ''' </summary>
    Private _UIData As List(Of Hashtable) = New List(Of Hashtable)
    Public Property UIData As List(Of Hashtable)
        Get
            Return Me._UIData
        End Get
        Set
            Me._UIData = value
        End Set
    End Property
    
    ''' <summary>
    ''' Rows per page. It must be set before TotalRecords, because the TotalRecords setter divides
    ''' by it.
    ''' </summary>
    Private _PageSize As Integer 
    Public Property PageSize As Integer
        Get
            Return Me._PageSize
        End Get
        Set
            Me._PageSize = value
        End Set
    End Property
    
    ''' <summary>
    ''' Zero-based page number. LoadData clamps it into range before fetching.
    ''' </summary>
    Private _PageIndex As Integer
    Public Property PageIndex As Integer
        Get
            Return Me._PageIndex
        End Get
        Set
            Me._PageIndex = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting the record count also derives the page count, so PageSize has to be known first.
    ''' When PageSize is 0, TotalPages is left as it was.
    ''' </summary>
    Private _TotalRecords As Integer
    Public Property TotalRecords As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set
            If (Me.PageSize > 0) Then
                ' VB's / is floating-point division, so Ceiling rounds up. For example, 23 records
                ' at 10 per page gives 2.3 and then 3 pages, and 0 records gives 0 pages.
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property
    
    ''' <summary>
    ''' Only ever set from the TotalRecords setter in the code shown. LoadData and
    ''' BindPaginationControls read it.
    ''' </summary>
    Private _TotalPages As Integer
    Public Property TotalPages As Integer
        Get
            Return Me._TotalPages
        End Get
        Set
            Me._TotalPages = value
        End Set
    End Property
    
    ''' <summary>
    ''' Set by the last-page button and read by LoadData, which then moves to the final page once
    ''' the count is known. It is a plain field, not saved in view state, so it lasts for one
    ''' request.
    ''' </summary>
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set
            Me._DisplayLastPage = value
        End Set
    End Property
    
    ''' <summary>
    ''' A per-request flag set by click handlers. It tells Control_PreRender to reload and rebind,
    ''' and it is not kept in view state.
    ''' </summary>
    Private _DataChanged As Boolean = False
    Public Property DataChanged As Boolean
        Get
            Return Me._DataChanged
        End Get
        Set
            Me._DataChanged = value
        End Set
    End Property
    
    ''' <summary>
    ''' Like DataChanged it triggers a reload, and it also makes AddNewRecords discard the new rows
    ''' currently on screen.
    ''' </summary>
    Private _ResetData As Boolean = False
    Public Property ResetData As Boolean
        Get
            Return Me._ResetData
        End Get
        Set
            Me._ResetData = value
        End Set
    End Property
    
    ''' <summary>
    ''' The number of blank rows to prepend on the next load. AddNewRecords sets it back to 0 after
    ''' using it.
    ''' </summary>
    Private _AddNewRecord As Integer = 0
    Public Property AddNewRecord As Integer
        Get
            Return Me._AddNewRecord
        End Get
        Set
            Me._AddNewRecord = value
        End Set
    End Property

    ''' <summary>
    ''' The live sort used by LoadData and every export. Header clicks change it in place, and it
    ''' round-trips as XML through view state and session.
    ''' </summary>
    Private _CurrentSortOrder As OrderBy = Nothing
    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property
        
    ''' <summary>
    ''' The records for the current page, with any new records in front. DataBind binds row i to
    ''' element i.
    ''' </summary>
    Private _DataSource() As OrdersRecord = Nothing
     
  Public Property DataSource() As OrdersRecord ()
      Get
          Return Me._DataSource
      End Get
      Set(ByVal value() As OrdersRecord )
          Me._DataSource = value
      End Set
  End Property

#End Region
  
#Region "Protected Properties"
     
    ''' <summary>
    ''' Each of these getters searches the control tree on every access. CType returns Nothing when
    ''' no control has that ID and throws if the control found has a different type.
    ''' </summary>
    Public ReadOnly Property CreatedByLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CreatedByLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property EmployeeIDLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersCopyButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersCopyButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersEditButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersEditButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersExportCSVButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersExportExcelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersImportButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersImportButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersNewButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersNewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    ''' <summary>
    ''' The pager is reached through IPagination, which exposes the page buttons and the page, size
    ''' and total text controls used by the pager methods.
    ''' </summary>
    Public ReadOnly Property OrdersPagination() As IPagination
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPagination"), IPagination)
        End Get
    End Property
        
    Public ReadOnly Property OrdersPDFButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersRefreshButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRefreshButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property OrdersResetButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersResetButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    ''' <summary>
    ''' The header checkbox. LoadData clears it whenever the rows are reloaded.
    ''' </summary>
    Public ReadOnly Property OrdersToggleAll() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersToggleAll"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property
        
    Public ReadOnly Property OrdersWordButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersWordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property ShipViaLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipViaLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property UpdatedByLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedByLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        
    Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
        

#End Region

						
  
#Region "Events"
   
    ''' <summary>
    ''' Runs after all click handlers, so the flags they set decide whether the grid reloads. All
    ''' work runs inside a transaction, and EndTransaction in Finally runs even when loading fails,
    ''' in which case the error is shown as an alert instead of escaping.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback() 
            ' A handler that failed sets ErrorOnPage, which blocks the reload so the user's input
            ' on screen is not replaced.
            If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then
                ' Load data from the database
                LoadData()
                DataBind()
            End If
        Catch ex As Exception
            ' Errors from LoadData arrive here with the combined message built in its catch block.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)            
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
    
    ''' <summary>
    ''' Writes the sort, paging and deferred deletions to session. The keys must match those read in
    ''' Control_Init and removed in ClearControlsFromSession, so adding a key means changing all
    ''' three.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
           
        If (Me.CurrentSortOrder IsNot Nothing) Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
                
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())        
        
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)   
                
    End Sub
    
    ' Save the page path to session for use in Ajax calls.
    Protected Sub SaveControlsToSession_Ajax() 
        ' Stores the page's app-relative path under "AppRelativeVirtualPath"; the four-argument
        ' CreateWhereClause reads this same key. It is refreshed on every Load.
        HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
    End Sub

    ''' <summary>
    ''' Removes the same keys that SaveControlsToSession writes. Control_Init calls it right after
    ''' reading them.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
               
        Me.RemoveFromSession(Me, "Order_By")                
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        
        Me.RemoveFromSession(Me, "DeletedRecordIds")
        
    End Sub
    
    ''' <summary>
    ''' Runs after Init on a postback, so these values replace the ones Control_Init took from
    ''' session. The sort key here, "OrdersTableControl_OrderBy", differs from the session key
    ''' "Order_By".
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
            
        Dim orderByStr As String = CType(ViewState("OrdersTableControl_OrderBy"), String)
        
        ' A blank or missing sort string gives a fresh OrderBy, so CurrentSortOrder is never left
        ' Nothing after a postback.
        If (orderByStr IsNot Nothing) AndAlso (orderByStr.Trim <> "") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If
               
        ' SaveViewState stores these as Integers. CType to String converts the boxed number, and
        ' CInt turns it back, for example 3 to "3" to 3.
        Dim pageIndexStr As String = CType(Me.ViewState("Page_Index"), String)
        If pageIndexStr IsNot Nothing Then
            Me.PageIndex = CInt(pageIndexStr)
        End If
                    
        Dim pageSizeStr As String = CType(Me.ViewState("Page_Size"), String)
        If pageSizeStr IsNot Nothing Then
            Me.PageSize = CInt(pageSizeStr)
        End If
                   

        ' Restores the deferred deletions, so hidden rows stay hidden across postbacks until
        ' SaveData or the refresh button clears them.
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    ''' <summary>
    ''' The values are written to ViewState before the base call, so they are part of the state the
    ''' base method returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object

        If (Me.CurrentSortOrder IsNot Nothing) Then
            Me.ViewState("OrdersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
                
        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize
	        
          
        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds	

        Return MyBase.SaveViewState()
    End Function

' Generate the event handling functions for pagination events.
    
    ' event handler for ImageButton
    Public Overridable Sub OrdersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    
        ' Jumps to the first page. Every pager handler only changes state and sets DataChanged;
        ' Control_PreRender does the reload.
        Try
            
            Me.PageIndex = 0
            Me.DataChanged = True
    
              
        Catch ex As Exception
            ' ErrorOnPage also stops Control_PreRender from reloading the grid on this request.
            Me.Page.ErrorOnPage = True                    
    
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
          
        End Try
                
    End Sub

        ' event handler for ImageButton
    Public Overridable Sub OrdersPagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    
        Try
            
            ' The last page index is not known until LoadData counts the rows, so only a request
            ' flag is set here.
            Me.DisplayLastPage = True
            Me.DataChanged = True
    
              
        Catch ex As Exception
            Me.Page.ErrorOnPage = True                    
    
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
          
        End Try
                
    End Sub

        ' event handler for ImageButton
    Public Overridable Sub OrdersPagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    
        Try
            
            ' There is no upper bound check. If the index passes the end, LoadData pulls it back:
            ' with 3 pages, index 3 becomes 2.
            Me.PageIndex += 1
            Me.DataChanged = True
    
              
        Catch ex As Exception
            Me.Page.ErrorOnPage = True                    
    
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
          
        End Try
                
    End Sub

        ' event handler for Button with Layout
    Public Overridable Sub OrdersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
    
        Try
            
            ' Both values are read from the pager text boxes, and the page number is one-based.
            ' For example, size "25" and page "4" give PageSize 25 and PageIndex 3. Non-numeric
            ' text throws here, and the catch block then stops the reload.
            Me.DataChanged = True				
            Me.PageSize = Integer.Parse(Me.OrdersPagination.PageSize.Text)
            Me.PageIndex = Integer.Parse(Me.OrdersPagination.CurrentPage.Text) - 1				
    
              
        Catch ex As Exception
            Me.Page.ErrorOnPage = True                    
    
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
          
        End Try
                
    End Sub

        ' event handler for ImageButton
    Public Overridable Sub OrdersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    
        Try
            
            ' Does nothing on the first page, so the index never goes below 0 from this button.
            If Me.PageIndex > 0 Then 
                Me.PageIndex -= 1                    
                Me.DataChanged = True
            End If
    
              
        Catch ex As Exception
            Me.Page.ErrorOnPage = True                    
    
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
          
        End Try
                
    End Sub


' Generate the event handling functions for sorting events.
  
    ' event handler for LinkButton
    Public Overridable Sub CreatedByLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        ' Header click rule: if this column is already part of the sort, its direction is flipped.
        ' Otherwise the whole sort is replaced with this column ascending. For example, if the
        ' sort is OrderDate ascending, clicking OrderDate gives descending and clicking Freight
        ' gives Freight ascending only.
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.CreatedBy)

            
        ' Reset drops all existing sort columns, so the sort is never more than one header column
        ' deep after a click on a new column.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.CreatedBy, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        ' Only the flag is set here. The new sort is used when Control_PreRender calls LoadData,
        ' and it is kept across postbacks by SaveViewState.
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub CreatedOnLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        ' Uses the same toggle rule as CreatedByLabel_Click, applied to the CreatedOn column.
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.CreatedOn)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.CreatedOn, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub EmployeeIDLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.EmployeeID)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.EmployeeID, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub FreightLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.Freight)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.Freight, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub OrderDateLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.OrderDate)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.OrderDate, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub RequiredDateLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.RequiredDate)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.RequiredDate, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShipAddressLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipAddress)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipAddress, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShipCityLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipCity)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipCity, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShipCountryLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipCountry)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipCountry, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShipNameLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipName)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipName, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShippedDateLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShippedDate)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShippedDate, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShipPostalCodeLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipPostalCode)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipPostalCode, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShipRegionLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipRegion)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipRegion, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub ShipViaLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        ' Uses the same toggle rule, applied to ShipVia. The pager keeps its page index, and
        ' LoadData clamps it if needed.
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipVia)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipVia, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub UpdatedByLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.UpdatedBy)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.UpdatedBy, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        
    ' event handler for LinkButton
    Public Overridable Sub UpdatedOnLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.UpdatedOn)

            
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.UpdatedOn, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If	
            
        Me.DataChanged = True
    End Sub	
        

' Generate the event handling functions for button events.
      
    ' event handler for ImageButton
    Public Overridable Sub OrdersCopyButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  

        Dim qs As String
        Dim shouldRedirect As Boolean = True
        Dim confirmMsg As String
        Dim doneLoadingPgMsg As String
        Dim urlPath As String 

        
        ' {PK} is a placeholder for the selected row's key. If no row is checked,
        ' EvaluateExpressions throws the no-record-selected error, which is caught below and
        ' cancels the redirect.
        qs = "../Orders/AddOrders.aspx?Orders={PK}"

        urlPath = Nothing
        confirmMsg = Nothing    
        doneLoadingPgMsg = Nothing


        Try
            DbUtils.StartTransaction
            ' The control's ModifyRedirectUrl fills this control's placeholders first, then the
            ' page's own ModifyRedirectUrl handles the rest of the URL.
            qs = Me.ModifyRedirectUrl(qs, "", False)
            qs = Page.ModifyRedirectUrl(qs, "", False)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            ' Without a usable URL there is no redirect. The error alert is shown on the same page
            ' instead.
            shouldRedirect = False
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        ' The redirect happens after the try block, so the transaction has already ended. The
        ' thread abort that Response.Redirect(url) raises to end the response is not caught as an
        ' error here.
        If shouldRedirect Then
            ' Asks the page to save control state to session before leaving. SaveControlsToSession
            ' writes the keys that Control_Init reads back when the user returns.
            Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(qs)
        ElseIf urlPath IsNot Nothing AndAlso Not shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Page.CloseWindow(True)
        End If

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersDeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  

        Try
            DbUtils.StartTransaction
            ' Nothing is deleted when the page reports a refresh, so re-posting the same request
            ' does not delete again.
            If Not Me.Page.IsPageRefresh Then

                  
                    ' False means the selected rows are deleted from the database right away and
                    ' the flags for a reload are set. The call throws when no row is checked.
                    Me.DeleteSelectedRecords(False)

                      
            End If

            ' The deletes are committed only if every selected row was deleted. Any exception
            ' rolls all of them back.
            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  

        Dim qs As String
        Dim shouldRedirect As Boolean = True
        Dim confirmMsg As String
        Dim doneLoadingPgMsg As String
        Dim urlPath As String 

        
        ' Uses the same selection rule as the copy button, but sends the selected key to the edit
        ' page.
        qs = "../Orders/EditOrders.aspx?Orders={PK}"

        urlPath = Nothing
        confirmMsg = Nothing    
        doneLoadingPgMsg = Nothing


        Try
            DbUtils.StartTransaction
            qs = Me.ModifyRedirectUrl(qs, "", False)
            qs = Page.ModifyRedirectUrl(qs, "", False)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            shouldRedirect = False
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(qs)
        ElseIf urlPath IsNot Nothing AndAlso Not shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Page.CloseWindow(True)
        End If

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersExportCSVButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  


        Try
            DbUtils.StartTransaction

            ' The export uses the same customer filter and sort as the grid, but it covers every
            ' matching row, not just the current page.
            Dim whereClauseObj As WhereClause = CreateWhereClause()
                       

            Dim orderBy As OrderBy = Nothing
            orderBy = CreateOrderBy()

            Dim cols() As BaseColumn = _
                {OrdersTable.EmployeeID, OrdersTable.OrderDate, OrdersTable.RequiredDate, OrdersTable.ShippedDate, OrdersTable.ShipVia, OrdersTable.Freight, OrdersTable.ShipName, OrdersTable.ShipAddress, OrdersTable.ShipCity, OrdersTable.ShipRegion, OrdersTable.ShipPostalCode, OrdersTable.ShipCountry, OrdersTable.CreatedBy, OrdersTable.CreatedOn, OrdersTable.UpdatedBy, OrdersTable.UpdatedOn, _
                 Nothing
                }
            ' The CSV writer takes the table, filter, sort and column list and writes straight
            ' into this page's response.
            Dim export As ExportDataToCSV = New ExportDataToCSV(OrdersTable.Instance, whereClauseObj, orderBy, cols)
            export.Export(Me.Page.Response)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersExportExcelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  


        Try
            DbUtils.StartTransaction

            Dim whereClauseObj As WhereClause = CreateWhereClause()
                       

            Dim orderBy As OrderBy = Nothing
            orderBy = CreateOrderBy()
            
            ' Each ExcelColumn pairs a column with a cell format: "Short Date" for dates, and a
            ' currency format for Freight that shows negatives in parentheses, so -1234.5 appears
            ' as ($1,234.50).
            Dim export As New ExportDataToExcel(OrdersTable.Instance, whereClauseObj, orderBy)
            
            export.AddColumn(New ExcelColumn(OrdersTable.EmployeeID, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.OrderDate, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.RequiredDate, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShippedDate, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipVia, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.Freight, "$#,##0.00;($#,##0.00)"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipName, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipAddress, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipCity, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipRegion, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipPostalCode, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipCountry, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.CreatedBy, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.CreatedOn, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.UpdatedBy, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.UpdatedOn, "Short Date"))
            
            ' The workbook is written straight to the response. RegisterPostback keeps this button
            ' on a full postback so the file can be delivered.
            export.Export(Me.Page.Response)
            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersImportButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  

        Try
            ' The import itself happens in the popup opened by the client script set in
            ' Control_Load. This handler only opens and commits an empty transaction.
            DbUtils.StartTransaction
                        
            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersNewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  

        Dim qs As String
        Dim shouldRedirect As Boolean = True
        Dim confirmMsg As String
        Dim doneLoadingPgMsg As String
        Dim urlPath As String 

        
        ' This URL has no placeholder, so no row needs to be selected for the new-order page.
        qs = "../Orders/AddOrders.aspx"

        urlPath = Nothing
        confirmMsg = Nothing    
        doneLoadingPgMsg = Nothing


        Try
            DbUtils.StartTransaction
            qs = Me.ModifyRedirectUrl(qs, "", False)
            qs = Page.ModifyRedirectUrl(qs, "", False)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            shouldRedirect = False
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(qs)
        ElseIf urlPath IsNot Nothing AndAlso Not shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Page.CloseWindow(True)
        End If

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersPDFButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  

        Dim totalRowsWritten As Integer
        Dim pagesCompleted As Integer
        Dim tmpOrdersRecordArr() As OrdersRecord 
        Dim pdfRptObj As ReportTools.ReportCreator.PDFReport
        Dim tempBufferSize As Integer
        Dim totalRows As Integer
        Dim tempWc As WhereClause
        Dim tempOrderBy As OrderBy
        Dim tempColList As ColumnList
        Dim tmpRec As OrdersRecord 
        


        ' Records are read in batches of 5000, one batch per GetRecords call, so large exports are
        ' not loaded in a single query.
        tempBufferSize = 5000

        Try
            DbUtils.StartTransaction
                        
            pdfRptObj = New ReportTools.ReportCreator.PDFReport
            ' The report layout file is resolved relative to the current page's folder.
            pdfRptObj.SpecificReportFileName = Me.Page.Server.MapPath("ShowCustomers.OrdersPDFButton.report")
            pdfRptObj.Title = "Orders" 
            ' Each column is registered with a ${...} key. AddData uses the same key to supply
            ' that column's value for every row.
            pdfRptObj.AddColumn(OrdersTable.EmployeeID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${EmployeeID}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.OrderDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${OrderDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.RequiredDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${RequiredDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.ShippedDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShippedDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.ShipVia.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipVia}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            pdfRptObj.AddColumn(OrdersTable.Freight.Name, ReportTools.Shared.ReportEnum.Align.Right, "${Freight}", ReportTools.Shared.ReportEnum.Align.Right, 20)
            pdfRptObj.AddColumn(OrdersTable.ShipName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            pdfRptObj.AddColumn(OrdersTable.ShipAddress.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipAddress}", ReportTools.Shared.ReportEnum.Align.Left, 30)
            pdfRptObj.AddColumn(OrdersTable.ShipCity.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCity}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.ShipRegion.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipRegion}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.ShipPostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipPostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.ShipCountry.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCountry}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.CreatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.CreatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.UpdatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.UpdatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)

            totalRowsWritten = 0
            pdfRptObj.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            pdfRptObj.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
            ' Get the Where Clause and the Order By clause.
            tempWc = CreateWhereClause()
            tempOrderBy = CreateOrderBy()
                                   
            pagesCompleted = 0
            ' The total count decides when the batch loop stops. For example, 12000 rows are read
            ' as 5000, 5000 and 2000 in three queries.
            totalRows = OrdersTable.GetRecordCount(tempWc)
        
            tempColList = OrdersTable.GetColumnList()
            tmpOrdersRecordArr = Nothing
            
            Do 
                ' pagesCompleted is used as the page index and tempBufferSize as the page size, so
                ' batch n covers rows n*5000 to n*5000+4999 in sort order.
                tmpOrdersRecordArr = OrdersTable.GetRecords(tempWc, tempOrderBy, pagesCompleted, tempBufferSize)
                
                ' When RunQuery is False, because no customer record is available, nothing is
                ' written and the loop condition ends the loop after the first pass.
                If (tmpOrdersRecordArr IsNot Nothing) AndAlso (tmpOrdersRecordArr.Length > 0) AndAlso (tempWc.RunQuery) Then
                    For Each tmpRec In tmpOrdersRecordArr
                       ' Values are formatted with the record's own Format for each column, the
                       ' same formatting the record uses elsewhere. WriteRow then ends the row.
                       pdfRptObj.AddData("${EmployeeID}", tmpRec.Format(OrdersTable.EmployeeID), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${OrderDate}", tmpRec.Format(OrdersTable.OrderDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${RequiredDate}", tmpRec.Format(OrdersTable.RequiredDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShippedDate}", tmpRec.Format(OrdersTable.ShippedDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipVia}", tmpRec.Format(OrdersTable.ShipVia), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${Freight}", tmpRec.Format(OrdersTable.Freight), ReportTools.Shared.ReportEnum.Align.Right, 100)
                       pdfRptObj.AddData("${ShipName}", tmpRec.Format(OrdersTable.ShipName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipAddress}", tmpRec.Format(OrdersTable.ShipAddress), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipCity}", tmpRec.Format(OrdersTable.ShipCity), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipRegion}", tmpRec.Format(OrdersTable.ShipRegion), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipPostalCode}", tmpRec.Format(OrdersTable.ShipPostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipCountry}", tmpRec.Format(OrdersTable.ShipCountry), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${CreatedBy}", tmpRec.Format(OrdersTable.CreatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${CreatedOn}", tmpRec.Format(OrdersTable.CreatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${UpdatedBy}", tmpRec.Format(OrdersTable.UpdatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${UpdatedOn}", tmpRec.Format(OrdersTable.UpdatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.WriteRow()
                    Next
                    pagesCompleted += 1
                    totalRowsWritten += tmpOrdersRecordArr.Length
                End If
            Loop While (tmpOrdersRecordArr IsNot Nothing) AndAlso (totalRowsWritten < totalRows) AndAlso (tempWc.RunQuery)
            
            ' The report is closed before its bytes are read, so the byte array sent below holds
            ' the finished document.
            pdfRptObj.Close()
            ' Sent as an attachment named after the title, which here is "Orders.pdf".
            Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, pdfRptObj.Title & ".pdf", pdfRptObj.ReportInByteArray, 0, True)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersRefreshButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  


        Try
                            
            ' Sets ResetData on both the customer record control and the orders table found on the
            ' page, so both reload from the database in PreRender.
            Dim CustomersRecordControl1 As CustomersRecordControl = CType(Page.FindControlRecursively("CustomersRecordControl"), CustomersRecordControl)
            CustomersRecordControl1.ResetData = True
            Dim OrdersTableControl1 As OrdersTableControl = CType(Page.FindControlRecursively("OrdersTableControl"), OrdersTableControl)
            OrdersTableControl1.ResetData = True
            ' Drops the deferred deletions from both session and the property, so rows hidden by a
            ' deferred delete come back on the reload.
            OrdersTableControl1.RemoveFromSession(OrdersTableControl1, "DeletedRecordIds")
            OrdersTableControl1.DeletedRecordIds = Nothing
                                  
        Catch ex As Exception
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersResetButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  


        Try
                            
            ' Brings back the sort saved in session, or a fresh one, and reloads. Unlike
            ' ResetControl, it leaves the page index unchanged.
            Me.CurrentSortOrder.Reset()
       
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If         
            Me.DataChanged = True
                                  
        Catch ex As Exception
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub OrdersWordButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        ' NOTE: Any changes to the code here                                                                 
        ' may get overwritten by a code regeneration if the ID is not marked as customized.  

        Dim totalRowsWritten As Integer
        Dim pagesCompleted As Integer
        Dim tmpOrdersRecordArr() As OrdersRecord 
        Dim wordRptObj As ReportTools.ReportCreator.WordReport
        Dim tempBufferSize As Integer
        Dim totalRows As Integer
        Dim tempWc As WhereClause
        Dim tempOrderBy As OrderBy
        Dim tempColList As ColumnList
        Dim tmpRec As OrdersRecord 
        


        Try
            DbUtils.StartTransaction
            wordRptObj = New ReportTools.ReportCreator.WordReport
            ' The Word export follows the PDF export step for step: the same columns, batch size
            ' and loop, but with a Word template and a .doc attachment.
            wordRptObj.SpecificReportFileName = Me.Page.Server.MapPath("ShowCustomers.OrdersWordButton.word")
            wordRptObj.Title = "Orders"
            wordRptObj.AddColumn(OrdersTable.EmployeeID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${EmployeeID}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.OrderDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${OrderDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.RequiredDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${RequiredDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.ShippedDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShippedDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.ShipVia.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipVia}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            wordRptObj.AddColumn(OrdersTable.Freight.Name, ReportTools.Shared.ReportEnum.Align.Right, "${Freight}", ReportTools.Shared.ReportEnum.Align.Right, 20)
            wordRptObj.AddColumn(OrdersTable.ShipName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            wordRptObj.AddColumn(OrdersTable.ShipAddress.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipAddress}", ReportTools.Shared.ReportEnum.Align.Left, 30)
            wordRptObj.AddColumn(OrdersTable.ShipCity.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCity}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.ShipRegion.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipRegion}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.ShipPostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipPostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.ShipCountry.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCountry}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.CreatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.CreatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.UpdatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.UpdatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)

            ' Get the Where Clause and the Order By clause.
            tempWc = CreateWhereClause()
            tempOrderBy = CreateOrderBy()

            tempBufferSize = 5000
            totalRowsWritten = 0
            pagesCompleted = 0
            totalRows = OrdersTable.GetRecordCount(tempWc)        
            wordRptObj.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            wordRptObj.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
            tempColList = OrdersTable.GetColumnList()

            tmpOrdersRecordArr = Nothing
            
            
            ' Uses the same batch rule as the PDF loop: each pass adds 5000 rows until the count
            ' from GetRecordCount is reached.
            Do
                tmpOrdersRecordArr = OrdersTable.GetRecords(tempWc, tempOrderBy, pagesCompleted, tempBufferSize)
                
                If (tmpOrdersRecordArr IsNot Nothing) AndAlso (tmpOrdersRecordArr.Length > 0 ) AndAlso (tempWc.RunQuery) Then
                    For Each tmpRec In tmpOrdersRecordArr
                       wordRptObj.AddData("${EmployeeID}", tmpRec.Format(OrdersTable.EmployeeID), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${OrderDate}", tmpRec.Format(OrdersTable.OrderDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${RequiredDate}", tmpRec.Format(OrdersTable.RequiredDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShippedDate}", tmpRec.Format(OrdersTable.ShippedDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipVia}", tmpRec.Format(OrdersTable.ShipVia), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${Freight}", tmpRec.Format(OrdersTable.Freight), ReportTools.Shared.ReportEnum.Align.Right, 100)
                       wordRptObj.AddData("${ShipName}", tmpRec.Format(OrdersTable.ShipName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipAddress}", tmpRec.Format(OrdersTable.ShipAddress), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipCity}", tmpRec.Format(OrdersTable.ShipCity), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipRegion}", tmpRec.Format(OrdersTable.ShipRegion), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipPostalCode}", tmpRec.Format(OrdersTable.ShipPostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipCountry}", tmpRec.Format(OrdersTable.ShipCountry), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${CreatedBy}", tmpRec.Format(OrdersTable.CreatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${CreatedOn}", tmpRec.Format(OrdersTable.CreatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${UpdatedBy}", tmpRec.Format(OrdersTable.UpdatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${UpdatedOn}", tmpRec.Format(OrdersTable.UpdatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.WriteRow()
                    Next
                    pagesCompleted += 1
                    totalRowsWritten += tmpOrdersRecordArr.Length
                End If
            Loop While (tmpOrdersRecordArr IsNot Nothing) AndAlso (totalRowsWritten < totalRows) AndAlso (tempWc.RunQuery)
               
            ' Save completes the document before its bytes are read for the attachment
            ' "Orders.doc".
            wordRptObj.Save()
            Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, wordRptObj.Title & ".doc", wordRptObj.ReportInByteArray, 0, True)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            ' An error occured. Rollback the transaction.
            Page.RollBackTransaction(sender) 
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub


    
#End Region
  
  
#Region "Helper Functions"

    ''' <summary>
    ''' Passes URL placeholder handling to the page's EvaluateExpressions, along with this control
    ''' as the source of the record values.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' If the URL has parameters for this control, they are filled from the first checked row's
    ''' record. A URL containing "{" with no row checked throws the no-record-selected error. If no
    ''' parameters are for this control, the URL is returned unchanged.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If needToProcess Then
            Dim recCtl As OrdersTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' A record must be selected to evaluate the URL parameters.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If

            ' rec stays Nothing when no row is checked and the URL has no "{", so the
            ' four-argument overload still gets a call without a record.
            Dim rec As OrdersRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    ''' <summary>
    ''' Returns the repeater position of the first checked row, or -1 if none is checked. For
    ''' example, with rows 2 and 4 checked it returns 2.
    ''' </summary>
    Public Overridable Function GetSelectedRecordIndex() As Integer
        Dim counter As Integer = 0
        Dim recControl As OrdersTableControlRow
        For Each recControl In Me.GetRecordControls()
            If recControl.OrdersRecordRowSelection.Checked Then
                Return counter
            End If
            counter += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' With several rows checked, only the first in repeater order is used, which is the row whose
    ''' key fills {PK} in copy and edit URLs.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As OrdersTableControlRow
        Dim selectedList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
        If selectedList.Length = 0 Then
            Return Nothing
        End If
        Return selectedList(0)
    End Function

    ''' <summary>
    ''' The 25 is only the starting capacity. Any number of checked rows is returned, in repeater
    ''' order.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As OrdersTableControlRow()
        Dim selectedList As ArrayList = New ArrayList(25)
        Dim recControl As OrdersTableControlRow
        For Each recControl In Me.GetRecordControls()
            If recControl.OrdersRecordRowSelection.Checked Then
                selectedList.Add(recControl)
            End If
        Next
        Return DirectCast(selectedList.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())
    End Function

    ''' <summary>
    ''' With deferDeletion True, selected rows are only hidden and unchecked; saved rows are listed
    ''' in DeletedRecordIds until SaveData deletes them. With False, each row is deleted now and the
    ''' grid is flagged to reload. No selection throws the no-record-selected error.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            ' A record must be selected to delete.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If

        Dim recCtl As OrdersTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
                ' New rows have no stored id, so they are only hidden. SaveData skips hidden rows,
                ' so they are never saved.
                If Not recCtl.IsNewRecord Then
                    Me.AddToDeletedRecordIds(recCtl)
                End If
                recCtl.Visible = False
                recCtl.OrdersRecordRowSelection.Checked = False
            Else
                recCtl.Delete()
                ' Setting the DataChanged to True results in the page being refreshed with
                ' the most recent data from the database.
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the row controls in repeater order, which matches DataSource order. It returns
    ''' Nothing if the repeater is missing.
    ''' </summary>
    Public Function GetRecordControls() As OrdersTableControlRow()
        Dim recList As ArrayList = New ArrayList()
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then
            Return Nothing
        End If

        Dim repItem As System.Web.UI.WebControls.RepeaterItem
        For Each repItem In rep.Items
            Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
            recList.Add(recControl)
        Next

        Return DirectCast(recList.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())
    End Function

    ''' <summary>
    ''' Replaces the base Page with the application page type, so page helpers can be called without
    ''' casting. DirectCast throws if the control is placed on any other page type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
    
    ''' <summary>
    ''' LoadData and every export get their sort from here, so overriding this changes the order
    ''' everywhere at once.
    ''' </summary>
    Public Overloads Overridable Function CreateOrderBy() As OrderBy
        Return Me.CurrentSortOrder
    End Function
	
    ''' <summary>
    ''' Filters orders to the CustomerID of the record shown by CustomersRecordControl. The same key
    ''' is stored in session as KeyValue XML so the four-argument overload can rebuild the filter
    ''' later.
    ''' </summary>
    Public Overloads Overridable Function CreateWhereClause() As WhereClause   
        OrdersTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        Dim kv As KeyValue = New KeyValue
        Dim rfCustomersid_Customers As CustomersRecordControl = CType(MiscUtils.FindControlRecursively(Page, "CustomersRecordControl"), CustomersRecordControl)
        ' If the customer control, its record or the CustomerID is missing, the clause is returned
        ' with RunQuery False before the session is written. The session then keeps whatever key
        ' an earlier call stored.
        If Not IsNothing(rfCustomersid_Customers) AndAlso Not IsNothing(rfCustomersid_Customers.GetRecord) AndAlso Not IsNothing(rfCustomersid_Customers.GetRecord.CustomerID) Then
            
            ' The ID is compared as its string form with an equals test.
            wc.iAND(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, rfCustomersid_Customers.GetRecord.CustomerID.ToString)    
            kv.AddElement(OrdersTable.CustomerID.InternalName, rfCustomersid_Customers.GetRecord.CustomerID.ToString)

        Else
            wc.RunQuery = False
            Return wc            
        End If
        
        HttpContext.Current.Session("OrdersTableControlWhereClause") = kv.ToXmlString()
        
        Return wc
    End Function
    
    ''' <summary>
    ''' Rebuilds the CustomerID filter from the session key written by the no-argument overload, not
    ''' from the page's controls. With no key, non-XML text or no CustomerID in it, the clause has
    ''' no condition, and RunQuery is not set to False here.
    ''' </summary>
    Public Overloads Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause    
        ' By default AutoTypeAheadSearch and AutoTypeAheadWordSeparators are not passed  
        OrdersTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        
        Dim appPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        Dim kvXml As String = DirectCast(HttpContext.Current.Session("OrdersTableControlWhereClause"), String)
        If kvXml IsNot Nothing Then 
            If KeyValue.IsXmlKey(kvXml) Then
                Dim kvp As KeyValue = KeyValue.XmlToKey(kvXml)
                If Not IsNothing(kvp) AndAlso kvp.ContainsColumn(OrdersTable.CustomerID) Then  
                    wc.iAND(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, kvp.GetColumnValue(OrdersTable.CustomerID).ToString())
                End If
            End If
        End If
        
        Return wc
                
    End Function
       
    ''' <summary>
    ''' Builds a display snippet of resultItem around the place where prefixText matches, trimmed to
    ''' about columnLength characters with "..." marks and cut at line breaks. It then adds the
    ''' snippet in double quotes to resultList. It returns True only when a new snippet was added.
    ''' The mode strings are compared in lower case.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
    ' By default AutoTypeAheadSearch and AutoTypeAheadWordSeparators are not passed     
       
      
        Dim foundTextPos As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))  
        'final result text to be displayed in suggestion list          
        Dim result As String = ""
        Dim MatchFound As Boolean = False
        Dim FirstCharSeparator As Boolean = False 
        Dim Retval As Boolean = False 
    

        ' In words-starting mode, a match that is not at position 0 must follow a separator.
        ' AutoTypeAheadWordSeparators is inserted into the pattern as raw regex text, while
        ' prefixText is escaped.
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And foundTextPos <> 0) Then
            Dim regExpr As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regExpr.IsMatch(resultItem) Then 
                foundTextPos = regExpr.Match(resultItem).Index
                FirstCharSeparator = True
            End If            
            ' \S* extends the match back over the non-space characters before the separator, so
            ' the snippet starts at the beginning of that word.
            If Not (resultItem.Chars(foundTextPos).ToString() = " ") Then 
                Dim regExpr1 As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regExpr1.IsMatch(resultItem) Then 
                        foundTextPos = regExpr1.Match(resultItem).Index
                        FirstCharSeparator = True
                    End If
            End If
        End If              
        
        ' A suggestion is built only when the text matches at the start, a word-start match was
        ' found, or the mode is anywhere-in-string. Otherwise nothing is added and False is
        ' returned.
        If (foundTextPos = 0) Or (FirstCharSeparator Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            ' Beginning-aligned display, for example with columnLength 20 and a 30-character item.
            ' A match at 12 leaves 18 characters, which fit, giving "..." plus those 18. A match
            ' at 0 gives the first 17 characters plus "...". A match at 5 gives "..." plus 14
            ' characters plus "...".
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")  Then

                ' In anywhere mode the start moves back to the beginning of the word that contains
                ' the match.
                Dim regExpr As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)                
                If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then                    
                    If (regExpr.IsMatch(resultItem)) Then 
                        foundTextPos = regExpr.Match(resultItem).Index
                        FirstCharSeparator = True
                    End If
                End If
                If (Len(resultItem) - foundTextPos) <= columnLength Then
                    If foundTextPos = 0 Then
                        result = resultItem
                    Else
                        result = "..." + resultItem.Substring(foundTextPos, Len(resultItem) - foundTextPos) 
                    End If
                ElseIf foundTextPos = 0 Then
                    result = resultItem.Substring(foundTextPos, columnLength - 3) + "..." 
                Else
                    result = "..." + resultItem.Substring(foundTextPos, columnLength - 6) + "..." 
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") = True Then
                ' CType rounds half to even, so columnLength 25 gives halfColumn 12, and 20 gives
                ' 10.
                Dim  halfColumn As Integer = CType(columnLength / 2, Integer)
                If Len(resultItem) <= columnLength Then
                    result = resultItem
                ElseIf foundTextPos + Len(prefixText) = columnLength Then
                    result = resultItem.Substring(0, columnLength) + "..." 
                ElseIf (Len(resultItem) - foundTextPos) < halfColumn Then
                    ' When the match is within half a column of the end, the last columnLength
                    ' characters are shown. Otherwise the window is placed around the match, for
                    ' example a match at 30 with columnLength 20 shows characters 20 to 39 between
                    ' two "...".
                    result = "..." + resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                ElseIf foundTextPos <= halfColumn Then
                    result = resultItem.Substring(0, columnLength) + "..." 
                Else
                    result = "..." + resultItem.Substring(foundTextPos - halfColumn, columnLength) + "..."
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") = True Then

                ' End-aligned display moves the position to the first whitespace after the match
                ' start, which is the end of the matched word. For example, "big red truck" with
                ' prefix "re" at 4 moves to 7 and gives "big red...".
                Dim regExpr As New Regex("\s", RegexOptions.IgnoreCase)
                If (regExpr.IsMatch(resultItem, foundTextPos + 1)) Then 
                    foundTextPos = regExpr.Match(resultItem, foundTextPos + 1).Index
                Else
                    foundTextPos = resultItem.Length
                End If
                If foundTextPos > Len(resultItem) Then 
                    foundTextPos = Len(resultItem)
                End If 
                If foundTextPos <= columnLength Then
                    If foundTextPos = Len(resultItem) Then
                        result = resultItem.Substring(0, foundTextPos)
                    Else
                        result = resultItem.Substring(0, foundTextPos) + "..." 
                    End If
                ElseIf foundTextPos = Len(resultItem) Then
                    ' When the word ends too far in, the snippet is the columnLength - 3
                    ' characters ending at that point, with "..." in front.
                    result = "..." + resultItem.Substring(foundTextPos - (columnLength - 3), columnLength - 3) 
                Else
                    result = "..." + resultItem.Substring(foundTextPos - (columnLength - 6), columnLength - 6) + "..." 
                End If

            End If

            ' The prefix is found again inside the trimmed snippet, ignoring case, so the
            ' line-break trimming below works relative to the match.
            Dim foundTextPositionInString As  Integer = result.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
             
            Dim ln As New Regex("(" + Chr(13) + Chr(10) + "|" + Chr(10) + ")", RegexOptions.IgnoreCase)
            
            Dim NewLinePosition_ToLeft As Integer = -1
            ' The first CRLF or LF at or after the match ends the snippet. A trailing "..." is put
            ' back if the snippet already had one.
            If foundTextPositionInString > -1 AndAlso ln.IsMatch(result, foundTextPositionInString) Then 
                NewLinePosition_ToLeft = ln.Match(result, foundTextPositionInString).Index
            End If             
            If NewLinePosition_ToLeft > -1 Then
                If result.EndsWith("...") Then
                    result = (result.Substring(0, NewLinePosition_ToLeft) + "...")
                Else
                    result = result.Substring(0, NewLinePosition_ToLeft)
                End If
            End If

            ' RightToLeft makes the search run leftwards from the match, finding the nearest line
            ' break before it. Only the text after that break is kept.
            Dim ln_ToRight As New Regex("(" + Chr(13) + Chr(10) + "|" + Chr(10) + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)

            Dim NewLinePosition_ToRight As Integer = -1
            If (foundTextPositionInString > -1 AndAlso ln_ToRight.IsMatch(result, foundTextPositionInString)) Then 
                NewLinePosition_ToRight = ln_ToRight.Match(result, foundTextPositionInString).Index
            End If            
            If NewLinePosition_ToRight > -1 Then
                If result.StartsWith("..." ) Then
                    result = ("..." + result.Substring(NewLinePosition_ToRight + ln_ToRight.Match(result, foundTextPositionInString).Length))
                Else
                    result = (result.Substring(NewLinePosition_ToRight + ln_ToRight.Match(result, foundTextPositionInString).Length) )
                End If
            End If

            ' Suggestions are stored with surrounding double quotes, so the duplicate check
            ' compares the quoted form too.
            If (result IsNot Nothing) AndAlso Not resultList.Contains("""" & result & """") Then
                resultList.Add("""" & result & """")
                Retval = True
            End If
        End If
        Return Retval
    End Function
    
    ''' <summary>
    ''' Called by LoadData before the row count. As shown, it changes no state, so PageSize comes
    ''' from session, view state or the page-size button.
    ''' </summary>
    Protected Overridable Sub GetPageSize() 
        
        If Me.OrdersPagination.PageSize.Text.Trim <> "" Then                        
            Try 
            Catch ex As Exception
            
            End Try
        End If
                
    End Sub

    ''' <summary>
    ''' Puts new records in front of DataSource. Unsaved new rows on screen are rebuilt from their
    ''' text boxes, unless ResetData is set, and then AddNewRecord blank records are added. For
    ''' example, 10 loaded records, one visible unsaved row and AddNewRecord 2 give 2 blanks, then
    ''' the unsaved row, then the 10.
    ''' </summary>
    Protected Overridable Sub AddNewRecords() 

        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()
        
        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            Dim rc As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rc Is Nothing Then
                Return
            End If

            Dim recCtl As System.Web.UI.WebControls.RepeaterItem
            ' Loop though all the recControls
            ' create a record, set the record ID
            For Each recCtl In rc.Items
                Dim recControl As OrdersTableControlRow = DirectCast(recCtl.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
            
                ' Hidden new rows, such as those removed by a deferred delete, are not carried
                ' over and disappear on this reload.
                If recControl.Visible AndAlso recControl.IsNewRecord() Then 
    
                    Dim rec As OrdersRecord = New OrdersRecord()
          
                    ' Each field is parsed only when its text is non-empty. Empty inputs keep
                    ' whatever a new OrdersRecord starts with.
                    If recControl.CreatedBy.Text <> "" Then
                        rec.Parse(recControl.CreatedBy.Text, OrdersTable.CreatedBy)
                    End If
                    If recControl.CreatedOn.Text <> "" Then
                        rec.Parse(recControl.CreatedOn.Text, OrdersTable.CreatedOn)
                    End If
                    If recControl.EmployeeID.Text <> "" Then
                        rec.Parse(recControl.EmployeeID.Text, OrdersTable.EmployeeID)
                    End If
                    If recControl.Freight.Text <> "" Then
                        rec.Parse(recControl.Freight.Text, OrdersTable.Freight)
                    End If
                    If recControl.OrderDate.Text <> "" Then
                        rec.Parse(recControl.OrderDate.Text, OrdersTable.OrderDate)
                    End If
                    If recControl.RequiredDate.Text <> "" Then
                        rec.Parse(recControl.RequiredDate.Text, OrdersTable.RequiredDate)
                    End If
                    If recControl.ShipAddress.Text <> "" Then
                        rec.Parse(recControl.ShipAddress.Text, OrdersTable.ShipAddress)
                    End If
                    If recControl.ShipCity.Text <> "" Then
                        rec.Parse(recControl.ShipCity.Text, OrdersTable.ShipCity)
                    End If
                    If recControl.ShipCountry.Text <> "" Then
                        rec.Parse(recControl.ShipCountry.Text, OrdersTable.ShipCountry)
                    End If
                    If recControl.ShipName.Text <> "" Then
                        rec.Parse(recControl.ShipName.Text, OrdersTable.ShipName)
                    End If
                    If recControl.ShippedDate.Text <> "" Then
                        rec.Parse(recControl.ShippedDate.Text, OrdersTable.ShippedDate)
                    End If
                    If recControl.ShipPostalCode.Text <> "" Then
                        rec.Parse(recControl.ShipPostalCode.Text, OrdersTable.ShipPostalCode)
                    End If
                    If recControl.ShipRegion.Text <> "" Then
                        rec.Parse(recControl.ShipRegion.Text, OrdersTable.ShipRegion)
                    End If
                    If recControl.ShipVia.Text <> "" Then
                        rec.Parse(recControl.ShipVia.Text, OrdersTable.ShipVia)
                    End If
                    If recControl.UpdatedBy.Text <> "" Then
                        rec.Parse(recControl.UpdatedBy.Text, OrdersTable.UpdatedBy)
                    End If
                    If recControl.UpdatedOn.Text <> "" Then
                        rec.Parse(recControl.UpdatedOn.Text, OrdersTable.UpdatedOn)
                    End If
                    ' The row's preserved input is queued at the same position as its record, so
                    ' DataBind gives it back to the matching row.
                    newUIDataList.Add(recControl.PreservedUIData())

                    newRecordList.Add(rec)
                    
                End If   
            Next
        End If
        
        ' Add any new empty records to the list.
        Dim index As Integer
        For index = 1 To Me.AddNewRecord
            
            ' Each blank is inserted at index 0, so blank rows end up ahead of the carried-over
            ' new rows.
            newRecordList.Insert(0, New OrdersRecord())
            newUIDataList.Insert(0, New Hashtable())
            
        Next
        ' Set back to 0 so the blank rows are added only once, not again on the next reload.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            ' This expects DataSource to be set already, which LoadData does in every branch
            ' before calling this method.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)
    
            Me.DataSource = DirectCast(finalList.ToArray(GetType(OrdersRecord)), OrdersRecord())
        End If
        
        If newUIDataList.Count > 0 Then
            ' UIData gets the same number of entries in front as DataSource, which keeps UIData(i)
            ' lined up with DataSource(i) for the new rows.
            Me.UIData.InsertRange(0, newUIDataList)
        End If
            
    End Sub

    ''' <summary>
    ''' Appends the row's id in brackets, with a comma before it when the list is not empty. For
    ''' example, Nothing becomes "[12]", and a second call gives "[12],[15]". New rows have no id
    ''' and are ignored.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControlRow)
        If rec.IsNewRecord() Then  
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    ''' <summary>
    ''' The brackets keep the substring test exact. "[1]" is not found inside "[12],[15]", while
    ''' "[15]" is. An empty or Nothing list means no row is marked.
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    
#End Region

#Region "Overridden Methods"
  
              
    ''' <summary>
    ''' These per-column hooks are empty here and are called at the end of DataBind, after the rows
    ''' are bound. Override one to change its header link.
    ''' </summary>
    Public Overridable Sub SetCreatedByLabel()
    End Sub
        
              
    Public Overridable Sub SetCreatedOnLabel()
    End Sub
        
              
    Public Overridable Sub SetEmployeeIDLabel1()
    End Sub
        
              
    Public Overridable Sub SetFreightLabel()
    End Sub
        
              
    Public Overridable Sub SetOrderDateLabel()
    End Sub
        
              
    Public Overridable Sub SetRequiredDateLabel()
    End Sub
        
              
    Public Overridable Sub SetShipAddressLabel()
    End Sub
        
              
    Public Overridable Sub SetShipCityLabel()
    End Sub
        
              
    Public Overridable Sub SetShipCountryLabel()
    End Sub
        
             
    Public Overridable Sub SetShipNameLabel()
    End Sub
        
              
    Public Overridable Sub SetShippedDateLabel()
    End Sub
        
              
    Public Overridable Sub SetShipPostalCodeLabel()
    End Sub
        
              
    Public Overridable Sub SetShipRegionLabel()
    End Sub
        
              
    Public Overridable Sub SetShipViaLabel1()
    End Sub
        
              
    Public Overridable Sub SetUpdatedByLabel()
    End Sub
        
              
    Public Overridable Sub SetUpdatedOnLabel()
    End Sub
        
		
#End Region
    
End Class
	
#End Region

End Namespace
