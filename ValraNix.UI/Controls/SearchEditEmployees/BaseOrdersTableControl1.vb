' Drives a paged, sortable, editable grid of order records whose CreatedBy value matches the
' EmployeeID of an employee record control found elsewhere on the same page. Init restores sort
' order, page size and page index from session and then removes those entries, and Load wires the
' pagination, column-header and button handlers. The handlers only change state such as PageIndex,
' CurrentSortOrder, AddNewRecord and DataChanged. PreRender then opens a transaction and calls
' LoadData, which builds the DataSource array from the database or from rows already on screen,
' followed by DataBind, which pushes that array into the repeater rows. Deletions are first queued
' in a bracketed ID string that is kept in view state, and SaveData carries them out.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils

#End Region

  
Namespace Controls.SearchEditEmployees


#Region "Section 1: Do not modify this section."

''' <summary>
''' Nearly every member is Overridable, so a derived class can replace one step (where clause, sort,
''' load, bind, header setup) and keep the PreRender-driven flow that ties those steps together.
''' </summary>
Public Class BaseOrdersTableControl1
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Init runs before view state is loaded. On a postback, LoadViewState later overwrites the
        ''' sort and paging values read here. The session values set here therefore matter mainly on
        ''' a fresh request, for example on returning from the edit page after SaveControlsToSession
        ''' has stored them.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'Setup the filter and sort events.

            If (Me.InSession(Me, "Order_By")) Then
                ' The stored text is the XML that SaveControlsToSession wrote with
                ' CurrentSortOrder.ToXmlString, so both sides must keep the same "Order_By" key.
                Me.CurrentSortOrder = OrderBy.FromXmlString((Me.GetFromSession(Me, "Order_By", Nothing)))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
            ' The defaults are strings because every value in session is saved as text. With
            ' nothing stored, the grid starts at 10 rows per page on page index 0. CInt throws if
            ' a stored value is not numeric.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' The entries are removed right after they are read, so they take effect for this one
            ' request only. A later visit starts from the defaults unless something saves the
            ' values again.
            Me.ClearControlsFromSession()
          End Sub

        ''' <summary>
        ''' Handlers are attached on every request because AddHandler wiring is not persisted
        ''' between requests. ASP.NET raises postback events after Load, so the handlers must be
        ''' attached by this point for a click to reach them.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Stores the page's app-relative path in session under "AppRelativeVirtualPath", the
            ' same key the search overload of CreateWhereClause reads.
            Me.SaveControlsToSession_Ajax()
          
            ' When the confirm dialog returns false, the onClick script cancels the postback, so
            ' OrdersDeleteButton1_Click runs only after the user agrees. The text comes from the
            ' page's resource lookup for "DeleteConfirm" and is placed inside a single-quoted
            ' JavaScript string literal.
            Me.OrdersDeleteButton1.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

            ' Setup the pagination events.
            AddHandler Me.OrdersPagination1.FirstPage.Click, AddressOf OrdersPagination1_FirstPage_Click
            ' Each pagination handler below only adjusts PageIndex, PageSize or DisplayLastPage
            ' and sets DataChanged. The new page is fetched later, in PreRender.
            AddHandler Me.OrdersPagination1.LastPage.Click, AddressOf OrdersPagination1_LastPage_Click
            AddHandler Me.OrdersPagination1.NextPage.Click, AddressOf OrdersPagination1_NextPage_Click
            AddHandler Me.OrdersPagination1.PageSizeButton.Click, AddressOf OrdersPagination1_PageSizeButton_Click
            AddHandler Me.OrdersPagination1.PreviousPage.Click, AddressOf OrdersPagination1_PreviousPage_Click

            ' Setup the sorting events.
            AddHandler Me.CreatedOnLabel1.Click, AddressOf CreatedOnLabel1_Click
            ' Every header LinkButton has a matching _Click handler that toggles the sort on its
            ' own column and sets DataChanged.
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
            ' These four handlers also work through state flags. Add, Delete and Reset change
            ' state that PreRender acts on, and Edit redirects to the edit page.
            AddHandler Me.OrdersDeleteButton1.Click, AddressOf OrdersDeleteButton1_Click
            AddHandler Me.OrdersEditButton1.Click, AddressOf OrdersEditButton1_Click
            AddHandler Me.OrdersResetButton1.Click, AddressOf OrdersResetButton1_Click
          
        End Sub

        ''' <summary>
        ''' Called from PreRender just before DataBind, and must run first because DataBind reads
        ''' DataSource and UIData. It produces one of three arrays: an empty one when the filter
        ''' disables the query or the count is zero; one rebuilt from existing on-screen rows when
        ''' an add is pending; or one page fetched from the database. AddNewRecords then prepends
        ''' any new rows.
        ''' </summary>
        Public Overridable Sub LoadData()
          ' Read data from database. Returns an array of records that can be assigned
          ' to the DataSource table control property.
          Try
              ' The WHERE clause will be empty when displaying all records in table.
              Dim wc As WhereClause = CreateWhereClause()
              ' CreateWhereClause sets RunQuery to False when no employee record is available on
              ' the page. In that case no count or fetch query runs, and the grid shows only rows
              ' that AddNewRecords supplies.
              If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                  ' Initialize an empty array of records
                  Dim alist0 As New ArrayList(0)
                  ' ToArray with the element type turns the empty ArrayList into a zero-length
                  ' OrdersRecord array. DataSource is therefore never Nothing on this path, and
                  ' DataBind still binds the pagination and rows.
                  Me.DataSource = CType(alist0.ToArray(GetType(OrdersRecord)), OrdersRecord())
                  ' Add records to the list if needed.
                  Me.AddNewRecords()
                  ' Returning here skips the count, so TotalRecords and TotalPages keep whatever
                  ' values they held before this call.
                  Return
              End If

              ' Call OrderBy to determine the order to sort the records.
              Dim orderBy As OrderBy = CreateOrderBy()

              ' Get the pagesize from the pagesize control.
              Me.GetPageSize()

              ' Call the Get Count method to determine the total number of records to load in the table.
              Me.TotalRecords = OrdersTable.GetRecordCount(wc)

              ' Clamps PageIndex into range. With 23 records and page size 10, the TotalRecords
              ' setter makes TotalPages 3. A PageIndex of 5 becomes 2, and DisplayLastPage also
              ' forces 2. With 0 records, TotalPages is 0 and PageIndex resets to 0.
              If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                   Me.PageIndex = 0
              ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                   Me.PageIndex = Me.TotalPages - 1
              End If

              ' A zero count gives an empty array even when a page index was requested, so the
              ' grid shows no stored rows.
              If Me.TotalRecords <= 0 Then
                   ' Initialize an empty array of records
                   Dim alist0 As New ArrayList(0)
                   Me.DataSource = CType(alist0.ToArray(GetType(OrdersRecord)), OrdersRecord())
              ElseIf Me.AddNewRecord > 0 Then
                   ' Get the records from the user interface
                   Dim recCtl As OrdersTableControl1Row
                   Dim listNew As New ArrayList()
                   For Each recCtl In Me.GetRecordControls()
                        ' Create records from the user interface
                        If Not recCtl.IsNewRecord Then
                            ' GetRecord supplies the row's stored record, and GetUIData then
                            ' overlays the values currently in the row's input controls onto that
                            ' same DataSource object, which is what gets added to the list.
                            recCtl.DataSource = recCtl.GetRecord()
                            recCtl.GetUIData()
                            listNew.Add(recCtl.DataSource)
                            ' UIData is kept index-aligned with DataSource. DataBind later hands
                            ' UIData(i) to row i as PreviousUIData, so the preserved entry must be
                            ' added in the same step as its record.
                            Me.UIData.Add(recCtl.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = CType(listNew.ToArray(GetType(OrdersRecord)), OrdersRecord())
              Else
                   ' Get the records from the database
                   Me.DataSource = OrdersTable.GetRecords(wc, orderBy, Me.PageIndex, Me.PageSize)
              End If

              ' Runs after every branch so that both the blank rows requested through AddNewRecord
              ' and new rows already on screen end up at the front of DataSource.
              Me.AddNewRecords()

              ' The select-all checkbox is cleared after each load so a previous "all selected"
              ' state does not carry over to a different set of rows.
              Me.OrdersToggleAll1.Checked = false

          Catch ex As Exception
            ' Report the error message to the end user
            Dim msg As String = ex.Message
            ' The inner message is appended so the alert raised by PreRender's catch shows the
            ' underlying cause. The new exception wraps ex.InnerException, not ex itself.
            If ex.InnerException IsNot Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(msg, ex.InnerException)
          End Try
        End Sub

        ''' <summary>
        ''' Relies on LoadData having set DataSource and UIData. It returns early when DataSource is
        ''' Nothing, which happens only if LoadData has not run or a subclass cleared the array.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the
            ' database record.
            MyBase.DataBind()
            
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then Return
            
            ' Call the PreFetchForeignKeyValues method defined in this class to batch-load
            ' the lookup (LOV) and Foreign Key Drop-down List Array values so as to optimize
            ' database calls for related tables.
            Me.PreFetchForeignKeyValues()

            ' Setup the pagination controls.
            Me.BindPaginationControls()

            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"), Repeater)
            ' Without the repeater, only the pagination is bound. The row loop, header Set hooks
            ' and SetFormulaControls are all skipped.
            If rep Is Nothing Then Return
            ' Binding the repeater creates one RepeaterItem per record. The loop below pairs items
            ' with DataSource by position, which relies on the repeater producing items in array
            ' order.
            rep.DataSource = Me.DataSource
            rep.DataBind()

            ' Call the Set methods for each controls on the panel
            Dim index As Integer = 0
            Dim repItem As RepeaterItem
            For Each repItem In rep.Items
                ' Each row control receives its own record and, where present, its preserved input
                ' values before it binds itself.
                Dim recControl As OrdersTableControl1Row = CType(repItem.FindControl("OrdersTableControl1Row"), OrdersTableControl1Row)
                recControl.DataSource = Me.DataSource(index)
                ' UIData can be shorter than DataSource, because only rows rebuilt from the screen
                ' or added as new have entries. Rows past the end of UIData get no PreviousUIData
                ' and bind purely from the record.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows queued for deferred deletion are still bound but hidden. They stay in the
                ' control tree so SaveData can find them and delete them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' The header Set hooks are empty in this class. They run after every row is bound, so
            ' an override can inspect the bound rows.
            Me.SetCreatedOnLabel1()
            Me.SetCustomerIDLabel3()
            Me.SetEmployeeIDLabel1()
            Me.SetFreightLabel1()
            Me.SetOrderDateLabel1()
            Me.SetRequiredDateLabel1()
            Me.SetShipAddressLabel1()
            Me.SetShipCityLabel1()
            Me.SetShipCountryLabel1()
            Me.SetShipNameLabel1()
            Me.SetShippedDateLabel1()
            Me.SetShipPostalCodeLabel1()
            Me.SetShipRegionLabel1()
            Me.SetShipViaLabel2()
            Me.SetUpdatedByLabel1()
            Me.SetUpdatedOnLabel1()

            Me.SetFormulaControls()
        End Sub

        ''' <summary>
        ''' Empty hook, called as the last step of DataBind after every row and header has been
        ''' bound.
        ''' </summary>
        Overridable Public Sub SetFormulaControls()
        End Sub

        ''' <summary>
        ''' Public but not Overridable. Only a DataSource of Nothing stops it; a zero-length array
        ''' still reaches the page's PregetDfkaRecords for each of the four lookup columns.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then Return
            Me.Page.PregetDfkaRecords(OrdersTable.CustomerID, Me.DataSource)
            Me.Page.PregetDfkaRecords(OrdersTable.EmployeeID, Me.DataSource)
            Me.Page.PregetDfkaRecords(OrdersTable.ShipVia, Me.DataSource)
            Me.Page.PregetDfkaRecords(OrdersTable.UpdatedBy, Me.DataSource)
        End Sub

        ''' <summary>
        ''' This routine provides you with a hook to execute code on every postback.
        ''' </summary>
        Overridable Public Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' This routine is a shortcut to the FormulaEvaluator.Eval function.
        ''' The only difference is that this method passes the current DataRecord
        ''' to the Evaluator.DataSource.
        ''' </summary>
        ''' <param name="formula">The Formula to evaluate</param>
        ''' <param name="dataSourceForEvaluate">Optional data source for evaluating
        ''' formulas that reference variables such as {#0}</param>
        ''' <param name="format">Specifies the format in which the result should be returned.
        ''' The default is String.</param>
        Overridable Public Function EvaluateFormula(ByVal formula As String, 
            Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing,
            Optional ByVal format As String = Nothing) As String
            ' The evaluator's data source is exactly the dataSourceForEvaluate argument, which is
            ' Nothing when omitted. This control is supplied as the calling control, so formulas
            ' can refer to it.
            Dim ev As New FormulaEvaluator
            ev.DataSource = dataSourceForEvaluate
            ev.CallingControl = Me
            Dim Value As Object = ev.Evaluate(formula)
            ' A Nothing result becomes an empty string. Otherwise the result is passed through
            ' BaseFormulaUtils.Format when a format is given, or converted with ToString when it
            ' is not.
            If Value Is Nothing Then Return ""
            If Not (format Is Nothing) Then
                Return ValraNix.Data.BaseFormulaUtils.Format(Value, format)
            Else
                Return Value.ToString
            End If
        End Function

        ''' <summary>
        ''' Reset the Orders table control.
        ''' </summary>
        Public Overridable Sub ResetControl()
          
            ' Calls Reset on the current sort, then replaces it with the session sort or a fresh
            ' default, and returns to the first page. Unlike the Reset button handler, it does not
            ' set DataChanged, so the caller decides whether the grid reloads.
            Me.CurrentSortOrder.Reset()
            If (Me.InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = OrderBy.FromXmlString((Me.GetFromSession(Me, "Order_By", Nothing)))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
            Me.PageIndex = 0

        End Sub

        ''' <summary>
        ''' Setup the pagination controls.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()

            ' Setup the pagination controls.

            ' Bind the buttons for OrdersTableControl1 pagination.

            Me.OrdersPagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
          
            ' Buttons are enabled by comparing PageIndex with the first and last pages. At
            ' PageIndex 2 of 3 pages, Next and Last are disabled; at PageIndex 0, First and
            ' Previous are disabled. With 0 pages, TotalPages - 1 is -1, so the comparison alone
            ' would leave Last enabled.
            Me.OrdersPagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.OrdersPagination1.LastPage.Enabled = False
            End If
          
            Me.OrdersPagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            ' This covers the same zero-page case for Next: PageIndex 0 never equals -1, so Next
            ' is disabled explicitly.
            If Me.TotalPages = 0 Then
                Me.OrdersPagination1.NextPage.Enabled = False
            End If
          
            Me.OrdersPagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)

            ' Bind the pagination labels.

            If Me.TotalPages > 0 Then
                ' The displayed page number is one-based. OrdersPagination1_PageSizeButton_Click
                ' subtracts 1 when it reads this box back, and 0 is shown only when there are no
                ' pages.
                Me.OrdersPagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.OrdersPagination1.CurrentPage.Text = "0"
            End If
            Me.OrdersPagination1.PageSize.Text = Me.PageSize.ToString()
            ' The total count and page count come from the last LoadData call. If LoadData
            ' returned early because RunQuery was False, these are the values from an earlier
            ' count.
            Me.OrdersPagination1.TotalItems.Text = Me.TotalRecords.ToString()
            Me.OrdersPagination1.TotalPages.Text = Me.TotalPages.ToString()
        End Sub

        ''' <summary>
        ''' Walks every row: rows listed in DeletedRecordIds are deleted, and other visible rows
        ''' save their own edits. Hidden rows that are not in the list are skipped; these are new
        ''' rows removed before they were ever saved. A row's Delete or SaveData failure propagates
        ''' to the caller.
        ''' </summary>
        Public Overridable Sub SaveData()
          ' Save the data from the table back into the database.
          Dim recCtl As OrdersTableControl1Row
          For Each recCtl In Me.GetRecordControls()
              If Me.InDeletedRecordIds(recCtl) Then
                  ' Delete any pending deletes.
                  recCtl.Delete()
              ElseIf recCtl.Visible Then
                  recCtl.SaveData()
              End If
          Next
          ' DataChanged makes PreRender reload. ResetData also makes AddNewRecords skip rebuilding
          ' new rows from the screen, so freshly saved rows come back once from the database
          ' instead of twice.
          Me.DataChanged = True
          Me.ResetData = True
            ' After a save, every row counts as existing, so a later pass through AddNewRecords
            ' will not rebuild any of them as new.
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
          ' The pending-delete list is cleared so that a second save does not try to delete the
          ' same rows again.
          Me.DeletedRecordIds = Nothing
        End Sub
        Public Overridable Function CreateOrderBy() As OrderBy
            Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' Filters orders to those whose CreatedBy column equals the EmployeeID of the page's
        ''' employee record control. The filter value is also recorded as a key so the search
        ''' overload can rebuild the same filter later.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
          ' Clears any inner filter left on the table's Instance by earlier use, so the count and
          ' fetch use only the clause built here.
          OrdersTable.Instance.InnerFilter = Nothing
          Dim wc As WhereClause = New WhereClause()
          ' ---------------------------------------------------------
          '	Select all wired filters
          ' ---------------------------------------------------------
          Dim kv As KeyValue = New KeyValue()
          Dim rCtl As EmployeesRecordControl
          ' The employee control is searched for by ID anywhere in the page's control tree, not
          ' just inside this table.
          rCtl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "EmployeesRecordControl"),EmployeesRecordControl)
          ' Checks run in order: control found, record present, and EmployeeID not Nothing.
          ' AndAlso stops at the first failure, so GetRecord is never called on a missing control.
          If Not IsNothing(rCtl) AndAlso Not IsNothing(rCtl.GetRecord()) AndAlso Not IsNothing(rCtl.GetRecord().EmployeeID) Then
              wc.iAND(OrdersTable.CreatedBy, BaseFilter.ComparisonOperator.EqualsTo, rCtl.GetRecord().EmployeeID.ToString())
              ' The KeyValue holds the same column and value as the clause, keyed by the column's
              ' internal name.
              kv.AddElement(OrdersTable.CreatedBy.InternalName, rCtl.GetRecord().EmployeeID.ToString())
          Else
              ' With no employee, RunQuery False tells LoadData to show an empty grid. The session
              ' key is not rewritten on this path, so it keeps the value from the last successful
              ' call.
              wc.RunQuery = False
              Return wc
          End If

          ' Save the current key value for future use
          HttpContext.Current.Session("OrdersTableControl1WhereClause") = kv.ToXmlString()
          Return wc
        End Function
        ''' <summary>
        ''' Builds the filter for search and type-ahead callers. The search arguments are not used
        ''' in the clause; only the CreatedBy filter is rebuilt, from the XML key the parameterless
        ''' overload saved in session.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
          OrdersTable.Instance.InnerFilter = Nothing
          Dim wc As New WhereClause()
          Dim appPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
          ' ---------------------------------------------------------
          '	Add any fixed where clauses here.
          ' ---------------------------------------------------------
          Dim kvXrefKey As String = DirectCast(HttpContext.Current.Session("OrdersTableControl1WhereClause"), String)
          ' When the key is missing or not XML, the returned clause has no condition at all.
          If (Not kvXrefKey Is Nothing AndAlso KeyValue.IsXmlKey(kvXrefKey)) Then
              Dim xrefKV As KeyValue = KeyValue.XmlToKey(kvXrefKey)
      		' Only a key that contains the CreatedBy column adds a condition. Any other column in
      		' the key is ignored.
      		If Not IsNothing(xrefKV) AndAlso xrefKV.ContainsColumn(OrdersTable.CreatedBy) Then
		        wc.iAND(OrdersTable.CreatedBy, BaseFilter.ComparisonOperator.EqualsTo, xrefKV.GetColumnValue(OrdersTable.CreatedBy).ToString())
	          End If
          End If

          Return wc
        End Function

        ''************************************************************************
        ''''<summary>
        ''''Called from the AutoSuggest web method to get the list of suggestions 
        ''''for the column.  This provides a more structured way to handle the
        ''''formatting of the suggestions.
        ''''This should be overridden in OrdersTableControl.vb.
        ''''</summary>
        ''''<param name="prefixText">User provided input so far entered into
        ''''                      a ColumnTextBoxList control.</param>
        ''''<param name="resultItem">The full value of a row from the database.
        ''''                      It will be tested to see if should/could be
        ''''                      suggested for the string prefixText.</param>
        ''''<param name="columnLength">The length of the column.  This can be 
        ''''                      used to control the display length when the 
        ''''                      partial fields are displayed in the popup
        ''''                      or when the text is elipsised.</param>
        ''''<param name="AutoTypeAheadDisplayFoundText">App.config setting. 
        ''''                      Determines where to find the match when 
        ''''                      creating the prefix which will be displayed 
        ''''                      in the pop-up.</param>
        ''''<param name="autoTypeAheadSearch">App.config setting. 
        ''''                      Determines where to find matches to display 
        ''''                      in the pop-up list.</param>
        ''''<param name="AutoTypeAheadWordSeparators">App.config setting. 
        ''''                      Only words that begin after a word separator 
        ''''                      are counted as matches.</param>
        ''''<param name="resultList">ArrayList of suggestions that will be 
        ''''                      converted into the json object
        ''''                      that is used as the return from the web method..</param>
        ''''<returns>If the resultItem is add as a suggestion returns true</returns>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' foundAt is the first position of the prefix in the item, compared case-insensitively
            ' under the current thread culture. It is 0 when the item starts with the prefix and
            ' -1 when the prefix is absent.
            Dim foundAt As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim selectedValue As String = ""
            Dim startsWithSep As Boolean = False
            Dim selectedValueMatchesPrefix As Boolean = False

            ' In "wordsstartingwithsearchstring" mode, a match that is not at position 0 is
            ' retried as a word start. AutoTypeAheadWordSeparators is placed into the pattern as
            ' raw regex text, so it must be a valid fragment such as "[ ,]". Example: prefix "lon"
            ' in "New London" matches " Lon" at 3, giving foundAt 3.
            If (InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And
                        Not (foundAt = 0) Then
                'the resultItem did not begin with the prefixString or startWithSep is true
                Dim wordStartRegex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordStartRegex.IsMatch(resultItem) Then
                    foundAt = wordStartRegex.Match(resultItem).Index
                    startsWithSep = True
                End If

                'the resultItem did not begin with the prefixString or startWithSep is true
                If Not (resultItem.Chars(foundAt).ToString = " ") Then
                    Dim wordAndStartRegex As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordAndStartRegex.IsMatch(resultItem) Then
                        foundAt = wordAndStartRegex.Match(resultItem).Index
                        startsWithSep = True
                    End If
                End If

            End If


            ' An item is accepted when the match is at position 0, after a separator, or anywhere
            ' in "anywhereinstring" mode. In the word-start mode, any other match leaves
            ' selectedValueMatchesPrefix False and nothing is added.
            If foundAt = 0 Or startsWithSep _
            Or InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                ' "atbeginningofmatchedstring" shows the text starting at the word that contains
                ' the match, shortened to columnLength with "..." markers.
                If InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                    ' \S* before the prefix pulls the match back to the start of its word. In
                    ' "anywhereinstring" mode, prefix "land" in "Greenland" therefore gives
                    ' foundAt 0 instead of 5.
                    Dim allCharsOfWordRegex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                    If InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If allCharsOfWordRegex.IsMatch(resultItem) Then
                            foundAt = allCharsOfWordRegex.Match(resultItem).Index
                            startsWithSep = True
                        End If
                    End If

                    ' Example with columnLength 20 and a 30-character item. At foundAt 0, the
                    ' result is the first 17 characters plus "...", 20 characters in all. At
                    ' foundAt 5, 25 characters remain, so the result is "..." plus 14 characters
                    ' plus "...". At foundAt 12, 18 characters remain, so the result is "..." plus
                    ' those 18 characters.
                    If Len(resultItem) - foundAt <= columnLength Then
                        If foundAt = 0 Then
                            selectedValue = resultItem
                        Else
                            selectedValue = "..." & resultItem.Substring(foundAt, (Len(resultItem) - foundAt))
                        End If
                    Else
                        If foundAt = 0 Then
                            selectedValue = resultItem.Substring(foundAt, (columnLength - 3)) & "..."
                        Else
                            selectedValue = "..." & resultItem.Substring(foundAt, (columnLength - 6)) & "..."
                        End If
                    End If
                ElseIf InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' mid is half the column length; CInt rounds 12.5 to 12. The cases try to keep
                    ' the match near the centre of the shown window. Example with columnLength 20
                    ' (mid 10), a 50-character item and foundAt 30: the last case applies, giving
                    ' "..." plus characters 20 to 39 plus "...".
                    Dim mid As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        selectedValue = resultItem
                    ElseIf foundAt + Len(prefixText) = columnLength Then
                        selectedValue = resultItem.Substring(0, columnLength) & "..."
                    ElseIf Len(resultItem) - foundAt < mid Then
                        selectedValue = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                    ElseIf foundAt <= mid Then
                        selectedValue = resultItem.Substring(0, columnLength) & "..."
                    Else
                        selectedValue = "..." & resultItem.Substring(foundAt - mid, columnLength) & "..."
                    End If

                ElseIf InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' "atendofmatchedstring" moves foundAt to the first whitespace after the match
                    ' start, or to the end of the item, and shows the text up to there. Example:
                    ' prefix "re" in "Big Red Barn" gives foundAt 4, then the space at 7, so with
                    ' columnLength 20 the result is "Big Red...".
                    Dim nextSeparatorRegex As New Regex("\s", RegexOptions.IgnoreCase)
                    If nextSeparatorRegex.IsMatch(resultItem, foundAt + 1) Then
                        foundAt = nextSeparatorRegex.Match(resultItem, foundAt + 1).Index
                    Else
                        foundAt = resultItem.Length
                    End If
                    If foundAt > Len(resultItem) Then
                        foundAt = Len(resultItem)
                    End If
                    If foundAt <= columnLength Then
                        If foundAt = Len(resultItem) Then
                            selectedValue = resultItem.Substring(0, foundAt)
                        Else
                            selectedValue = resultItem.Substring(0, foundAt) & "..."
                        End If
                    Else
                        If foundAt = Len(resultItem) Then
                            ' When the end of the word lies past the column length, the result
                            ' shows the columnLength - 3 characters just before it, or
                            ' columnLength - 6 when more text follows, so the ellipses fit in the
                            ' column.
                            selectedValue = "..." & resultItem.Substring(foundAt - (columnLength - 3), columnLength - 3)
                        Else
                            selectedValue = "..." & resultItem.Substring(foundAt - (columnLength - 6), columnLength - 6) & "..."
                        End If
                    End If
                End If

                'check to see if the selectedValue found begins on the first row
                Dim newLineString As Integer
                Dim newLine As Integer
                ' The position of the prefix inside the shortened display value is used to trim
                ' multi-line text around the match. The search is case-insensitive under the
                ' current culture, matching how foundAt was found.
                Dim prefixPosition As Integer = selectedValue.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                Dim eolRegex As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
                newLineString = -1
                ' Cuts at the first line break after the prefix and keeps a trailing "..." marker.
                ' Example: prefix "main" in "Main St", a line break, then "Suite 4" gives
                ' prefixPosition 0 and a break at 7, so the result is "Main St".
                If prefixPosition >= 0 AndAlso eolRegex.IsMatch(selectedValue, prefixPosition) Then
                    newLineString = eolRegex.Match(selectedValue, prefixPosition).Index
                End If
                If newLineString > -1 Then
                    If selectedValue.EndsWith("...") Then
                        selectedValue = selectedValue.Substring(0, newLineString) & "..."
                    Else
                        selectedValue = selectedValue.Substring(0, newLineString)
                    End If
                End If


                'make sure the selectedValue does not include the tail end of another
                'record (the </br> character will prevent this).
                Dim lastNewLineRegex As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                newLine = -1
                If prefixPosition >= 0 AndAlso lastNewLineRegex.IsMatch(selectedValue, prefixPosition) Then
                    newLine = lastNewLineRegex.Match(selectedValue, prefixPosition).Index
                End If
                If newLine > -1 Then
                    If selectedValue.StartsWith("...") Then
                        ' Match is run again to get the break's length, which is 2 for a carriage
                        ' return plus line feed and 1 for a line feed alone, so the whole break is
                        ' removed.
                        selectedValue = "..." & selectedValue.Substring(newLine + lastNewLineRegex.Match(selectedValue, prefixPosition).Length)
                    Else
                        selectedValue = selectedValue.Substring(newLine + lastNewLineRegex.Match(selectedValue, prefixPosition).Length)
                    End If
                End If

                ' Entries are stored wrapped in double quotes, so the duplicate check compares
                ' quoted text and an item already suggested is not added twice. If
                ' AutoTypeAheadDisplayFoundText matches none of the three modes, selectedValue is
                ' still the empty string, and that is what gets added.
                If (Not selectedValue Is Nothing) _
                    AndAlso Not (resultList.Contains("""" & selectedValue & """")) Then
                    resultList.Add("""" & selectedValue & """")
                    selectedValueMatchesPrefix = True
                End If
            End If

            ' Returns True only when a new entry was added to resultList.
            Return selectedValueMatchesPrefix
        End Function

        ''' <summary>
        ''' PageSize is not changed by this method. A size typed into the pagination box takes
        ''' effect through OrdersPagination1_PageSizeButton_Click, which parses it.
        ''' </summary>
        Protected Overridable Sub GetPageSize()

            ' Retrieve the pagesize from the pagesize control.

            If OrdersPagination1.PageSize.Text.Trim <> "" Then
                Try
                Catch ex As Exception
                    ' Leave PageSize as is.
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Prepends new rows to DataSource. There are two sources: new rows already on screen,
        ''' which are rebuilt from their inputs unless ResetData is set, and blank records requested
        ''' through AddNewRecord. Both are placed ahead of the stored records.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

          Dim newRecordList As ArrayList = New ArrayList()
          Dim newUIDataList As New List(Of Hashtable)()
          Dim record As OrdersRecord

          ' Loop though all the record controls and if the record control
          ' does not have a unique record id set, then create a record
          ' and add to the list.
          If Not Me.ResetData Then
              ' With no repeater, the method returns before the AddNewRecord loop, so a requested
              ' blank row is not added and the request count is not cleared.
              Dim rep As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"), Repeater)
              If rep Is Nothing Then Return

              Dim rec As RepeaterItem
              For Each rec In rep.Items
          
                Dim recCtl As OrdersTableControl1Row = CType(rec.FindControl("OrdersTableControl1Row"), OrdersTableControl1Row)

                ' Only visible new rows are rebuilt. A new row hidden by a deferred delete is
                ' dropped here, which discards a row that was never saved.
                If recCtl.Visible AndAlso recCtl.IsNewRecord() Then
          
                    record = New OrdersRecord()
          
                    ' Empty text boxes are skipped, so those fields keep OrdersRecord's default
                    ' value. Parse converts the text to the column's type; if it fails, the
                    ' exception reaches LoadData's catch and then the PreRender alert.
                    If recCtl.CreatedOn1.Text <> "" Then
                        record.Parse(recCtl.CreatedOn1.Text, OrdersTable.CreatedOn)
                    End If
                    ' The empty Then branch skips the parse when no drop-down value is selected.
                    ' Otherwise the selected item's Value is parsed into the foreign-key column.
                    If Not MiscUtils.IsValueSelected(recCtl.CustomerID1) Then
                    Else
                        record.Parse(recCtl.CustomerID1.SelectedItem.Value, OrdersTable.CustomerID)
                    End If
                    If Not MiscUtils.IsValueSelected(recCtl.EmployeeID) Then
                    Else
                        record.Parse(recCtl.EmployeeID.SelectedItem.Value, OrdersTable.EmployeeID)
                    End If
                    If recCtl.Freight1.Text <> "" Then
                        record.Parse(recCtl.Freight1.Text, OrdersTable.Freight)
                    End If
                    If recCtl.OrderDate1.Text <> "" Then
                        record.Parse(recCtl.OrderDate1.Text, OrdersTable.OrderDate)
                    End If
                    If recCtl.RequiredDate1.Text <> "" Then
                        record.Parse(recCtl.RequiredDate1.Text, OrdersTable.RequiredDate)
                    End If
                    If recCtl.ShipAddress1.Text <> "" Then
                        record.Parse(recCtl.ShipAddress1.Text, OrdersTable.ShipAddress)
                    End If
                    If recCtl.ShipCity1.Text <> "" Then
                        record.Parse(recCtl.ShipCity1.Text, OrdersTable.ShipCity)
                    End If
                    If recCtl.ShipCountry1.Text <> "" Then
                        record.Parse(recCtl.ShipCountry1.Text, OrdersTable.ShipCountry)
                    End If
                    If recCtl.ShipName1.Text <> "" Then
                        record.Parse(recCtl.ShipName1.Text, OrdersTable.ShipName)
                    End If
                    If recCtl.ShippedDate1.Text <> "" Then
                        record.Parse(recCtl.ShippedDate1.Text, OrdersTable.ShippedDate)
                    End If
                    If recCtl.ShipPostalCode1.Text <> "" Then
                        record.Parse(recCtl.ShipPostalCode1.Text, OrdersTable.ShipPostalCode)
                    End If
                    If recCtl.ShipRegion1.Text <> "" Then
                        record.Parse(recCtl.ShipRegion1.Text, OrdersTable.ShipRegion)
                    End If
                    If Not MiscUtils.IsValueSelected(recCtl.ShipVia1) Then
                    Else
                        record.Parse(recCtl.ShipVia1.SelectedItem.Value, OrdersTable.ShipVia)
                    End If
                    If Not MiscUtils.IsValueSelected(recCtl.UpdatedBy1) Then
                    Else
                        record.Parse(recCtl.UpdatedBy1.SelectedItem.Value, OrdersTable.UpdatedBy)
                    End If
                    If recCtl.UpdatedOn1.Text <> "" Then
                        record.Parse(recCtl.UpdatedOn1.Text, OrdersTable.UpdatedOn)
                    End If
                    ' The preserved inputs and the rebuilt record are added in the same order,
                    ' keeping UIData aligned with the records inserted below.
                    newUIDataList.Add(recCtl.PreservedUIData())
                    newRecordList.Add(record)
                End If
              Next
          End If

          
          ' Add any new record to the list.
          Dim index As Integer = 0
          ' Each blank record is inserted at index 0, so a request from the Add button
          ' (AddNewRecord 1) puts one blank row at the very top, above any rows rebuilt from the
          ' screen. When AddNewRecord is 0, the loop does not run.
          For index = 1 To Me.AddNewRecord
            record = New OrdersRecord()
            newRecordList.Insert(0, record)
            newUIDataList.Insert(0, New Hashtable())
            
          Next
          ' The request is cleared so the blank row is added only once. On the next postback, that
          ' row is rebuilt from its inputs as an existing new row.
          Me.AddNewRecord = 0

          ' Finally, add any new records to the DataSource.
          If newRecordList.Count > 0 Then
            ' Every path through LoadData sets DataSource before calling this method, so there is
            ' always an array to copy.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
              finalList.InsertRange(0, newRecordList)

              Me.DataSource = CType(finalList.ToArray(GetType(OrdersRecord)), OrdersRecord())
          End If


          ' Add the existing UI data to this hash table
          If newUIDataList.Count > 0 Then
              ' The blank rows' empty tables and the rebuilt rows' inputs go to the front of
              ' UIData, so index i still matches DataSource(i).
              Me.UIData.InsertRange(0, newUIDataList)
          End If
        End Sub

        ''' <summary>
        ''' Builds a comma-separated list of bracketed IDs; after rows A and B it reads "[A],[B]".
        ''' New rows are not listed because they have no stored row to delete, and
        ''' DeleteSelectedRecords only hides them.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControl1Row)
          If rec.IsNewRecord() Then
              Return
          End If

          ' The comma is added only when the list already has an entry, so the list never starts
          ' with a separator.
          If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
              Me.DeletedRecordIds &= ","
          End If

          Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControl1Row) As Boolean
          If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
              Return False
          End If

          ' The brackets make a match cover a whole ID, so "[1]" is not found inside "[12]".
          Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Persisted in view state (and written to session) so queued deletions survive postbacks
        ''' until SaveData runs or clears them.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property

        Private _DeletedRecordIds As String

        Public Overridable Sub SetCreatedOnLabel1()
	    End Sub

        Public Overridable Sub SetCustomerIDLabel3()
	    End Sub

        Public Overridable Sub SetEmployeeIDLabel1()
	    End Sub

        Public Overridable Sub SetFreightLabel1()
	    End Sub

        Public Overridable Sub SetOrderDateLabel1()
	    End Sub

        Public Overridable Sub SetRequiredDateLabel1()
	    End Sub

        Public Overridable Sub SetShipAddressLabel1()
	    End Sub

        Public Overridable Sub SetShipCityLabel1()
	    End Sub

        Public Overridable Sub SetShipCountryLabel1()
	    End Sub

        Public Overridable Sub SetShipNameLabel1()
	    End Sub

        Public Overridable Sub SetShippedDateLabel1()
	    End Sub

        Public Overridable Sub SetShipPostalCodeLabel1()
	    End Sub

        Public Overridable Sub SetShipRegionLabel1()
	    End Sub

        Public Overridable Sub SetShipViaLabel2()
	    End Sub

        Public Overridable Sub SetUpdatedByLabel1()
	    End Sub

        Public Overridable Sub SetUpdatedOnLabel1()
	    End Sub

        ''' <summary>
        ''' Loads and binds the data before the control is rendered.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

          ' Loading and binding run inside one transaction. The reload happens only when no
          ' handler flagged an error and the request is a refresh, or DataChanged or ResetData is
          ' set. Otherwise the rows keep what view state restored.
          Try
              DbUtils.StartTransaction

              ' Call the RegisterPostback where you can register any further
              ' custom code you would like called to handle interactivity on your page.
              Me.RegisterPostback()

              If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                  ' Load data from database if not previously loaded
                  Dim addNewIsOn As Boolean = Me.AddNewRecord > 0
                  Me.LoadData()
                  ' Data Bind will call DataBind for all the
                  ' subcontrols on this table and they in
                  ' turn will bind themselves to the data
                  ' Calling DataBind on HtmlTable will allow any server-side
                  ' microsoft scriptcode to work.
                  Me.DataBind()
                  If addNewIsOn Then
                      Me.SetFocusToAddedRow()
                  End If
              End If

          Catch ex As Exception
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            ' The transaction is ended in Finally, so it closes even when loading fails. A failure
            ' is shown as an alert and not rethrown.
            DbUtils.EndTransaction
          End Try
        End Sub

        ''' <summary>
        ''' Number of blank rows to prepend on the next load. It is set to 1 by the Add button and
        ''' reset to 0 by AddNewRecords.
        ''' </summary>
        Public Property AddNewRecord() As Integer
            Get
                Return Me._AddNewRecord
            End Get
            Set(ByVal Value As Integer)
                Me._AddNewRecord = Value
            End Set
        End Property

        Private _AddNewRecord As Integer = 0

        ''' <summary>
        ''' Set by handlers to request a reload in PreRender. It is not persisted, so it applies to
        ''' the current request only.
        ''' </summary>
        Public Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal Value As Boolean)
                Me._DataChanged = Value
                
            End Set
        End Property

        Private _DataChanged As Boolean = False

        ''' <summary>
        ''' Like DataChanged, it triggers a reload. It also stops AddNewRecords from rebuilding new
        ''' rows from screen input, so it is used after saves and immediate deletes.
        ''' </summary>
        Public Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal Value As Boolean)
                Me._ResetData = Value
                
            End Set
        End Property

        Private _ResetData As Boolean = False

        ''' <summary>
        ''' For each row item, the page's focus scripts are loaded. At the first new row, focus goes
        ''' to its first visible, editable direct child control, and "UpdatePanel1" is refreshed if
        ''' the page has one. The method returns at the first new row whether or not a focusable
        ''' control was found.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
          Dim recCtl As OrdersTableControl1Row
          Dim rep As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"),Repeater)
          If rep Is Nothing Then Return
          If rep.Items.Count = 0 Then
              Return
          End If
          Dim rec As RepeaterItem
          For Each rec In rep.Items
            Me.Page.LoadFocusScripts(rec)
            recCtl = CType(rec.FindControl("OrdersTableControl1Row"),OrdersTableControl1Row)
            If recCtl.IsNewRecord Then
              Dim ctl As Control
            For Each ctl In recCtl.Controls
              If ctl.Visible AndAlso Me.Page.IsControlEditable(ctl, False) Then
                  ctl.Focus()
                  Dim updatePanel As UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                  If Not updatePanel Is Nothing Then
                      updatePanel.Update()
                  End If
                  Return
              End If
            Next
            Return
            End If
          Next
        End Sub

        ''' <summary>
        ''' The sort handlers change this object in place. It is Nothing until Init or LoadViewState
        ''' assigns it.
        ''' </summary>
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property

        Private _CurrentSortOrder As OrderBy = Nothing

        ''' <summary>
        ''' Holds the records for the current page, index-aligned with the repeater items and with
        ''' UIData.
        ''' </summary>
        Public Property DataSource() As ValraNix.Business.OrdersRecord()
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As ValraNix.Business.OrdersRecord())
                Me._DataSource = value
            End Set
        End Property

        Private _DataSource() As ValraNix.Business.OrdersRecord = Nothing

        ''' <summary>
        ''' Writes the same keys that Init reads and ClearControlsFromSession removes. Init restores
        ''' only the sort, page index and page size from them.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
          MyBase.SaveControlsToSession()

          ' Save filter controls to values to session.

		  
          If Not Me.CurrentSortOrder Is Nothing Then
              Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
          End If
	      Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
          Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

          Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        Protected Sub SaveControlsToSession_Ajax()
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath()
        End Sub

        ''' <summary>
        ''' Removes every key SaveControlsToSession writes, so stale values cannot leak into a later
        ''' request.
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
        ''' Runs after Init on a postback, so the values here replace the ones Init took from
        ''' session. A missing or blank sort entry resets the sort to the default rather than
        ''' keeping the session sort.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
          MyBase.LoadViewState(savedState)

          Dim orderByStr As String = CType(ViewState("OrdersTableControl1_OrderBy"), String)

          If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
          Else
            Me.CurrentSortOrder = New OrderBy(true, true)
          End If
		  
          Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
          If Not pageIndexStr Is Nothing Then
              Me.PageIndex = CInt(pageIndexStr)
          End If

          Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)

          If Not pageSizeStr Is Nothing Then
              Me.PageSize = CInt(pageSizeStr)
          End If


          ' Restores the queued deletions, so rows hidden on an earlier postback stay hidden until
          ' SaveData deletes them.
          Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        ''' <summary>
        ''' The entries are written to ViewState before calling the base method, so the base
        ''' serialization includes them.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
          If Not Me.CurrentSortOrder Is Nothing Then
              ViewState("OrdersTableControl1_OrderBy") = Me.CurrentSortOrder.ToXmlString()
          End If

          ViewState("Page_Index") = Me.PageIndex
          ViewState("Page_Size") = Me.PageSize

          ViewState("DeletedRecordIds") = Me.DeletedRecordIds
          Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.
        
        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination1_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 

        Try
          
          ' Going to the first page needs no count, so the index is set directly.
          Me.PageIndex = 0
          Me.DataChanged = True
          
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          
        End Try

      End Sub

        
        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination1_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 

        Try
          
          ' The last page index is not known until LoadData counts records, so a flag is set here
          ' and LoadData turns it into TotalPages - 1.
          Me.DisplayLastPage = True
          Me.DataChanged = True
          
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          
        End Try

      End Sub

        
        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination1_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 

        Try
          
          ' The index may go past the last page; LoadData clamps it. For example, PageIndex 2 of 3
          ' pages becomes 3 and is then reset to 2.
          Me.PageIndex += 1
          Me.DataChanged = True
          
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          
        End Try

      End Sub

        
        ' event handler for Button with Layout
        Public Overridable Sub OrdersPagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 

        Try
          
          ' DataChanged is set before parsing, but a non-numeric entry sets ErrorOnPage in the
          ' catch, and that blocks the reload in PreRender.
          Me.DataChanged = True

          Me.PageSize = Integer.Parse(Me.OrdersPagination1.PageSize.Text)

          ' The entered page is one-based, so "3" becomes index 2. An out-of-range value such as
          ' "0" gives -1, which LoadData resets to 0.
          Me.PageIndex = Integer.Parse(Me.OrdersPagination1.CurrentPage.Text) - 1
          
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          
        End Try

      End Sub

        
        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 

        Try
          
          ' On the first page this does nothing, and no reload is requested.
          If Me.PageIndex > 0 Then
              Me.PageIndex -= 1
              Me.DataChanged = True
          End If
          
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          
        End Try

      End Sub

        
        ' event handler for LinkButton
        
        Public Overridable Sub CreatedOnLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by CreatedOn in ascending order.
          Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.CreatedOn)
          ' Clicking a column that is not in the current sort replaces the whole sort with that
          ' column in ascending order. Clicking it again calls Reverse on its existing item. For
          ' example, a sort on OrderDate becomes Freight ascending after one click on the Freight
          ' header.
          If sd Is Nothing Then
              Me.CurrentSortOrder.Reset()
              Me.CurrentSortOrder.Add(OrdersTable.CreatedOn, OrderByItem.OrderDir.Asc)
          Else
              sd.Reverse()
          End If
          Me.DataChanged = True
          
        End Sub

        
        ' event handler for LinkButton
        
        Public Overridable Sub CustomerIDLabel3_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by CustomerID in ascending order.
          Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.CustomerID)
          ' The same toggle applies to CustomerID: the first click replaces the sort, and later
          ' clicks call Reverse.
          If sd Is Nothing Then
              Me.CurrentSortOrder.Reset()
              Me.CurrentSortOrder.Add(OrdersTable.CustomerID, OrderByItem.OrderDir.Asc)
          Else
              sd.Reverse()
          End If
          Me.DataChanged = True
          
        End Sub

        
        ' event handler for LinkButton
        
        Public Overridable Sub EmployeeIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by EmployeeID in ascending order.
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
        
        Public Overridable Sub FreightLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by Freight in ascending order.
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
        
        Public Overridable Sub OrderDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by OrderDate in ascending order.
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
        
        Public Overridable Sub RequiredDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by RequiredDate in ascending order.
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
        
        Public Overridable Sub ShipAddressLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShipAddress in ascending order.
          Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipAddress)
          ' ShipAddress follows the same pattern: a new column resets the sort, and a repeated
          ' click reverses it.
          If sd Is Nothing Then
              Me.CurrentSortOrder.Reset()
              Me.CurrentSortOrder.Add(OrdersTable.ShipAddress, OrderByItem.OrderDir.Asc)
          Else
              sd.Reverse()
          End If
          Me.DataChanged = True
          
        End Sub

        
        ' event handler for LinkButton
        
        Public Overridable Sub ShipCityLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShipCity in ascending order.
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
        
        Public Overridable Sub ShipCountryLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShipCountry in ascending order.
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
        
        Public Overridable Sub ShipNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShipName in ascending order.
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
        
        Public Overridable Sub ShippedDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShippedDate in ascending order.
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
        
        Public Overridable Sub ShipPostalCodeLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShipPostalCode in ascending order.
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
        
        Public Overridable Sub ShipRegionLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShipRegion in ascending order.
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
        
        Public Overridable Sub ShipViaLabel2_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by ShipVia in ascending order.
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
        
        Public Overridable Sub UpdatedByLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by UpdatedBy in ascending order.
          Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.UpdatedBy)
          ' UpdatedBy follows the same replace-or-reverse pattern, and DataChanged then triggers
          ' the reload.
          If sd Is Nothing Then
              Me.CurrentSortOrder.Reset()
              Me.CurrentSortOrder.Add(OrdersTable.UpdatedBy, OrderByItem.OrderDir.Asc)
          Else
              sd.Reverse()
          End If
          Me.DataChanged = True
          
        End Sub

        
        ' event handler for LinkButton
        
        Public Overridable Sub UpdatedOnLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 

          ' Sort by UpdatedOn in ascending order.
          Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.UpdatedOn)
          If sd Is Nothing Then
              Me.CurrentSortOrder.Reset()
              Me.CurrentSortOrder.Add(OrdersTable.UpdatedOn, OrderByItem.OrderDir.Asc)
          Else
              sd.Reverse()
          End If
          Me.DataChanged = True
          
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersAddButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
          DbUtils.StartTransaction
          
            ' Only requests the blank row; AddNewRecords inserts it during PreRender's load.
            Me.AddNewRecord = 1
          Me.DataChanged = True
          Me.Page.CommitTransaction(sender)

        Catch ex As Exception
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction
        End Try
      End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersDeleteButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
          DbUtils.StartTransaction
          
                    ' Skipped when the page reports IsPageRefresh, so a resubmitted request does
                    ' not queue the deletion again. DeleteSelectedRecords(True) only hides and
                    ' queues rows; nothing is removed from the database until SaveData. With
                    ' nothing selected, it throws, and the catch shows the error as an alert.
                    If Not Me.Page.IsPageRefresh Then
                        
              Me.DeleteSelectedRecords(True)
                    End If
                    
          Me.Page.CommitTransaction(sender)

        Catch ex As Exception
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction
        End Try
      End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersEditButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 

      ' The {PK} placeholder is filled from the selected row through ModifyRedirectUrl and
      ' EvaluateExpressions. With no row selected, an exception is thrown, shouldRedirect becomes
      ' False, and the user sees an alert instead.
      Dim url As String =  "../Orders/EditOrders.aspx?Orders={PK}" 
      Dim shouldRedirect As Boolean = True 
      Dim qs As String = Nothing
      Dim argVal As String = Nothing
      Dim formatStr As String = Nothing
      Dim expression As String = Nothing

        Try
          DbUtils.StartTransaction
          
                url = Me.ModifyRedirectUrl(url,"",False)
                    url = Me.Page.ModifyRedirectUrl(url,"",False)
          Me.Page.CommitTransaction(sender)

        Catch ex As Exception
          Me.Page.RollBackTransaction(sender)
          shouldRedirect = False
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction
        End Try
        ' Redirect is called after the Try block, so the thread abort it raises to end the
        ' response is not caught as an error by the catch above.
        If shouldRedirect Then
          Me.Page.ShouldSaveControlsToSession = True
          Me.Page.Response.Redirect(url)
        ElseIf ( not (qs Is Nothing)) Then
          Me.Page.ShouldSaveControlsToSession = True
          Me.Page.CloseWindow(True)
        End If
      End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersResetButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
          
          ' Restores the session sort or the default and sets DataChanged, so PreRender reloads.
          ' Unlike ResetControl, it leaves PageIndex unchanged.
          Me.CurrentSortOrder.Reset()
          If (Me.InSession(Me, "Order_By")) Then
                  Me.CurrentSortOrder = OrderBy.FromXmlString((Me.GetFromSession(Me, "Order_By", Nothing)))
          Else
                  Me.CurrentSortOrder = New OrderBy(true, true)
          End If
          ' Setting the DataChanged to True results in the page being refreshed with
          ' the most recent data from the database.
          Me.DataChanged = True

        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        End Try
      End Sub

      
        ''' <summary>
        ''' Preserved per-row input values, kept index-aligned with DataSource by LoadData and
        ''' AddNewRecords.
        ''' </summary>
        Public Property UIData() As List(Of Hashtable)
            Get
                Return Me._UIData
            End Get
            Set(ByVal value As List(Of Hashtable))
                Me._UIData = value
            End Set
        End Property
        Private _UIData As New List(Of Hashtable)()

        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        End Property

        Private _PageSize As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Private _PageIndex As Integer

        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' TotalPages is derived here, so PageSize must already be set when TotalRecords is
                ' assigned. Division with / is floating point: 23 records at 10 per page gives
                ' Ceiling(2.3) = 3. When PageSize is 0, TotalPages keeps its old value.
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Private _TotalRecords As Integer

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Private _TotalPages As Integer

        ''' <summary>
        ''' Set by the Last page button and read by LoadData, which then picks the final page once
        ''' the count is known.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean

        
      ' Get the details control on this page.
  
        Readonly Property CreatedOnLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                ' Each header and button property searches the control tree on every access, and
                ' returns Nothing when no control with that ID exists.
                Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOnLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property CustomerIDLabel3() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerIDLabel3"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property EmployeeIDLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property FreightLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property OrderDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property OrdersAddButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersAddButton1"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Readonly Property OrdersDeleteButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersDeleteButton1"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Readonly Property OrdersEditButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersEditButton1"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        ''' <summary>
        ''' The pagination control is reached through the IPagination interface, which provides the
        ''' button and label members used by the handlers and BindPaginationControls.
        ''' </summary>
        Readonly Property OrdersPagination1() As Global.ValraNix.UI.IPagination
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPagination1"),Global.ValraNix.UI.IPagination)
            End Get
        End Property
        Readonly Property OrdersResetButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersResetButton1"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Readonly Property OrdersToggleAll1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersToggleAll1"),System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        Readonly Property RequiredDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShipAddressLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddressLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShipCityLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCityLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShipCountryLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShipNameLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipNameLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShippedDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShipPostalCodeLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShipRegionLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegionLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property ShipViaLabel2() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipViaLabel2"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property UpdatedByLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedByLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        Readonly Property UpdatedOnLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property


#Region "Helper Functions"

        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
          ' Passes this control to the page so that placeholders are evaluated in the context of
          ' this table.
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
   
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
          ' A URL with no parameters for this control is returned unchanged.
          Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
          If (needToProcess) Then
              Dim recCtl As OrdersTableControl1Row = Me.GetSelectedRecordControl()
              ' A URL containing "{" needs a record to fill it in; with no row selected, a
              ' localized "no record selected" error is thrown.
              If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                  ' Localization.
                  Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
              End If
              Dim rec As OrdersRecord = Nothing
              If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
              End If
              ' Uses the first checked row's record, or Nothing when the URL needs none, for the
              ' record-based overload.
              Return EvaluateExpressions(url, arg, rec, bEncrypt)
          End If
          Return url
        End Function

        ''' <summary>
        ''' The index counts every row in repeater order, hidden ones included, and is -1 when no
        ''' row is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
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
        ''' When several rows are checked, the first one in repeater order wins.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As OrdersTableControl1Row
          Dim selectedList() As OrdersTableControl1Row = Me.GetSelectedRecordControls()
          If selectedList.Length = 0 Then
              Return Nothing
          End If
          Return selectedList(0)
        End Function

        Public Overridable Function GetSelectedRecordControls() As OrdersTableControl1Row()
  
          ' 25 is only the starting capacity; any number of rows can be collected.
          Dim selectedList As ArrayList = New ArrayList(25)
          Dim recControl As OrdersTableControl1Row
          For Each recControl In Me.GetRecordControls()
            If recControl.OrdersRecordRowSelection1.Checked Then
              selectedList.Add(recControl)
            End If
          Next
          Return CType(selectedList.ToArray(GetType(OrdersTableControl1Row)), OrdersTableControl1Row())
        End Function

        ''' <summary>
        ''' With deferDeletion True, rows are queued and hidden until SaveData. With False, each row
        ''' is deleted at once and a full reload is requested. Either way, an empty selection throws
        ''' a localized error.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
          Dim recList() As OrdersTableControl1Row = Me.GetSelectedRecordControls()
          If recList.Length = 0 Then
            'Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
          End If
          
          Dim recCtl As OrdersTableControl1Row
          For Each recCtl In recList
            If deferDeletion Then
              If Not recCtl.IsNewRecord Then
                  
                Me.AddToDeletedRecordIds(recCtl)
                  
              End If
              recCtl.Visible = False

              ' The checkbox is cleared so the hidden row is not picked up again by a later Edit
              ' or Delete on the same page.
              recCtl.OrdersRecordRowSelection1.Checked = False
              
            Else
              
              recCtl.Delete()

              ' Setting the DataChanged to True results in the page being refreshed with
              ' the most recent data from the database.  This happens in PreRender event
              ' based on the current sort, search and filter criteria.
              Me.DataChanged = True
              Me.ResetData = True
            
            End If
          Next
        End Sub

        ''' <summary>
        ''' Callers receive Nothing, not an empty array, when the repeater is not found.
        ''' </summary>
        Public Function GetRecordControls() As OrdersTableControl1Row()
          Dim recList As ArrayList = New ArrayList()
          Dim rep As Repeater = CType(Me.FindControl("OrdersTableControl1Repeater"),Repeater)
          If rep Is Nothing Then Return Nothing
          Dim repItem As RepeaterItem
          For Each repItem In rep.Items
              Dim recControl As OrdersTableControl1Row = CType(repItem.FindControl("OrdersTableControl1Row"), OrdersTableControl1Row)
              recList.Add(recControl)
          Next
          Return CType(recList.ToArray(GetType(OrdersTableControl1Row)), OrdersTableControl1Row())
        End Function

        ''' <summary>
        ''' Shadows the inherited Page and casts it to BaseApplicationPage, so every Me.Page use
        ''' here reaches page members such as ErrorOnPage and the transaction methods. The cast
        ''' throws if the hosting page is of another type. Browsable(False) hides the property in
        ''' the designer's property grid.
        ''' </summary>
        <Browsable(False)>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

End Class

#End Region

  
End Namespace
