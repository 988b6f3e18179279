' Drives an editable, paged and sortable grid of employee records that lists only employees whose
' ReportsTo value equals the EmployeeID of the record shown by an EmployeesRecordControl elsewhere
' on the page. Init restores sort order, page size and page index from session, and Load attaches
' the pager, column-header and button handlers. Those handlers only change state such as
' PageIndex, CurrentSortOrder, AddNewRecord or DeletedRecordIds and then raise DataChanged.
' PreRender acts on that state inside a database transaction: LoadData builds the where clause,
' counts rows, clamps the page index, fetches one page or rebuilds from the rows on screen and
' prepends blank rows, and DataBind then pushes each record and its preserved UI values into the
' repeater rows. Deleting a saved row is deferred by recording its id and hiding it, and SaveData
' later deletes the marked rows and saves the visible ones, while sort order, paging and pending
' deletions travel between postbacks in view state.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

#End Region


Namespace Controls.SearchEditEmployees

#Region "Section 1: Do not modify this section."

''' <summary>
''' Holds the paging, sorting, selection and deferred-deletion state of the employees grid, plus the
''' logic that turns that state into records. Nearly every member is Overridable, so a derived class
''' can replace a single step, such as the where clause or a header setter, without copying the
''' rest.
''' </summary>
Public Class BaseEmployeesTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

#End Region

#Region "Section 2: You may modify this section to add code that is executed during various events."


        ''' <summary>
        ''' Runs before view state is loaded, so these session values only seed the control;
        ''' LoadViewState can overwrite sort order, page index and page size later in the same
        ''' request on a postback.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' A sort order saved by SaveControlsToSession is rebuilt from its XML form; otherwise
            ' a fresh default OrderBy is used.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))                
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
      
            ' Session values are stored as text, hence the string defaults and CInt. With nothing
            ' saved, the grid starts with 10 rows on page index 0. A stored value that is not
            ' numeric makes CInt throw here.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

            ' The session keys are removed right after being read, so they act as a one-shot
            ' hand-off. A later request that has no fresh save falls back to the defaults above.
            Me.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Handlers added with AddHandler are not kept between requests, so they are attached again
        ''' on every Load. Load still runs before postback events are raised, so a click in this
        ''' request still reaches its handler.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Stores the page's app-relative path in session under AppRelativeVirtualPath; the
            ' search overload of CreateWhereClause reads the same key.
            Me.SaveControlsToSession_Ajax()

            ' Show confirmation message on Click
            Me.EmployeesDeleteButton1.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
    
            'Setup Event Handlers
            AddHandler EmployeesPagination1.FirstPage.Click, AddressOf EmployeesPagination1_FirstPage_Click
            ' The five pager buttons only adjust PageIndex, DisplayLastPage or PageSize and set
            ' DataChanged; the reload itself happens in Control_PreRender.
            AddHandler EmployeesPagination1.LastPage.Click, AddressOf EmployeesPagination1_LastPage_Click
            AddHandler EmployeesPagination1.NextPage.Click, AddressOf EmployeesPagination1_NextPage_Click
            AddHandler EmployeesPagination1.PageSizeButton.Click, AddressOf EmployeesPagination1_PageSizeButton_Click
            AddHandler EmployeesPagination1.PreviousPage.Click, AddressOf EmployeesPagination1_PreviousPage_Click
            ' Each sortable column header is a LinkButton whose handler toggles or replaces the
            ' sort on that one column. Notes, Password and Photo have no handler because their
            ' headers are Literal controls.
            AddHandler AddressLabel1.Click, AddressOf AddressLabel1_Click
            AddHandler BirthDateLabel1.Click, AddressOf BirthDateLabel1_Click
            AddHandler CityLabel1.Click, AddressOf CityLabel1_Click
            AddHandler CountryLabel1.Click, AddressOf CountryLabel1_Click
            AddHandler EmailAddressLabel2.Click, AddressOf EmailAddressLabel2_Click
            AddHandler ExtensionLabel1.Click, AddressOf ExtensionLabel1_Click
            AddHandler FirstNameLabel1.Click, AddressOf FirstNameLabel1_Click
            AddHandler HireDateLabel1.Click, AddressOf HireDateLabel1_Click
            AddHandler HomePhoneLabel1.Click, AddressOf HomePhoneLabel1_Click
            AddHandler LastNameLabel3.Click, AddressOf LastNameLabel3_Click
            AddHandler PostalCodeLabel1.Click, AddressOf PostalCodeLabel1_Click
            AddHandler RegionLabel1.Click, AddressOf RegionLabel1_Click
            AddHandler TitleLabel1.Click, AddressOf TitleLabel1_Click
            AddHandler TitleOfCourtesyLabel1.Click, AddressOf TitleOfCourtesyLabel1_Click
            ' Add, delete and reset each get a handler; delete also carries the confirm prompt set
            ' above, so returning false from the browser dialog stops the postback.
            AddHandler EmployeesAddButton.Click, AddressOf EmployeesAddButton_Click
            AddHandler EmployeesDeleteButton1.Click, AddressOf EmployeesDeleteButton1_Click
            AddHandler EmployeesResetButton1.Click, AddressOf EmployeesResetButton1_Click
        End Sub

        ''' <summary>
        ''' Fills DataSource for the current state and leaves it ready for DataBind. The where
        ''' clause decides whether to query at all. The record count fixes TotalPages and clamps
        ''' PageIndex. The rows are then taken either from the database page or, when new rows are
        ''' being added, from the rows already on screen, so that unsaved edits survive. New rows
        ''' are always prepended last by AddNewRecords.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The parameterless CreateWhereClause sets RunQuery to False when no master
                ' employee record is found on the page. In that case no query runs and the grid
                ' shows only the requested blank rows.
                Dim wc As WhereClause = Me.CreateWhereClause()
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    Dim alArray As New ArrayList(0)
                    ' ArrayList.ToArray with an element type returns a typed EmployeesRecord
                    ' array, which is why DirectCast succeeds on it, even when the list is empty.
                    Me.DataSource = DirectCast(alArray.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
                    AddNewRecords()

                    ' Returning early skips counting and paging, so TotalRecords and TotalPages
                    ' keep whatever values they already had.
                    Return
                End If

                ' CreateOrderBy returns the CurrentSortOrder object itself, so sort changes made
                ' by the header handlers flow straight into the query below.
                Dim customOrderBy As OrderBy = Me.CreateOrderBy()

                Me.GetPageSize()

                ' Assigning TotalRecords also recomputes TotalPages through its setter, so the
                ' clamp below sees the new page count. For example, 23 records with PageSize 10
                ' gives 3 pages.
                Me.TotalRecords = EmployeesTable.GetRecordCount(wc)

                ' Keeps PageIndex within range. With 0 pages or a negative index it becomes 0.
                ' When the last page was requested, or the index is past the end, it becomes
                ' TotalPages - 1; for instance an index of 5 with 3 pages becomes 2.
                If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                    Me.PageIndex = Me.TotalPages - 1
                End If


                ' With no matching records, nothing is fetched; AddNewRecords below can still put
                ' blank rows into the empty array.
                If Me.TotalRecords <= 0 Then
                    ' No records matching query. Hence no detail or children data yet.
                    ' Display empty list.
                    Dim alArray As New ArrayList(0)
                    Me.DataSource = DirectCast(alArray.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
                ElseIf Me.AddNewRecord > 0 Then
                    ' Get the records from the database
                    Dim recList As New System.Collections.ArrayList()

                    ' While rows are being added, the current page is rebuilt from the on-screen
                    ' rows rather than re-queried. Each saved row reloads its record, overlays the
                    ' values typed into it, and keeps its UI state in UIData at the same position
                    ' as in the new DataSource. New rows are skipped here because AddNewRecords
                    ' re-creates them.
                    For Each rc As EmployeesTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            ' Reloads the row's record, then GetUIData copies the edited control
                            ' values onto that same DataSource object before it is collected.
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            recList.Add(rc.DataSource)
                            ' UIData entries line up by index with DataSource elements; DataBind
                            ' relies on that alignment to hand each row its PreviousUIData.
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    ' The rebuilt array holds only rows that were already on screen, so the page
                    ' keeps its current set and order instead of reflecting the latest sort or
                    ' query.
                    Me.DataSource = DirectCast(recList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())

                Else
                    ' Get the records from the database
                    Me.DataSource = EmployeesTable.GetRecords(wc, _
                                                              customOrderBy, _
                                                              Me.PageIndex, _
                                                              Me.PageSize)
                End If

                ' Add records if AddNew 
                Me.AddNewRecords()

                ' The rows were just rebuilt, so the select-all box is cleared to match the
                ' unchecked row selectors.
                EmployeesToggleAll1.Checked = False

            Catch ex As Exception
                ' The message of the inner exception is appended to the outer one, so the single
                ' alert shown by Control_PreRender carries both texts.
                Dim str As String = ex.Message
                If Not ex.InnerException Is Nothing Then
                    str += " InnerException: " + ex.InnerException.Message
                End If

                ' The new exception keeps the inner exception as its cause; Control_PreRender
                ' catches it and reports the combined message to the user.
                Throw New Exception(str, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' This method is called after the LoadData method to populate the user interface
        ''' based on the values in the DataSource table control property.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the
            ' database record. To do this, it calls the DataBind for each of the rows.
            ' The EmployeesTableControlRow.DataBind() method sets the DataSource
            ' for each row and calls the DataBind() method of each
            ' user interface control in the row.

            MyBase.DataBind()
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' The base binding has run by this point, but with no DataSource nothing here is
                ' bound: not the pager, not the rows and not the header setters.
                Return
            End If

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            ' Without the repeater there are no rows to bind, so the header Set methods and
            ' SetFormulaControls are skipped as well.
            If rep Is Nothing Then
                Return
            End If
            ' Binding the repeater creates one RepeaterItem per record, so item positions match
            ' DataSource indexes in the loop below.
            rep.DataSource = Me.DataSource
            rep.DataBind()

            ' The index walks DataSource and UIData in step with the repeater items.
            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As EmployeesTableControlRow = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
                ' Each row is handed its own record explicitly rather than relying on the
                ' repeater's data item.
                recControl.DataSource = Me.DataSource(index)
                ' UIData can be shorter than DataSource, for example after a plain database fetch
                ' where only prepended new rows have entries, so only rows with a matching entry
                ' get previous UI values.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                ' The row's own DataBind fills its controls; PreviousUIData set just above lets it
                ' show values typed before the postback.
                recControl.DataBind()
                ' Rows whose ids are in DeletedRecordIds stay hidden after every rebind until
                ' SaveData deletes them or the list is cleared.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' Call the Set methods for each controls on the panel
            Me.SetAddressLabel1()
            ' Each header setter is an overridable hook called once per bind, after all rows are
            ' bound.
            Me.SetBirthDateLabel1()
            Me.SetCityLabel1()
            Me.SetCountryLabel1()
            Me.SetEmailAddressLabel2()
            Me.SetExtensionLabel1()
            Me.SetFirstNameLabel1()
            Me.SetHireDateLabel1()
            Me.SetHomePhoneLabel1()
            Me.SetLastNameLabel3()
            ' Notes, Password and Photo headers are Literals, so they get setters but no sort
            ' click handler.
            Me.SetNotesLabel1()
            Me.SetPasswordLabel1()
            Me.SetPhotoLabel1()
            Me.SetPostalCodeLabel1()
            Me.SetRegionLabel1()
            Me.SetTitleLabel1()
            Me.SetTitleOfCourtesyLabel1()

            ' save the states of the grand total labels and controls
            Me.SetFormulaControls()
        End Sub

        ''' <summary>
        ''' Empty hook called at the end of DataBind for totals or formula-driven controls.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        End Sub

        ''' <summary>
        ''' Empty hook; Control_PreRender calls it as RegisterPostBack, which Visual Basic resolves
        ''' to this member regardless of case.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' This invokes the SQLFormula calculation against the source generates the result
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' Setting CallingControl lets the evaluator resolve expressions against this grid.
            ' DataSource may be Nothing when the formula does not depend on a record.
            Dim evaluate As New FormulaEvaluator()
            evaluate.DataSource = dataSourceForEvaluate
            evaluate.CallingControl = Me
            Dim result As Object = evaluate.Evaluate(formula)
            ' A null evaluation result becomes an empty string rather than Nothing, so callers can
            ' concatenate the result directly.
            If result Is Nothing Then
                Return ""
            End If
            If (Not format Is Nothing) Then
                ' When a format string is given, the raw result is formatted by
                ' BaseFormulaUtils.Format; otherwise plain ToString is used.
                Return BaseFormulaUtils.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function

        ''' <summary>
        ''' This method resets the control to non-search mode and restores the sort order.
        ''' </summary>
        Public Overridable Sub ResetControl()
            ' Reset clears the current object first, then the field is replaced by the session
            ' copy or a new default. Page index returns to the first page. Unlike the reset button
            ' handler, this also sets PageIndex to 0.
            Me.CurrentSortOrder.Reset()
            If (Me.InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
            Me.PageIndex = 0
            
        End Sub

        ''' <summary>
        ''' Enables pager buttons from PageIndex and TotalPages. For example, on index 0 of 3 pages
        ''' First and Previous are disabled while Next and Last are enabled; on index 2 it is the
        ''' reverse.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for EmployeesTableControl pagination.

            Me.EmployeesPagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' With 0 pages, TotalPages - 1 is -1, which never equals PageIndex 0, so the
            ' comparison alone would leave Last enabled; the check below disables it.
            Me.EmployeesPagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.EmployeesPagination1.LastPage.Enabled = False
            End If

            ' Same zero-page case as Last: Next is forced off when there are no pages.
            Me.EmployeesPagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.EmployeesPagination1.NextPage.Enabled = False
            End If
            Me.EmployeesPagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)

            ' Bind the pagination labels.

            If Me.TotalPages > 0 Then
                ' The pager shows page numbers starting at 1, so index 2 displays as 3. With no
                ' pages it shows 0.
                Me.EmployeesPagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.EmployeesPagination1.CurrentPage.Text = "0"
            End If
            ' These text boxes are read back by the page-size handler, which subtracts 1 from the
            ' shown page number.
            Me.EmployeesPagination1.PageSize.Text = Me.PageSize.ToString()
            
            ' Total items and pages come from the count LoadData took, not from the number of rows
            ' actually bound.
            Me.EmployeesPagination1.TotalItems.Text = Me.TotalRecords.ToString()
            Me.EmployeesPagination1.TotalPages.Text = Me.TotalPages.ToString()
        End Sub

        ''' <summary>
        ''' Writes grid changes to the database. Rows marked for deferred deletion are deleted;
        ''' other rows are saved only while visible. That means a new row hidden by a deferred
        ''' delete is never saved, because new rows are never added to DeletedRecordIds.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the user interface to the database. 
            Dim rc As EmployeesTableControlRow
            ' Deletes and saves happen row by row in repeater order within the caller's
            ' transaction; a failure part way leaves earlier rows processed in that transaction.
            For Each rc In Me.GetRecordControls()
                If Me.InDeletedRecordIds(rc) Then
                    rc.Delete()
                Else
                    If rc.Visible Then
                        ' Save the record to database only if it is visible.
                        rc.SaveData()
                    End If
                End If
            Next

            ' By default any table control is enclosed in an update panel. Hence we
            ' don't need special logic for updating this table control.
            Me.DataChanged = True
            ' DataChanged and ResetData together make Control_PreRender reload from the database,
            ' and ResetData also stops AddNewRecords from re-creating unsaved new rows from the
            ' screen.
            Me.ResetData = True
            
            ' Rows are no longer treated as new, so a repeated save updates rather than inserts
            ' them.
            For Each rc In Me.GetRecordControls()
                ' We need to ensure in case but save fails, these records are saved if the user clicks
                ' save again.
                rc.IsNewRecord = False
            Next
            ' Clearing the list stops a later save from deleting the same ids again and lets
            ' rebound rows show.
            Me.DeletedRecordIds = Nothing

        End Sub

        ''' <SUMMARY> 
        ''' This function creates the OrderBy expression based on the sort order from the user.
        ''' It handles the case when the sort order is from the ViewState.
        ''' </SUMMARY> 
        Public Overridable Function CreateOrderBy() As OrderBy

            ' Returns the live CurrentSortOrder rather than a copy, so changes to it after this
            ' call also affect the returned object.
            Return Me.CurrentSortOrder

        End Function
        
        ''' <summary>
        ''' Builds the filter from the master employee on the page: only employees whose ReportsTo
        ''' equals that record's EmployeeID are listed. The same key is stored in session as XML so
        ''' the search overload below can rebuild the filter without the record control.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            ' Every time CreateWhereClause is called the entity filter
            ' is reset. A blank entity filter creates no filtering.
            EmployeesTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' The MasterPageKey is an xml key that points to the master table record.
            Dim masterPageKeyValue As New KeyValue()
            ' Searches the whole page recursively for the master record control by its id.
            Dim tempRecordControl As ValraNix.UI.Controls.SearchEditEmployees.EmployeesRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "EmployeesRecordControl"), ValraNix.UI.Controls.SearchEditEmployees.EmployeesRecordControl)
            ' The control, its record and its EmployeeID must all be present before a filter is
            ' built; otherwise no query runs.
            If (Not IsNothing(tempRecordControl)) AndAlso _
                (Not IsNothing(tempRecordControl.GetRecord())) AndAlso _
                (Not IsNothing(CType(tempRecordControl.GetRecord(), ValraNix.Business.EmployeesRecord).EmployeeID)) _
             Then
                ' Compares ReportsTo with the master EmployeeID passed as text.
                wc.iAND(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.EqualsTo, CType(tempRecordControl.GetRecord(), EmployeesRecord).EmployeeID.ToString) 
                ' The same column and value go into the key that is written to session below.
                masterPageKeyValue.AddElement(EmployeesTable.ReportsTo.InternalName, CType(tempRecordControl.GetRecord(), EmployeesRecord).EmployeeID.ToString) 
            Else
                ' RunQuery False tells LoadData to skip counting and fetching and show an empty
                ' grid. The session key is not updated on this path, so it keeps any earlier
                ' value.
                wc.RunQuery = False
                Return wc
            End If
            ' Saved so the search overload can rebuild the ReportsTo filter from session alone.
            HttpContext.Current.Session("EmployeesTableControlWhereClause") = masterPageKeyValue.ToXmlString

            Return wc
        End Function

        ''' <summary>
        ''' Builds the clause from the master key saved in session by the parameterless overload;
        ''' the search arguments are accepted but not used in building the filter.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, _
                                                              ByVal fromSearchControl As String, _
                                                              ByVal AutoTypeAheadSearch As String, _
                                                              ByVal AutoTypeAheadWordSeparators As String _
                                                              ) As WhereClause
            ' Every time CreateWhereClause is called the entity filter
            ' is reset. A blank entity filter creats no filtering.
            EmployeesTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Compose the WHERE clause from the master record key.

            Dim AppRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            ' Reads the XML key written by the parameterless overload; it is Nothing if that
            ' overload has not yet stored one in this session.
            Dim masterPageKeyString As String = DirectCast(HttpContext.Current.Session("EmployeesTableControlWhereClause"), String)
            ' IsXmlKey rejects text that is not a key before XmlToKey parses it.
            If (Not masterPageKeyString Is Nothing) AndAlso KeyValue.IsXmlKey(masterPageKeyString) Then
                Dim masterPageKeyValue As KeyValue = KeyValue.XmlToKey(masterPageKeyString)
                If Not (IsNothing(masterPageKeyValue)) Then
                    ' The filter is added only when the saved key carries a ReportsTo column.
                    If masterPageKeyValue.ContainsColumn(EmployeesTable.ReportsTo) Then
                        wc.iAND(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.EqualsTo, masterPageKeyValue.GetColumnValue(EmployeesTable.ReportsTo).ToString)
                    End If
                End If
            End If

            ' When no usable key is found, the clause is returned with no conditions, which
            ' filters nothing.
            Return wc
        End Function

        ''' <summary>
        ''' Formats suggestions for the TypeAheadExders control to return to the client. 
        ''' </summary>
        ''' <param name="prefixText">Text for which the client is requesting suggestions.</param>
        ''' <param name="resultItem">One of the entries from the list of suggestions populated by the PopulateSuggestionsList function.</param>
        ''' <param name="columnLength">The lentgh of the list of suggestions</param>
        ''' <param name="AutoTypeAheadDisplayFoundText">Specifies how to display the found text in the list of suggestions. Valid values are: AtBeginningOfMatchedString, InMiddleOfMatchedString and AtEndOfMatchedString</param>
        ''' <param name="resultList">ArrayList containing the formatted list of suggestions to be returned to the client</param>
        ''' <returns>Boolean indicating whether the ResultItem was successfully formatted and added to the resultList.</returns>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, _
                                                      ByVal resultItem As String, _
                                                      ByVal columnLength As Integer, _
                                                      ByVal AutoTypeAheadDisplayFoundText As String, _
                                                      ByVal autoTypeAheadSearch As String, _
                                                      ByVal AutoTypeAheadWordSeparators As String, _
                                                      ByVal resultList As ArrayList) As Boolean
            ' Case-insensitive position of the prefix in the item using the current culture: 0
            ' when the item starts with it, -1 when absent. For item "abc def" and prefix "de" it
            ' is 4.
            Dim lastIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim lineBreakIndex As Integer
            Dim resultItemSub As String = ""
            Dim resultItemFound As Boolean = False
            Dim itemAddedToResult As Boolean = False
            ' In WordsStartingWithSearchString mode, an item that does not start with the prefix
            ' is accepted only where a separator is followed by the prefix.
            ' AutoTypeAheadWordSeparators is regular expression pattern text; prefixText is
            ' matched as literal text.
            If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (lastIndex <> 0)) Then
                ' Pattern is the separator pattern followed by the literal prefix, so the match
                ' index points at the separator, not the prefix. With separator \s, item "abc def"
                ' and prefix "de", the match starts at 3 (the space).
                Dim re As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If re.IsMatch(resultItem) Then
                    lastIndex = re.Match(resultItem).Index
                    resultItemFound = True
                End If
                ' When the matched separator is not a space, the index moves back to the start of
                ' the run of non-space text before it. With separator "-", item "ab-cd" and prefix
                ' "cd", the first match is at 2 and this one moves it to 0.
                If Not resultItem.Chars(lastIndex).ToString() = " " Then
                    Dim re1 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If re1.IsMatch(resultItem) Then
                        lastIndex = re1.Match(resultItem).Index
                        resultItemFound = True
                    End If
                End If
            End If
            ' An item is accepted when it starts with the prefix, when a word match was found
            ' above, or in anywhereinstring mode; anything else returns False without touching
            ' resultList.
            If (lastIndex = 0 Or resultItemFound Or (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))) Then
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    ' In anywhereinstring mode, the display start moves back to the beginning of
                    ' the word that contains the prefix: in "abc xdef" with prefix "de", the index
                    ' moves from 5 to 4.
                    Dim re2 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso re2.IsMatch(resultItem)) Then
                        lastIndex = re2.Match(resultItem).Index
                        resultItemFound = True
                    End If
                    ' If the text from the match fits in columnLength it is shown whole, with a
                    ' leading "..." when the start was cut. For "abc def", match at 4,
                    ' columnLength 10: 3 characters remain, so the result is "...def".
                    If (Len(resultItem) - lastIndex) <= columnLength Then
                        If lastIndex = 0 Then
                            resultItemSub = resultItem
                        Else
                            resultItemSub = "..." + resultItem.Substring(lastIndex, Len(resultItem) - lastIndex)
                        End If
                    Else
                        If lastIndex = 0 Then
                            ' Text longer than the column is cut to columnLength - 3 characters
                            ' plus "...", so the whole string is exactly columnLength long.
                            resultItemSub = resultItem.Substring(lastIndex, columnLength - 3) + "..."
                        Else
                            ' Cut on both sides: columnLength - 6 characters between two ellipses,
                            ' again totalling columnLength.
                            resultItemSub = "..." + resultItem.Substring(lastIndex, columnLength - 6) + "..."
                        End If
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' CInt rounds half to even, so a columnLength of 10 gives 5, 5 gives 2 and 7
                    ' gives 4.
                    Dim halfOfColumnLength As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        resultItemSub = resultItem
                    Else
                        ' When the prefix ends exactly at the column edge, the first columnLength
                        ' characters already show it.
                        If (lastIndex + Len(prefixText)) = columnLength Then
                            resultItemSub = resultItem.Substring(0, columnLength) + "..."
                        Else
                            ' A match in the last half-column is shown with the final columnLength
                            ' characters and a leading "...".
                            If (Len(resultItem) - lastIndex) < halfOfColumnLength Then
                                resultItemSub = "..." + resultItem.Substring((Len(resultItem) - columnLength), columnLength)
                            Else
                                ' A match in the first half-column is shown with the leading
                                ' columnLength characters and a trailing "...".
                                If (lastIndex <= halfOfColumnLength) Then
                                    resultItemSub = resultItem.Substring(0, columnLength) + "..."
                                Else
                                    ' Otherwise the window starts half a column before the match.
                                    ' For length 30, columnLength 10 and a match at 12, characters
                                    ' 7 to 16 are shown between ellipses.
                                    resultItemSub = "..." + resultItem.Substring((lastIndex - halfOfColumnLength), columnLength) + "..."
                                End If
                            End If
                        End If
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    ' The end of the matched word is the next whitespace after the match; with
                    ' none, the end of the item is used.
                    Dim re3 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' Searching from lastIndex + 1 skips the character at the match itself. For
                    ' "abc def ghi" with a match at 4, the next space is at 7.
                    If re3.IsMatch(resultItem, lastIndex + 1) Then
                        lastIndex = re3.Match(resultItem, lastIndex + 1).Index
                    Else
                        lastIndex = resultItem.Length
                    End If
                    If lastIndex > Len(resultItem) Then
                        lastIndex = Len(resultItem)
                    End If
                    ' If the word end lies within the column, the item is shown from its start up
                    ' to that end. Continuing the example with columnLength 10 gives "abc def...",
                    ' because text follows position 7.
                    If (lastIndex <= columnLength) Then
                        If lastIndex = Len(resultItem) Then
                            resultItemSub = resultItem.Substring(0, lastIndex)
                        Else
                            resultItemSub = resultItem.Substring(0, lastIndex) + "..."
                        End If
                    Else
                        If lastIndex = Len(resultItem) Then
                            ' When the word end is beyond the column, the window ends at the word
                            ' end and is prefixed with "..."; a trailing "..." is added only when
                            ' text follows.
                            resultItemSub = "..." + resultItem.Substring(lastIndex - (columnLength - 3), (columnLength - 3))
                        Else
                            resultItemSub = "..." + resultItem.Substring(lastIndex - (columnLength - 6), (columnLength - 6)) + "..."
                        End If
                    End If
                End If

                ' Finds the prefix inside the trimmed text, ignoring case in the current culture.
                ' It is -1 when trimming cut the prefix off, which disables both line-break trims
                ' below.
                Dim searchStringLastIndex As Integer = resultItemSub.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)


                ' Matches a Windows or Unix line break; the first break at or after the prefix
                ' ends the suggestion there.
                Dim lineBreakRegEx1 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                lineBreakIndex = -1
                ' The non-negative check matters because a negative start position makes the regex
                ' calls throw.
                If searchStringLastIndex >= 0 AndAlso lineBreakRegEx1.IsMatch(resultItemSub, searchStringLastIndex) Then
                    lineBreakIndex = lineBreakRegEx1.Match(resultItemSub, searchStringLastIndex).Index
                End If
                If lineBreakIndex > -1 Then
                    If resultItemSub.EndsWith("...") Then
                        ' A trailing "..." is kept when the text already had one, so a cut
                        ' suggestion still shows that it continues.
                        resultItemSub = resultItemSub.Substring(0, lineBreakIndex) + "..."
                    Else
                        resultItemSub = resultItemSub.Substring(0, lineBreakIndex)
                    End If
                End If

                ' RightToLeft searches backwards from the prefix, finding the last line break
                ' before it, so text on earlier lines is dropped.
                Dim lineBreakRegEx2 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.RightToLeft)
                lineBreakIndex = -1
                If searchStringLastIndex >= 0 AndAlso lineBreakRegEx2.IsMatch(resultItemSub, searchStringLastIndex) Then
                    lineBreakIndex = lineBreakRegEx2.Match(resultItemSub, searchStringLastIndex).Index
                End If
                If lineBreakIndex > -1 Then
                    If resultItemSub.StartsWith("...") Then
                        ' The match is repeated to learn the break's length, 2 for CRLF and 1 for
                        ' LF, so no break characters remain at the start.
                        resultItemSub = "..." + resultItemSub.Substring(lineBreakIndex + lineBreakRegEx2.Match(resultItemSub, searchStringLastIndex).Length)
                    Else
                        resultItemSub = resultItemSub.Substring(lineBreakIndex + lineBreakRegEx2.Match(resultItemSub, searchStringLastIndex).Length)
                    End If
                End If


                ' Suggestions are stored wrapped in double quotes, and the duplicate check uses
                ' the same quoted form, so each distinct text is added once.
                If (resultItemSub IsNot Nothing) AndAlso (Not resultList.Contains("""" & resultItemSub & """")) Then
                    resultList.Add("""" & resultItemSub & """")
                    itemAddedToResult = True
                End If
            End If
            ' True only when a new quoted suggestion was appended; a rejected item or a duplicate
            ' gives False.
            Return itemAddedToResult
        End Function

        Protected Overridable Sub GetPageSize()
            If Me.EmployeesPagination1.PageSize.Text.Trim <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Prepends new rows to DataSource. Unless ResetData is set, new rows still visible on
        ''' screen are rebuilt as records from their typed values. Then AddNewRecord blank records
        ''' go in front of them. UIData gets matching entries at the same positions, so DataBind can
        ''' restore each row's inputs.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New System.Collections.Generic.List(Of Hashtable)()

            ' Collect the new rows that are still shown, with the values entered in them.
            If Not Me.ResetData Then
                ' When the repeater cannot be found the method returns here, so the blank rows
                ' requested by AddNewRecord are not added either and the counter is not reset.
                Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then
                    Return
                End If

                For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                    Dim recControl As EmployeesTableControlRow = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
                    ' Hidden new rows, removed through a deferred delete, are dropped and do not
                    ' come back.
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                        Dim rec As New EmployeesRecord()

                        ' Only non-empty inputs are parsed, so blank fields keep the new record's
                        ' default values. Parse converts the text for the named column, so invalid
                        ' text such as a bad date can throw, which surfaces through LoadData's
                        ' catch.
                        If recControl.Address1.Text <> "" Then
                            rec.Parse(recControl.Address1.Text, EmployeesTable.Address)
                        End If
                        If recControl.BirthDate1.Text <> "" Then
                            rec.Parse(recControl.BirthDate1.Text, EmployeesTable.BirthDate)
                        End If
                        If recControl.City1.Text <> "" Then
                            rec.Parse(recControl.City1.Text, EmployeesTable.City)
                        End If
                        If recControl.Country1.Text <> "" Then
                            rec.Parse(recControl.Country1.Text, EmployeesTable.Country)
                        End If
                        If recControl.EmailAddress1.Text <> "" Then
                            rec.Parse(recControl.EmailAddress1.Text, EmployeesTable.EmailAddress)
                        End If
                        If recControl.Extension1.Text <> "" Then
                            rec.Parse(recControl.Extension1.Text, EmployeesTable.Extension)
                        End If
                        If recControl.FirstName1.Text <> "" Then
                            rec.Parse(recControl.FirstName1.Text, EmployeesTable.FirstName)
                        End If
                        If recControl.HireDate1.Text <> "" Then
                            rec.Parse(recControl.HireDate1.Text, EmployeesTable.HireDate)
                        End If
                        If recControl.HomePhone1.Text <> "" Then
                            rec.Parse(recControl.HomePhone1.Text, EmployeesTable.HomePhone)
                        End If
                        If recControl.LastName1.Text <> "" Then
                            rec.Parse(recControl.LastName1.Text, EmployeesTable.LastName)
                        End If
                        ' Notes is read through Value rather than Text.
                        If recControl.Notes1.Value <> "" Then
                            rec.Parse(recControl.Notes1.Value, EmployeesTable.Notes)
                        End If
                        If recControl.Password1.Text <> "" Then
                            rec.Parse(recControl.Password1.Text, EmployeesTable.Password)
                        End If
                        If recControl.PostalCode1.Text <> "" Then
                            rec.Parse(recControl.PostalCode1.Text, EmployeesTable.PostalCode)
                        End If
                        If recControl.Region1.Text <> "" Then
                            rec.Parse(recControl.Region1.Text, EmployeesTable.Region)
                        End If
                        If recControl.Title1.Text <> "" Then
                            rec.Parse(recControl.Title1.Text, EmployeesTable.Title)
                        End If
                        ' The courtesy title is taken from the selected item's value, and only
                        ' when MiscUtils reports a selection.
                        If MiscUtils.IsValueSelected(recControl.TitleOfCourtesy1) Then
                            rec.Parse(recControl.TitleOfCourtesy1.SelectedItem.Value, EmployeesTable.TitleOfCourtesy)
                        End If
                        ' UI data is collected in the same order as the records, keeping the two
                        ' lists aligned.
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim count As Integer = 0
            ' Each blank record is inserted at index 0. With AddNewRecord 1 and two pending rows,
            ' the order becomes blank, pending1, pending2, then the records already in DataSource.
            For count = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New EmployeesRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Reset to 0 so the next reload does not add another blank row; Control_PreRender
            ' reads the value before LoadData for this reason.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' Every LoadData path assigns DataSource before calling here, which this
                ' constructor needs, since it copies the existing records.
                Dim finalList As New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)
                Me.DataSource = DirectCast(finalList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
            End If

            ' Add the existing UI data to this hash table
            If newUIDataList.Count > 0 Then
                ' Inserting at the front mirrors the insertion into DataSource, so index n in
                ' UIData still describes record n.
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

        ''' <summary>
        ''' New rows have no database record, so they are never listed; hiding them is enough to
        ''' drop them.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As EmployeesTableControlRow)
            If rec.IsNewRecord Then
                Return
            End If

            ' Ids are separated by commas only after the first entry, giving "[a],[b]".
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Square brackets around each id let InDeletedRecordIds match whole ids with a
            ' substring search, so id 1 is not found inside "[12]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

#Region "Helper Functions"

        ''' <summary>
        ''' Redirect URLs are expanded by the page with this control passed in, so placeholders can
        ''' be resolved against this grid.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' Returns the URL unchanged unless the base class reports parameters meant for this
            ' control.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As EmployeesTableControlRow = Me.GetSelectedRecordControl()
                ' A URL that needs record values (contains "{") with no row selected raises the
                ' resource-based no-selection error.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As ValraNix.Business.EmployeesRecord = Nothing
                If recCtl IsNot Nothing Then
                    ' The first checked row's record supplies the values for the record-aware
                    ' overload.
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

        ''' <summary>
        ''' Get the selected record index.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            ' Counts every repeater row, hidden ones included, and returns the position of the
            ' first checked selector, or -1 when none is checked.
            Dim counter As Integer = 0
            Dim rc As EmployeesTableControlRow
            For Each rc In Me.GetRecordControls()
                If rc.EmployeesRecordRowSelection1.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Get the selected record control.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As EmployeesTableControlRow
            ' Returns the first checked row in repeater order, or Nothing when no row is checked.
            Dim selectedList() As EmployeesTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
        End Function

        ''' <summary>
        ''' Get the list of selected record controls.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As EmployeesTableControlRow()
            ' 25 is only the starting capacity; the list grows as more checked rows are found.
            Dim selectedList As New ArrayList(25)
            Dim rc As EmployeesTableControlRow
            For Each rc In Me.GetRecordControls()
                If rc.EmployeesRecordRowSelection1.Checked Then
                    selectedList.Add(rc)
                End If
            Next
            ' Checked rows are returned in repeater order as a typed array, which is empty when
            ' nothing is checked.
            Return DirectCast(selectedList.ToArray(GetType(EmployeesTableControlRow)), EmployeesTableControlRow())
        End Function

        ''' <summary>
        ''' Delete the selected records.
        ''' </summary>
        ''' <param name="deferDeletion">if set to <c>true</c> record will be marked for deletion. 
        ''' If <c>false</c> records will be permanently deleted. Note: if a record is not saved it cannot be marked for deletion.</param>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            ' Throws the resource-based no-selection error when no row is checked; the calling
            ' button handler turns that into an alert.
            Dim recList() As EmployeesTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
           
            For Each recCtl As EmployeesTableControlRow In recList
                ' In deferred mode saved rows are marked for deletion, and every selected row is
                ' hidden and unchecked. The database delete waits for SaveData.
                If deferDeletion
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    recCtl.Visible = False

                    ' Unchecking keeps the hidden row out of later selection lookups, such as URL
                    ' expansion.
                    recCtl.EmployeesRecordRowSelection1.Checked = False
                
                Else
                
                    ' Immediate mode deletes each row now; the flags make PreRender reload the
                    ' grid from the database.
                    recCtl.Delete()
                    
                    ' Setting the DataChanged to True results in page refresh from
                    ' the database. Many a times setting DataChanged to True is not
                    ' sufficient, as the data read from the database is cached in
                    ' the page cache. To ensure that the page reads the data from 
                    ' database you need to set the ResetData to True to force reloading
                    ' data from the database.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub


        ''' <summary>
        ''' Returns every repeater row, visible or hidden, in display order, or Nothing when the
        ''' repeater is missing.
        ''' </summary>
        Public Function GetRecordControls() As EmployeesTableControlRow()
            Dim recList As New ArrayList()
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return Nothing
            End If
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                Dim recControl As EmployeesTableControlRow = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
                recList.Add(recControl)
            Next
            Return DirectCast(recList.ToArray(GetType(EmployeesTableControlRow)), EmployeesTableControlRow())
        End Function

#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Comma-separated list of bracketed record ids awaiting deletion. It is kept across
        ''' postbacks in view state and cleared by SaveData.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return _DeletedRecordIds
            End Get
            Set(value As String)
                _DeletedRecordIds = value
            End Set
        End Property
        Private _DeletedRecordIds As String

#End Region

#End Region

#Region "Section 3: Do not modify this section."

            ''' <summary>
            ''' Shadows the inherited Page with the application page type, giving access to its
            ''' members used here, such as ErrorOnPage, resources, transactions and focus helpers.
            ''' </summary>
            Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
                Get
                    Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
                End Get
            End Property

#End Region

#Region "Section 5: Do not modify this section."

        ''' <summary>
        ''' Called from DataBind after the rows are bound; overriding one of these setters changes a
        ''' single header without touching the binding loop.
        ''' </summary>
        Public Overridable Sub SetAddressLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetBirthDateLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetCityLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetCountryLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetEmailAddressLabel2()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetExtensionLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetFirstNameLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetHireDateLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetHomePhoneLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetLastNameLabel3()
            ' You can set properties of controls from here.
        End Sub

        ''' <summary>
        ''' Called even though the Notes header is a Literal with no sort handler.
        ''' </summary>
        Public Overridable Sub SetNotesLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetPasswordLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetPhotoLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetPostalCodeLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetRegionLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetTitleLabel1()
            ' You can set properties of controls from here.
        End Sub

        Public Overridable Sub SetTitleOfCourtesyLabel1()
            ' You can set properties of controls from here.
        End Sub


        ''' <summary>
        ''' Reloads and rebinds at most once per request, after all event handlers have run, inside
        ''' one transaction that is always ended in Finally.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            'Manipulate the DataSource of the control.
            Try
                DbUtils.StartTransaction
                'Register Postback For Filter Event if MasterTable
                Me.RegisterPostBack()

                ' A reload happens only without a page error and when the page is refreshed or a
                ' handler set DataChanged or ResetData. A handler that failed, for example on bad
                ' page-size text, therefore leaves the grid as it was.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Read before LoadData because AddNewRecords resets AddNewRecord to 0.
                    Dim addedNewRecord As Boolean = Me.AddNewRecord > 0
                    Me.LoadData
                    Me.DataBind
                    If addedNewRecord Then
                        ' focus on the first new row
                        Me.SetFocusToAddedRow
                    End If
                    
                End If
            Catch ex As Exception
                ' Any load or bind failure is shown as a browser alert instead of propagating.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' The transaction is ended whether loading succeeded or not.
                DbUtils.EndTransaction
            End Try
        End Sub
    
        ''' <summary>
        ''' Gives focus to the first visible, editable control of the first new row. New rows are
        ''' prepended, so that row is at the top of the grid.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
            ' focus on the first new row
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing
                Return
            End If
            If rep.Items.Count = 0
                Return
            End If
            Dim repItem as System.Web.UI.WebControls.RepeaterItem 
            For Each repItem In rep.Items                
                ' Focus scripts are loaded for every row visited, up to and including the first
                ' new row.
                Page.LoadFocusScripts(repItem)
                Dim recControl As EmployeesTableControlRow = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
                ' Only the first new row is examined; the method returns after it whether or not a
                ' control took focus.
                If recControl.IsNewRecord
                    For Each ctl As System.Web.UI.Control In recControl.Controls
                        ' Only the row's direct child controls are checked, not nested ones.
                        If ctl.Visible AndAlso Me.Page.IsControlEditable(ctl, False) Then
                            ctl.Focus()
                            ' The update panel is refreshed so the focus change reaches the
                            ' browser during a partial postback.
                            Dim panel As  System.Web.UI.UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), System.Web.UI.UpdatePanel)
                            If Not panel Is Nothing Then
                                panel.Update()
                            End If
                            Return
                        End If
                    Next
                    
                    ' don't need to find any additional rows.
                    Return
                End If
            Next
        End Sub

        
        
        ''' <summary>
        ''' Tests if the record is being deleted.
        ''' </summary>
        ''' <param name="rec">The record to be tested</param>
        ''' <returns></returns>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As EmployeesTableControlRow) As Boolean
            ' An empty or blank list means no row is pending deletion.
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return false
            End If
    
            ' Substring search on the bracketed id. With "[3],[12]", id 12 matches and id 1 does
            ' not.
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Writes the keys that Control_Init reads on the next request; the sort order is saved
        ''' only when it exists.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()        
            
            ' Save table control properties to the session.
            If Not Me.CurrentSortOrder is Nothing Then 
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
		  
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ''' <summary>
        ''' Stores the current page path under the session key that the search overload of
        ''' CreateWhereClause reads.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub


        ''' <summary>
        ''' Removes the same keys SaveControlsToSession writes, after the base class clears its own.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
            ' Clear table properties from the session.
            Me.RemoveFromSession(Me, "Order_By")            
		  
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Restores state saved by SaveViewState on a postback, after Control_Init has run, so
        ''' these values take precedence over the session ones.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("EmployeesTableControl_OrderBy"), String)
            
            ' A missing or blank saved sort falls back to a new default OrderBy.
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            
            ' SaveViewState stores the index as an Integer; it is converted to text here and back
            ' with CInt. A missing entry leaves the current value.
            Dim pageIndex As String = CType(Me.ViewState("Page_Index"), String)
            If pageIndex IsNot Nothing Then
                Me.PageIndex = CInt(pageIndex)
            End If

            Dim pageSize As String = CType(Me.ViewState("Page_Size"), String)
            If pageSize IsNot Nothing Then
                Me.PageSize = CInt(pageSize)
            End If

            ' Nothing is restored when no list was saved, meaning no row is marked for deletion.
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
		  
        End Sub

        ''' <summary>
        ''' The values are written into ViewState before the base call serializes it; written
        ''' afterwards, they would not reach the page.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            If Not Me.CurrentSortOrder is Nothing Then
                Me.ViewState("EmployeesTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If            
            
            ' Saved as integers; LoadViewState converts them through strings.
            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize
            
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.
        
        ' event handler for ImageButton
        Public Overridable Sub EmployeesPagination1_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                ' Only state changes here; the reload to the first page happens in
                ' Control_PreRender because DataChanged is set.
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
        Public Overridable Sub EmployeesPagination1_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                ' The final index is not known until LoadData counts the rows, so a flag is set
                ' and LoadData moves PageIndex to TotalPages - 1.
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
        Public Overridable Sub EmployeesPagination1_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                ' No upper bound is checked here; LoadData clamps an index past the end to the
                ' last page.
                Me.PageIndex += 1
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for LinkButton
        Public Overridable Sub EmployeesPagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Try
                    ' DataChanged is set first, but if either parse below fails, ErrorOnPage stops
                    ' Control_PreRender from reloading.
                    Me.DataChanged = True
                    Me.PageSize = Integer.Parse(EmployeesPagination1.PageSize.Text)
                    ' The pager shows page numbers starting at 1, so typing 3 gives index 2; a
                    ' zero or negative result is reset to 0 by LoadData.
                    Me.PageIndex = Integer.Parse(EmployeesPagination1.CurrentPage.Text) - 1
                        
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub EmployeesPagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                ' On the first page the click changes nothing and no reload is requested.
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

        Public Overridable Sub AddressLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' Clicking a column not in the sort clears all sort columns and sorts by this one
            ' ascending; clicking it again reverses its direction. City clicked twice therefore
            ' gives descending City.
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Address)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.Address, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub BirthDateLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' Same toggle as the other headers, applied to BirthDate.
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.BirthDate)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.BirthDate, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub CityLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.City)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.City, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub CountryLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Country)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.Country, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub EmailAddressLabel2_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' The reversal changes the item inside CurrentSortOrder directly, so the reload sees
            ' it without reassigning the sort.
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.EmailAddress)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.EmailAddress, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub ExtensionLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Extension)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.Extension, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub FirstNameLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.FirstName)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.FirstName, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub HireDateLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' A column that is already sorted is never reset, so other columns are not touched on
            ' a repeat click.
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.HireDate)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.HireDate, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub HomePhoneLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.HomePhone)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.HomePhone, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub LastNameLabel3_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.LastName)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.LastName, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub PostalCodeLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.PostalCode)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.PostalCode, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub RegionLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' Each header click raises DataChanged, so the page is reloaded with the new order on
            ' the same page index.
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Region)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.Region, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub TitleLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Title)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.Title, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        Public Overridable Sub TitleOfCourtesyLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' The toggle here works on the courtesy title column; its header is a LinkButton even
            ' though the row edits it through a list control.
            Dim orderByItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.TitleOfCourtesy)
            If (orderByItem Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(EmployeesTable.TitleOfCourtesy, OrderByItem.OrderDir.Asc)
            Else
                orderByItem.Reverse()
            End If
            Me.DataChanged = True
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub EmployeesAddButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                ' The transaction only brackets the state change; no row is written until the new
                ' record is saved.
                DbUtils.StartTransaction
                
                ' One blank row is requested; AddNewRecords prepends it during the reload and then
                ' resets the counter.
                Me.AddNewRecord = 1
                Me.DataChanged = true
                
                Me.Page.CommitTransaction(sender)

            Catch ex As Exception
                ' Any error within this catch block will not be handled by default error handling and will halt program execution. So take precaution.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub EmployeesDeleteButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
                
                ' The deletion is skipped when Page.IsPageRefresh is true.
                If Not Me.Page.IsPageRefresh Then
                    
                    ' Deferred mode only marks and hides rows; the database delete happens later
                    ' in SaveData.
                    Me.DeleteSelectedRecords(True)
                    
                End If
                
                Me.Page.CommitTransaction(sender)

            Catch ex As Exception
                ' Any error within this catch block will not be handled by default error handling and will halt program execution. So take precaution.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub EmployeesResetButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                ' Resets the sort to the session copy or the default, like ResetControl, but
                ' leaves PageIndex where it is.
                Me.CurrentSortOrder.Reset()
                    If (Me.InSession(Me, "Order_By")) Then
                        Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                    Else
                        Me.CurrentSortOrder = New OrderBy(true, true)
                    End If
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


#End Region



#Region "Properties"
  
        ''' <summary>
        ''' Preserved per-row input values, kept index-aligned with DataSource by LoadData and
        ''' AddNewRecords and read by DataBind.
        ''' </summary>
        Public Property UIData() As System.Collections.Generic.List(Of System.Collections.Hashtable)
            Get
                Return _UIData
            End Get
            Set(value As System.Collections.Generic.List(Of System.Collections.Hashtable))
                _UIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts empty, so a plain database fetch binds rows without previous UI values.
        ''' </summary>
        Private _UIData As New System.Collections.Generic.List(Of Hashtable)()
	
        ''' <summary>
        ''' Rows per page, sent to GetRecords and used to derive TotalPages; it must be set before
        ''' TotalRecords for the page count to be right.
        ''' </summary>
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(value As Integer)
                _PageSize = value
            End Set
        End Property
        Private _PageSize As Integer
	
        ''' <summary>
        ''' Zero-based page number; LoadData clamps it into range before fetching.
        ''' </summary>
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(value As Integer)
                _PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer
	
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(value As Integer)
                If (Me.PageSize > 0) Then
                    ' Double division rounded up, so 23 records at 10 per page gives Ceiling(2.3)
                    ' = 3 pages. With PageSize 0 or less, TotalPages keeps its old value.
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer
	
        ''' <summary>
        ''' Set through the TotalRecords setter; the pager and LoadData's clamp read it.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(value As Integer)
                _TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer
	
        ''' <summary>
        ''' Set by the last-page button; while true, LoadData keeps moving PageIndex to the last
        ''' page.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean
    
        ''' <summary>
        ''' Any handler that changes what should be shown sets this, so Control_PreRender reloads
        ''' and rebinds.
        ''' </summary>
        Public Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(value As Boolean)
                _DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False
    
        ''' <summary>
        ''' When true, PreRender reloads and AddNewRecords ignores unsaved new rows on screen,
        ''' discarding them.
        ''' </summary>
        Public Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(value As Boolean)
                _ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = False
        ''' <summary>
        ''' Number of blank rows to prepend on the next reload; zero means none.
        ''' </summary>
        Public Property AddNewRecord() As integer 
            Get
                Return _AddNewRecord
            End Get
            Set (value As Integer)
                _AddNewRecord = value
            End Set 
        End Property
        Private _AddNewRecord As Integer = 0
        

    ''' <summary>
    ''' The live sort object shared by the header handlers, CreateOrderBy and view state.
    ''' </summary>
    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy 
        Get 
            Return _CurrentSortOrder
        End Get 
        Set (value As BaseClasses.Data.OrderBy)
            _CurrentSortOrder = value
        End Set 
    End Property
    Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
         
	''' <summary>
	''' Records for the rows of the current bind, with new rows at the front; Nothing until LoadData
	''' runs.
	''' </summary>
	Public Property DataSource() As ValraNix.Business.EmployeesRecord()
		Get
			Return _DataSource
		End Get
		Set(value As ValraNix.Business.EmployeesRecord())
			_DataSource = value
		End Set
	End Property
	Private _DataSource() As ValraNix.Business.EmployeesRecord = Nothing

#End Region  
	

#Region "Get Controls Properties"
#Region "Get Controls Properties Methods"
	
        ''' <summary>
        ''' Get the LinkButton control: AddressLabel1
        ''' </summary>
        Public ReadOnly Property AddressLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                ' Each access searches the control tree again by id; nothing is cached, so a
                ' repeated lookup in a loop costs a fresh search each time.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: BirthDateLabel1
        ''' </summary>
        Public ReadOnly Property BirthDateLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDateLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: CityLabel1
        ''' </summary>
        Public ReadOnly Property CityLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: CountryLabel1
        ''' </summary>
        Public ReadOnly Property CountryLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: EmailAddressLabel2
        ''' </summary>
        Public ReadOnly Property EmailAddressLabel2() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel2"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the ImageButton control: EmployeesAddButton
        ''' </summary>
        Public ReadOnly Property EmployeesAddButton() As System.Web.UI.WebControls.ImageButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesAddButton"), System.Web.UI.WebControls.ImageButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the ImageButton control: EmployeesDeleteButton1
        ''' </summary>
        Public ReadOnly Property EmployeesDeleteButton1() As System.Web.UI.WebControls.ImageButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesDeleteButton1"), System.Web.UI.WebControls.ImageButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the IPagination control: EmployeesPagination1
        ''' </summary>
        Public ReadOnly Property EmployeesPagination1() As IPagination 
            Get
                ' The pager is found by id and cast to the IPagination interface, which exposes
                ' the buttons and text boxes used by the paging code.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesPagination1"), IPagination)
            End Get 
        End Property


        ''' <summary>
        ''' Get the ImageButton control: EmployeesResetButton1
        ''' </summary>
        Public ReadOnly Property EmployeesResetButton1() As System.Web.UI.WebControls.ImageButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesResetButton1"), System.Web.UI.WebControls.ImageButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the CheckBox control: EmployeesToggleAll1
        ''' </summary>
        Public ReadOnly Property EmployeesToggleAll1() As System.Web.UI.WebControls.CheckBox 
            Get
                ' Cleared by LoadData after every reload so the select-all box matches the rebuilt
                ' rows.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesToggleAll1"), System.Web.UI.WebControls.CheckBox)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: ExtensionLabel1
        ''' </summary>
        Public ReadOnly Property ExtensionLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtensionLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: FirstNameLabel1
        ''' </summary>
        Public ReadOnly Property FirstNameLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: HireDateLabel1
        ''' </summary>
        Public ReadOnly Property HireDateLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: HomePhoneLabel1
        ''' </summary>
        Public ReadOnly Property HomePhoneLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: LastNameLabel3
        ''' </summary>
        Public ReadOnly Property LastNameLabel3() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel3"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the Literal control: NotesLabel1
        ''' </summary>
        Public ReadOnly Property NotesLabel1() As System.Web.UI.WebControls.Literal 
            Get
                ' Literal header with no click handler, so this column cannot be sorted from the
                ' grid.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NotesLabel1"), System.Web.UI.WebControls.Literal)
            End Get 
        End Property


        ''' <summary>
        ''' Get the Literal control: PasswordLabel1
        ''' </summary>
        Public ReadOnly Property PasswordLabel1() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PasswordLabel1"), System.Web.UI.WebControls.Literal)
            End Get 
        End Property


        ''' <summary>
        ''' Get the Literal control: PhotoLabel1
        ''' </summary>
        Public ReadOnly Property PhotoLabel1() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel1"), System.Web.UI.WebControls.Literal)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: PostalCodeLabel1
        ''' </summary>
        Public ReadOnly Property PostalCodeLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: RegionLabel1
        ''' </summary>
        Public ReadOnly Property RegionLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: TitleLabel1
        ''' </summary>
        Public ReadOnly Property TitleLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property


        ''' <summary>
        ''' Get the LinkButton control: TitleOfCourtesyLabel1
        ''' </summary>
        Public ReadOnly Property TitleOfCourtesyLabel1() As System.Web.UI.WebControls.LinkButton 
            Get
                ' Last sortable header; its click handler is attached in Control_Load like the
                ' others.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesyLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get 
        End Property

	
#End Region

#End Region  
End Class
End Namespace
