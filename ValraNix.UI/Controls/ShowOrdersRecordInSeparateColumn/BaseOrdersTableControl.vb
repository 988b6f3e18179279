#Region "Imports statements"

Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

Namespace Controls.ShowOrdersRecordInSeparateColumn

#Region "Section 1: Do not modify this section."

Public Class BaseOrdersTableControl
        Inherits BaseApplicationTableControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

                ' Setup the filter and search events.
            AddHandler Me.ShipCountryFilter.SelectedIndexChanged, AddressOf ShipCountryFilter_SelectedIndexChanged
            ' Control Initializations.
            ' Initialize the table's current sort order.
            If Not Me.Page.IsPostBack Then
                Dim OrdersSearchSearchText As String = ""
                If InSession(Me.OrdersSearch) Then
                    OrdersSearchSearchText = GetFromSession(Me.OrdersSearch)
                End If
                If OrdersSearchSearchText <> "" Then
                    Me.OrdersSearch.Text = OrdersSearchSearchText
                End If
            End If
            If Not Me.Page.IsPostBack Then
                Dim RequiredDateFromFilterSearchText As String = ""
                If InSession(Me.RequiredDateFromFilter) Then
                    RequiredDateFromFilterSearchText = GetFromSession(Me.RequiredDateFromFilter)
                End If
                If RequiredDateFromFilterSearchText <> "" Then
                    Me.RequiredDateFromFilter.Text = RequiredDateFromFilterSearchText
                End If
            End If
            If Not Me.Page.IsPostBack Then
                Dim RequiredDateToFilterSearchText As String = ""
                If InSession(Me.RequiredDateToFilter) Then
                    RequiredDateToFilterSearchText = GetFromSession(Me.RequiredDateToFilter)
                End If
                If RequiredDateToFilterSearchText <> "" Then
                    Me.RequiredDateToFilter.Text = RequiredDateToFilterSearchText
                End If
            End If
            If Not Me.Page.IsPostBack Then
                Dim ShipCountryFilterSearchText As String = ""
                If InSession(Me.ShipCountryFilter) Then
                    ShipCountryFilterSearchText = GetFromSession(Me.ShipCountryFilter)
                End If
                If ShipCountryFilterSearchText <> "" Then
                    ' The saved country is added as a list item before it is selected. Setting
                    ' SelectedValue to a value that is not in the list throws.
                    ' PopulateShipCountryFilter later clears and refills the list during DataBind.
                    Me.ShipCountryFilter.Items.Add(New ListItem(ShipCountryFilterSearchText, ShipCountryFilterSearchText))
                    Me.ShipCountryFilter.SelectedValue = ShipCountryFilterSearchText
                End If
            End If
            If InSession(Me, "Order_By") Then
                ' The sort order is stored in the session as XML.
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)

            End If
            ' Setup default pagination settings.

            Me.PageSize = CInt(GetFromSession(Me,"Page_Size", "10"))
            Me.PageIndex = CInt(GetFromSession(Me,"Page_Index", "0"))
            ' Filters, sort and paging are restored from the session only once. They are then
            ' removed, so later pages start clean unless they save them again.
            Me.ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Runs on every load, including postbacks, so autocompletion requests always filter
            ' with the latest search and filter values.
            Me.SaveControlsToSession_Ajax()

                ' Show confirmation message on Click
            Me.OrdersDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

                ' Setup the pagination events.
            AddHandler Me.OrdersPagination.FirstPage.Click, AddressOf OrdersPagination_FirstPage_Click
            
            AddHandler Me.OrdersPagination.LastPage.Click, AddressOf OrdersPagination_LastPage_Click
            
            AddHandler Me.OrdersPagination.NextPage.Click, AddressOf OrdersPagination_NextPage_Click
            
            AddHandler Me.OrdersPagination.PageSizeButton.Click, AddressOf OrdersPagination_PageSizeButton_Click
            
            AddHandler Me.OrdersPagination.PreviousPage.Click, AddressOf OrdersPagination_PreviousPage_Click
            
                ' Setup the sorting events.
            AddHandler Me.FreightLabel.Click, AddressOf FreightLabel_Click
            
                ' Setup the button events.
            AddHandler Me.OrdersCopyButton.Click, AddressOf OrdersCopyButton_Click
            
            AddHandler Me.OrdersDeleteButton.Click, AddressOf OrdersDeleteButton_Click
            
            AddHandler Me.OrdersEditButton.Click, AddressOf OrdersEditButton_Click
            
            AddHandler Me.OrdersExportCSVButton.Click, AddressOf OrdersExportCSVButton_Click
            
            AddHandler Me.OrdersExportExcelButton.Click, AddressOf OrdersExportExcelButton_Click
            
            Me.OrdersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Orders"
            ' The import page URL is encrypted and opened in a 700 by 500 window centred on the
            ' screen. For example, a screen 1080 pixels high gives top = 290. Returning false
            ' stops the button from posting back.
            Dim OrdersImportButton_WinScript As String = "window.open('" & Me.Page.EncryptUrlParameter(Me.OrdersImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
            Me.OrdersImportButton.Attributes("onClick") = OrdersImportButton_WinScript
            
            AddHandler Me.OrdersImportButton.Click, AddressOf OrdersImportButton_Click
            
            AddHandler Me.OrdersNewButton.Click, AddressOf OrdersNewButton_Click
            
            AddHandler Me.OrdersPDFButton.Click, AddressOf OrdersPDFButton_Click
            
            AddHandler Me.OrdersRefreshButton.Click, AddressOf OrdersRefreshButton_Click
            
            AddHandler Me.OrdersResetButton.Click, AddressOf OrdersResetButton_Click
            
            AddHandler Me.OrdersWordButton.Click, AddressOf OrdersWordButton_Click
            
            AddHandler Me.OrdersFilterButton.Button.Click, AddressOf OrdersFilterButton_Click
            AddHandler Me.OrdersSearchButton.Button.Click, AddressOf OrdersSearchButton_Click
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause ' Call CreateWhereClause() in OrdersTableControl.
                ' A where clause that says not to run returns an empty grid without touching the
                ' database. New blank rows are still added.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Return ' Do not query database as we have already determined that no data should be returned.
                End If
                ' Call OrderBy() in OrdersTableControl.
                Dim orderByClause As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()
 
                ' Get the total number of records to be displayed.
                Me.TotalRecords = OrdersTable.GetRecordCount(wc)
                ' Make sure PageIndex is within bounds
                If (Me.TotalPages <= 0 OrElse Me.PageIndex < 0) Then
                    Me.PageIndex = 0
                ElseIf (Me.DisplayLastPage OrElse (Me.PageIndex >= Me.TotalPages)) Then
                    Me.PageIndex = Me.TotalPages - 1
                End If

                ' Retrieve the records and set the table DataSource.
                ' Only PageSize records are fetched starting at PageIndex (zero based).
                If Me.TotalRecords <= 0 Then
                    ' No records matching query. Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                ElseIf (Me.AddNewRecord > 0) Then
                    ' Do not query database for records as there may not be enough records.
                    ' Instead get current records from the table and add a new record.

                    Dim newRecordList As New ArrayList()
                    Dim ctl As OrdersTableControlRow
                    For Each ctl In Me.GetRecordControls()
                        If Not ctl.IsNewRecord Then
                            ctl.DataSource = ctl.GetRecord()
                            ctl.GetUIData()
                            newRecordList.Add(ctl.DataSource)
                            Me.UIData.Add(ctl.PreservedUIData())
                        End If
                    Next ctl
                    Me.DataSource = DirectCast(newRecordList.ToArray(GetType(OrdersRecord)), OrdersRecord())
                Else
                    ' Get the records from the database
                    Me.DataSource = OrdersTable.GetRecords(wc, orderByClause, Me.PageIndex, Me.PageSize)
                End If

                ' Add records to the list if needed.
                Me.AddNewRecords()
            
                ' turn off the Toggle All checkbox
                Me.OrdersToggleAll.Checked = False
            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                If (Not ex.InnerException Is Nothing) Then
                    msg &= " InnerException: " + ex.InnerException.Message
                End If
                ' The message carries the inner message too, so the alert shown by PreRender
                ' explains the real cause.
                Throw New Exception(msg, ex.InnerException) 
            End Try
            
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to 
            ' their corresponding values from the DataSource array.
            ' This is done: for each row of data: find each named control in the
            ' row and populate it with the corresponding value from the database.
            

            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Pagination is bound before the rows so its buttons reflect the PageIndex that
            ' LoadData clamped.
            Me.BindPaginationControls()

            ' Find the Repeater control.
            Dim rep As Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), Repeater)
            If rep Is Nothing Then
                Return
            End If

            ' Set the Repeater DataSource to send the appropriate number of rows to the user.
            rep.DataSource = Me.DataSource

            ' Loop through all rows in the table, set its DataSource and call DataBind().
            rep.DataBind()

            ' Iterate through the Repeater rows, setting the DataSource for each OrdersTableControlRow.
            Dim index As Integer = 0
            Dim repItems As RepeaterItemCollection = rep.Items
            For Each repItem As RepeaterItem In repItems
                Dim recControl As OrdersTableControlRow = CType(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
            
                ' Set the record data. Ignore rows that don't have a corresponding record.
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows pending deletion stay bound but hidden until SaveData deletes them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index = index + 1
            Next
            
            Me.SetAuditTrailLabel()
            Me.SetCustomersRecordControlLabel()
            Me.SetDate1Label()
            Me.SetEmployeesRecordControlLabel()
            Me.SetFreightLabel()
            Me.SetOrdersSearch()
            Me.SetOrderStatusLabel()
            Me.SetRequiredDateLabel()
            Me.SetShipCountryFilter()
            Me.SetShipCountryLabel()
            Me.SetShipDetailsLabel()
            Me.SetShippersRecordControlLabel()
            Me.SetFormulaControls()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetFormulaControls()
            ' This page does not contain any formula columns.
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub RegisterPostback()
    ' These buttons write a file straight to the response, which needs a full postback rather than
    ' a partial one.
    Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"))
        Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"))
        Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"))
        Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersWordButton"))
        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' Evaluates an expression against an optional record. A Nothing result gives "". A
            ' format string, when given, is applied to the raw result.
            Dim formulaEval As New FormulaEvaluator()
            formulaEval.DataSource = dataSourceForEvaluate
            formulaEval.CallingControl = Me

            Dim res As Object = formulaEval.Evaluate(formula)
            If (res Is Nothing) Then
                Return ""
            End If

            If Not format Is Nothing Then
                Return BaseFormulaUtils.Format(res, format)
            Else
                Return res.ToString()
            End If
        End Function

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub ResetControl()
            ' The reset button has been clicked. Reset all user inputs on the page
            ' to the original unchanged state, except don't reset pagination and
            ' sorting.
            
            Me.ShipCountryFilter.ClearSelection()
            Me.OrdersSearch.Text = ""
            Me.RequiredDateFromFilter.Text = ""
            Me.RequiredDateToFilter.Text = ""
            Me.CurrentSortOrder.Reset()
            ' A sort order stored in the session takes precedence over the default.
            If (InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            ' The result set changes after a reset, so paging goes back to the first page.
            Me.PageIndex = 0
        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

        ' Bind the buttons for OrdersTableControl pagination.
        
        Me.OrdersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        Me.OrdersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If (Me.TotalPages = 0) Then
            Me.OrdersPagination.LastPage.Enabled = False
        End If
        Me.OrdersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If (Me.TotalPages = 0) Then
            Me.OrdersPagination.NextPage.Enabled = False
        End If
        Me.OrdersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        ' Bind the pagination labels.
        
        If (Me.TotalPages > 0) Then
            Me.OrdersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.OrdersPagination.CurrentPage.Text = "0"
        End If
        Me.OrdersPagination.PageSize.Text = Me.PageSize.ToString()
        Me.OrdersPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.OrdersPagination.TotalPages.Text = Me.TotalPages.ToString()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SaveData()
            ' Save the data from the table by 
            ' calling Save() on each OrdersTableControlRow.
            ' To customize: Override Save() on either 
            ' BaseOrdersTableControlRow or OrdersTableControlRow.
            
            Dim ctl As OrdersTableControlRow
            ' Pending deletes are carried out first. Only visible rows are saved, so hidden new
            ' rows are discarded.
            For Each ctl In Me.GetRecordControls()
                ' Delete any pending deletes.
                If Me.InDeletedRecordIds(ctl) Then
                    ctl.Delete()
                ElseIf ctl.Visible Then
                    ctl.SaveData()
                End If
            Next ctl
                
            ' Set DataChanged to True to ensure that 
            ' the table will be refreshed in PreRender().
            Me.DataChanged = True
            ' ResetData makes the reload read from the database and drop the typed-in new rows
            ' that AddNewRecords would otherwise keep.
            Me.ResetData = True

            ' set IsNewRecord to False since we are now saving this row i.e. it is no longer new
            Dim recCtl As OrdersTableControlRow
            For Each recCtl In Me.GetRecordControls()
                ' After saving, every row is treated as an existing record.
                recCtl.IsNewRecord = False
            Next recCtl

            ' Clear the DeletedRecordIds now that all necessary deletions have been made.
            Me.DeletedRecordIds = Nothing
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Function CreateOrderBy() As OrderBy
            ' For more control over the ordering of records,
            ' modify this code to add the fields you want.
            Return Me.CurrentSortOrder
                            
        End Function

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Function CreateWhereClause() As WhereClause
            ' The inner filter is cleared before every query so no filter from an earlier request
            ' carries over.
            OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            If MiscUtils.IsValueSelected(Me.OrdersSearch) Then
                ' Strip a leading or trailing "..." from the search text.
                If Me.OrdersSearch.Text.StartsWith("...") Then
                    Me.OrdersSearch.Text = Me.OrdersSearch.Text.Substring(3, Me.OrdersSearch.Text.Length - 3)
                End If
                If Me.OrdersSearch.Text.EndsWith("...") Then
                    Me.OrdersSearch.Text = Me.OrdersSearch.Text.Substring(0, Me.OrdersSearch.Text.Length - 3)
                End If
                Dim formattedSearchText As String = MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch))
                If MiscUtils.IsValueSelected(Me.OrdersSearch) Then
                    Dim search As WhereClause = New WhereClause()
                    ' The search text is matched against postal code, customer and employee with
                    ' OR. That group is then ANDed with the date and country filters.
                    search.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    search.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    search.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    wc.iAND(search)
                End If
            End If

            If MiscUtils.IsValueSelected(Me.RequiredDateFromFilter) Then
                Dim fromDate As DateTime
                Dim fromValue As String = MiscUtils.GetSelectedValue(Me.RequiredDateFromFilter, "")
                fromDate = BaseClasses.Data.DateParser.ParseDate(fromValue, "G")
                ' The lower bound is pinned to midnight, so every order required on the chosen day
                ' is included. For example, a From date of 3/5 becomes ">= 3/5 00:00:00".
                fromValue = fromDate.ToShortDateString() & " 00:00:00"
                wc.iAND(OrdersTable.RequiredDate, BaseFilter.ComparisonOperator.GREATER_THAN_EQUAL_TO, fromValue, False, False)
            End If

            If MiscUtils.IsValueSelected(Me.RequiredDateToFilter) Then
                Dim toDate As DateTime
                Dim toValue As String = MiscUtils.GetSelectedValue(Me.RequiredDateToFilter, "")
                toDate = BaseClasses.Data.DateParser.ParseDate(toValue, "G")
                ' The upper bound is pinned to the last second of the day, so the To date is
                ' inclusive. For example, 3/5 becomes "<= 3/5 23:59:59".
                toValue = toDate.ToShortDateString() & " 23:59:59"
                wc.iAND(OrdersTable.RequiredDate, BaseFilter.ComparisonOperator.LESS_THAN_EQUAL_TO, toValue, False, False)
            End If

            If MiscUtils.IsValueSelected(Me.ShipCountryFilter) Then
                ' Country is an exact match, unlike the search text.
                wc.iAND(OrdersTable.ShipCountry, BaseFilter.ComparisonOperator.EQUALS, MiscUtils.GetSelectedValue(Me.ShipCountryFilter, Me.GetFromSession(Me.ShipCountryFilter)), False, False)
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Builds the filter for autocompletion requests. Those requests have no page controls, so
        ''' the date and country filters come from the session values stored by
        ''' SaveControlsToSession_Ajax. A key renamed on one side has to be renamed on the other.
        ''' </summary>
        Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, _
                        AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
            OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim orWhereClause As WhereClause 
            Dim searchString As String

            ' The page path stored in SaveControlsToSession_Ajax is part of every key read below.
            ' This keeps two pages with the same control names from sharing filter values.
            Dim sessionPrefix As String = HttpContext.Current.Session("AppRelativeVirtualPath")
            If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "OrdersSearch"
                ' Build a WHERE clause that searches for each word in the search text.
                ' Results will be AND'd together.
                Dim t As String = searchText

                If searchText.StartsWith("...") Then
                   t = searchText.Substring(3, searchText.Length - 3)
                End If
				If t.EndsWith("...") Then
                   t = t.Substring(0, t.Length - 3)
                End If
                t = t.Trim()

                If MiscUtils.IsValueSelected(t) Then
                    orWhereClause = New WhereClause()
                    ' Word-start mode matches either at the start of the field or right after a
                    ' separator. For example, "ab" finds "abc" and "x-ab" but not "xab". The
                    ' separator pattern is placed in front of the search text for the second form.
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")
                       orWhereClause.iOR(Business.OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Starts_With, t, True, False)
                       orWhereClause.iOR(Business.OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & t, True, False)
                       orWhereClause.iOR(Business.OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Starts_With, t, True, False)
                       orWhereClause.iOR(Business.OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & t, True, False)
                       orWhereClause.iOR(Business.OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Starts_With, t, True, False)
                       orWhereClause.iOR(Business.OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & t, True, False)
                    Else
                       orWhereClause.iOR(Business.OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, t, True, False)
                       orWhereClause.iOR(Business.OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, t, True, False)
                       orWhereClause.iOR(Business.OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, t, True, False)
                End If
                wc.iAND(orWhereClause)
            End If
			End If

            searchString = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + sessionPrefix + "RequiredDateFromFilter_Ajax"), string)

            If MiscUtils.IsValueSelected(searchString) Then
                Dim paramDate As DateTime = BaseClasses.Data.DateParser.ParseDate(searchString, "G")
                searchString = paramDate.ToShortDateString() & " 00:00:00"
                wc.iAND(Business.OrdersTable.RequiredDate, BaseFilter.ComparisonOperator.GREATER_THAN_EQUAL_TO, searchString, False, False)
            End If

            searchString = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + sessionPrefix + "RequiredDateToFilter_Ajax"), string)

            If MiscUtils.IsValueSelected(searchString) Then
                searchString = BaseClasses.Data.DateParser.ParseDate(searchString, "G").ToShortDateString() & " 23:59:59"
                wc.iAND(Business.OrdersTable.RequiredDate, BaseFilter.ComparisonOperator.LESS_THAN_EQUAL_TO, searchString, False, False)
            End If
			searchString = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + sessionPrefix + "ShipCountryFilter_Ajax"), string)

            If MiscUtils.IsValueSelected(searchString) Then
                wc.iAND(Business.OrdersTable.ShipCountry, BaseFilter.ComparisonOperator.EQUALS, _
                        searchString,False, False)
            End If
            Return wc
        End Function

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Function GetAutoCompletionList_OrdersSearch(prefixText As String, count As Integer) As String()
            Dim resultList As ArrayList = new ArrayList()
            Dim i As Integer = 0
            Dim wordWhereClause As WhereClause
            Dim recordList As ArrayList = new ArrayList()

            ' Suggestions are limited to words that start with the typed text. They still honour
            ' the current date and country filters.
            wordWhereClause = CreateWhereClause(prefixText, "OrdersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")

            ' If we are still returning less than the number of records, let's continue to look.
            ' We will get a maximum of five times the pagesize to find matches.  Otherwise, let's stop looking and save 
            ' the user from a long wait.
            While resultList.Count < count And i < 5
                Dim recordArray As OrdersRecord() = Business.OrdersTable.GetRecords(wordWhereClause, Nothing, i, 100)
                Dim rec As OrdersRecord = Nothing
                Dim fieldText As String = ""
                Dim found As Boolean
                For Each rec in recordArray
                    If resultList.Count >= count
                       Exit For
                    End If

                    ' Each record gives at most one suggestion. The first field that produces one
                    ' wins, checked in the order postal code, customer, employee.
                    fieldText = rec.Format(OrdersTable.ShipPostalCode)
                    ' The comparison uppercases both sides with the current culture, so matching
                    ' ignores case the same way the user's locale does.
                    If Not fieldText Is Nothing AndAlso fieldText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        found = FormatSuggestions(prefixText, fieldText, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                        If found Then
                           Continue For
                        End If
                    End If

                    fieldText = rec.Format(OrdersTable.CustomerID)
                    If Not fieldText Is Nothing AndAlso fieldText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        found = FormatSuggestions(prefixText, fieldText, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                        If found Then
                           Continue For
                        End If
                    End If

                    fieldText = rec.Format(OrdersTable.EmployeeID)
                    If Not fieldText Is Nothing AndAlso fieldText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        found = FormatSuggestions(prefixText, fieldText, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                        If found Then
                           Continue For
                        End If
                    End If

                Next
                ' A page shorter than 100 records is the last page, so scanning stops without
                ' another query.
                If (recordArray.Length < 100)
                    Exit While
                End If
                i = i + 1
            End While

            ' Entries are already wrapped in double quotes (see FormatSuggestions), so they sort
            ' on the quoted text.
            resultList.Sort()
            ' The upper bound is Count - 1, so an empty result gives a zero-length array rather
            ' than an error.
            Dim returnList As String() = new String(resultList.Count - 1) {}
            Array.Copy(resultList.ToArray(), returnList, resultList.Count)
            Return returnList
        End Function

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, _
                         AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, _
                         AutoTypeAheadWordSeparators As String, _
                         resultList As ArrayList) As Boolean

            ' idx is the position of the typed text in the field, compared case-insensitively, or
            ' -1 when it does not occur.
            Dim idx As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim match2 As String = ""
            Dim wordMatches As Boolean = False
            Dim found As Boolean = False

            ' In word-start mode a match that is not at position 0 is moved to the nearest match
            ' that follows a separator. Only such matches count as words.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And idx <> 0)
                Dim keyRegex As Regex = new Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (keyRegex.IsMatch(resultItem))
                   idx = keyRegex.Match(resultItem).Index
                   wordMatches = True
                End If
                If (resultItem(idx).ToString() <> " ")
                    Dim keyRegex2 As Regex = new Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (keyRegex2.IsMatch(resultItem))
                       idx = keyRegex2.Match(resultItem).Index
                       wordMatches = True
                    End If
                End If               
            End If

            ' A suggestion is built only for a match at the start, a word-start match, or any
            ' match in anywhere mode.
            If (idx = 0 Or wordMatches Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))

                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")
                    Dim seekRegex As Regex = new Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") 
                       If seekRegex.IsMatch(resultItem)
                           idx = seekRegex.Match(resultItem).Index
                           wordMatches = True
                        End If
                    End If

                    ' For example, with columnLength 50, a match at position 10 in an 80-character
                    ' value leaves 70 characters. The result is "..." plus 44 characters plus
                    ' "...", 50 in all. A match at position 0 gives the first 47 characters plus
                    ' "...". If 50 or fewer characters remain from the match, "..." plus the rest
                    ' is shown.
                    If (Len(resultItem) - idx) <= columnLength
                       If idx = 0
                            match2 = resultItem
                       Else
                            match2 = "..." & resultItem.Substring(idx, Len(resultItem) - idx)
                       End If
                    Else
                       If idx = 0 Then
                            match2 = resultItem.Substring(idx, columnLength - 3) & "..."
                       Else
                            match2 = "..." & resultItem.Substring(idx, columnLength - 6) & "..."
                       End If
                   End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")
                    ' Half the column width, used to centre the match. It is 25 for a width of 50.
                    Dim rightAlign As Integer = columnLength / 2
                    If Len(resultItem) <= columnLength
                       match2 = resultItem
                    ElseIf idx + Len(prefixText) = columnLength
                       match2 = resultItem.Substring(0, columnLength) & "..."
                    ElseIf Len(resultItem) - idx < rightAlign
                       match2 = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                    ElseIf idx <= rightAlign
                       match2 = resultItem.Substring(0, columnLength) & "..."
                    Else
                       match2 = "..." & resultItem.Substring(idx - rightAlign, columnLength) & "..."
                   End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")
                    ' End-of-match display cuts the value at the first whitespace after the match
                    ' start, or at the end of the value when there is none.
                    Dim spaceRegex As Regex = new Regex("\s", RegexOptions.IgnoreCase)
                    If (spaceRegex.IsMatch(resultItem, idx + 1))
                        idx = spaceRegex.Match(resultItem, idx + 1).Index
                    Else
                        idx = resultItem.Length
                    End If
                    If (idx > Len(resultItem)) 
                        idx = Len(resultItem) 
                    End If
                    If (idx <= columnLength)
                       If (idx = Len(resultItem))
                            match2 = resultItem.Substring(0, idx) 
                        Else
                            match2 = resultItem.Substring(0, idx) & "..." 
                        End If
                   Else
                       If idx = Len(resultItem)
                            match2 = "..." & resultItem.Substring(idx - (columnLength - 3), columnLength - 3)
                       Else
                            match2 = "..." & resultItem.Substring(idx - (columnLength - 6), columnLength - 6) & "..." 
                        End If
                    End If
                End If

                ' Keeps only the line that holds the match. Text after the next line break and
                ' before the previous one is dropped, and any ellipsis already added is kept.
                Dim j As Integer = match2.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                Dim newlineRegex As Regex = new Regex("(" & ChrW(13) & ChrW(10) & "|" & ChrW(10) & ")", RegexOptions.IgnoreCase)
                Dim m As Integer = -1
                If j > -1 AndAlso newlineRegex.IsMatch(match2, j)
                   m = newlineRegex.Match(match2, j).Index
                End If
                If m > -1
                    If match2.EndsWith("...")
                        match2 = match2.Substring(0, m) & "..."
                    Else
                        match2 = match2.Substring(0, m)
                    End If
                End If
                Dim backNewlineRegex As Regex = new Regex("(" & ChrW(13) & ChrW(10) & "|" & ChrW(10) & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft  )
                Dim n As Integer = -1
                If j > -1 AndAlso backNewlineRegex.IsMatch(match2, j)
                   n = backNewlineRegex.Match(match2, j).Index
                End If
                If n > -1
                    If match2.StartsWith("...")
                        match2 = "..." & match2.Substring(n + backNewlineRegex.Match(match2, j).Length)
                    Else
                        match2 = match2.Substring(n + backNewlineRegex.Match(match2, j).Length)
                    End If
                End If

                If match2 IsNot Nothing AndAlso Not resultList.Contains("""" & match2 & """")
                    ' Stored with surrounding double quotes.
                    resultList.Add( """" & match2 & """")
                    found = True
                End If
            End If
            Return found
        End Function
    
        Protected Overridable Sub GetPageSize()
            If Me.OrdersPagination.PageSize.Text.Trim() <> "" Then
                Try	
                Catch ex As Exception
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Carries unsaved new rows across a reload. Any visible new row the user has typed into is
        ''' rebuilt from its text boxes and kept at the top. AddNewRecord blank rows are then added
        ''' above those. When ResetData is set, typed-in new rows are dropped.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then 
                Dim rep As Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), Repeater)
                If rep Is Nothing Then
                    Return
                End If
                Dim repItems As RepeaterItemCollection = rep.Items
                For Each repItem As RepeaterItem In repItems
                    Dim recControl As OrdersTableControlRow = CType(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
                    ' Only look for new records if row is visible
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

                        Dim rec As OrdersRecord = New OrdersRecord()

                    If recControl.CreatedOn.Text <> "" Then
                        rec.Parse(recControl.CreatedOn.Text, OrdersTable.CreatedOn)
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
                    If recControl.ShippedDate.Text <> "" Then
                        rec.Parse(recControl.ShippedDate.Text, OrdersTable.ShippedDate)
                    End If
                    If recControl.UpdatedOn.Text <> "" Then
                        rec.Parse(recControl.UpdatedOn.Text, OrdersTable.UpdatedOn)
                    End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Blank records and empty UI-data tables are inserted together at index 0, so UIData
            ' stays index-aligned with DataSource.
            For index = 1 To Me.AddNewRecord Step 1
                newRecordList.Insert(0, (New OrdersRecord()))
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Reset to 0 so the requested blank rows are added only once.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                ' New rows always come before the rows read from the database.
                Me.DataSource = DirectCast(finalList.ToArray(GetType(OrdersRecord)), OrdersRecord())
            End If
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub

        Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControlRow)
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' DeletedRecordIds is a comma-separated list of bracketed ids. For example, two calls
            ' give "[5],[9]". New rows are skipped because they have no stored record to delete
            ' yet.
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If
            
            ' Ids are stored in brackets, as in "[1],[12]", so searching for "[1]" does not also
            ' match the row whose id is 12.
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
            
        End Property
        Private _DeletedRecordIds As String
            
        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetAuditTrailLabel()
    ' The formula is a quoted string literal, so the label shows the text Audit Trail.
    AuditTrailLabel.Text = EvaluateFormula("""Audit Trail""", Nothing, Nothing)
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetCustomersRecordControlLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetDate1Label()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetEmployeesRecordControlLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetFreightLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetOrderStatusLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetRequiredDateLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetShipCountryLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetShipDetailsLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetShippersRecordControlLabel()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetOrdersSearch()
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub SetShipCountryFilter()
            ' The current selection, or the one stored in the session, survives the list being
            ' rebuilt.
            PopulateShipCountryFilter(MiscUtils.GetSelectedValue(Me.ShipCountryFilter, Me.GetFromSession(Me.ShipCountryFilter)), 500)
        End Sub

        ' Fill the ShipCountry list.
        Protected Overridable Sub PopulateShipCountryFilter(ByVal selectedValue as String, ByVal maxItems As Integer)
            Me.ShipCountryFilter.Items.Clear()
            
            Dim wc As WhereClause = CreateWhereClause_ShipCountryFilter

            ' Setup the WHERE clause and OrderBy clause.
            Dim orderByClause As New OrderBy(false, true)
            orderByClause.Add(OrdersTable.ShipCountry, OrderByItem.OrderDir.Asc)

            ' Call the GetValues() static method on the child record class.
            Me.ShipCountryFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
            ' Up to maxItems distinct countries (500 from SetShipCountryFilter), sorted ascending.
            Dim itemValues As String() = OrdersTable.GetValues(OrdersTable.ShipCountry, wc, orderByClause, maxItems)
            Dim itemValue As String
            For Each itemValue In itemValues
            
                ' Create the item and add to the list.
                    Dim item_Text As String
                    ' Boolean values are shown as stored. Other types are shown with the column's
                    ' display format.
                    If ( OrdersTable.ShipCountry.IsColumnValueTypeBoolean() )
                        item_Text = itemValue
                    Else
                        item_Text = OrdersTable.ShipCountry.Format(itemValue)
                    End If
                    Dim item As New ListItem(item_Text, itemValue)
                    Me.ShipCountryFilter.Items.Add(item)
                            
            Next

            ' Set the selected value.
            MiscUtils.SetSelectedValue(Me.ShipCountryFilter, selectedValue)
                        
        End Sub

        ' To customize, override this method in OrdersTableControl.
        Public Overridable Function CreateWhereClause_ShipCountryFilter() As WhereClause
            Dim wc As WhereClause = New WhereClause()
        ' This WhereClause is used when populating the ShipCountryFilter lookup list.
            Return wc
        End Function

        ' To customize, override this method in OrdersTableControl.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                ' The record count and the page of records are read inside one transaction.
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' Reloads only on a page refresh or after something changed. It skips when an
                ' error was reported so the user's input stays on screen. Errors raised while
                ' loading are shown as an alert.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Update the UI if the page is being refreshed or if DataChanged or ResetData is true.
                    ' To customize, override LoadData() and SetInitialValues().
                        Me.LoadData()
                        Me.DataBind()
                    End If
                
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ' Store the filter, search and table settings in the session.
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            Me.SaveToSession(Me.OrdersSearch, Me.OrdersSearch.Text)
            Me.SaveToSession(Me.RequiredDateFromFilter, Me.RequiredDateFromFilter.Text)
            Me.SaveToSession(Me.RequiredDateToFilter, Me.RequiredDateToFilter.Text)
            Me.SaveToSession(Me.ShipCountryFilter, Me.ShipCountryFilter.SelectedValue)

            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            ' Pending deletions are kept with the other settings, so hidden rows stay hidden when
            ' the page is rebuilt from the session.
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ' Store the filter and search values for use by Ajax requests.
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession("OrdersSearch_Ajax", Me.OrdersSearch.Text)
            Me.SaveToSession("RequiredDateFromFilter_Ajax", Me.RequiredDateFromFilter.Text)
            Me.SaveToSession("RequiredDateToFilter_Ajax", Me.RequiredDateToFilter.Text)
            Me.SaveToSession("ShipCountryFilter_Ajax", Me.ShipCountryFilter.SelectedValue)
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ' Remove the stored filter, search and table settings from the session.
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            Me.RemoveFromSession(Me.OrdersSearch)
            Me.RemoveFromSession(Me.RequiredDateFromFilter)
            Me.RemoveFromSession(Me.RequiredDateToFilter)
            Me.RemoveFromSession(Me.ShipCountryFilter)

            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("OrdersTableControl_OrderBy"), String)
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If

            ' ViewState holds these as integers. CType converts them back through String before
            ' CInt.
            Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
            If pageIndexStr IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexStr)
            End If

            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If

            ' Restores the pending deletions so rows hidden on an earlier postback stay hidden.
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Values must be stored before MyBase.SaveViewState so they are included in the saved
            ' state.
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.ViewState("OrdersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.
        
        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                Me.PageIndex = 0
                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' The last page index is unknown until the record count is read, so LoadData
                ' resolves it.
                Me.DisplayLastPage = True
                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' No upper bound is checked here. LoadData clamps an index past the last page.
                Me.PageIndex += 1
                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub OrdersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
                ' CurrentPage text is 1-based. For example, "3" becomes index 2. A non-numeric
                ' entry lands in the Catch and is shown as an alert.
                Me.PageSize = Integer.Parse(Me.OrdersPagination.PageSize.Text)
                Me.PageIndex = Integer.Parse(Me.OrdersPagination.CurrentPage.Text) - 1
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Already on the first page, nothing changes and no reload happens.
                If (Me.PageIndex > 0) Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True
                End If
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' Generate the event handling functions for sorting events.
        
        ' event handler for Button with Layout
        Public Overridable Sub FreightLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' The first click sorts by Freight alone, ascending, and any other sort is dropped.
            ' Later clicks reverse that direction.
            Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.Freight)
            If (sd Is Nothing) Then
                ' First time sort, so add sort order for the column.
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(OrdersTable.Freight, OrderByItem.OrderDir.Asc)
            Else
                ' Previously sorted by this column, just reverse.
                sd.Reverse()
            End If

            ' Setting DataChanged to True results in the page being refreshed with the
            ' current sort order.
            Me.DataChanged = True
        End Sub

        ' Generate the event handling functions for button events. 

        ' event handler for ImageButton
        Public Overridable Sub OrdersCopyButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' ModifyRedirect record ids and other settings needed for the new Url's qs
            Dim url As String = "../Orders/AddOrders.aspx?Orders={PK}"
            Dim shouldRedirect As Boolean = True
            Dim navigateUrl As String = Nothing 
            Dim windowTarget As String = Nothing
            Dim errMessage As String = Nothing
            Dim formKeys As String = Nothing
            Try
                DbUtils.StartTransaction 
                ' Replaces {PK} with the key of the first checked row. With no row checked an
                ' exception is raised, the Catch shows the message, and no redirect happens.
                url = Me.ModifyRedirectUrl(url, "",False)

                url = Me.Page.ModifyRedirectUrl(url, "",False)

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                 Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
            
            If shouldRedirect Then
                ' Perform the redirect.
                Me.Page.ShouldSaveControlsToSession = true
                ' The redirect is outside the Try. Response.Redirect ends the response by aborting
                ' the thread, which the Catch would otherwise report as an error.
                Me.Page.Response.Redirect(url)
            Elseif Not navigateUrl Is Nothing AndAlso Not shouldRedirect Then
                ' End response by closing the window and if needed, perform clean up on parent window
                Me.Page.ShouldSaveControlsToSession = true
                Me.Page.CloseWindow(True)
            End If
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction 
                ' A browser refresh that repeats the delete postback does not delete again.
                If Not Me.Page.IsPageRefresh Then
                    ' Deletes at once rather than deferring to SaveData, then reloads the grid
                    ' from the database.
                    Me.DeleteSelectedRecords(false)
                End If
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' ModifyRedirect record ids and other settings needed for the new Url's qs
            Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
            Dim shouldRedirect As Boolean = True
            Dim navigateUrl As String = Nothing 
            Dim windowTarget As String = Nothing
            Dim errMessage As String = Nothing
            Dim formKeys As String = Nothing
            Try
                DbUtils.StartTransaction 
                url = Me.ModifyRedirectUrl(url, "",False)

                url = Me.Page.ModifyRedirectUrl(url, "",False)

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                 Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
            
            If shouldRedirect Then
                ' Perform the redirect.
                Me.Page.ShouldSaveControlsToSession = true
                Me.Page.Response.Redirect(url)
            Elseif Not navigateUrl Is Nothing AndAlso Not shouldRedirect Then
                ' End response by closing the window and if needed, perform clean up on parent window
                Me.Page.ShouldSaveControlsToSession = true
                Me.Page.CloseWindow(True)
            End If
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction 
                ' Setup the WHERE clause and Orderby clause based on the current filters, search and sort order.
                Dim wc As WhereClause = Me.CreateWhereClause()
                Dim orderByClause As OrderBy = Nothing
                orderByClause = Me.CreateOrderBy()
                Dim list As BaseColumn() = { _
					OrdersTable.OrderDate, _
					OrdersTable.RequiredDate, _
					OrdersTable.ShippedDate, _
					OrdersTable.Freight, _
					OrdersTable.CreatedOn, _
					OrdersTable.UpdatedOn, _
					Nothing}

                
                Dim cmd As New ExportDataToCSV(Business.OrdersTable.Instance,wc, orderByClause, list)
                cmd.Export(Me.Page.Response)
                ' End Response.
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction 
                ' Setup the WHERE clause and Orderby clause based on the current filters, search and sort order.
                Dim wc As WhereClause = Me.CreateWhereClause()
                Dim orderByClause As OrderBy = Nothing
                orderByClause = Me.CreateOrderBy()

                Dim cmd As ExportDataToExcel = New ExportDataToExcel(Business.OrdersTable.Instance, wc, orderByClause)

                ' Add the column list here.
                cmd.AddColumn(New ExcelColumn(OrdersTable.OrderDate, "Short Date")) 
                cmd.AddColumn(New ExcelColumn(OrdersTable.RequiredDate, "Short Date")) 
                cmd.AddColumn(New ExcelColumn(OrdersTable.ShippedDate, "Short Date")) 
                ' Negative amounts appear in parentheses. For example, -12.5 shows as ($12.50).
                cmd.AddColumn(New ExcelColumn(OrdersTable.Freight, "$#,##0.00;($#,##0.00)")) 
                cmd.AddColumn(New ExcelColumn(OrdersTable.CreatedOn, "Short Date")) 
                cmd.AddColumn(New ExcelColumn(OrdersTable.UpdatedOn, "Short Date")) 
                cmd.Export(Me.Page.Response)

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction 
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersNewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' ModifyRedirect record ids and other settings needed for the new Url's qs
            Dim url As String = "../Orders/AddOrders.aspx"
            Dim shouldRedirect As Boolean = True
            Dim navigateUrl As String = Nothing 
            Dim windowTarget As String = Nothing
            Dim errMessage As String = Nothing
            Dim formKeys As String = Nothing
            Try
                DbUtils.StartTransaction 
                url = Me.ModifyRedirectUrl(url, "",False)

                url = Me.Page.ModifyRedirectUrl(url, "",False)

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                 Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
            
            If shouldRedirect Then
                ' Perform the redirect.
                Me.Page.ShouldSaveControlsToSession = true
                Me.Page.Response.Redirect(url)
            Elseif Not navigateUrl Is Nothing AndAlso Not shouldRedirect Then
                ' End response by closing the window and if needed, perform clean up on parent window
                Me.Page.ShouldSaveControlsToSession = true
                Me.Page.CloseWindow(True)
            End If
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction 
                Dim report As New ReportTools.ReportCreator.PDFReport()
									' The report layout file is looked up relative to this page's
									' folder.
									report.SpecificReportFileName = Me.Page.Server.MapPath("ShowOrdersRecordInSeparateColumn.OrdersPDFButton.report")

                report.Title = "Orders"
                report.AddColumn(OrdersTable.OrderDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${OrderDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.RequiredDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${RequiredDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.ShippedDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShippedDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.Freight.Name, ReportTools.Shared.ReportEnum.Align.Right, "${Freight}", ReportTools.Shared.ReportEnum.Align.Right, 20)
                report.AddColumn(OrdersTable.CreatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.UpdatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                ' Records are read in batches of 5000. For example, 12000 matches take three
                ' passes: 5000, 5000 and 2000.
                Dim reportPageSize As Integer = 5000
                Dim newPageIndex As Integer
                Dim totalRetrieved As Integer = 0
                report.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
                report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
                ' Setup the WHERE clause and the ORDER BY clause.
                Dim wc As WhereClause = CreateWhereClause
                Dim orderByClause As OrderBy = CreateOrderBy()
                   
                newPageIndex = 0
                Dim recordCount As Integer = OrdersTable.GetRecordCount(wc)
                Dim cols As ColumnList = OrdersTable.GetColumnList()
                Dim records As OrdersRecord() = Nothing
                ' Stops once the count read before the loop has been reached, or when a batch
                ' comes back as Nothing, or when the where clause says not to run.
                Do
                    
                    records = OrdersTable.GetRecords(wc,orderByClause, newPageIndex, reportPageSize)

                    ' Loop through the records and add rows to the report.
                  If Not records Is Nothing AndAlso records.Length > 0 AndAlso wc.RunQuery Then
                    Dim record As OrdersRecord
                    For Each record in records
                    
                        report.AddData("${OrderDate}", record.Format(OrdersTable.OrderDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        report.AddData("${RequiredDate}", record.Format(OrdersTable.RequiredDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        report.AddData("${ShippedDate}", record.Format(OrdersTable.ShippedDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        report.AddData("${Freight}", record.Format(OrdersTable.Freight), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        report.AddData("${CreatedOn}", record.Format(OrdersTable.CreatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        report.AddData("${UpdatedOn}", record.Format(OrdersTable.UpdatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        report.WriteRow()
                    Next
                    ' Increment the total records retrieved and prepare for the next pass.
                    newPageIndex += 1
                    totalRetrieved += records.Length

                  End If
                 ' End the processing if the total records retrieved is greater than the record count
                 ' or if the last query retrieved less than pageSize records.
                Loop While (Not records Is Nothing AndAlso (totalRetrieved < recordCount) AndAlso wc.RunQuery)
                    report.Close()
                ' End Response.
                NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title & ".pdf", report.ReportInByteArray, 0, true)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Acts on the control named OrdersTableControl found on the page. Clearing its
                ' pending deletes and setting ResetData makes the reload discard unsaved rows and
                ' hidden deletions.
                Dim parentTable As OrdersTableControl = CType(Me.Page.FindControlRecursively("OrdersTableControl"),OrdersTableControl)
                    parentTable.ResetData = True
                    parentTable.RemoveFromSession(parentTable, "DeletedRecordIds")
                    parentTable.DeletedRecordIds = Nothing
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Clears search and filters and restores the stored or default sort. PageIndex is left
            ' as is, and LoadData clamps it if the smaller or larger result set needs that.
            Try
                Me.ShipCountryFilter.ClearSelection()
                Me.OrdersSearch.Text = ""
                Me.RequiredDateFromFilter.Text = ""
                Me.RequiredDateToFilter.Text = ""
                Me.CurrentSortOrder.Reset()
                If (Me.InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(True, True)
                End If
                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub OrdersWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction 
                Dim report As New ReportTools.ReportCreator.WordReport()
									report.SpecificReportFileName = Me.Page.Server.MapPath("ShowOrdersRecordInSeparateColumn.OrdersWordButton.word")

                report.Title = "Orders"
                report.AddColumn(OrdersTable.OrderDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${OrderDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.RequiredDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${RequiredDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.ShippedDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShippedDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.Freight.Name, ReportTools.Shared.ReportEnum.Align.Right, "${Freight}", ReportTools.Shared.ReportEnum.Align.Right, 20)
                report.AddColumn(OrdersTable.CreatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.UpdatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
                ' Setup the WHERE clause and the ORDER BY clause.
                Dim wc As WhereClause = CreateWhereClause()
                Dim orderByClause As OrderBy = CreateOrderBy()

                Dim reportPageSize As Integer = 5000
                Dim newPageIndex As Integer = 0
                Dim totalRetrieved As Integer = 0
                Dim recordCount As Integer = OrdersTable.GetRecordCount(wc)
                report.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
                report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
                Dim cols As ColumnList = OrdersTable.GetColumnList()
                Dim records As OrdersRecord() = Nothing
                Do

                    records = OrdersTable.GetRecords(wc,orderByClause, newPageIndex, reportPageSize)

                    ' Loop through the records and add rows to the report.
                  If Not records Is Nothing AndAlso records.Length > 0 AndAlso wc.RunQuery Then
                    Dim record As OrdersRecord
                    For Each record in records
                    
                      report.AddData("${OrderDate}", record.Format(OrdersTable.OrderDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                      report.AddData("${RequiredDate}", record.Format(OrdersTable.RequiredDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                      report.AddData("${ShippedDate}", record.Format(OrdersTable.ShippedDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                      report.AddData("${Freight}", record.Format(OrdersTable.Freight), ReportTools.Shared.ReportEnum.Align.Right, 100)
                      report.AddData("${CreatedOn}", record.Format(OrdersTable.CreatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                      report.AddData("${UpdatedOn}", record.Format(OrdersTable.UpdatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                      report.WriteRow()
                    Next
                    ' Increment the total records retrieved and prepare for the next pass.
                    newPageIndex += 1
                    totalRetrieved += records.Length
                  End If

                    ' End the processing if the total records retrieved is greater than the record count
                    ' or if the last query retrieved less than pageSize records.
                Loop While (Not records Is Nothing AndAlso (totalRetrieved < recordCount) AndAlso wc.RunQuery)
                                	report.save() 

                ' The file name comes from the title, giving "Orders.doc".
                NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title & ".doc", report.ReportInByteArray, 0, true)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
        End Sub

        Public Overridable Sub OrdersFilterButton_Click(ByVal sender as Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub OrdersSearchButton_Click(ByVal sender as Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Protected Overridable Sub ShipCountryFilter_SelectedIndexChanged(ByVal sender as Object, ByVal args As EventArgs)
            
            Me.DataChanged = True
        
        End Sub

        ''' <summary>
        ''' One entry per row, index-aligned with DataSource. Entries hold values the user entered
        ''' that were not yet saved.
        ''' </summary>
        Public Property UIData() As System.Collections.Generic.List(Of Hashtable)
            Get
                Return Me._UIData
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Hashtable))
                Me._UIData = value
            End Set
        End Property
        Private _UIData As New System.Collections.Generic.List(Of Hashtable)()

        Public Property PageSize() As Integer
            Get
                Return Me._pageSize
            End Get
            Set(ByVal value As Integer)
                Me._pageSize = value
            End Set
        End Property
        Private _pageSize As Integer
        
        Public Property PageIndex() As Integer
            Get
                Return Me._pageIndex
            End Get
            Set(ByVal value As Integer)
                Me._pageIndex = value
            End Set
        End Property
        Private _pageIndex As Integer
        
        Public Property TotalRecords() As Integer
            Get
                Return Me._totalRecords
            End Get
            
            Set(ByVal value As Integer)
                If (Me.PageSize > 0) Then       
                          ' Derives the page count whenever the record count is set, rounding up.
                          ' For example, 23 records at a page size of 10 give 3 pages. When
                          ' PageSize is 0 or less, TotalPages keeps its previous value, so
                          ' PageSize must be set before TotalRecords.
                          Me.TotalPages = CType(Math.Ceiling(CType(value, Double) / CType(Me.PageSize, Double)), System.Int32)
                End If
                Me._totalRecords = value
            End Set
        End Property
        Private _totalRecords As Integer

        Public Property TotalPages() As integer
            Get
                Return Me._TotalPages
            End Get
            
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
            
        End Property
        Private _TotalPages As Integer
            
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
            
        End Property
        Private _DisplayLastPage As Boolean
            
        Public Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
            
        End Property
        Private _DataChanged As Boolean = false
            
        Public Property ResetData() As boolean
            Get
                Return Me._ResetData
            End Get
            
            Set(ByVal value As boolean)
                Me._ResetData = value
            End Set
            
        End Property
        Private _ResetData As Boolean = false
            
        Public Property AddNewRecord() As integer
            Get
                Return Me._AddNewRecord
            End Get
            
            Set(ByVal value As integer)
                Me._AddNewRecord = value
            End Set
            
        End Property
        Private _AddNewRecord As Integer = 0

        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
            
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing

        Public Property DataSource() As OrdersRecord()
            Get
                Return Me._DataSource
            End Get
            
            Set(ByVal value As OrdersRecord())
                Me._DataSource = value
            End Set
            
        End Property
        Private _DataSource() As OrdersRecord = Nothing
            
        ' Get the AuditTrailLabel Label, even if it is in another control on the page.
        Public ReadOnly Property AuditTrailLabel() As Label
            Get
                ' Each access searches the control tree again, so store the result in a local
                ' variable in loops.
                Return CType(MiscUtils.FindControlRecursively(Me, "AuditTrailLabel"), Label)
            End Get
            
        End Property
            
        ' Get the CustomersRecordControlLabel Label, even if it is in another control on the page.
        Public ReadOnly Property CustomersRecordControlLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControlLabel"), Literal)
            End Get
            
        End Property
            
        ' Get the Date1Label Label, even if it is in another control on the page.
        Public ReadOnly Property Date1Label() As Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Date1Label"), Label)
            End Get
            
        End Property
            
        ' Get the EmployeesRecordControlLabel Label, even if it is in another control on the page.
        Public ReadOnly Property EmployeesRecordControlLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeesRecordControlLabel"), Literal)
            End Get
            
        End Property
            
        ' Get the FreightLabel LinkButton, even if it is in another control on the page.
        Public ReadOnly Property FreightLabel() As LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel"), LinkButton)
            End Get
            
        End Property
            
        ' Get the OrdersCopyButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersCopyButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersCopyButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersDeleteButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersDeleteButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersDeleteButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersEditButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersEditButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersEditButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersExportCSVButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersExportCSVButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersExportExcelButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersExportExcelButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersFilterButton IThemeButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersFilterButton() As IThemeButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersFilterButton"), IThemeButton)
            End Get
            
        End Property
            
        ' Get the OrdersImportButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersImportButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersImportButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersNewButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersNewButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersNewButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersPagination IPagination, even if it is in another control on the page.
        Public ReadOnly Property OrdersPagination() As IPagination
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPagination"), IPagination)
            End Get
            
        End Property
            
        ' Get the OrdersPDFButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersPDFButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersRefreshButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersRefreshButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRefreshButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersResetButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersResetButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersResetButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the OrdersSearch TextBox, even if it is in another control on the page.
        Public ReadOnly Property OrdersSearch() As TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersSearch"), TextBox)
            End Get
            
        End Property
            
        ' Get the OrdersSearchButton IThemeButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersSearchButton() As IThemeButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersSearchButton"), IThemeButton)
            End Get
            
        End Property
            
        ' Get the OrderStatusLabel Label, even if it is in another control on the page.
        Public ReadOnly Property OrderStatusLabel() As Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderStatusLabel"), Label)
            End Get
            
        End Property
            
        ' Get the OrdersTitle Literal, even if it is in another control on the page.
        Public ReadOnly Property OrdersTitle() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersTitle"), Literal)
            End Get
            
        End Property
            
        ' Get the OrdersToggleAll CheckBox, even if it is in another control on the page.
        Public ReadOnly Property OrdersToggleAll() As CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersToggleAll"), CheckBox)
            End Get
            
        End Property
            
        ' Get the OrdersWordButton ImageButton, even if it is in another control on the page.
        Public ReadOnly Property OrdersWordButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersWordButton"), ImageButton)
            End Get
            
        End Property
            
        ' Get the RequiredDateFromFilter TextBox, even if it is in another control on the page.
        Public ReadOnly Property RequiredDateFromFilter() As TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateFromFilter"), TextBox)
            End Get
            
        End Property
            
        ' Get the RequiredDateLabel Literal, even if it is in another control on the page.
        Public ReadOnly Property RequiredDateLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), Literal)
            End Get
            
        End Property
            
        ' Get the RequiredDateToFilter TextBox, even if it is in another control on the page.
        Public ReadOnly Property RequiredDateToFilter() As TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateToFilter"), TextBox)
            End Get
            
        End Property
            
        ' Get the ShipCountryFilter DropDownList, even if it is in another control on the page.
        Public ReadOnly Property ShipCountryFilter() As DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryFilter"), DropDownList)
            End Get
            
        End Property
            
        ' Get the ShipCountryLabel Literal, even if it is in another control on the page.
        Public ReadOnly Property ShipCountryLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), Literal)
            End Get
            
        End Property
            
        ' Get the ShipDetailsLabel Label, even if it is in another control on the page.
        Public ReadOnly Property ShipDetailsLabel() As Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipDetailsLabel"), Label)
            End Get
            
        End Property
            
        ' Get the ShippersRecordControlLabel Literal, even if it is in another control on the page.
        Public ReadOnly Property ShippersRecordControlLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippersRecordControlLabel"), Literal)
            End Get
            
        End Property
            
        ''' <summary>
        ''' Gives typed access to the application page's helpers, such as resources, transactions
        ''' and encryption.
        ''' </summary>
        Public Shadows ReadOnly Property [Page]() As BaseApplicationPage
            Get
                Return CType(MyBase.Page,BaseApplicationPage)
            End Get
        End Property

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, _
                                                   ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ' Called by ModifyRedirectUrl to resolve the expressions with actual values.
        Public Overrides Function EvaluateExpressions(ByVal url As String, _
                                                      ByVal arg As String, ByVal bEncrypt As Boolean) As String

            ' Only URLs that contain parameters for this control are rewritten. The values come
            ' from the first checked row.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As OrdersTableControlRow = Me.GetSelectedRecordControl()
                ' Throws only when the URL has a placeholder that needs a record.
                If (recCtl Is Nothing AndAlso url.IndexOf("{") >= 0) Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As OrdersRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

        ''' <summary>
        ''' Returns the position of the first checked row among all row controls, or -1 when none is
        ''' checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As OrdersTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.OrdersRecordRowSelection.Checked Then
                    Return counter
                End If
                counter += 1
            Next recControl
            Return -1
        End Function

        ''' <summary>
        ''' Returns the first checked row, or Nothing when none is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As OrdersTableControlRow
            Dim selectedList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
        End Function

        Public Overridable Function GetSelectedRecordControls() As OrdersTableControlRow()

            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As OrdersTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.OrdersRecordRowSelection.Checked Then
                    selectedList.Add(recControl)
                End If
            Next recControl
            Return DirectCast(selectedList.ToArray(GetType(OrdersTableControlRow)),OrdersTableControlRow())
        End Function

        ''' <summary>
        ''' With deferDeletion, saved rows are only recorded in DeletedRecordIds and hidden, and
        ''' SaveData deletes them later. New rows are just hidden. Without it, rows are deleted now
        ''' and the grid reloads. Throws when nothing is checked.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            
            Dim recCtl As OrdersTableControlRow
            For Each recCtl In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                
                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    recCtl.Visible = False
                    
                    recCtl.OrdersRecordRowSelection.Checked = False
                    
                Else
                
                    recCtl.Delete()
                
                    ' Setting the DataChanged to True results in the page being refreshed with the
                    ' most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
                
            Next recCtl
            
        End Sub

        ' Create a ArrayList of all the record controls and return it.  
        Public Function GetRecordControls() As OrdersTableControlRow()
            ' Returns Nothing, not an empty array, when the repeater is absent. Otherwise it
            ' returns one control per repeater item, in display order.
            Dim recList As ArrayList = New ArrayList()
            Dim rep As Repeater = CType(Me.FindControl("OrdersTableControlRepeater"),Repeater)
            If rep Is Nothing Then
                Return Nothing
            End If
            Dim repItem As RepeaterItem
            
            For Each repItem In rep.Items 
                Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
                recList.Add(recControl)
            Next
            
            Return DirectCast(recList.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())
        End Function

End Class
    
#End Region

  
End Namespace
