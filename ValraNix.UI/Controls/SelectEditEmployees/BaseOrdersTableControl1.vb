' Shows a pageable, sortable grid of Orders records, restricted to orders whose CreatedBy equals
' the EmployeeID of the EmployeesRecordControl found on the same page, with add, deferred delete,
' edit-redirect and sort-reset buttons. Event handlers do no loading themselves: they only change
' PageIndex, PageSize, DisplayLastPage, CurrentSortOrder, AddNewRecord or the deleted-id list and
' set DataChanged. Control_PreRender then calls LoadData and DataBind inside a transaction. Sort,
' paging and pending deletions survive postbacks through ViewState, and survive navigation through
' session keys that Control_Init reads once and then clears. The second CreateWhereClause overload
' and FormatSuggestions build and trim type-ahead suggestions, reusing the employee key that the
' first overload leaves in session.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

Imports Resources
#End Region

  
Namespace Controls.SelectEditEmployees

#Region "Section 1: Do not modify this section."

''' <summary>
''' Holds all of the table's per-request state (DataSource, UIData, paging and sort fields, the
''' DataChanged, ResetData and AddNewRecord flags, and DeletedRecordIds) that the handlers,
''' LoadData, DataBind and SaveData share.
''' </summary>
Public Class BaseOrdersTableControl1
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Runs on Init, before ViewState is loaded, so values restored here can still be replaced
        ''' by LoadViewState on a postback.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
            ' Initialize the table's current sort order.
            If Me.InSession(Me, "Order_By") Then
                ' The sort order is stored as the XML produced by CurrentSortOrder.ToXmlString in
                ' SaveControlsToSession, so FromXmlString rebuilds the same OrderBy object.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                ' With no saved sort, a new OrderBy built with (true, true) is used, which is also
                ' the fallback in LoadViewState, ResetControl and the Reset button.
                Me.CurrentSortOrder = new OrderBy(true, true)
            End If
    
            ' Setup default pagination settings.
            
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            ' Session stores these values as strings, so CInt converts them back; when nothing is
            ' saved the defaults are 10 rows per page and page index 0.
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' Clearing right after reading means the session values are applied only once, when
            ' the page is first reached; later postbacks rely on ViewState instead.
            Me.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Runs on every request, including postbacks; handlers attached with AddHandler do not
        ''' persist between requests, so each one must be wired again here before the postback
        ''' events are raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Writes the page's app-relative path into session on every load, next to the
            ' where-clause key that CreateWhereClause stores, for code that works from session
            ' rather than from the control tree.
            SaveControlsToSession_Ajax()
        
            ' Show confirmation message on Click
            Me.OrdersDeleteButton1.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
            ' Setup the pagination events.
            
          AddHandler Me.OrdersPagination1.FirstPage.Click, AddressOf OrdersPagination1_FirstPage_Click
        
          ' Each pagination handler only adjusts PageIndex, PageSize or DisplayLastPage and sets
          ' DataChanged; the actual re-query happens later, in Control_PreRender.
          AddHandler Me.OrdersPagination1.LastPage.Click, AddressOf OrdersPagination1_LastPage_Click
        
          AddHandler Me.OrdersPagination1.NextPage.Click, AddressOf OrdersPagination1_NextPage_Click
        
          AddHandler Me.OrdersPagination1.PageSizeButton.Click, AddressOf OrdersPagination1_PageSizeButton_Click
        
          AddHandler Me.OrdersPagination1.PreviousPage.Click, AddressOf OrdersPagination1_PreviousPage_Click
        
    
            ' Setup the sort events.
            
            AddHandler Me.CreatedOnLabel1.Click, AddressOf CreatedOnLabel1_Click
        
            ' Each header LinkButton is paired with a handler that toggles or replaces the sort on
            ' its own column.
            AddHandler Me.CustomerIDLabel3.Click, AddressOf CustomerIDLabel3_Click
        
            AddHandler Me.EmployeeIDLabel1.Click, AddressOf EmployeeIDLabel1_Click
        
            AddHandler Me.FreightLabel1.Click, AddressOf FreightLabel1_Click
        
            AddHandler Me.OrderDateLabel1.Click, AddressOf OrderDateLabel1_Click
        
            AddHandler Me.RequiredDateLabel1.Click, AddressOf RequiredDateLabel1_Click
        
            AddHandler Me.ShipAddressLabel1.Click, AddressOf ShipAddressLabel1_Click
        
            AddHandler Me.ShipCityLabel1.Click, AddressOf ShipCityLabel1_Click
        
            AddHandler Me.ShipCountryLabel1.Click, AddressOf ShipCountryLabel1_Click
        
            AddHandler Me.ShipNameLabel1.Click, AddressOf ShipNameLabel1_Click
        
            AddHandler Me.ShippedDateLabel1.Click, AddressOf ShippedDateLabel1_Click
        
            AddHandler Me.ShipPostalCodeLabel1.Click, AddressOf ShipPostalCodeLabel1_Click
        
            AddHandler Me.ShipRegionLabel1.Click, AddressOf ShipRegionLabel1_Click
        
            AddHandler Me.ShipViaLabel2.Click, AddressOf ShipViaLabel2_Click
        
            AddHandler Me.UpdatedByLabel1.Click, AddressOf UpdatedByLabel1_Click
        
            AddHandler Me.UpdatedOnLabel1.Click, AddressOf UpdatedOnLabel1_Click
        
    
            ' Setup the button events.
            
          AddHandler Me.OrdersAddButton1.Click, AddressOf OrdersAddButton1_Click
        
          ' Delete only hides rows and records their ids; the database delete happens later, in
          ' SaveData.
          AddHandler Me.OrdersDeleteButton1.Click, AddressOf OrdersDeleteButton1_Click
        
          AddHandler Me.OrdersEditButton1.Click, AddressOf OrdersEditButton1_Click
        
          AddHandler Me.OrdersResetButton1.Click, AddressOf OrdersResetButton1_Click
        
    
        End Sub        

#Region "Helper Functions"

        ''' <summary>
        ''' Called from Control_PreRender when a reload is due. It builds the filter, counts
        ''' matching rows, clamps the page index, fills DataSource from the right source and then
        ''' prepends any pending new rows through AddNewRecords.
        ''' </summary>
        Public overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            
            Try
        
                ' CreateWhereClause sets RunQuery to False when no parent employee record is
                ' available, which sends the method down the empty-table branch below.
                Dim where As WhereClause = CreateWhereClause()
                ' No count or query is run in this case, but AddNewRecords is still called, so
                ' rows the user is adding are kept on the otherwise empty table.
                If where IsNot Nothing AndAlso Not where.RunQuery Then
                    ' If we are coming back from an invalid query, make sure the
                    ' table is empty and set up for the user to try again.
                    Dim tmpList As new ArrayList(0)
                    ' ToArray with an explicit element type yields an OrdersRecord array, so
                    ' DataSource is an empty typed array here rather than Nothing, and DataBind
                    ' still binds the pagination controls and an empty repeater.
                    Me.DataSource = DirectCast(tmpList.ToArray(GetType(OrdersRecord)), OrdersRecord())
                    
                    ' Return skips the count, so TotalRecords and TotalPages keep whatever values
                    ' they already had.
                    AddNewRecords()
                    Return
                End If

                ' Compute the sort order
                Dim orderBy As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()
                
                ' Get the total number of records to be displayed.
                Me.TotalRecords = OrdersTable.GetRecordCount(where)

                ' Make sure PageIndex doesn't fall outside the new TotalPages range,
                ' just in case a lot of records were just deleted.
                If (Me.TotalPages <= 0 OrElse Me.PageIndex < 0) Then
                    ' Example: after deletions leave 0 records, TotalPages is 0, so the index is
                    ' forced to 0 rather than to -1.
                    Me.PageIndex = 0
                elseIf (Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages) Then
                    ' Example: 25 records at 10 per page gives TotalPages 3, so a stale PageIndex
                    ' of 5, or a LastPage click (DisplayLastPage), yields index 2.
                    Me.PageIndex = Me.TotalPages - 1
                Else
                    ' Use this page index.
                End If

                ' Get the records from the database.
                If (Me.TotalRecords <= 0) Then
                    ' No records matching query.
                    Dim tmpList As new ArrayList(0)
                    ' No database fetch when the count is zero; an empty typed array keeps
                    ' DataBind working.
                    Me.DataSource = DirectCast(tmpList.ToArray(GetType(OrdersRecord)), OrdersRecord())
                elseIf (Me.AddNewRecord > 0) Then
                    ' Get the page with the added record.
                    Dim recList As ArrayList = New ArrayList
                    ' When a row is being added, the current page is rebuilt from the rows already
                    ' on screen instead of being re-queried. Each saved row reloads its record,
                    ' captures its UI state and appends its preserved UI data to UIData. New rows
                    ' are skipped because AddNewRecords re-creates them from their inputs.
                    For Each orderDetailsTableControlRow As OrdersTableControl1Row In Me.GetRecordControls
                        If orderDetailsTableControlRow.IsNewRecord = False Then
                            orderDetailsTableControlRow.DataSource = orderDetailsTableControlRow.GetRecord()
                            orderDetailsTableControlRow.GetUIData()
                            recList.Add(orderDetailsTableControlRow.DataSource) 
                            Me.UIData.Add(orderDetailsTableControlRow.PreservedUIData())
                        End If
                    Next

                    ' In this branch DataSource holds only the existing rows in their on-screen
                    ' order, so the visible page does not shift while a blank row is inserted.
                    Me.DataSource = DirectCast(recList.ToArray(GetType(OrdersRecord)), OrdersRecord())
                Else
                    ' Get the data from the database for the current page.
                    Me.DataSource = OrdersTable.GetRecords(where, orderBy, Me.PageIndex, Me.PageSize)
                End If

                ' Runs after every branch that loads data, prepending unsaved and requested new
                ' rows ahead of the fetched records.
                Me.AddNewRecords()
        
                ' The select-all checkbox is cleared because the rows it referred to have just
                ' been replaced.
                OrdersToggleAll1.Checked = False
        
            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                ' The user-facing text gets the inner message appended so that Control_PreRender's
                ' alert shows the underlying cause.
                If Not (ex.InnerException Is Nothing) Then
                    msg = msg + " InnerException: " + ex.InnerException.Message
                End If
                ' The new exception carries the combined text and ex.InnerException as its inner
                ' exception, not ex itself.
                Throw New Exception(msg, ex.InnerException)
            End Try            
        End Sub

        ''' <summary>
        ''' Must run after LoadData: it expects DataSource, UIData, PageIndex and TotalPages to be
        ''' current, and it pairs each repeater item with the record at the same index.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the database record for each row in this table.  It also stores the
            ' values from the database in the "Preserved Data" hidden fields so that you
            ' can compare them during an Update to determine which fields the
            ' user changed.

            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' DataSource is Nothing only if LoadData never set it; every LoadData path that
                ' completes assigns at least an empty array.
                Return
            End If
    
            ' Pre-fetch data from related tables for better performance.
            PreFetchForeignKeyValues()

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Call the Set methods for each controls on the panel
            
            Dim __OrdersTableControl1Repeater As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"), Repeater)
            ' Without the repeater nothing is bound, and SetFormulaControls and the header Set
            ' methods are skipped as well.
            If __OrdersTableControl1Repeater Is Nothing Then
                Return
            End If
            
            ' Binding the repeater first creates one item per record; the loop below then hands
            ' each row control its record by position.
            __OrdersTableControl1Repeater.DataSource = Me.DataSource
            __OrdersTableControl1Repeater.DataBind()
            
            Dim index As Integer = 0
            For Each repItem As RepeaterItem In __OrdersTableControl1Repeater.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim OrdersTableControl1Row As OrdersTableControl1Row = Ctype(repItem.FindControl("OrdersTableControl1Row"), OrdersTableControl1Row)
                ' Relies on the repeater items being in the same order as the DataSource array,
                ' which holds because the repeater was just bound to that array.
                OrdersTableControl1Row.DataSource = DataSource(index)
                ' UIData lines up with DataSource by index because AddNewRecords prepends UI data
                ' in the same order as records; rows beyond UIData's count get no previous UI
                ' data.
                If Me.UIData.Count > index Then
                    OrdersTableControl1Row.PreviousUIData = Me.UIData(index)
                End If
                OrdersTableControl1Row.DataBind()            
                ' Rows queued for deferred deletion stay hidden after every rebind until SaveData
                ' deletes them and clears the list.
                OrdersTableControl1Row.Visible = Not InDeletedRecordIds(OrdersTableControl1Row)
        
                index += 1 
            Next
        
            ' These header Set methods are empty overridable hooks in this class, called after all
            ' rows are bound.
            SetCreatedOnLabel1()
            SetCustomerIDLabel3()
            SetEmployeeIDLabel1()
            SetFreightLabel1()
            SetOrderDateLabel1()
            SetRequiredDateLabel1()
            SetShipAddressLabel1()
            SetShipCityLabel1()
            SetShipCountryLabel1()
            SetShipNameLabel1()
            SetShippedDateLabel1()
            SetShipPostalCodeLabel1()
            SetShipRegionLabel1()
            SetShipViaLabel2()
            SetUpdatedByLabel1()
            SetUpdatedOnLabel1()
            
            
            ' Empty hook called last, once all rows and headers are bound.
            Me.SetFormulaControls()
        End Sub
        
        Public overridable Sub SetFormulaControls()
        
        End Sub
        
        ''' <summary>
        ''' Called from DataBind before rows bind. The four columns passed here are the same four
        ''' that AddNewRecords reads from drop-down lists; other columns are not pre-fetched.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
            If Microsoft.VisualBasic.IsNothing(Me.DataSource) Then 
                Return
            End If
            
            Me.Page.PregetDfkaRecords(OrdersTable.CustomerID, Me.DataSource)
      Me.Page.PregetDfkaRecords(OrdersTable.EmployeeID, Me.DataSource)
      Me.Page.PregetDfkaRecords(OrdersTable.ShipVia, Me.DataSource)
      Me.Page.PregetDfkaRecords(OrdersTable.UpdatedBy, Me.DataSource)
      
        End Sub

        ''' <summary>
        ''' Empty hook, called at the start of Control_PreRender inside the transaction.
        ''' </summary>
        Public overridable Sub RegisterPostback()
        End Sub
        
        ' Evaluates a formula.
        Public overridable Function EvaluateFormula(formula as String, Optional dataSourceForEvaluate as BaseClasses.Data.BaseRecord = Nothing, Optional format as String = Nothing) As String
            ' Compute formula result.
            Dim evaluator As new FormulaEvaluator()
            ' The formula is evaluated against the supplied record, which may be Nothing, with
            ' this table as the calling control.
            evaluator.DataSource = dataSourceForEvaluate
            evaluator.CallingControl = Me

            Dim value As Object = evaluator.Evaluate(formula)
                    
            ' If format is specified then return the formatted value
            If value is Nothing Then
                ' A Nothing result becomes an empty string whether or not a format was given.
                Return ""
            Else
                If (Not format is Nothing) Then
                    ' The format is applied only when one is passed; otherwise the value's
                    ' ToString is returned.
                    Return BaseFormulaUtils.Format(value, format)
                End If
            End If
            ' Return unformatted value
            Return value.ToString()
        
        End Function
        
        ' Refreshes the Data Table and its child controls from the database.
        ' Calls DataBind().
        Public overridable Sub ResetControl()
            ' Reset clears the current object, which the following lines then replace, either with
            ' the session copy or with a fresh default.
            Me.CurrentSortOrder.Reset()    
    
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = new OrderBy(true, true)
            End If
    
            ' Going back to the first page is part of the reset, but DataChanged is not set here,
            ' so whether the grid reloads depends on the caller.
            Me.PageIndex = 0    
    
            
        End Sub


        ' Setup the pagination controls.
        Protected overridable Sub BindPaginationControls()        
            ' Setup the pagination controls.
            
            ' Bind the buttons for OrdersPagination1.
            Me.OrdersPagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' On the last page Next and Last are disabled. With TotalPages 0, PageIndex 0 differs
            ' from -1, which is why the two checks below switch them off explicitly.
            Me.OrdersPagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.OrdersPagination1.LastPage.Enabled = False
            End If
            Me.OrdersPagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.OrdersPagination1.NextPage.Enabled = False
            End If
            Me.OrdersPagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)
  
            ' Bind the pagination labels.
            
            If Me.TotalPages  > 0 Then
                ' The page number is shown 1-based; PageSizeButton_Click subtracts 1 when reading
                ' it back.
                Me.OrdersPagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                ' An empty result shows page "0" rather than "1".
                Me.OrdersPagination1.CurrentPage.Text = "0"
            End If
            ' These labels show the values LoadData just computed, so they are only accurate after
            ' LoadData has run in the same request.
            Me.OrdersPagination1.PageSize.Text = Me.PageSize.ToString()
            Me.OrdersPagination1.TotalItems.Text = Me.TotalRecords.ToString()
            Me.OrdersPagination1.TotalPages.Text = Me.TotalPages.ToString()
        End Sub

        ''' <summary>
        ''' Writes every row back: rows whose id is in DeletedRecordIds are deleted, visible rows
        ''' are saved, and hidden rows not in the list are skipped. New rows hidden by a deferred
        ''' delete therefore vanish without any database call.
        ''' </summary>
        Public overridable Sub SaveData()
            ' Save the data from the user interface to the database.
    
            Dim recCtl As OrdersTableControl1Row
            ' GetRecordControls returns the rows in repeater order, so deletes and saves run top
            ' to bottom.
            for each recCtl in Me.GetRecordControls()
    
                ' Delete any pending deletes. 
                If InDeletedRecordIds(recCtl) Then
                    ' Delete is checked first, so a row that is both pending deletion and visible
                    ' is deleted, not saved.
                    recCtl.Delete()
                elseIf recCtl.Visible Then
                    ' Invisible rows that are not in the delete list are neither saved nor
                    ' deleted.
                    recCtl.SaveData()
                End If    
            Next
    
            ' Reset other variables.
            Me.DataChanged = True
            ' ResetData makes Control_PreRender reload the grid, and it makes AddNewRecords stop
            ' carrying the just-saved new rows forward as unsaved input.
            Me.ResetData = True      
    
            ' After saving, no row is treated as new any more, so a later AddToDeletedRecordIds
            ' will track these rows by id.
            for each recCtl in Me.GetRecordControls()
                recCtl.IsNewRecord = False      
            Next
        
            ' Since we are no longer using the deleted records, we can empty our list.
            Me.DeletedRecordIds = Nothing
        End Sub

        ' Create a new ORDER BY clause based on the current UI.
        Public overridable Function CreateOrderBy() As OrderBy
            ' Returns CurrentSortOrder itself, so the changes made by the header click handlers
            ' are exactly what LoadData sorts by.
            Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' The table shows only the orders created by the employee currently shown in the page's
        ''' EmployeesRecordControl; the matching key is also saved to session for the suggestion
        ''' overload.
        ''' </summary>
        Public overridable Function CreateWhereClause() As WhereClause 
            ' This CreateWhereClause is used for loading the data. 
            OrdersTable.Instance.InnerFilter = Nothing
            ' OrdersTable's inner filter is cleared first so that a filter left from an earlier
            ' query cannot combine with this one.
            Dim wc As WhereClause = new WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User-selected search criteria.
            ' 3. User-selected filter criteria.
            
    
            Dim _localRecordKey As KeyValue = New KeyValue()
    
            ' The parent control is located by ID anywhere in the page's control tree, not only
            ' among this control's ancestors.
            Dim parentRecordCtl As EmployeesRecordControl
            parentRecordCtl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "EmployeesRecordControl"), EmployeesRecordControl)
            
            ' All three must be present; a missing control, record or EmployeeID sends execution
            ' to the RunQuery = False branch.
            If Not IsNothing(parentRecordCtl) _
                    AndAlso Not IsNothing(parentRecordCtl.GetRecord()) _
                    AndAlso Not IsNothing(parentRecordCtl.GetRecord().EmployeeID) Then
            
                ' Filters on the Orders CreatedBy column, comparing it to the employee's
                ' EmployeeID as a string.
                wc.iAND(OrdersTable.CreatedBy, BaseFilter.ComparisonOperator.EqualsTo, parentRecordCtl.GetRecord().EmployeeID.ToString())
                
                    ' The same column and value are recorded in a KeyValue so the filter can be
                    ' rebuilt later without the record control.
                    _localRecordKey.AddElement(OrdersTable.CreatedBy.InternalName, parentRecordCtl.GetRecord().EmployeeID.ToString())
                Else
                    ' RunQuery False tells LoadData to show an empty table without counting or
                    ' querying.
                    wc.RunQuery = False
                    ' Returning early leaves the session key untouched, so the suggestion overload
                    ' keeps using whatever key was stored before.
                    Return wc
                End If            
            
                    ' Serialized as XML under a fixed session key that the other CreateWhereClause
                    ' overload reads back.
                    HttpContext.Current.Session("OrdersTableControl1WhereClause") = _localRecordKey.ToXmlString()
            Return wc
    
        End Function

        ''' <summary>
        ''' Builds the type-ahead filter from session alone: only the CreatedBy condition saved by
        ''' the first overload is applied, and the search parameters do not affect the clause.
        ''' </summary>
        Public overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As string) As WhereClause 
            ' This CreateWhereClause is used for loading search suggestions for Auto TypeAhead feature. 
            OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User-selected search criteria.
            ' 3. User-selected filter criteria.
            
            Dim AppRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            ' DirectCast yields Nothing when the key is absent; a non-string value in that slot
            ' would throw.
            Dim _localRecordKey As String = DirectCast(HttpContext.Current.Session("OrdersTableControl1WhereClause"), String)
    
            ' A value that is not a valid XML key is ignored, leaving the where clause empty.
            If _localRecordKey IsNot Nothing AndAlso KeyValue.IsXmlKey(_localRecordKey) Then
                Dim _recordKey As KeyValue = KeyValue.XmlToKey(_localRecordKey)
                 
                ' Only the CreatedBy column is taken from the key; any other columns in it are
                ' ignored.
                If Not IsNothing(_recordKey) AndAlso _recordKey .ContainsColumn(OrdersTable.CreatedBy) Then
                    wc.iAND(OrdersTable.CreatedBy, BaseFilter.ComparisonOperator.EqualsTo,  _recordKey .GetColumnValue(OrdersTable.CreatedBy).ToString())
                End If
            End If
    
            ' With no usable session key the clause has no conditions, so suggestions are drawn
            ' from all orders.
            Return wc
    
        End Function
         
        ''' <summary>
        ''' Checks whether resultItem matches prefixText under the chosen search mode, cuts a
        ''' display string of about columnLength characters around the match, and adds it wrapped in
        ''' double quotes to resultList unless that exact entry is already there. Returns True only
        ''' when something was added.
        ''' </summary>
        Public overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As string, ByVal resultList As ArrayList) As Boolean
            ' The prefixText is the text then user types on the autocompelte textbox.
            Dim indexInMatchedString As Integer  = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))     
            ' Stays empty if AutoTypeAheadDisplayFoundText matches none of the three display modes
            ' handled below.
            Dim ItemToAdd  As String = ""
            Dim optionMatchFound As Boolean = False
            Dim optionWordStartWithSearchFound As Boolean = False
                        
            ' Word-start matching is tried only when the prefix does not already begin the item
            ' (the IndexOf result is not 0), in the "wordsstartingwithsearchstring" mode.
            If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (indexInMatchedString <> 0) Then
                        ' The separators string is placed into the pattern unescaped, so it acts
                        ' as a regex fragment directly in front of the escaped prefix.
                        Dim wordStartWithSearchString = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase )
                        'Match for words (starting with search string) in the result
                        If (wordStartWithSearchString.IsMatch(resultItem)) Then
                              ' The index is where the separator match begins, which includes the
                              ' separator, not where the prefix itself starts.
                              indexInMatchedString = wordStartWithSearchString.Match(resultItem).Index 
                              optionWordStartWithSearchFound = True
                        End If
                        ' If that position is not a space, a second pattern allows any
                        ' non-whitespace run before the separator, moving the index back to the
                        ' start of that run.
                        If (resultItem.Chars(indexInMatchedString).ToString() <> " ")Then
                              Dim wordEndingWithSearchString = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText) ,RegexOptions.IgnoreCase )
                              If (wordEndingWithSearchString.IsMatch(resultItem)) Then
                                    indexInMatchedString = wordEndingWithSearchString.Match(resultItem).Index
                                    optionWordStartWithSearchFound = True
                              End If
                        End If    
            End If

            ' Accepted when the prefix starts the item, a word-start match was found, or the mode
            ' is "anywhereinstring". Example: prefix "ber" against "Berlin" gives index 0, so it
            ' is accepted in every mode.
            If (indexInMatchedString = 0) Or (optionWordStartWithSearchFound) Or (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                    ' "atbeginningofmatchedstring" shows text starting at the matched word and
                    ' running to the right.
                    If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                         ' \S* before the prefix pulls the index back to the start of the word
                         ' containing it. Example: "burg" in "New Hamburg" matches "Hamburg" at
                         ' index 4.
                         Dim wordPrecedingSearchString = New Regex("\S*" & Regex.Escape(prefixText) ,RegexOptions.IgnoreCase )
                         If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso (wordPrecedingSearchString.IsMatch(resultItem)) Then
                              indexInMatchedString = wordPrecedingSearchString.Match(resultItem).Index
                              optionWordStartWithSearchFound = True
                         End If
                         ' When the tail from the match fits, it is shown whole. Example: "New
                         ' Hamburg" (11 chars), index 4, columnLength 20 gives 11 - 4 = 7, so the
                         ' result is "...Hamburg".
                         If Len(resultItem) -  indexInMatchedString <= columnLength Then
                              If (indexInMatchedString = 0) Then
                                   ItemToAdd = resultItem
                              Else
                                   ItemToAdd = "..." & resultItem.Substring(indexInMatchedString, Len(resultItem) - indexInMatchedString)
                              End If
                         Else
                              If indexInMatchedString = 0 Then
                                   ' Three characters are reserved for the trailing "...".
                                   ' Example: columnLength 10 on "Hamburg Harbour Road" gives
                                   ' "Hamburg..." (10 characters).
                                   ItemToAdd  =  resultItem.Substring(indexInMatchedString, columnLength -3 ) & "..."
                              Else            
                                   ' Six characters are reserved here, for a leading and a
                                   ' trailing "...".
                                   ItemToAdd = "..." & resultItem.Substring(indexInMatchedString, columnLength -3-3 ) & "..."
                              End If
                         End If
                    Elseif (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                         ' VB's / is floating-point division and CInt rounds halves to even, so
                         ' columnLength 15 gives 8 and 13 gives 6.
                         Dim halfColLength  As Integer = CInt(columnLength / 2)
                         If (Len(resultItem)  <= columnLength) Then
                              ItemToAdd = resultItem
                         Elseif (indexInMatchedString + Len(prefixText) = columnLength) Then
                              ItemToAdd = resultItem.Substring(0, columnLength) & "..."
                         Elseif (Len(resultItem)  - indexInMatchedString < halfColLength ) Then
                              ' A match within halfColLength of the end shows the last
                              ' columnLength characters.
                              ItemToAdd = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)        
                         Elseif (indexInMatchedString <= halfColLength ) Then             
                              ' A match within the first half window shows the head of the string.
                              ItemToAdd =  resultItem.Substring(0, columnLength) & "..."        
                         Else    
                              ' Otherwise a window starts halfColLength before the match. Example:
                              ' length 40, columnLength 20, index 25, prefix length 3 gives
                              ' Substring(15, 20), with "..." on both sides.
                              ItemToAdd = "..." & resultItem.Substring(indexInMatchedString - halfColLength, columnLength) & "..."        
                         End If
                    
                    Elseif (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                         ' "atendofmatchedstring" keeps text up to the end of the matched word:
                         ' the first whitespace after the match start, or the end of the string if
                         ' there is none.
                         Dim endOfTheWordMatchingSearchString = New Regex("\s" ,RegexOptions.IgnoreCase )
                         If (endOfTheWordMatchingSearchString.IsMatch(resultItem, indexInMatchedString + 1)) Then
                              indexInMatchedString = endOfTheWordMatchingSearchString.Match(resultItem, indexInMatchedString + 1).Index
                         Else
                              indexInMatchedString = resultItem.Length
                         End If
                         ' Keeps the word-end index within the string before it is used as a
                         ' Substring length.
                         If   (indexInMatchedString > Len(resultItem)) Then
                              indexInMatchedString = Len(resultItem)
                         End If
                         ' Example: "Hamburg Harbour Road", prefix "harb" at 8, finds the space at
                         ' 15; with columnLength 20 the result is "Hamburg Harbour...".
                         If indexInMatchedString <= columnLength Then
                              If (indexInMatchedString = Len(resultItem)) Then
                                   ItemToAdd = resultItem.Substring(0, indexInMatchedString)
                              Else
                                   ItemToAdd = resultItem.Substring(0, indexInMatchedString) & "..."
                              End If
                         ElseIf (indexInMatchedString = Len(resultItem)) Then
                              ' When the word ends the string but lies past columnLength, only the
                              ' last columnLength - 3 characters before it are kept, after a
                              ' leading "...".
                              ItemToAdd = "..." & resultItem.Substring(indexInMatchedString - (columnLength -3) , columnLength -3)
                         Else    
                              ' In the middle of a long string, six characters go to the two
                              ' ellipses around the window that ends at the word.
                              ItemToAdd = "..." & resultItem.Substring(indexInMatchedString - (columnLength -3-3) , columnLength -3-3)  & "..."
                         End If
                    End If
                    
                    Dim indexOfCRLF As Integer
                    ' The prefix is searched again in the trimmed text, because the cut may have
                    ' moved it; both line-break cuts below are measured from this position.
                    indexOfCRLF = ItemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                    ' Matches a CRLF or a lone LF, so either line-ending style cuts the
                    ' suggestion.
                    Dim lineBreakAfterSearchString As New Regex ("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)        
                    Dim firstLineBreakIndex As Integer = -1 
                    ' The search starts at the prefix, so only a line break after the match is
                    ' found here.
                    If (indexOfCRLF > -1 AndAlso lineBreakAfterSearchString.IsMatch(ItemToAdd, indexOfCRLF))  Then
                              firstLineBreakIndex = lineBreakAfterSearchString.Match(ItemToAdd, indexOfCRLF).Index
                    End If
                    If firstLineBreakIndex > -1 Then
                              ' A trailing ellipsis is kept when the text had one, so the user
                              ' still sees that it was shortened.
                              If (ItemToAdd.EndsWith("...")) Then
                                   ItemToAdd = ItemToAdd.Substring(0, firstLineBreakIndex) & "..."
                              Else    
                                   ItemToAdd = ItemToAdd.Substring(0, firstLineBreakIndex)
                              End If
                    End If    
                    
                    ' RightToLeft makes the search run backward from the prefix position, finding
                    ' the nearest line break before the match.
                    Dim lineBreakBeforeSearchString As New Regex ("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)     
                    Dim firstLineBreakRightIndex  As Integer = -1 
               If (indexOfCRLF > -1 AndAlso lineBreakBeforeSearchString.IsMatch(ItemToAdd, indexOfCRLF))  Then
                              firstLineBreakRightIndex = lineBreakBeforeSearchString.Match(itemToAdd, indexOfCRLF).Index
                    End If
                    If firstLineBreakRightIndex  > -1 Then
                         If (ItemToAdd.StartsWith("...")) Then
                              ' The match length is added so that both characters of a CRLF, or
                              ' the single LF, are dropped together with everything before them.
                              ItemToAdd = "..." & ItemToAdd.Substring(firstLineBreakRightIndex + lineBreakBeforeSearchString.Match(itemToAdd,indexOfCRLF).Length)
                         Else                              
                              ItemToAdd = ItemToAdd.Substring(firstLineBreakRightIndex + lineBreakBeforeSearchString.Match(itemToAdd,indexOfCRLF).Length)                         
                         End If
                    End If
                    
                    ' Duplicates are checked in quoted form because that is the form stored in
                    ' resultList.
                    If Not (ItemToAdd Is Nothing)  AndAlso Not (resultList.Contains("""" & ItemToAdd & """")) Then
                         resultList.Add("""" & ItemToAdd & """" )
                         optionMatchFound = True
                    End If                    
                               
            End If
            ' False means the item was rejected or its display text was already present.
            Return optionMatchFound
        End Function
        
        ''' <summary>
        ''' Only reads the pagination text box; PageSize itself changes in this class only through
        ''' the PageSizeButton handler and through the ViewState and session restores.
        ''' </summary>
        protected overridable Sub GetPageSize()
            
            ' Get the pagesize from the pagesize control.
            
            If Me.OrdersPagination1.PageSize.Text.Trim <> "" Then
                Try
                    ' The PageSize is already set to the value in the pagesize control.
                    ' Just make sure that it gets saved to the view.
                Catch ex As Exception
                     ' Ignore ...
                End Try
            End If            
        End Sub

        ' Insert records that are marked for addition.
        Protected overridable Sub AddNewRecords()
            ' Create an ArrayList to store records that are not yet saved.
            Dim newRecordList As ArrayList = new ArrayList()
            ' Kept parallel to newRecordList so each new record's preserved UI data ends up at the
            ' same index as the record.
            Dim newUIDataList As List(of Hashtable) = new List(of Hashtable)()
    
            ' Loop through all the records and add the ones marked for addition (AddNewRecord > 0).
            If Not Me.ResetData Then 
                ' Skipped when ResetData is set, so rows just saved or deleted are not re-added as
                ' unsaved input.
                Dim repItem As RepeaterItem
                Dim __OrdersTableControl1Repeater As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"), Repeater)
                ' Without the repeater no rows are collected and AddNewRecord is not cleared, so
                ' requested blank rows wait for a later call.
                If __OrdersTableControl1Repeater Is Nothing Then
                    Return 
                End If
                For Each repItem In __OrdersTableControl1Repeater.Items

                    ' Loop through all rows in the table, set its DataSource and call DataBind().
                    Dim recControl As OrdersTableControl1Row = CType(repItem.FindControl("OrdersTableControl1Row"), OrdersTableControl1Row)            
            
                    ' Only visible new rows are carried over; a new row hidden by a deferred
                    ' delete is dropped here.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then
                        
                        ' Rebuilds the unsaved row from what the user typed, so a reload triggered
                        ' by paging, sorting or Add does not lose the input.
                        Dim rec As OrdersRecord = New OrdersRecord() 
                
                        ' Empty text boxes are skipped, leaving those fields unset on the new
                        ' record instead of parsing an empty string.
                        If recControl.CreatedOn1.Text <> "" Then
                            rec.Parse(recControl.CreatedOn1.Text, OrdersTable.CreatedOn)
                        End If
                        ' Drop-down fields are parsed only when IsValueSelected reports a
                        ' selection.
                        If Utils.MiscUtils.IsValueSelected(recControl.CustomerID1) Then
                            rec.Parse(recControl.CustomerID1.SelectedItem.Value, OrdersTable.CustomerID)
                        End If
                        If Utils.MiscUtils.IsValueSelected(recControl.EmployeeID) Then
                            rec.Parse(recControl.EmployeeID.SelectedItem.Value, OrdersTable.EmployeeID)
                        End If
                        If recControl.Freight1.Text <> "" Then
                            rec.Parse(recControl.Freight1.Text, OrdersTable.Freight)
                        End If
                        If recControl.OrderDate1.Text <> "" Then
                            rec.Parse(recControl.OrderDate1.Text, OrdersTable.OrderDate)
                        End If
                        If recControl.RequiredDate1.Text <> "" Then
                            rec.Parse(recControl.RequiredDate1.Text, OrdersTable.RequiredDate)
                        End If
                        If recControl.ShipAddress1.Text <> "" Then
                            rec.Parse(recControl.ShipAddress1.Text, OrdersTable.ShipAddress)
                        End If
                        If recControl.ShipCity1.Text <> "" Then
                            rec.Parse(recControl.ShipCity1.Text, OrdersTable.ShipCity)
                        End If
                        If recControl.ShipCountry1.Text <> "" Then
                            rec.Parse(recControl.ShipCountry1.Text, OrdersTable.ShipCountry)
                        End If
                        If recControl.ShipName1.Text <> "" Then
                            rec.Parse(recControl.ShipName1.Text, OrdersTable.ShipName)
                        End If
                        If recControl.ShippedDate1.Text <> "" Then
                            rec.Parse(recControl.ShippedDate1.Text, OrdersTable.ShippedDate)
                        End If
                        If recControl.ShipPostalCode1.Text <> "" Then
                            rec.Parse(recControl.ShipPostalCode1.Text, OrdersTable.ShipPostalCode)
                        End If
                        If recControl.ShipRegion1.Text <> "" Then
                            rec.Parse(recControl.ShipRegion1.Text, OrdersTable.ShipRegion)
                        End If
                        If Utils.MiscUtils.IsValueSelected(recControl.ShipVia1) Then
                            rec.Parse(recControl.ShipVia1.SelectedItem.Value, OrdersTable.ShipVia)
                        End If
                        If Utils.MiscUtils.IsValueSelected(recControl.UpdatedBy1) Then
                            rec.Parse(recControl.UpdatedBy1.SelectedItem.Value, OrdersTable.UpdatedBy)
                        End If
                        If recControl.UpdatedOn1.Text <> "" Then
                            rec.Parse(recControl.UpdatedOn1.Text, OrdersTable.UpdatedOn)
                        End If
                        
                        ' Added in the same order as the record so that DataBind's index pairing
                        ' holds.
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If
    
            ' Add any new records to the list.
            Dim index As Integer = 0
            ' Inserts one blank record per requested add at the top. Example: AddNewRecord 1 adds
            ' one blank row; with 0 the loop body never runs.
            For index=1 To Me.AddNewRecord
                newRecordList.Insert(0, New OrdersRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Cleared so the next reload does not add the same blank rows again.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' The final order is: requested blank rows, then carried-over unsaved rows, then
                ' the records LoadData fetched.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(OrdersRecord)), OrdersRecord())
            End If
    
            ' Add to the viewstate the unique data for new rows so we get that back on postback for comparison to find what user has changed.
            If newUIDataList.Count > 0 Then
                ' Prepended so UIData keeps the same index order as the new DataSource.
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub
        
        ''' <summary>
        ''' New rows have no database record, so only saved rows enter the list; new rows are
        ''' removed just by being hidden.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControl1Row)
            If rec.IsNewRecord() Then
                Return
            End If

            ' A comma is added only when the list already has text, giving the form "[A],[B]".
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If
      
            ' Brackets around each id let InDeletedRecordIds match whole entries only.
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' Called both when binding (to keep rows hidden) and when saving (to choose between delete
        ''' and save).
        ''' </summary>
        Protected overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControl1Row) As Boolean
        
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If
        
            ' Example: with "[12]" stored, a row whose id is 1 looks for "[1]" and does not match.
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Persisted in ViewState and session so pending deletions survive postbacks until SaveData
        ''' clears them.
        ''' </summary>
        Private _DeletedRecordIds As String
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(Value As String)
                Me._DeletedRecordIds = Value
            End Set
        End Property
          
        ' Get the filters' data for CreatedOn
        Public overridable Sub SetCreatedOnLabel1()
        
        End Sub
                                  
        ' Get the filters' data for CustomerID
        Public overridable Sub SetCustomerIDLabel3()
        
        End Sub
                                  
        ' Get the filters' data for EmployeeID
        Public overridable Sub SetEmployeeIDLabel1()
        
        End Sub
                                  
        ' Get the filters' data for Freight
        Public overridable Sub SetFreightLabel1()
        
        End Sub
                                  
        ' Get the filters' data for OrderDate
        Public overridable Sub SetOrderDateLabel1()
        
        End Sub
                                  
        ' Get the filters' data for RequiredDate
        Public overridable Sub SetRequiredDateLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShipAddress
        Public overridable Sub SetShipAddressLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShipCity
        Public overridable Sub SetShipCityLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShipCountry
        Public overridable Sub SetShipCountryLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShipName
        Public overridable Sub SetShipNameLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShippedDate
        Public overridable Sub SetShippedDateLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShipPostalCode
        Public overridable Sub SetShipPostalCodeLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShipRegion
        Public overridable Sub SetShipRegionLabel1()
        
        End Sub
                                  
        ' Get the filters' data for ShipVia
        Public overridable Sub SetShipViaLabel2()
        
        End Sub
                                  
        ' Get the filters' data for UpdatedBy
        Public overridable Sub SetUpdatedByLabel1()
        
        End Sub
                                  
        ' Get the filters' data for UpdatedOn
        Public overridable Sub SetUpdatedOnLabel1()
        
        End Sub
                
#End Region

#Region "Events"

        ' Handles the initial load of the table.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
            ' The reload runs inside a database transaction that the Finally block always ends,
            ' whether the load succeeds or fails.
            Try
                DbUtils.StartTransaction
                ' The hook runs before any reload, on every PreRender.
                Me.RegisterPostback()
                ' No reload happens after a handler has set ErrorOnPage, so the user's entries
                ' remain on screen; otherwise a refresh, DataChanged or ResetData triggers one.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Add this comment so that the record views are recursively loaded.
                    
                    ' Load data from the database.
                    Dim isAddNewRecord As Boolean = Me.AddNewRecord() > 0
                    
                    ' isAddNewRecord is taken before this call because AddNewRecords, reached from
                    ' LoadData, resets AddNewRecord to 0.
                    LoadData()
                    
                    ' Refresh the user interface with the new data.
                    DataBind()
                    
                    ' If we have added a new record, then set the focus on the first 
                    ' control of the new record.
                    If isAddNewRecord Then 
                        ' Runs after DataBind, so the new blank row already exists in the
                        ' repeater.
                        SetFocusToAddedRow()
                    End If
                     
          
                End If
            Catch ex As Exception
                ' Exceptions from LoadData or DataBind, including the rewrapped one, are shown to
                ' the user as a script alert rather than propagated.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Ends the transaction started above regardless of the outcome.
                DbUtils.EndTransaction
            End Try            
        End Sub

        ''' <summary>
        ''' New rows are placed at the top by AddNewRecords, so the search normally stops at the
        ''' first item.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
            Dim __OrdersTableControl1Repeater As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"), Repeater)
            If __OrdersTableControl1Repeater Is Nothing Then
                Return 
            End If
            If __OrdersTableControl1Repeater.Items.Count = 0 Then
                Return
            End If
    
            ' LoadFocusScripts runs for each item up to and including the first new row; later
            ' items are not visited.
            For Each repItem As RepeaterItem In __OrdersTableControl1Repeater.Items
                
                ' Call Load Scripts for each control on this panel
                
                Me.Page.LoadFocusScripts(repItem)
    
                Dim newRec As OrdersTableControl1Row = CType(repItem.FindControl("OrdersTableControl1Row"), OrdersTableControl1Row)
                
                ' Only the row's direct child controls are checked, not nested ones.
                If newRec.IsNewRecord Then
                    
                    ' Set the focus to the first editable control.
            
                    For Each ctl As Control In newRec.Controls
                        If ctl.Visible AndAlso Me.Page.IsControlEditable(ctl, False) Then

                              ' After focusing, the panel named "UpdatePanel1" is updated, if the
                              ' page has one, so the focus change reaches the browser during
                              ' partial postbacks.
                              ctl.Focus()
                              ' Update the panel after setting the focus control
                              Dim __OrdersTableControl1UpdatePanel As UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                              If Not (__OrdersTableControl1UpdatePanel Is Nothing) Then
                                 __OrdersTableControl1UpdatePanel.Update()
                              End If
                              Return
                        End If
                    Next
                    ' Stops after the first new row even when none of its controls could take
                    ' focus.
                    Return
                End If
            Next
 
        End Sub

        ''' <summary>
        ''' Writes the keys that Control_Init reads back on the next visit, so sort and paging are
        ''' restored when the user returns to this page.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            
            ' Save filter controls to values to session.
            
            
            If Not Me.CurrentSortOrder Is Nothing Then
                ' Skipped when there is no sort order, so an earlier saved value under this key is
                ' left in place.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
        
            ' Stored as strings; Control_Init converts them back with CInt.
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    
        End Sub
        
        ''' <summary>
        ''' Only the page path is stored here; this method is called on every Load.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath 
        End Sub


        ''' <summary>
        ''' Called from Control_Init right after the values are read, so saved state is used once.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        
            ' Clear filter controls values from the session.
            
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        
        End Sub

        ''' <summary>
        ''' Restores the state written by SaveViewState on the previous request; this runs after
        ''' Control_Init, so on postbacks these values override the session ones.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
        
            ' ViewState uses its own sort key, distinct from the "Order_By" session key.
            Dim orderByStr As String = CType(ViewState("OrdersTableControl1_OrderBy"), String)
            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = new OrderBy(true, true)
            End If
            
            ' SaveViewState stores a boxed Integer; CType converts it to a String and CInt
            ' converts it back.
            Dim pageIndex As String = CType(ViewState("Page_Index"), String)
           If (pageIndex  IsNot Nothing) Then
                Me.PageIndex = CInt(pageIndex )
           End If

            Dim pageSize As String = CType(ViewState("Page_Size"), String)
           If Not pageSize Is Nothing Then
                Me.PageSize = CInt(pageSize)
            End If
            
            ' Pending deferred deletions come back with the postback so the rows stay hidden and
            ' are deleted on save.
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
            
        End Sub

        ''' <summary>
        ''' The values are written before the base call so they are included in the state it
        ''' returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            If Not Me.CurrentSortOrder Is Nothing Then
                Me.ViewState("OrdersTableControl1_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
        End Function

        ' Generated event-handler for the pagination control events in case you need
        ' to perform any additional actions over what the pagination control does.
              
        ' Handles the FirstPage.Click event for the OrdersPagination1 control.
        
        Public overridable  Sub OrdersPagination1_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
            
                ' Changes only the index; the reload is done by Control_PreRender because
                ' DataChanged is set.
                Me.PageIndex = 0
                Me.DataChanged = True
                
                ' Re-load the page
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try            
        End Sub
                      
        ' Handles the LastPage.Click event for the OrdersPagination1 control.
        
        Public overridable  Sub OrdersPagination1_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
            
                ' The last page is requested by a flag rather than an index because TotalPages is
                ' only known after LoadData counts the records.
                Me.DisplayLastPage = True
                Me.DataChanged = True
                
                ' Re-load the page
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try            
        End Sub
                      
        ' Handles the NextPage.Click event for the OrdersPagination1 control.
        
        Public overridable  Sub OrdersPagination1_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
            
                ' May move past the end; LoadData clamps it. Example: PageIndex 2 with 3 pages
                ' becomes 3, then is set back to 2.
                Me.PageIndex = Me.PageIndex + 1
                Me.DataChanged = True
                
                ' Re-load the page
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try            
        End Sub
                      
        ' Handles the PageSize.Click event for the OrdersPagination1 control.
        
        Public overridable  Sub OrdersPagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
                ' DataChanged is set before parsing. If either Parse fails, ErrorOnPage is set in
                ' the Catch, and Control_PreRender then skips the reload.
                Me.DataChanged = True
                Me.PageSize = Integer.Parse(Me.OrdersPagination1.PageSize.Text)
                ' The page box is 1-based. Example: "3" gives PageIndex 2, which LoadData then
                ' clamps to the new page count.
                Me.PageIndex = Integer.Parse(Me.OrdersPagination1.CurrentPage.Text) - 1
                
                ' Re-load the page
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try            
        End Sub
                      
        ' Handles the PreviousPage.Click event for the OrdersPagination1 control.
        
        Public overridable  Sub OrdersPagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
            
                ' Already on the first page, nothing changes and no reload is requested.
                If (Me.PageIndex > 0) Then
                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = True
                
                    ' Re-load the page
                
                End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try            
        End Sub
              
        ' Handles the Click event for the sort button in the header for the CreatedOn field.
        
        Public overridable Sub CreatedOnLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Clicking a column that is already sorted reverses its direction; clicking any other
            ' column replaces the whole sort with that column ascending. Example: Freight
            ' ascending, click Freight, gives Freight descending; then clicking ShipCity gives
            ' only ShipCity ascending.
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.CreatedOn)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.CreatedOn, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            ' Sorting keeps the current PageIndex; only the row order on that page changes after
            ' the reload.
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the CustomerID field.
        
        Public overridable Sub CustomerIDLabel3_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.CustomerID)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.CustomerID, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the EmployeeID field.
        
        Public overridable Sub EmployeeIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.EmployeeID)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.EmployeeID, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the Freight field.
        
        Public overridable Sub FreightLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.Freight)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.Freight, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the OrderDate field.
        
        Public overridable Sub OrderDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.OrderDate)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.OrderDate, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the RequiredDate field.
        
        Public overridable Sub RequiredDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.RequiredDate)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.RequiredDate, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShipAddress field.
        
        Public overridable Sub ShipAddressLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShipAddress)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShipAddress, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShipCity field.
        
        Public overridable Sub ShipCityLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShipCity)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShipCity, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShipCountry field.
        
        Public overridable Sub ShipCountryLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShipCountry)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShipCountry, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShipName field.
        
        Public overridable Sub ShipNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShipName)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShipName, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShippedDate field.
        
        Public overridable Sub ShippedDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShippedDate)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShippedDate, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShipPostalCode field.
        
        Public overridable Sub ShipPostalCodeLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShipPostalCode)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShipPostalCode, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShipRegion field.
        
        Public overridable Sub ShipRegionLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShipRegion)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShipRegion, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the ShipVia field.
        
        Public overridable Sub ShipViaLabel2_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.ShipVia)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.ShipVia, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the UpdatedBy field.
        
        Public overridable Sub UpdatedByLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.UpdatedBy)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.UpdatedBy, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the sort button in the header for the UpdatedOn field.
        
        Public overridable Sub UpdatedOnLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortItem As OrderByItem
            sortItem = Me.CurrentSortOrder.Find(OrdersTable.UpdatedOn)
            If sortItem Is Nothing Then
                Me.CurrentSortOrder.Reset()             
                Me.CurrentSortOrder.Add(OrdersTable.UpdatedOn, OrderByItem.OrderDir.Asc)                                
            Else
                sortItem.Reverse()
            End If
            Me.DataChanged = True
            
        End Sub
                              
        ' Handles the Click event for the Add button.
        
        Public overridable  Sub OrdersAddButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
          Try
          
            ' Start the transaction for other data operation(s) in this event.
            DbUtils.StartTransaction()
          
            ' See the Add button and click event handler, on the panel and
            ' set properties in the Add_Click method in the code behind.
            ' For example the Save button's Click event handler is Save_Click.
            
            Me.AddNewRecord = 1
            ' Setting AddNewRecord (just above) and DataChanged makes Control_PreRender take
            ' LoadData's branch that rebuilds the page from the existing rows, prepend one blank
            ' record, and move the focus to it.
            Me.DataChanged = True
            
            ' The transaction is committed even though this handler only sets flags; the Catch
            ' rolls it back on any error.
            Me.Page.CommitTransaction(sender)
        
            
            
          Catch ex As Exception
            ' On failure ErrorOnPage is set, so Control_PreRender does not reload and no blank row
            ' is added.
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            ' Ends the transaction whether it was committed or rolled back.
            DbUtils.EndTransaction()
          End Try            
        End Sub
                      
        ' Handles the Click event for the Delete button.
        
        Public overridable  Sub OrdersDeleteButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
          Try
          
            ' Start the transaction for other data operation(s) in this event.
            DbUtils.StartTransaction()
          
            ' The delete is skipped when Page.IsPageRefresh is true.
            If Not Me.Page.IsPageRefresh Then
                ' Deferred mode only hides the selected rows and records their ids; no DataChanged
                ' is set, so the rest of the grid stays as it is until SaveData runs.
                Me.DeleteSelectedRecords(True)
            End If
             
            ' Throws if no row is selected, which ends up in the Catch and the alert.
            Me.Page.CommitTransaction(sender)
        
            
            
          Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            DbUtils.EndTransaction()
          End Try            
        End Sub
                      
        ' Handles the Click event for the Edit button.
        
        Public overridable  Sub OrdersEditButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
          ' {PK} is filled in by ModifyRedirectUrl from the first checked row's record.
          Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
                
          Dim success As Boolean = True
          Dim exceptionMessage As String = Nothing
          Dim redirectUrl As String = Nothing
          Dim __iframePanelId As String = Nothing
          Dim __iframeElementId As String = Nothing
            
          
            Try
            
            ' Start the transaction for other data operation(s) in this event.
            DbUtils.StartTransaction()
          
            ' The URL is processed first by this table (the selected record) and then by the page.
            ' With no row selected, the table throws, so the handler rolls back, sets ErrorOnPage
            ' and does not redirect.
            url = Me.ModifyRedirectUrl(url, "",False)
            url = Me.Page.ModifyRedirectUrl(url, "",False)
            
            Me.Page.CommitTransaction(sender)
        
            
            
          Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            
            success = False
            
            Me.Page.ErrorOnPage = True
            
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            DbUtils.EndTransaction()
          End Try  
          
          ' success stays True unless the Try block threw.
          If Success Then 
            Me.Page.ShouldSaveControlsToSession = True
            
            ' The redirect happens outside the Try, after the transaction has ended.
            Me.Page.Response.Redirect(url)
        
          ElseIf Not exceptionMessage Is Nothing AndAlso Not Success Then
            ' Save a flag in the session either to open a page or close the page.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
          End If
        End Sub
                      
        ' Handles the Click event for the Reset button.
        
        Public overridable  Sub OrdersResetButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
          Try
          
            ' Restores the session sort, if one exists, or the default. Unlike ResetControl it
            ' does not touch PageIndex.
            Me.CurrentSortOrder.Reset()
            
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = new OrderBy(true, true)
            End If
    
            ' Forces a reload with the restored sort.
            Me.DataChanged = True
        
            
            
          Catch ex As Exception
            ' No transaction is used here, so only the error flag and the alert are set.
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            
          End Try            
        End Sub
                
#End Region  

#Region "Helper Properties"
        
        ''' <summary>
        ''' Preserved UI data per row, at the same index as DataSource; filled by LoadData and
        ''' AddNewRecords and read by DataBind.
        ''' </summary>
        Public Property UIData As List(Of Hashtable) = New List(Of Hashtable)
        
        ''' <summary>
        ''' Rows per page; restored from ViewState or session and changed by the page-size button.
        ''' </summary>
        Public Property PageSize As Integer

        ''' <summary>
        ''' Zero-based page index; LoadData clamps it to the range of TotalPages.
        ''' </summary>
        Public Property PageIndex As Integer

        Private _TotalRecords As Integer
        ''' <summary>
        ''' Setting the count also recalculates TotalPages, so PageSize must already be set.
        ''' Example: 25 records at 10 per page gives Ceiling(2.5) = 3; 0 records gives 0.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set (value As Integer)
                ' With PageSize 0 or less, TotalPages keeps its previous value, which avoids a
                ' division by zero.
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property        

        Public Property TotalPages As Integer

        ''' <summary>
        ''' Set by the LastPage handler; makes LoadData choose the final page.
        ''' </summary>
        Public Property DisplayLastPage As Boolean

        ''' <summary>
        ''' Set by handlers to ask Control_PreRender for a reload.
        ''' </summary>
        Public Property DataChanged As Boolean = False

        ''' <summary>
        ''' Set after saving or immediate deletes; it triggers a reload and stops AddNewRecords from
        ''' carrying new rows forward.
        ''' </summary>
        Public Property ResetData As Boolean = False

        ''' <summary>
        ''' Number of blank rows to prepend on the next LoadData; reset to 0 by AddNewRecords.
        ''' </summary>
        Public Property AddNewRecord As Integer = 0

        ''' <summary>
        ''' Shared by the sort handlers, CreateOrderBy and the ViewState and session savers.
        ''' </summary>
        Public Property CurrentSortOrder As OrderBy = Nothing
                    
        ''' <summary>
        ''' Records for the current page plus any new rows, in display order; DataBind binds rows to
        ''' it by index.
        ''' </summary>
        Public Property DataSource As OrdersRecord() = Nothing
        
        ' Generate the event handling variables for all the buttons and links defined in the HTML
                
        Public ReadOnly Property CreatedOnLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                ' These accessors search the control tree afresh on every access and keep nothing
                ' cached.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOnLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property CustomerIDLabel3() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel3"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property EmployeeIDLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property FreightLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FreightLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property OrderDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDateLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property OrdersAddButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersAddButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property OrdersDeleteButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersDeleteButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property OrdersEditButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersEditButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property OrdersPagination1() As ValraNix.UI.IPagination
            Get
                ' The pager is typed by the IPagination interface, so any control implementing it
                ' can be placed under this ID.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPagination1"), ValraNix.UI.IPagination)
            End Get
        End Property
        
        Public ReadOnly Property OrdersResetButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersResetButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        ''' <summary>
        ''' LoadData unchecks it after each reload.
        ''' </summary>
        Public ReadOnly Property OrdersToggleAll1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersToggleAll1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        
        Public ReadOnly Property RequiredDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDateLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShipAddressLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddressLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShipCityLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCityLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShipCountryLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountryLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShipNameLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipNameLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShippedDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDateLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShipPostalCodeLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShipRegionLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipRegionLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ShipViaLabel2() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipViaLabel2"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property UpdatedByLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedByLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property UpdatedOnLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        ''' <summary>
        ''' Passes this table to the page's expression evaluation so that placeholders tied to this
        ''' table are resolved from its selected row.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl( url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function EvaluateExpressions( url As String, arg As String, ByVal bEncrypt As Boolean) As String
            ' URLs with no parameters for this table are returned unchanged, and no selection is
            ' required.
            Dim needToProcess As Boolean = Me.AreAnyUrlParametersForMe(url, arg)
            
            If (needToProcess) Then
                Dim recCtl As OrdersTableControl1Row
                recCtl = Me.GetSelectedRecordControl()
                ' The missing-selection error is raised only when the URL contains "{", that is,
                ' when there is a placeholder to fill.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As OrdersRecord = Nothing
                If Not recCtl Is Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' The record may be Nothing here when no row is selected and the URL has no "{".
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url 
        End Function

        ''' <summary>
        ''' Counts every row, hidden ones included, and returns the position of the first checked
        ''' one, or -1 if none is checked.
        ''' </summary>
        Public overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As OrdersTableControl1Row
            For Each recControl In Me.GetRecordControls()
                If recControl.OrdersRecordRowSelection1.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            Return -1
        
        End Function

        ''' <summary>
        ''' Only the first checked row is returned when several are selected; Nothing when none are.
        ''' </summary>
        Public overridable Function GetSelectedRecordControl() As OrdersTableControl1Row
         
            Dim selectedList() As OrdersTableControl1Row = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                return Nothing
            End If
                
            Return selectedList(0)
                
        End Function

        ''' <summary>
        ''' Returns the checked rows in repeater order; the capacity of 25 is only an initial size.
        ''' </summary>
        Public overridable Function GetSelectedRecordControls() As OrdersTableControl1Row()
        
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As OrdersTableControl1Row
            For Each recControl In Me.GetRecordControls()
                If recControl.OrdersRecordRowSelection1.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            return DirectCast(selectedList.ToArray(GetType(OrdersTableControl1Row)), OrdersTableControl1Row())
        
        End Function

        ''' <summary>
        ''' Throws a localized error when nothing is selected. With deferDeletion True rows are
        ''' queued for SaveData; with False each row is deleted at once and a full reload is
        ''' requested.
        ''' </summary>
        Public overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)        
            Dim recList() As OrdersTableControl1Row = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            
            Dim recCtl As OrdersTableControl1Row
            For Each recCtl In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    ' Hidden rows are skipped by SaveData's save path and are kept hidden by
                    ' DataBind while their id remains in the list.
                    recCtl.Visible = False
                
                    ' Unchecked so the hidden row is not picked up again by later selection
                    ' lookups.
                    recCtl.OrdersRecordRowSelection1.Checked = False
                
                Else
                
                    ' Immediate deletion, bypassing DeletedRecordIds.
                    recCtl.Delete()
                    
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database.  This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    ' ResetData also stops AddNewRecords from carrying unsaved new rows into the
                    ' refreshed grid.
                    Me.ResetData = True
                End If
                
            Next
        End Sub    
        
        
        ''' <summary>
        ''' Returns the row controls in repeater order, hidden ones included; returns Nothing when
        ''' the repeater is missing and an empty array when it has no items.
        ''' </summary>
        Public Function GetRecordControls() As OrdersTableControl1Row()
            Dim recList As ArrayList = New ArrayList()
            Dim __OrdersTableControl1Repeater As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"), Repeater)
            If __OrdersTableControl1Repeater Is Nothing Then
                Return Nothing 
            End If
            For Each repItem As RepeaterItem In __OrdersTableControl1Repeater.Items
                Dim recControl As OrdersTableControl1Row = CType(repItem.FindControl("OrdersTableControl1Row"), OrdersTableControl1Row)
                recList.Add(recControl)
            Next

            Return DirectCast(recList.ToArray(GetType(OrdersTableControl1Row)), OrdersTableControl1Row())
        End Function        

        
        ''' <summary>
        ''' Shadows the base Page with a typed BaseApplicationPage so members such as ErrorOnPage
        ''' and CommitTransaction can be called directly; the DirectCast throws if the hosting page
        ''' is not of that type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#End Region


End Class

#End Region
  
End Namespace
