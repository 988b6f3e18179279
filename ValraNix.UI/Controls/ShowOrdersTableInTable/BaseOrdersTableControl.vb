#Region "Imports statements"
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports System.Collections.Generic
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Text.RegularExpressions
Imports ReportTools.ReportCreator
Imports ReportTools.Shared
Imports CarlosAg.ExcelXmlWriter

#End Region

Namespace Controls.ShowOrdersTableInTable
''' <summary>
''' The orders list, each row holding its order's lines: search, sort, page, export, import, new, edit, copy, delete.
''' </summary>

Public Class BaseOrdersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Restores the list's state from session. The search text is restored only on the first
        ''' request and only when a non-empty value was stored. Sort order, page size (default "10")
        ''' and page index (default "0") are restored on every request. On postbacks, LoadViewState
        ''' runs after Init and overwrites these values with the ones kept in view state.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            If Not Page.IsPostBack Then
                Dim initialVal As String = ""
                ' The stored value replaces the markup text only when it is non-empty, so an empty
                ' session entry keeps whatever the text box already holds.
                If Me.InSession(Me.OrdersSearch) Then
                    initialVal = Me.GetFromSession(Me.OrdersSearch)
                End If
                If initialVal <> "" Then Me.OrdersSearch.Text = initialVal
            End If
            ' If no sort order was saved, a fresh OrderBy is used. ResetControl,
            ' OrdersResetButton_Click and LoadViewState build the same default.
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            ' CInt converts the stored string, so a session entry holding non-numeric text throws
            ' here rather than falling back to the default.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' The keys just read are removed at once, so saved state is consumed a single time. A
            ' later Init with nothing saved again in between falls back to the defaults above.
            Me.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Runs on every request, before ASP.NET raises the postback event handlers. That is why
        ''' attaching the handlers here is enough for the click of the current request to reach
        ''' them. It also refreshes the session values that the autocomplete search overload reads.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Me.SaveControlsToSession_Ajax()
            ' The text comes from the "DeleteConfirm" resource. A false answer in the browser's
            ' confirm box cancels the postback, so OrdersDeleteButton_Click only runs after the
            ' user agrees.
            Me.OrdersDeleteButton.Attributes.Add("onClick", "return (confirm('" & Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
            AddHandler Me.OrdersPagination.FirstPage.Click, AddressOf OrdersPagination_FirstPage_Click
            AddHandler Me.OrdersPagination.LastPage.Click, AddressOf OrdersPagination_LastPage_Click
            AddHandler Me.OrdersPagination.NextPage.Click, AddressOf OrdersPagination_NextPage_Click
            AddHandler Me.OrdersPagination.PageSizeButton.Click, AddressOf OrdersPagination_PageSizeButton_Click
            AddHandler Me.OrdersPagination.PreviousPage.Click, AddressOf OrdersPagination_PreviousPage_Click
            AddHandler Me.CustomerIDLabel1.Click, AddressOf CustomerIDLabel1_Click
            AddHandler Me.EmployeeIDLabel1.Click, AddressOf EmployeeIDLabel1_Click
            AddHandler Me.FreightLabel.Click, AddressOf FreightLabel_Click
            AddHandler Me.ShipAddressLabel.Click, AddressOf ShipAddressLabel_Click
            AddHandler Me.ShipViaLabel.Click, AddressOf ShipViaLabel_Click
            AddHandler Me.OrdersCopyButton.Click, AddressOf OrdersCopyButton_Click
            AddHandler Me.OrdersDeleteButton.Click, AddressOf OrdersDeleteButton_Click
            AddHandler Me.OrdersEditButton.Click, AddressOf OrdersEditButton_Click
            AddHandler Me.OrdersExportCSVButton.Click, AddressOf OrdersExportCSVButton_Click
            AddHandler Me.OrdersExportExcelButton.Click, AddressOf OrdersExportExcelButton_Click
            ' The import page URL carries the table name. The onClick script below opens the
            ' encrypted form of this URL in a separate window.
            OrdersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Orders"
            ' The window is 700 by 500 and centred on the screen. For example, with an available
            ' height of 1000 and width of 1600, top is (1000-500)/2 = 250 and left is (1600-700)/2
            ' = 450. The trailing "return false" stops the button's own postback.
            OrdersImportButton.Attributes.Item("onClick") = "window.open('" & Me.Page.EncryptUrlParameter(OrdersImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500," & "top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
            AddHandler Me.OrdersImportButton.Click, AddressOf OrdersImportButton_Click
            AddHandler Me.OrdersNewButton.Click, AddressOf OrdersNewButton_Click
            AddHandler Me.OrdersPDFButton.Click, AddressOf OrdersPDFButton_Click
            AddHandler Me.OrdersRefreshButton.Click, AddressOf OrdersRefreshButton_Click
            AddHandler Me.OrdersResetButton.Click, AddressOf OrdersResetButton_Click
            AddHandler Me.OrdersWordButton.Click, AddressOf OrdersWordButton_Click
            AddHandler Me.OrdersFilterButton.Button.Click, AddressOf OrdersFilterButton_Click
            AddHandler Me.OrdersSearchButton.Button.Click, AddressOf OrdersSearchButton_Click
        End Sub

#Region "DataBinding Code"

        ''' <summary>
        ''' Fills DataSource with one page of records. It builds the filter, counts the matching
        ''' rows, clamps PageIndex into range and then fetches only that page. PageSize must already
        ''' be set when TotalRecords is assigned, because the TotalRecords setter derives TotalPages
        ''' from it. Control_PreRender calls this just before DataBind.
        ''' </summary>
        Public Overridable Sub LoadData()
            Try
                Dim wc As WhereClause = CreateWhereClause()
                ' A where clause whose RunQuery is false yields an empty typed array without
                ' counting or querying. DataBind then still runs and shows an empty page.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                    Return
                End If
                Dim sortOrder As OrderBy = CreateOrderBy()
                GetPageSize()
                Me.TotalRecords = Business.OrdersTable.GetRecordCount(wc)
                ' Example: 23 matching rows at 10 per page give 3 pages. A PageIndex of 5, or a
                ' last-page request, becomes 2; a negative index or zero pages becomes 0. This is
                ' how the Next and Last handlers can set an out-of-range index and still land on a
                ' valid page.
                If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                    Me.PageIndex = Me.TotalPages - 1
                End If
                ' An empty array rather than Nothing keeps DataBind from returning early, so the
                ' pagination controls are still bound and show zero items.
                If Me.TotalRecords <= 0 Then
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                Else
                    Me.DataSource = Business.OrdersTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If
                ' The header select-all box is cleared so it does not stay checked over a freshly
                ' loaded page.
                Me.OrdersToggleAll.Checked = False
            Catch ex As Exception
                ' The inner exception's message is appended to the outer one. The
                ' Control_PreRender alert, which shows only ex.Message, then carries both texts.
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' Binds the page of records to the repeater, then hands each row control its record by
        ''' position. This relies on the repeater items being in the same order as DataSource.
        ''' Foreign key values are fetched and pagination is bound before the rows. The label
        ''' setters and SetFormulaControls run last, so overrides see the bound rows.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            ' DataSource is Nothing until LoadData has run in this request, so nothing past the
            ' base binding happens without it.
            If Me.DataSource Is Nothing Then
                Return
            End If
            Me.PreFetchForeignKeyValues()
            Me.BindPaginationControls()
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            ' Pagination has already been bound at this point, so a template without the repeater
            ' still shows page counts.
            If rep Is Nothing Then return
            rep.DataSource = Me.DataSource
            rep.DataBind()
            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                Dim recControl As OrdersTableControlRow = CType(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
                recControl.DataSource = Me.DataSource(index)
                ' UIData may hold fewer entries than there are records. Only rows with a saved
                ' entry at the same index receive one.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows marked for deferred deletion stay in the repeater but are hidden, so
                ' SaveData can still find them and delete them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next
            Me.SetAuditTrailLabel()
            Me.SetCustomerIDLabel1()
            Me.SetEmployeeIDLabel1()
            Me.SetFreightLabel()
            Me.SetOrdersSearch()
            Me.SetRequiredDateLabel()
            Me.SetShipAddressLabel()
            Me.SetShipCountryLabel()
            Me.SetShipViaLabel()
            Me.SetFormulaControls()
        End Sub

        ''' <summary>
        ''' An empty hook, called at the very end of DataBind, for subclasses that compute
        ''' formula-driven controls.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        End Sub

        ''' <summary>
        ''' Passes the whole bound page to the page's PregetDfkaRecords once for each of CustomerID,
        ''' EmployeeID and ShipVia. This happens before the rows bind, rather than once per row.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then Return
            Page.PregetDfkaRecords(OrdersTable.CustomerID, Me.DataSource)
            Page.PregetDfkaRecords(OrdersTable.EmployeeID, Me.DataSource)
            Page.PregetDfkaRecords(OrdersTable.ShipVia, Me.DataSource)
        End Sub

        ''' <summary>
        ''' Marks the four file-producing buttons as full-postback triggers. Their handlers write a
        ''' file straight into the Response, which needs a full page request rather than a partial
        ''' update. Control_PreRender calls this on every request.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"))
            Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"))
            Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"))
            Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersWordButton"))
        End Sub

#End Region  'Generated DataBinding

#Region "Custom Methods for formulas"
        ''' <summary>
        ''' A FormulaEvaluator is created with the given record and this control as its context, and
        ''' the formula is evaluated. A Nothing result becomes "". A format string routes the result
        ''' through BaseFormulaUtils.Format; otherwise the result's ToString is returned.
        ''' SetAuditTrailLabel passes a quoted literal with no record.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaulator As New FormulaEvaluator
            evaulator.DataSource = dataSourceForEvaluate
            evaulator.CallingControl = Me
            Dim result As Object = evaulator.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            ElseIf format IsNot Nothing Then
                Return BaseFormulaUtils.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function

#End Region 'Custom Methods For Formulas

#Region "ResetControl"
        ''' <summary>
        ''' Clears the search text and goes back to the saved or default sort and the first page. It
        ''' does not set DataChanged, so a caller that wants the grid reloaded must raise that flag
        ''' itself. OrdersResetButton_Click does the same steps but keeps the page index and sets
        ''' DataChanged.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.OrdersSearch.Text = ""
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
            Me.PageIndex = 0
        End Sub

#End Region  'ResetControl method

        ''' <summary>
        ''' Example: PageIndex 0 of 3 pages disables First and Previous, enables Next and Last, and
        ''' shows page "1". With 0 pages, PageIndex is 0 and TotalPages - 1 is -1. The comparisons
        ''' alone would therefore leave Last and Next enabled, which is why the explicit zero-page
        ''' checks follow.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            Me.OrdersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            Me.OrdersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.OrdersPagination.LastPage.Enabled = False
            End If
            Me.OrdersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.OrdersPagination.NextPage.Enabled = False
            End If
            Me.OrdersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
            If Me.TotalPages > 0 Then
                Me.OrdersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.OrdersPagination.CurrentPage.Text = "0"
            End If
            Me.OrdersPagination.PageSize.Text = Me.PageSize.ToString()
            Me.OrdersPagination.TotalItems.Text = Me.TotalRecords.ToString()
            Me.OrdersPagination.TotalPages.Text = Me.TotalPages.ToString()
        End Sub

#Region "Save Data"

        ''' <summary>
        ''' Deletes rows listed in DeletedRecordIds and saves every other visible row. Hidden rows
        ''' that are not listed are skipped, such as new rows hidden by a deferred delete. Both
        ''' flags are then raised so Control_PreRender reloads from the database. The rows are
        ''' marked as existing records and the deferred-delete list is emptied.
        ''' </summary>
        Public Overridable Sub SaveData()
            Dim recCtl As OrdersTableControlRow
            For Each recCtl In Me.GetRecordControls()
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                Else
                    If recCtl.Visible Then
                        recCtl.SaveData()
                    End If
                End If
            Next
            Me.DataChanged = True
            Me.ResetData = True
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
            Me.DeletedRecordIds = Nothing
        End Sub

#End Region

#Region "Create OrderBy/WhereCalause Methods"

        ''' <summary>
        ''' Returns the live CurrentSortOrder object itself. The grid, the exports and the reports
        ''' therefore all use whatever sort the header clicks last left in it.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' Builds the grid and export filter from the search text box. It clears the table's
        ''' InnerFilter first so nothing from an earlier query carries over. An empty search gives
        ''' an empty clause, which matches every order. A value is matched with Contains against
        ''' ShipPostalCode, CustomerID or EmployeeID. The three tests are ORed together and the
        ''' group is ANDed into the result.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            If Utils.MiscUtils.IsValueSelected(Me.OrdersSearch) Then
                ' Suggestions from FormatSuggestions can begin and end with "...", so picking one
                ' would otherwise search for the dots. Example: "...12209..." becomes "12209...",
                ' then "12209". The cleaned text is written back into the text box, so the user
                ' sees it and it is saved with the control state.
                If (Me.OrdersSearch.Text.StartsWith("...")) Then
                    Me.OrdersSearch.Text = Me.OrdersSearch.Text.Substring(3, (Me.OrdersSearch.Text.Length - 3))
                End If
                If (Me.OrdersSearch.Text.EndsWith("...")) Then
                    Me.OrdersSearch.Text = Me.OrdersSearch.Text.Substring(0, (Me.OrdersSearch.Text.Length - 3))
                End If
                Dim formatedSearchValue As String = Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch))
                ' This re-checks the value after stripping. Example: "......" loses its leading
                ' dots to become "...", then its trailing dots to become "", and the second check
                ' then adds no search at all.
                If (Utils.MiscUtils.IsValueSelected(Me.OrdersSearch)) Then
                    Dim search As New WhereClause
                    search.iOR(Business.OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    search.iOR(Business.OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    search.iOR(Business.OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    wc.iAND(search)
                End If
            End If
            Return wc
        End Function

        ''' <summary>
        ''' The autocomplete variant. It takes the typed text as a parameter instead of reading the
        ''' text box, and filters only when the request comes from "OrdersSearch". Leading and
        ''' trailing "..." are stripped and the result is trimmed. Example: "...Paris..." becomes
        ''' "Paris". A value that is blank after trimming adds no condition, so every order matches.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            Business.OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
            If ((Utils.MiscUtils.IsValueSelected(searchText)) And fromSearchControl = "OrdersSearch") Then
                Dim formatedSearchValue As String = searchText
                If (searchText.StartsWith("...")) Then
                    formatedSearchValue = searchText.Substring(3, (searchText.Length - 3))
                End If
                If (formatedSearchValue.EndsWith("...")) Then
                    formatedSearchValue = formatedSearchValue.Substring(0, (formatedSearchValue.Length - 3))
                End If
                    formatedSearchValue = formatedSearchValue.Trim()
                If (Utils.MiscUtils.IsValueSelected(formatedSearchValue)) Then
                    Dim search As New WhereClause
                    ' The mode name is compared in invariant lower case, so the caller's
                    ' "WordsStartingWithSearchString" selects this branch. Each column then
                    ' matches when it starts with the value, or contains it directly after the
                    ' separator text passed by the caller.
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                        search.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Starts_With, formatedSearchValue, True, False)
                        search.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + formatedSearchValue, True, False)
                        search.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Starts_With, formatedSearchValue, True, False)
                        search.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + formatedSearchValue, True, False)
                        search.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Starts_With, formatedSearchValue, True, False)
                        search.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + formatedSearchValue, True, False)
                    Else
                        search.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, formatedSearchValue, True, False)
                        search.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, formatedSearchValue, True, False)
                        search.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, formatedSearchValue, True, False)
                    End If
                    wc.iAND(search)
                End If
            End If
            Return wc
        End Function
#End Region

#Region "Autocomplete Methods"

        ''' <summary>
        ''' Builds autocomplete suggestions by scanning matching orders 100 at a time. It reads at
        ''' most 5 pages, that is 500 records, and stops sooner once count suggestions exist or a
        ''' page comes back short. Each record contributes at most one suggestion, taken from the
        ''' first of ShipPostalCode, CustomerID or EmployeeID that FormatSuggestions accepts. The
        ''' result is sorted and every entry is wrapped in double quotes.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_OrdersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
            Dim resultList As New ArrayList
            Dim iCountOuter As Integer = 0
            Dim wc As WhereClause = New WhereClause()
            Dim rowColl As New ArrayList
            Dim recList() As OrdersRecord
            iCountOuter = 0
            wc = CreateWhereClause(prefixText, "OrdersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
            While resultList.Count < count AndAlso iCountOuter < 5
                ' No sort order is given, and iCountOuter serves as the page index for each batch.
                recList = Business.OrdersTable.GetRecords(wc, Nothing, iCountOuter, 100) ' get 100 records
                Dim rec As OrdersRecord = Nothing
                Dim resultItem As String = ""
                If Not (recList Is Nothing) Then
                    For Each rec In recList
                        ' The limit is checked before each record, so the list never grows past
                        ' count.
                        If resultList.Count >= count Then
                            Exit For
                        End If
                        resultItem = rec.Format(OrdersTable.ShipPostalCode)
                        Dim flag As Boolean
                        If Not (resultItem Is Nothing) Then
                            ' Only formatted values that contain the prefix, compared upper-cased
                            ' in the current culture, go to FormatSuggestions. This guarantees
                            ' FormatSuggestions finds the prefix in resultItem.
                            If resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                                flag = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                                ' When FormatSuggestions adds nothing, for a duplicate or a match
                                ' not at a word start, the same record's next column is tried
                                ' instead.
                                If flag Then
                                    Continue For
                                End If
                            End If
                        End If
                        resultItem = rec.Format(OrdersTable.CustomerID)
                        Dim flag1 As Boolean
                        If Not (resultItem Is Nothing) Then
                            If resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                                flag1 = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                                If flag1 Then
                                    Continue For
                                End If
                            End If
                        End If
                        resultItem = rec.Format(OrdersTable.EmployeeID)
                        Dim flag2 As Boolean
                        If Not (resultItem Is Nothing) Then
                            If resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                                flag2 = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                                If flag2 Then
                                    Continue For
                                End If
                            End If
                        End If
                    Next
                End If
                ' A batch shorter than 100 means the matching rows are used up, so no further page
                ' is requested.
                If recList.Length < 100 Then
                    Exit While 'If number of  records fetched are less than 100 we dont want to execute another query.
                End If
                iCountOuter = iCountOuter + 1 ' Increment the outer while loop counter.
            End While
            ' Every entry starts with a double quote, so the sort effectively orders by the
            ' suggestion text inside the quotes.
            resultList.Sort()
            Dim strList() As String
            ' With no results, ReDim to -1 yields a zero-length array, so the caller gets an empty
            ' array rather than Nothing.
            ReDim strList(resultList.Count - 1)
            Array.Copy(resultList.ToArray(), strList, resultList.Count)
            Return strList
        End Function

        ''' <summary>
        ''' Turns one matching value into a display suggestion of at most about columnLength
        ''' characters and adds it, quoted, to resultList. It returns True only when something new
        ''' was added. searchIndex begins at the first case-insensitive occurrence of the prefix. A
        ''' match that is neither at position 0 nor at a word start is rejected unless the mode is
        ''' "anywhereinstring".
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Dim searchIndex As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            Dim wordStartPosition As Integer
            Dim wordEndPosition As Integer
            Dim wordPosition As Integer
            Dim searchResult As String = ""
            Dim matchIsAtWordBeginning As Boolean = False
            Dim addSuggestion As Boolean = False
            Dim filteredResult As Boolean = False
            ' Example with separators "[^a-zA-Z0-9]": prefix "ab" in "x-ab cd" first sits at 2.
            ' The separator pattern matches "-ab" at 1. Because "-" is not a space, the wider
            ' "\S*" pattern moves back to the start of the run, "x-ab", at 0. For "cab" neither
            ' pattern matches, so the index stays 1 and the value is rejected.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And searchIndex <> 0) Then
                Dim expression As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If expression.IsMatch(resultItem) Then
                    searchIndex = expression.Match(resultItem).Index
                    matchIsAtWordBeginning = True
                End If
                If resultItem(searchIndex).ToString() <> " " Then
                    Dim wordStartExp As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordStartExp.IsMatch(resultItem) Then
                        searchIndex = wordStartExp.Match(resultItem).Index
                        matchIsAtWordBeginning = True
                    End If
                End If
            End If
            If searchIndex = 0 Or matchIsAtWordBeginning Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' In "anywhereinstring" mode, searchIndex is moved back to the start of the
                ' non-space run that contains the match.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then 'Display name starting from the first occurence of the searchstring in the resultItem
                    Dim anywhereWordRegex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If anywhereWordRegex.IsMatch(resultItem) Then
                            searchIndex = anywhereWordRegex.Match(resultItem).Index
                            matchIsAtWordBeginning = True
                        End If
                    End If
                    ' Example with columnLength 50: an 80-character value matched at index 10
                    ' leaves 70 characters, more than 50. The result is "..." plus 44 characters
                    ' from index 10 plus "...", 50 in all. At index 0, the first 47 characters get
                    ' "..." added instead.
                    If (Len(resultItem) - searchIndex) <= columnLength Then
                        If searchIndex = 0 Then
                            searchResult = resultItem
                        Else
                            searchResult = "..." & resultItem.Substring(searchIndex, (Len(resultItem) - searchIndex))
                        End If
                    Else
                        If searchIndex = 0 Then
                            searchResult = resultItem.Substring(searchIndex, columnLength - 3) + "..."
                        Else
                            searchResult = "..." & resultItem.Substring(searchIndex, columnLength - 6) & "..."
                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then 'Display name with the searchstring in the middle (if possible)
                    ' padding is half the width, 25 for 50. Example: a 100-character value with a
                    ' 2-character prefix at 60 is neither within 25 of the start nor of the end.
                    ' The result is "..." plus 50 characters from index 35 plus "...", which puts
                    ' the match near the middle.
                    Dim padding As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        searchResult = resultItem
                    Else
                        If (searchIndex + Len(prefixText)) = columnLength Then
                            searchResult = resultItem.Substring(0, columnLength) & "..."
                        ElseIf (Len(resultItem) - searchIndex) < padding Then
                            searchResult = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                        ElseIf searchIndex <= padding Then
                            searchResult = resultItem.Substring(0, columnLength) & "..."
                        Else
                            searchResult = "..." & resultItem.Substring(searchIndex - padding, columnLength) & "..."
                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then 'Display name ending with the search string
                    ' searchIndex moves to the first whitespace after the match, or to the end of
                    ' the value. The text shown then ends there. Example: "abc def" with "ab" at 0
                    ' ends at 3 and gives "abc...". Past columnLength, only the last columnLength
                    ' - 3 (or - 6) characters before that point are kept.
                    Dim whitespaceRegex As New Regex("\s", RegexOptions.IgnoreCase)
                    If whitespaceRegex.IsMatch(resultItem, searchIndex + 1) Then
                        searchIndex = whitespaceRegex.Match(resultItem, searchIndex + 1).Index
                    Else
                        searchIndex = resultItem.Length
                    End If
                    If searchIndex > Len(resultItem) Then
                        searchIndex = Len(resultItem)
                    End If
                    If searchIndex <= columnLength Then
                        If searchIndex = Len(resultItem) Then
                            searchResult = resultItem.Substring(0, searchIndex)
                        Else
                            searchResult = resultItem.Substring(0, searchIndex) & "..."
                        End If
                    Else
                        If searchIndex = Len(resultItem) Then
                            searchResult = "..." & resultItem.Substring(searchIndex - (columnLength - 3), columnLength - 3)
                        Else
                            searchResult = "..." & resultItem.Substring(searchIndex - (columnLength - 6), columnLength - 6) & "..."
                        End If
                    End If
                End If
                ' The suggestion is cut to the single line that holds the match. The forward
                ' search finds the next CRLF or LF at or after the match. The index found before
                ' that cut is still valid for the backward search, because the cut only removes
                ' text after the match. If truncation has already removed the prefix from
                ' searchResult, both steps are skipped.
                Dim resultItemSearchStringIndex As Integer = searchResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                Dim nextCrLfFromSearchString As Integer = -1
                Dim lineBreakRegex As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                If resultItemSearchStringIndex > -1 AndAlso lineBreakRegex.IsMatch(searchResult, resultItemSearchStringIndex) Then
                    nextCrLfFromSearchString = lineBreakRegex.Match(searchResult, resultItemSearchStringIndex).Index
                End If
                If nextCrLfFromSearchString > -1 Then
                    If searchResult.EndsWith("...") Then
                        searchResult = searchResult.Substring(0, nextCrLfFromSearchString) & "..."
                    Else
                        searchResult = searchResult.Substring(0, nextCrLfFromSearchString)
                    End If
                End If
                Dim lastCrLfFromSearchString As Integer = -1
                ' With RightToLeft, the start position is where the leftward search begins, so
                ' this finds the last line break before the match. Example: "line1" & vbLf & "ab
                ' x" with "ab" at 6 finds the LF at 5 and keeps "ab x". A CRLF is skipped as two
                ' characters.
                Dim lineBreakBackRegex As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                If resultItemSearchStringIndex > -1 AndAlso lineBreakBackRegex.IsMatch(searchResult, resultItemSearchStringIndex) Then
                    lastCrLfFromSearchString = lineBreakBackRegex.Match(searchResult, resultItemSearchStringIndex).Index
                End If
                If lastCrLfFromSearchString > -1 Then
                    If searchResult.StartsWith("...") Then
                        searchResult = "..." & searchResult.Substring(lastCrLfFromSearchString + lineBreakBackRegex.Match(searchResult, resultItemSearchStringIndex).Length)
                    Else
                        searchResult = searchResult.Substring(lastCrLfFromSearchString + lineBreakBackRegex.Match(searchResult, resultItemSearchStringIndex).Length)
                    End If
                End If
                ' Duplicates are detected on the quoted form that is actually stored. A repeated
                ' value returns False, which lets the caller try the record's next column.
                If searchResult IsNot Nothing AndAlso Not resultList.Contains("""" & searchResult & """") Then
                    resultList.Add("""" & searchResult & """")
                    filteredResult = True
                End If
            End If
            Return filteredResult
        End Function

#End Region

        Protected Overridable Sub GetPageSize()
            If OrdersPagination.PageSize.Text.Trim() <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

#Region "Helper Functions"
        ''' <summary>
        ''' Records not yet saved are skipped, since there is nothing in the database to delete. IDs
        ''' are stored bracketed and comma-separated, for example "[5],[9]". The brackets make
        ''' InDeletedRecordIds exact: a lookup of "[5]" does not hit "[15]".
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControlRow)
            If rec.IsNewRecord() Then
                Return
            End If
            If Me.DeletedRecordIds IsNot Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds += ","
            End If
            Me.DeletedRecordIds += "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' Nothing or a blank list means no row is marked. Otherwise this is a plain substring
        ''' search for the bracketed ID.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Holds the row IDs marked for deferred deletion. It travels between postbacks in view
        ''' state and is also stored in session. SaveData clears it once the deletes are done, and
        ''' OrdersRefreshButton_Click clears it to bring the hidden rows back.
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

#End Region 'Helper Functions

#Region "Set Formula Control property Methods"

#Region "Page Level"

        ''' <summary>
        ''' Sets the label from a quoted literal formula, evaluated without a record.
        ''' </summary>
        Public Overridable Sub SetAuditTrailLabel()
            Me.AuditTrailLabel.Text = EvaluateFormula("""Audit Trail""")
        End Sub

#End Region ' Page Level

#Region "Table Column Level"

        ''' <summary>
        ''' The empty column-header setters, together with SetOrdersSearch, are overridable hooks
        ''' that DataBind calls after the rows are bound.
        ''' </summary>
        Public Overridable Sub SetCustomerIDLabel1()
        End Sub

        Public Overridable Sub SetEmployeeIDLabel1()
        End Sub

        Public Overridable Sub SetFreightLabel()
        End Sub

        Public Overridable Sub SetRequiredDateLabel()
        End Sub

        Public Overridable Sub SetShipAddressLabel()
        End Sub

        Public Overridable Sub SetShipCountryLabel()
        End Sub

        Public Overridable Sub SetShipViaLabel()
        End Sub

#End Region  'Table Level

#Region "Filter Forms"

        Public Overridable Sub SetOrdersSearch()
        End Sub

#End Region 'Filter Forms

#Region "Column Filters"

#End Region  'Column Filters

#End Region ' Set Fomula properties Methods

#Region "Control Event Functions"

        ''' <summary>
        ''' All reloading happens here, once, after every event handler of the request has run. The
        ''' handlers only set PageIndex, sort or flags. Data is reloaded and rebound only when no
        ''' handler reported an error and a refresh, DataChanged or ResetData asks for it. Otherwise
        ''' the repeater keeps the contents restored from view state. Errors become a script alert,
        ''' and the transaction is ended on every path.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

#End Region  'Control Events

#Region "State Management"
        ''' <summary>
        ''' Stores the state that Control_Init reads back on a later visit: search text, sort order,
        ''' page index and page size. The sort is written only when one exists. The DeletedRecordIds
        ''' entry is stored here and removed again by ClearControlsFromSession.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            Me.SaveToSession(Me.OrdersSearch, Me.OrdersSearch.Text)
            If (Not (Me.CurrentSortOrder) Is Nothing) Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ''' <summary>
        ''' Runs on every Load. The "AppRelativeVirtualPath" entry goes straight into the session,
        ''' where the autocomplete CreateWhereClause overload reads it.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession("OrdersSearch_Ajax", Me.OrdersSearch.Text)
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' Removes the same keys SaveControlsToSession writes. Control_Init calls it right after
        ''' restoring, so saved state is used only once.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            Me.RemoveFromSession(Me.OrdersSearch)
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' The base call comes first so ViewState holds the saved entries before they are read.
        ''' Page index and size were stored as integers by SaveViewState and come back as strings
        ''' through CType. A missing entry leaves the value Control_Init set from session. A missing
        ''' or blank sort order falls back to a new default OrderBy.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim orderByStr As String = CType(ViewState("OrdersTableControl_OrderBy"), String)
            If (orderByStr IsNot Nothing) AndAlso (orderByStr.Trim() <> "") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            Dim pageIndexStr As String = CType(Me.ViewState("Page_Index"), String)
            If pageIndexStr IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexStr)
            End If
            Dim pageSizeStr As String = CType(Me.ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
        End Sub

        ''' <summary>
        ''' Entries are written before the base call, which serialises ViewState, so they become
        ''' part of the saved state. DisplayLastPage is not saved, so a last-page request lasts only
        ''' one request.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If (Not (Me.CurrentSortOrder) Is Nothing) Then
                Me.ViewState("OrdersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' The pagination handlers only move PageIndex or set a flag and raise DataChanged.
        ''' LoadData clamps the index on the reload in Control_PreRender.
        ''' </summary>
        Public Overridable Sub OrdersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                Me.PageIndex = 0
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' LoadData turns the flag into PageIndex = TotalPages - 1 once the row count is known.
        ''' </summary>
        Public Overridable Sub OrdersPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                Me.DisplayLastPage = True
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' This may step past the last page, for example to index 3 of 3 pages. LoadData then
        ''' clamps it back to 2.
        ''' </summary>
        Public Overridable Sub OrdersPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                Me.PageIndex += 1
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Reads both numbers typed in the pager. Example: size "25" and page "3" give PageSize 25
        ''' and PageIndex 2. Text that does not parse is caught and sets ErrorOnPage, which makes
        ''' Control_PreRender skip the reload.
        ''' </summary>
        Public Overridable Sub OrdersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
                Me.PageSize = Integer.Parse(Me.OrdersPagination.PageSize.Text)
                Me.PageIndex = Integer.Parse(Me.OrdersPagination.CurrentPage.Text) - 1
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Unlike Next, this guards the lower bound itself, and raises DataChanged only when the
        ''' index actually moves.
        ''' </summary>
        Public Overridable Sub OrdersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = True
                End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' The header sort handlers share one rule. A click on a column not in the sort replaces
        ''' the whole sort with that column ascending. A click on a column already in it reverses
        ''' that column's direction. Example: the first CustomerID click sorts ascending, the second
        ''' sorts descending. The change lives in CurrentSortOrder and is kept across postbacks
        ''' through view state.
        ''' </summary>
        Public Overridable Sub CustomerIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.CustomerID)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.CustomerID, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True
        End Sub
        Public Overridable Sub EmployeeIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.EmployeeID)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.EmployeeID, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True
        End Sub
        Public Overridable Sub FreightLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.Freight)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.Freight, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True
        End Sub
        Public Overridable Sub ShipAddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.ShipAddress)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.ShipAddress, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True
        End Sub
        Public Overridable Sub ShipViaLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.ShipVia)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.ShipVia, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True
        End Sub
        ''' <summary>
        ''' The {PK} token in the URL is filled from the first checked row, through
        ''' ModifyRedirectUrl and EvaluateExpressions. With no row checked, that path throws the
        ''' "Err:NoRecSelected" message, which becomes an alert, and okToRedirect stops the
        ''' redirect.
        ''' </summary>
        Public Overridable Sub OrdersCopyButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Dim url As String = "../Orders/AddOrders.aspx?Orders={PK}"
            Dim appName As String = Nothing
            Dim appField As String = Nothing
            Dim okToRedirect As Boolean = True
            Dim msg As String = Nothing
            Dim focusId As String = Nothing
            Try
                DbUtils.StartTransaction
                url = ModifyRedirectUrl(url, "", false)
                url = Me.Page.ModifyRedirectUrl(url, "", False)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                okToRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            ' The redirect sits after the Try block. Response.Redirect(url) ends the response with
            ' a ThreadAbortException, which would otherwise reach the Catch and roll back.
            ' ShouldSaveControlsToSession is set first so the list's state is kept for the return
            ' visit.
            If okToRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf (Not (msg) Is Nothing) AndAlso Not (okToRedirect) Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub

        ''' <summary>
        ''' Deletes the checked rows immediately rather than deferring. Nothing is deleted on a page
        ''' refresh, so re-posting the same form does not repeat the delete. DeleteSelectedRecords
        ''' throws when no row is checked, which rolls back and shows an alert.
        ''' </summary>
        Public Overridable Sub OrdersDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                If Not Me.Page.IsPageRefresh Then
                    Me.DeleteSelectedRecords(False)
                End If
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        Public Overridable Sub OrdersEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
            Dim appName As String = Nothing
            Dim appField As String = Nothing
            Dim okToRedirect As Boolean = True
            Dim msg As String = Nothing
            Dim focusId As String = Nothing
            Try
                DbUtils.StartTransaction
                url = ModifyRedirectUrl(url, "", false)
                url = Me.Page.ModifyRedirectUrl(url, "", False)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                okToRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If okToRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf (Not (msg) Is Nothing) AndAlso Not (okToRedirect) Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub

        ''' <summary>
        ''' Exports every row matching the current search, in the current sort, not just the visible
        ''' page. The column array fixes the CSV column order.
        ''' </summary>
        Public Overridable Sub OrdersExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                Dim wc As WhereClause = CreateWhereClause()
                Dim orders As OrderBy = Nothing
                orders = CreateOrderBy()
                Dim columns() As BaseColumn = {OrdersTable.CustomerID, OrdersTable.EmployeeID, OrdersTable.OrderDate, OrdersTable.RequiredDate, OrdersTable.ShippedDate, OrdersTable.ShipVia, OrdersTable.Freight, OrdersTable.ShipName, OrdersTable.CreatedOn, OrdersTable.UpdatedOn, Nothing}
                Dim export As New ExportDataToCSV(OrdersTable.Instance, wc, orders, columns)
                export.Export(Me.Page.Response)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Each column gets an Excel number format. Dates use "Short Date". Freight uses a currency
        ''' pattern whose second section shows negatives in parentheses, so -12.5 appears as
        ''' ($12.50).
        ''' </summary>
        Public Overridable Sub OrdersExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                Dim wc As WhereClause = CreateWhereClause()
                Dim orders As OrderBy = Nothing
                orders = CreateOrderBy()
                Dim export As New ExportDataToExcel(OrdersTable.Instance, wc, orders)
                export.AddColumn(New ExcelColumn(OrdersTable.CustomerID, "Default"))
                export.AddColumn(New ExcelColumn(OrdersTable.EmployeeID, "Default"))
                export.AddColumn(New ExcelColumn(OrdersTable.OrderDate, "Short Date"))
                export.AddColumn(New ExcelColumn(OrdersTable.RequiredDate, "Short Date"))
                export.AddColumn(New ExcelColumn(OrdersTable.ShippedDate, "Short Date"))
                export.AddColumn(New ExcelColumn(OrdersTable.ShipVia, "Default"))
                export.AddColumn(New ExcelColumn(OrdersTable.Freight, "$#,##0.00;($#,##0.00)"))
                export.AddColumn(New ExcelColumn(OrdersTable.ShipName, "Default"))
                export.AddColumn(New ExcelColumn(OrdersTable.CreatedOn, "Short Date"))
                export.AddColumn(New ExcelColumn(OrdersTable.UpdatedOn, "Short Date"))
                export.Export(Me.Page.Response)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        Public Overridable Sub OrdersImportButton_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub
        ''' <summary>
        ''' The URL has no {PK} token, so no row needs to be checked before the redirect.
        ''' </summary>
        Public Overridable Sub OrdersNewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Dim url As String = "../Orders/AddOrders.aspx"
            Dim appName As String = Nothing
            Dim appField As String = Nothing
            Dim okToRedirect As Boolean = True
            Dim msg As String = Nothing
            Dim focusId As String = Nothing
            Try
                DbUtils.StartTransaction
                url = ModifyRedirectUrl(url, "", false)
                url = Me.Page.ModifyRedirectUrl(url, "", False)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                okToRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If okToRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf (Not (msg) Is Nothing) AndAlso Not (okToRedirect) Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
        ''' <summary>
        ''' Builds a PDF of every matching row from a report template mapped beside the page, with
        ''' the column widths given here. Rows are read 5000 at a time. Example: 12,000 rows give
        ''' batches 0, 1 and 2 of 5000, 5000 and 2000, after which numRows reaches totalRows and the
        ''' loop ends. The finished bytes are sent as the attachment "Orders.pdf".
        ''' </summary>
        Public Overridable Sub OrdersPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                Dim report As New PDFReport
                report.SpecificReportFileName = Me.Page.Server.MapPath("ShowOrdersTableInTable.OrdersPDFButton.report")
                report.Title = "Orders"
                report.AddColumn(OrdersTable.CustomerID.Name, ReportEnum.Align.Left, "${CustomerID}", ReportEnum.Align.Left, 28)
                report.AddColumn(OrdersTable.EmployeeID.Name, ReportEnum.Align.Left, "${EmployeeID}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.OrderDate.Name, ReportEnum.Align.Left, "${OrderDate}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.RequiredDate.Name, ReportEnum.Align.Left, "${RequiredDate}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.ShippedDate.Name, ReportEnum.Align.Left, "${ShippedDate}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.ShipVia.Name, ReportEnum.Align.Left, "${ShipVia}", ReportEnum.Align.Left, 28)
                report.AddColumn(OrdersTable.Freight.Name, ReportEnum.Align.Right, "${Freight}", ReportEnum.Align.Right, 20)
                report.AddColumn(OrdersTable.ShipName.Name, ReportEnum.Align.Left, "${ShipName}", ReportEnum.Align.Left, 28)
                report.AddColumn(OrdersTable.CreatedOn.Name, ReportEnum.Align.Left, "${CreatedOn}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.UpdatedOn.Name, ReportEnum.Align.Left, "${UpdatedOn}", ReportEnum.Align.Left, 20)
                Dim rowsPerBatch As Integer = 5000
                Dim numRows As Integer = 0
                report.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
                report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
                Dim wc As WhereClause = CreateWhereClause()
                Dim orders As OrderBy = CreateOrderBy()
                Dim iCount As Integer = 0
                Dim totalRows As Integer = OrdersTable.GetRecordCount(wc)
                Dim columns As ColumnList = OrdersTable.GetColumnList()
                Dim records() As OrdersRecord = Nothing
                Do
                    records = Business.OrdersTable.GetRecords(wc, orders, iCount, rowsPerBatch)
                    ' A clause whose RunQuery is false writes no rows, and the loop condition then
                    ' ends the loop after the first pass.
                    If ((Not (records) Is Nothing)) AndAlso ((records.Length > 0)) AndAlso (wc.RunQuery) Then
                        Dim rec As OrdersRecord
                        For Each rec In records
                            report.AddData("${CustomerID}", rec.Format(OrdersTable.CustomerID), ReportEnum.Align.Left)
                            report.AddData("${EmployeeID}", rec.Format(OrdersTable.EmployeeID), ReportEnum.Align.Left, 100)
                            report.AddData("${OrderDate}", rec.Format(OrdersTable.OrderDate), ReportEnum.Align.Left, 100)
                            report.AddData("${RequiredDate}", rec.Format(OrdersTable.RequiredDate), ReportEnum.Align.Left, 100)
                            report.AddData("${ShippedDate}", rec.Format(OrdersTable.ShippedDate), ReportEnum.Align.Left, 100)
                            report.AddData("${ShipVia}", rec.Format(OrdersTable.ShipVia), ReportEnum.Align.Left, 100)
                            report.AddData("${Freight}", rec.Format(OrdersTable.Freight), ReportEnum.Align.Right, 100)
                            report.AddData("${ShipName}", rec.Format(OrdersTable.ShipName), ReportEnum.Align.Left, 100)
                            report.AddData("${CreatedOn}", rec.Format(OrdersTable.CreatedOn), ReportEnum.Align.Left, 100)
                            report.AddData("${UpdatedOn}", rec.Format(OrdersTable.UpdatedOn), ReportEnum.Align.Left, 100)
                            report.WriteRow()
                        Next
                        iCount = iCount + 1
                        numRows += records.Length
                    End If
                Loop While records IsNot Nothing AndAlso (numRows < totalRows) AndAlso wc.RunQuery
                report.Close()
                Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title + ".pdf", report.ReportInByteArray, 0, True)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the table control by ID on the page and raises its ResetData flag. It also
        ''' empties its deferred-delete list in session and in memory. Rows hidden for deferred
        ''' deletion therefore reappear after the reload in Control_PreRender.
        ''' </summary>
        Public Overridable Sub OrdersRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                Dim OrdersControl As OrdersTableControl = CType(Me.Page.FindControlRecursively("OrdersTableControl"), OrdersTableControl)
                OrdersControl.ResetData = True
                OrdersControl.RemoveFromSession(OrdersControl, "DeletedRecordIds")
                OrdersControl.DeletedRecordIds = Nothing
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Clears the search text and restores the saved or default sort, then raises DataChanged
        ''' so the grid reloads. Unlike ResetControl, it leaves the page index where it is.
        ''' </summary>
        Public Overridable Sub OrdersResetButton_Click(ByVal Sender As Object, ByVal args As ImageClickEventArgs)
            Try
                Me.OrdersSearch.Text = ""
                Me.CurrentSortOrder.Reset()
                If Me.InSession(Me, "Order_By") Then
                    Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(true, true)
                End If
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Works like the PDF export: the same columns, 5000-row batches and loop conditions. The
        ''' result goes through a Word report template, is finished with save(), and is sent as
        ''' "Orders.doc".
        ''' </summary>
        Public Overridable Sub OrdersWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                Dim report As New WordReport
                report.SpecificReportFileName = Me.Page.Server.MapPath("ShowOrdersTableInTable.OrdersWordButton.word")
                report.Title = "Orders"
                report.AddColumn(OrdersTable.CustomerID.Name, ReportEnum.Align.Left, "${CustomerID}", ReportEnum.Align.Left, 28)
                report.AddColumn(OrdersTable.EmployeeID.Name, ReportEnum.Align.Left, "${EmployeeID}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.OrderDate.Name, ReportEnum.Align.Left, "${OrderDate}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.RequiredDate.Name, ReportEnum.Align.Left, "${RequiredDate}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.ShippedDate.Name, ReportEnum.Align.Left, "${ShippedDate}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.ShipVia.Name, ReportEnum.Align.Left, "${ShipVia}", ReportEnum.Align.Left, 28)
                report.AddColumn(OrdersTable.Freight.Name, ReportEnum.Align.Right, "${Freight}", ReportEnum.Align.Right, 20)
                report.AddColumn(OrdersTable.ShipName.Name, ReportEnum.Align.Left, "${ShipName}", ReportEnum.Align.Left, 28)
                report.AddColumn(OrdersTable.CreatedOn.Name, ReportEnum.Align.Left, "${CreatedOn}", ReportEnum.Align.Left, 20)
                report.AddColumn(OrdersTable.UpdatedOn.Name, ReportEnum.Align.Left, "${UpdatedOn}", ReportEnum.Align.Left, 20)
                Dim wc As WhereClause = CreateWhereClause()
                Dim orders As OrderBy = CreateOrderBy()
                Dim rowsPerBatch As Integer = 5000
                Dim iCount As Integer = 0
                Dim numRows As Integer = 0
                Dim totalRows As Integer = OrdersTable.GetRecordCount(wc)
                report.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
                report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
                Dim columns As ColumnList = OrdersTable.GetColumnList()
                Dim records() As OrdersRecord = Nothing
                Do
                    records = Business.OrdersTable.GetRecords(wc, orders, iCount, rowsPerBatch)
                    If ((Not (records) Is Nothing)) AndAlso ((records.Length > 0)) AndAlso (wc.RunQuery) Then
                        Dim rec As OrdersRecord
                        For Each rec In records
                            report.AddData("${CustomerID}", rec.Format(OrdersTable.CustomerID), ReportEnum.Align.Left)
                            report.AddData("${EmployeeID}", rec.Format(OrdersTable.EmployeeID), ReportEnum.Align.Left, 100)
                            report.AddData("${OrderDate}", rec.Format(OrdersTable.OrderDate), ReportEnum.Align.Left, 100)
                            report.AddData("${RequiredDate}", rec.Format(OrdersTable.RequiredDate), ReportEnum.Align.Left, 100)
                            report.AddData("${ShippedDate}", rec.Format(OrdersTable.ShippedDate), ReportEnum.Align.Left, 100)
                            report.AddData("${ShipVia}", rec.Format(OrdersTable.ShipVia), ReportEnum.Align.Left, 100)
                            report.AddData("${Freight}", rec.Format(OrdersTable.Freight), ReportEnum.Align.Right, 100)
                            report.AddData("${ShipName}", rec.Format(OrdersTable.ShipName), ReportEnum.Align.Left, 100)
                            report.AddData("${CreatedOn}", rec.Format(OrdersTable.CreatedOn), ReportEnum.Align.Left, 100)
                            report.AddData("${UpdatedOn}", rec.Format(OrdersTable.UpdatedOn), ReportEnum.Align.Left, 100)
                            report.WriteRow()
                        Next
                        iCount = iCount + 1
                        numRows += records.Length
                    End If
                Loop While records IsNot Nothing AndAlso (numRows < totalRows) AndAlso wc.RunQuery
                report.save()
                Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title + ".doc", report.ReportInByteArray, 0, True)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Filtering and searching only request a reload. CreateWhereClause reads the text box when
        ''' Control_PreRender reloads.
        ''' </summary>
        Public Overridable Sub OrdersFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub OrdersSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
#End Region ' Event Handlers

#Region "Properties"

        ''' <summary>
        ''' One Hashtable per row, indexed like DataSource. DataBind passes each entry to the row at
        ''' the same position as PreviousUIData.
        ''' </summary>
        Public Property UIData() As System.Collections.Generic.List(Of System.Collections.Hashtable)
            Get
                Return _UIData
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Collections.Hashtable))
                _UIData = value
            End Set
        End Property
        Private _UIData As List(Of Hashtable) = New List(Of Hashtable)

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

        ''' <summary>
        ''' Assigning the count also derives TotalPages as the ceiling of count / PageSize. Example:
        ''' 23 rows at 10 per page give 3 pages, and 0 rows give 0 pages. When PageSize is 0 or
        ''' less, TotalPages keeps its old value.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CType(value, Double) / CType(Me.PageSize, Double)))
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

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

        ''' <summary>
        ''' Raised by event handlers to ask Control_PreRender for a reload. Neither this flag nor
        ''' ResetData is kept in view state, so each applies only to the current request.
        ''' </summary>
        Public Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False

        Public Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = False

        ''' <summary>
        ''' Header clicks change this object in place. SaveViewState and SaveControlsToSession store
        ''' it as XML.
        ''' </summary>
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing

        ''' <summary>
        ''' Holds only the current page of records, set by LoadData. DataBind indexes into it in
        ''' repeater order.
        ''' </summary>
        Public Property DataSource() As OrdersRecord()
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value() As OrdersRecord)
                Me._DataSource = value
            End Set
        End Property
        Private _DataSource() As OrdersRecord = Nothing

        ''' <summary>
        ''' Each control property searches the control tree by ID on every access. A missing control
        ''' comes back as Nothing.
        ''' </summary>
        Public ReadOnly Property AuditTrailLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AuditTrailLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public ReadOnly Property CustomerIDLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property EmployeeIDLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property OrdersCopyButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersCopyButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersExportCSVButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersExportExcelButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersFilterButton() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersFilterButton"), IThemeButton)
            End Get
        End Property

        Public ReadOnly Property OrdersImportButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersImportButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersNewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersNewButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        ''' <summary>
        ''' The pager is reached through the IPagination interface. Its buttons and text fields are
        ''' wired in Control_Load and set in BindPaginationControls.
        ''' </summary>
        Public ReadOnly Property OrdersPagination() As IPagination
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPagination"), IPagination)
            End Get
        End Property

        Public ReadOnly Property OrdersPDFButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersRefreshButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRefreshButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersResetButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersResetButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersSearch() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersSearch"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property OrdersSearchButton() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersSearchButton"), IThemeButton)
            End Get
        End Property

        Public ReadOnly Property OrdersTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersTitle"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property OrdersToggleAll() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersToggleAll"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

        Public ReadOnly Property OrdersWordButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersWordButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipViaLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipViaLabel"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

#End Region  'Properties

#Region "Override Functions"

        ''' <summary>
        ''' Hands the URL, together with this control, to the page's EvaluateExpressions so that
        ''' tokens belonging to this table can be resolved.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Acts only when AreAnyUrlParametersForMe reports tokens for this control. A URL
        ''' containing "{" with no row checked throws the "Err:NoRecSelected" message. Otherwise the
        ''' first checked row's record, or Nothing, fills the URL through the four-argument
        ''' overload.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As OrdersTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As OrdersRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

#End Region

#Region "Get Selected records"

        ''' <summary>
        ''' The first checked row in repeater order, or Nothing when none is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As OrdersTableControlRow
            Dim selectedList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
        End Function

        ''' <summary>
        ''' A row counts as selected when its row-selection checkbox is checked. The result keeps
        ''' repeater order and is an empty array when nothing is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As OrdersTableControlRow()
            Dim recControl As OrdersTableControlRow
            Dim selectedList As ArrayList = New ArrayList(25)
            For Each recControl In Me.GetRecordControls()
                If recControl.OrdersRecordRowSelection.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return DirectCast((selectedList.ToArray(GetType(OrdersTableControlRow))), OrdersTableControlRow())
        End Function

#End Region

#Region "Delete records"

        ''' <summary>
        ''' Throws when no row is checked. With deferDeletion, saved rows are marked in
        ''' DeletedRecordIds, and every checked row is hidden and unchecked until SaveData runs.
        ''' Otherwise each row is deleted at once and both reload flags are raised.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            Dim recCtl As OrdersTableControlRow
            For Each recCtl In  recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    recCtl.Visible = False
                    recCtl.OrdersRecordRowSelection.Checked = False
                Else
                    recCtl.Delete()
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub

#End Region

#Region "Get data from table"

        ''' <summary>
        ''' Returns the row controls in repeater order, matching DataSource positions, or Nothing
        ''' when the repeater is absent.
        ''' </summary>
        Public Function GetRecordControls() as OrdersTableControlRow()
            Dim recList as ArrayList = new ArrayList()
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep is nothing then
                Return Nothing
            End If
            Dim repItem As System.Web.UI.WebControls.RepeaterItem
            For Each repItem In rep.Items
                Dim recControl as OrdersTableControlRow
                recControl = CType(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
                recList.Add(recControl)
            Next
            Return DirectCast(recList.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())
        End Function

        ''' <summary>
        ''' Gives the control typed access to the application page's members. DirectCast throws if
        ''' the control is placed on a page of another type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property

#End Region

    End Class
End Namespace
