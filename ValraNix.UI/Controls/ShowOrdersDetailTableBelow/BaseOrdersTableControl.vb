' Drives a paged, sortable and filterable grid of order records on a page that also hosts an
' order-details grid. Init restores filter, sort and paging state from session or from defaults
' and then clears those entries, and Load copies the filters to session for autocomplete and wires
' up the handlers. Handlers only change state such as PageIndex, CurrentSortOrder, DataChanged or
' ResetData. PreRender then runs LoadData (query, count, page, merge unsaved rows) and DataBind
' (bind rows, resolve the selected row, rebind the details grid). Sort, page and pending deletions
' round-trip through view state, and the exports reuse CreateWhereClause and CreateOrderBy to
' output the filtered, sorted set.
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
''' <summary>
''' The base class for the OrdersTableControl user control.
''' </summary>
''' <remarks>
''' To customize the appearance and behavior of the OrdersTableControl user control, create a new user control
''' inheriting from this base class, associate your new user control to design time OrdersTableControl control.
''' </remarks>

#End Region

Namespace Controls.ShowOrdersDetailTableBelow

''' <summary>
''' Holds the grid's per-request state in private fields: paging, sort, data source, pending
''' deletions, the new-row count and the change flags. Only sort, page index, page size and the
''' deleted-ID list outlive the request, through view state on postback and through session across a
''' redirect. Derived user controls can override the Overridable members to change filtering,
''' binding or button behavior without touching the wiring in Control_Load.
''' </summary>
Public Class BaseOrdersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Init runs before view state is restored, so the values set here act as defaults. On a
        ''' postback, LoadViewState later replaces the sort, page index and page size with what the
        ''' previous response saved, and the filter controls receive their posted values. The
        ''' session entries read here are written by SaveControlsToSession and are removed at the
        ''' end of this method, so a stored state is applied once, for example when the user returns
        ''' after a redirect.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            AddHandler Me.ShipCountryFilter.SelectedIndexChanged, AddressOf ShipCountryFilter_SelectedIndexChanged

            ' Filter defaults are applied only on the first request for the page; on a postback
            ' the text box already carries what the user typed.
            If Not Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(OrderDateFromFilter) Then
                    initialVal = Me.GetFromSession(OrderDateFromFilter)
                Else
                    ' With nothing in session, the from-date defaults to the first day of the
                    ' quarter that contains the fixed date in the formula. EvaluateFormula returns
                    ' an empty string when the formula yields Nothing, and the check below then
                    ' leaves the box untouched.
                    initialVal = Me.EvaluateFormula("StartOfQuarter(""1/1/1997"")")
                End If
                If initialVal <> "" Then Me.OrderDateFromFilter.Text = initialVal
            End If

            If Not Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(OrderDateToFilter) Then
                    initialVal = Me.GetFromSession(OrderDateToFilter)
                Else
                    ' Together with the from-date default, this makes the first view show exactly
                    ' one quarter of orders, through the last day of that quarter.
                    initialVal = Me.EvaluateFormula("EndOfQuarter(""1/1/1997"")")
                End If
                If initialVal <> "" Then Me.OrderDateToFilter.Text = initialVal
            End If
            If Not Page.IsPostBack Then
                Dim initialVal As String = ""
                ' The search box has no formula default; it is filled only from a stored value.
                If Me.InSession(Me.OrdersSearch) Then
                    initialVal = Me.GetFromSession(Me.OrdersSearch)
                End If
                If initialVal <> "" Then Me.OrdersSearch.Text = initialVal
            End If
            If Not (Me.Page.IsPostBack) Then

                Dim initialVal As String = ""
                If Me.InSession(Me.ShipCountryFilter) Then
                    initialVal = Me.GetFromSession(Me.ShipCountryFilter)
                End If
                If initialVal <> "" Then
                    ' The dropdown has no items yet during Init, so the stored country is added as
                    ' a temporary item before it is selected. Setting SelectedValue to a value
                    ' missing from the list would fail. DataBind later rebuilds the whole list in
                    ' PopulateShipCountryFilter and reselects the same value.
                    Me.ShipCountryFilter.Items.Add(New ListItem(initialVal, initialVal))
                    Me.ShipCountryFilter.SelectedValue = initialVal
                End If

            End If
            ' The stored sort is the XML written by SaveControlsToSession. Without it the grid
            ' starts with an empty OrderBy, built with the same constructor flags that
            ' ResetControl and LoadViewState use.
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If


            ' Session holds both values as strings; the defaults are 10 rows per page and the
            ' first page, index 0. CInt throws if a stored value is not numeric.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))


            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))


            ' Removing the keys right after reading them stops a later plain visit from reusing a
            ' stale filter, sort or page.
            Me.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Load runs after view state is restored and before ASP.NET raises postback events, so
        ''' handlers added here are attached in time for the click that caused this postback. The
        ''' filter values are copied to session first, so autocomplete requests see the values from
        ''' the latest postback. Those requests go through the four-argument CreateWhereClause and
        ''' read filters from session, not from the controls.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Handling this method allows you to catch the page Load event in your base class control. 
            Me.SaveControlsToSession_Ajax()
        
            ' The browser asks for confirmation before posting back. When the user cancels,
            ' confirm returns false and the click does not reach the server handler.
            Me.OrdersDeleteButton.Attributes.Add("onClick", "return (confirm('" & Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

            ' Add event handlers for each of the buttons and links in OrdersTableControl.
            AddHandler Me.OrdersPagination.FirstPage.Click, AddressOf OrdersPagination_FirstPage_Click
            AddHandler Me.OrdersPagination.LastPage.Click, AddressOf OrdersPagination_LastPage_Click
            AddHandler Me.OrdersPagination.NextPage.Click, AddressOf OrdersPagination_NextPage_Click
            AddHandler Me.OrdersPagination.PageSizeButton.Click, AddressOf OrdersPagination_PageSizeButton_Click
            AddHandler Me.OrdersPagination.PreviousPage.Click, AddressOf OrdersPagination_PreviousPage_Click
            AddHandler Me.CustomerIDLabel1.Click, AddressOf CustomerIDLabel1_Click
            AddHandler Me.EmployeeIDLabel1.Click, AddressOf EmployeeIDLabel1_Click
            AddHandler Me.FreightLabel.Click, AddressOf FreightLabel_Click
            AddHandler Me.OrderDateLabel.Click, AddressOf OrderDateLabel_Click
            AddHandler Me.RequiredDateLabel.Click, AddressOf RequiredDateLabel_Click
            AddHandler Me.ShipNameLabel.Click, AddressOf ShipNameLabel_Click
            AddHandler Me.ShippedDateLabel.Click, AddressOf ShippedDateLabel_Click
            AddHandler Me.ShipViaLabel.Click, AddressOf ShipViaLabel_Click
            AddHandler Me.OrdersCopyButton.Click, AddressOf OrdersCopyButton_Click
            AddHandler Me.OrdersDeleteButton.Click, AddressOf OrdersDeleteButton_Click
            AddHandler Me.OrdersEditButton.Click, AddressOf OrdersEditButton_Click
            AddHandler Me.OrdersExportCSVButton.Click, AddressOf OrdersExportCSVButton_Click
            AddHandler Me.OrdersExportExcelButton.Click, AddressOf OrdersExportExcelButton_Click
            ' The import page URL carries the table name and is encrypted before being placed in
            ' the client script.
            OrdersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Orders"
            ' The click opens the import page in a 700 by 500 pop-up centred on the screen and
            ' returns false, so the button itself does not post back. The server-side Click
            ' handler wired below runs only if the script does not stop the click.
            OrdersImportButton.Attributes.Item("onClick") = "window.open('" & Me.Page.EncryptUrlParameter(OrdersImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500," & "top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
            AddHandler Me.OrdersImportButton.Click, AddressOf OrdersImportButton_Click
            AddHandler Me.OrdersNewButton.Click, AddressOf OrdersNewButton_Click
            AddHandler Me.OrdersPDFButton.Click, AddressOf OrdersPDFButton_Click
            AddHandler Me.OrdersRefreshButton.Click, AddressOf OrdersRefreshButton_Click
            AddHandler Me.OrdersResetButton.Click, AddressOf OrdersResetButton_Click
            AddHandler Me.OrdersWordButton.Click, AddressOf OrdersWordButton_Click
            ' The filter and search buttons are theme buttons that expose an inner Button, so the
            ' handler is attached to that inner control.
            AddHandler Me.OrdersFilterButton.Button.Click, AddressOf OrdersFilterButton_Click
            AddHandler Me.OrdersSearchButton.Button.Click, AddressOf OrdersSearchButton_Click
        End Sub


#Region "DataBinding Code"

        ''' <summary>
        ''' Fills DataSource with the rows for the current page and sets TotalRecords, which in turn
        ''' fixes TotalPages; DataBind then turns DataSource into repeater rows. PreRender calls it
        ''' when a reload is due. The where clause and sort come from the overridable
        ''' CreateWhereClause and CreateOrderBy, so a derived control can change what the grid shows
        ''' in one place, and the exports use the same two methods.
        ''' </summary>
        Public Overridable Sub LoadData()
    

            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                'The WHERE clause will be empty when displaying all records in table
                Dim wc As WhereClause = CreateWhereClause()
                ' A where clause whose RunQuery is False means no query should run. The grid is
                ' then shown empty apart from any new rows, and the record count, paging and fetch
                ' below are all skipped.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records 
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Return
                End If

                'Call OrderBy to set the sort expression in the view state.
                Dim sortOrder As OrderBy = CreateOrderBy()

                'Call GetPageSize to set the page size in the view state.
                GetPageSize()

                'Get the total number of records to be displayed.
                Me.TotalRecords = Business.OrdersTable.GetRecordCount(wc)

                'Adjusting the TotalPages property will ensure
                'the page index is maintained if possible
                If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                    ' TotalRecords was set just above, and its setter recomputed TotalPages, so
                    ' the page index can now be clamped against the new page count. With no pages
                    ' or a negative index, the first page is shown. For example, 45 matching
                    ' records at 10 per page give 5 pages, so an index of 7 left from an earlier,
                    ' wider search drops to 4.
                    Me.PageIndex = 0
                ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                    ' This branch also serves the last-page button, which sets DisplayLastPage
                    ' instead of computing the index itself; with 5 pages it yields index 4.
                    Me.PageIndex = Me.TotalPages - 1
                End If

                ' When nothing matches, an empty array is used rather than Nothing. DataBind
                ' returns early on a Nothing data source and would then skip the pagination and
                ' details-grid refresh.
                If Me.TotalRecords <= 0 Then
                    'No records matching query. Initialize an empty array of records 
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                Else
                    ' When blank rows are being added, the grid is rebuilt from the rows already
                    ' on screen instead of from the database, so what the user typed into other
                    ' rows survives. Each existing row re-reads its record and copies its current
                    ' input into it with GetUIData. Its raw UI state is saved into UIData at the
                    ' same position as its record.
                    If Me.AddNewRecord > 0 Then
                        ' append existing records to the newly added ones so that
                        ' we don't lose the unsaved data on other rows
                        Dim a As New ArrayList
                        For Each rc As OrdersTableControlRow In Me.GetRecordControls()
                            ' New rows are skipped here; AddNewRecords below collects them again
                            ' and puts them at the front.
                            If Not rc.IsNewRecord Then
                                rc.DataSource = rc.GetRecord()
                                rc.GetUIData()
                                a.Add(rc.DataSource)
                                UIData.Add(rc.PreservedUIData())
                            End If
                        Next
                        Me.DataSource = DirectCast((a.ToArray(GetType(OrdersRecord))), OrdersRecord())
                    Else
                        ' Get the records from the database
                        Me.DataSource = Business.OrdersTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
                    End If
                End If

                ' remember any new records (but not unsaved values of other fields)
                Me.AddNewRecords()
                ' The rows have been rebuilt, so a previously ticked select-all box would no
                ' longer match the row checkboxes.
                Me.OrdersToggleAll.Checked = False


            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                ' The error is re-thrown with the inner exception's message appended, so the
                ' single alert shown by PreRender carries both messages.
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try

        End Sub

        ''' <summary>
        ''' Binds everything that depends on DataSource, in an order that matters. Foreign-key
        ''' display values are pre-fetched before any row binds, then the pagination labels are set
        ''' and the repeater creates one row control per record. Each row is bound to its record,
        ''' the column and filter setters run, and the selected row is resolved. Finally the
        ''' order-details grid on the same page is reloaded and bound, so any DataBind of this
        ''' control also refreshes that grid.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the database record for each row in the table.  To do this, it calls
            ' the DataBind for each of the rows.
            '
            ' The DataBind method also sets the data source for the
            ' Repeater control and calls its DataBind method.
            '

            MyBase.DataBind()

            ' Nothing here means LoadData has not produced data; an empty array still goes through
            ' the full bind.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Customer, employee and shipper lookups are fetched for all rows at once before
            ' binding, so each row's display values come from the page's prefetched values instead
            ' of one lookup per row.
            Me.PreFetchForeignKeyValues()

            Me.BindPaginationControls()


            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then return
            ' Binding the repeater creates the row controls; each one is then bound separately
            ' below and matched to its record by position.
            rep.DataSource = Me.DataSource
            rep.DataBind()

            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As OrdersTableControlRow = CType(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
                recControl.DataSource = Me.DataSource(index)
                ' UIData runs parallel to DataSource by index, because AddNewRecords inserts new
                ' records and their UI state at the front of both lists together. A row beyond the
                ' end of UIData gets no previous input.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows queued for deferred deletion stay bound but hidden until SaveData deletes
                ' them, so a postback does not bring them back into view.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' bind controls with values from database record 
            Me.SetAuditTrailLabel()

            Me.SetCustomerIDLabel1()

            Me.SetEmployeeIDLabel1()

            Me.SetFreightLabel()

            Me.SetOrderDateLabel()

            Me.SetOrderDateLabel1()

            Me.SetOrdersSearch()

            Me.SetRequiredDateLabel()

            Me.SetShipAddressLabel()

            Me.SetShipCountryFilter()

            Me.SetShipCountryLabel()

            Me.SetShipNameLabel()

            Me.SetShippedDateLabel()

            Me.SetShipViaLabel()

            ' Setting the state of the rowbuttons

            Dim isAnyNewRecord As Boolean = True

            If (rep.Items.Count > 0) Then
                Dim recCtl As OrdersTableControlRow = CType(rep.Items(0).FindControl("OrdersTableControlRow"), OrdersTableControlRow)

                ' The remembered selection is the XML form of a KeyValue holding the row's
                ' OrderID.
                Dim selectedRowId As String = Me.GetFromSession(Me, "selectedRowID", Nothing)
                If Not (selectedRowId Is Nothing) Then

                    For Each repeaterItem As RepeaterItem In rep.Items

                        ' Builds the same XML for this row. A row whose OrderID is not set, such
                        ' as a new unsaved row, yields a key with no elements.
                        Dim recId As KeyValue = New KeyValue
                        Dim rCtl As OrdersTableControlRow = CType(repeaterItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)


                        If rCtl.GetRecord().OrderIDSpecified Then
                            recId.AddElement(OrdersTable.OrderID.InternalName, rCtl.GetRecord().OrderID.ToString())
                        End If

                        ' The stored value must also parse back into a key through XmlToKey to
                        ' count as a match.
                        If selectedRowId = recId.ToXmlString() AndAlso Not KeyValue.XmlToKey(selectedRowId) Is Nothing Then

                            isAnyNewRecord = False
                            Exit For

                        End If

                    Next

                End If


                ' With no matching row, the first row on the page is selected and its key is
                ' stored in session, so the next request compares its rows against this one.
                If (isAnyNewRecord) Then

                    Dim recId As KeyValue = New KeyValue
                    If recCtl.GetRecord().OrderIDSpecified Then
                        recId.AddElement(OrdersTable.OrderID.InternalName, recCtl.GetRecord().OrderID.ToString())
                    End If
                    Me.SaveToSession(Me, "selectedRowID", recId.ToXmlString())
                    selectedRowId = recId.ToXmlString()

                End If

                ' Marks the selected row by switching its update-panels image. The loop stops at
                ' the first match, so only one row is highlighted.
                For Each repeaterItem As RepeaterItem In rep.Items

                    Dim recId As KeyValue = New KeyValue
                    Dim rCtl As OrdersTableControlRow = CType(repeaterItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)


                    If rCtl.GetRecord().OrderIDSpecified Then
                        recId.AddElement(OrdersTable.OrderID.InternalName, rCtl.GetRecord().OrderID.ToString())
                    End If

                    If selectedRowId = recId.ToXmlString() OrElse (recId.Count = 0 AndAlso selectedRowId Is Nothing) Then

                        rCtl.OrdersRowUpdatePanelsButton.ImageUrl = "../Images/icon_updatepanels2.gif"
                        Exit For

                    End If

                Next

            Else

                ' With no rows on the page there is nothing to select, so the remembered selection
                ' is dropped and the next non-empty page falls back to its first row.
                Me.RemoveFromSession(Me, "selectedRowID")


            End If

            ' The details grid is found by its ID anywhere in the page's control tree, not just
            ' inside this control.
            Dim orderDetailsControl As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "Order_DetailsTableControl"), Order_DetailsTableControl)

            ' The details grid's filters, sort and paging are cleared when the selection fell back
            ' to the first row or the page was refreshed, so the details do not keep state from an
            ' earlier selection.
            If (isAnyNewRecord OrElse Page.IsPageRefresh) Then

                orderDetailsControl.ResetControl()

            End If

            ' The details grid is reloaded and rebound on every pass through this method, not only
            ' when the selection changed.
            orderDetailsControl.LoadData()
            orderDetailsControl.DataBind()

            ' Hook for derived controls that runs after all rows and the details grid are bound.
            Me.SetFormulaControls()

        End Sub

        ''' <summary>
        ''' Empty by default; override it to set computed control values once the grid is bound.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        End Sub


        ''' <Summary>
        ''' This routine prefetches and caches foreign key values.
        ''' </Summary>
        Public Sub PreFetchForeignKeyValues()
            ' Does nothing before LoadData has run. Each call passes one foreign-key column
            ' together with the whole page of records.
            If IsNothing(Me.DataSource) Then Return
            Page.PregetDfkaRecords(OrdersTable.CustomerID, Me.DataSource)
            Page.PregetDfkaRecords(OrdersTable.EmployeeID, Me.DataSource)
            Page.PregetDfkaRecords(OrdersTable.ShipVia, Me.DataSource)

        End Sub

        ''' <summary>
        ''' Each export handler writes a file straight into the response, which an asynchronous
        ''' partial postback cannot deliver. Registering the four buttons as postback triggers makes
        ''' them cause full postbacks. PreRender calls this on every request.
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
        ''' This method is called on the CallingControl.
        ''' </summary>
        ''' <param name="formula"></param>
        ''' <param name="dataSourceForEvaluate"></param>
        ''' <param name="format"></param>
        ''' <returns></returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' Evaluates a formula against an optional record, with this control as the calling
            ' context, and returns text. Nothing becomes an empty string, a format string sends
            ' the value through BaseFormulaUtils.Format, and anything else uses ToString. For
            ' example, a formula holding the quoted literal Audit Trail returns that text
            ' unchanged.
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
        ''' Puts the grid back to its initial filter, sort and paging state without reloading it;
        ''' the caller decides when to load. DataBind calls the details grid's ResetControl in the
        ''' same way before loading it. The sort is reloaded from session when a stored sort exists
        ''' and is otherwise replaced with an empty one, and PageIndex returns to 0.
        ''' </summary>
        Public Overridable Sub ResetControl()

            Me.ShipCountryFilter.ClearSelection()

            Me.OrderDateFromFilter.Text = ""
            Me.OrderDateToFilter.Text = ""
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
        ''' Sets the pager from PageIndex, TotalPages, PageSize and TotalRecords, so it must run
        ''' after LoadData has set them. On a single page (index 0 of 1) all four navigation buttons
        ''' are disabled. On page index 2 of 5 all four are enabled.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for OrdersTableControl pagination.

            Me.OrdersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            Me.OrdersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            ' With no pages, TotalPages - 1 is -1, which never equals PageIndex 0. Without this
            ' check, Last and Next would stay enabled on an empty grid.
            If Me.TotalPages = 0 Then
                Me.OrdersPagination.LastPage.Enabled = False
            End If


            Me.OrdersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.OrdersPagination.NextPage.Enabled = False
            End If

            Me.OrdersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

            'Bind the pagination labels.

            If Me.TotalPages > 0 Then
                ' The current page is shown one-based, and OrdersPagination_PageSizeButton_Click
                ' subtracts 1 when reading it back. An empty grid shows 0.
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
        ''' This simply calls Save on each of the records listed in the Repeater.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Walks the rows in display order. Rows queued for deferred deletion are deleted,
            ' other visible rows save themselves, and hidden rows that are not queued are left
            ' alone. DataChanged and ResetData make PreRender reload from the database, and
            ' ResetData also stops AddNewRecords from collecting the just-saved rows again.
            ' Afterwards no row control counts as new and no deletions remain queued.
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

            ' set dataChanged to true.
            Me.DataChanged = True
            Me.ResetData = True

            ' mark all records as existing records (not new)
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
            Me.DeletedRecordIds = Nothing

        End Sub


#End Region

#Region "Create OrderBy/WhereCalause Methods"

        ''' <summary>
        ''' Returns the live CurrentSortOrder object, not a copy, so a caller that changes it also
        ''' changes the grid's sort. LoadData and every export get their sort through this method.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            'Return a OrderBy corresponding to the user-selected sort order for each column which allows sorting.
            Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' Builds the WHERE clause for the grid and the exports from the filter controls' current
        ''' values: an order-date range, a search over three columns and an exact country match, all
        ''' joined with AND. A control with no value adds no condition. The table instance's shared
        ''' InnerFilter is cleared first, so a filter left there by an earlier query does not narrow
        ''' this one.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            'This CreateWhereClause is used for loading the data.
            OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.


            If Utils.MiscUtils.IsValueSelected(Me.OrderDateFromFilter) Then
                Dim tempVal As String = Utils.MiscUtils.GetSelectedValue(Me.OrderDateFromFilter, "")
                Dim date1 As DateTime = DateParser.ParseDate(tempVal,"G")
                ' The parsed date is rebuilt as its short date string plus 00:00:00, dropping any
                ' time the user entered. A from-date given with an afternoon time therefore still
                ' includes orders from the morning of that day.
                tempVal = date1.ToShortDateString() + " 00:00:00"
                wc.iAND(Business.OrdersTable.OrderDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, tempVal, False, False)
            End If
            If Utils.MiscUtils.IsValueSelected(Me.OrderDateToFilter) Then
                Dim tempVal As String = Utils.MiscUtils.GetSelectedValue(Me.OrderDateToFilter, "")
                Dim date1 As DateTime = DateParser.ParseDate(tempVal,"G")
                ' Ending the day at 23:59:59 makes the to-date inclusive. An order at 18:00 on the
                ' to-date passes the less-or-equal test, which it would fail if the bare date,
                ' meaning midnight, were compared.
                tempVal = date1.ToShortDateString() + " 23:59:59"
                wc.iAND(Business.OrdersTable.OrderDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, tempVal, False, False)
            End If
            If Utils.MiscUtils.IsValueSelected(Me.OrdersSearch) Then
                ' Strip a leading or trailing "..." from the search string.
                If (Me.OrdersSearch.Text.StartsWith("...")) Then
                    ' Suggestion text may carry a leading or trailing ellipsis when
                    ' FormatSuggestions truncated it. The dots are stripped and written back into
                    ' the box, so picking ...New Delhi searches for New Delhi.
                    Me.OrdersSearch.Text = Me.OrdersSearch.Text.Substring(3, (Me.OrdersSearch.Text.Length - 3))
                End If
                If (Me.OrdersSearch.Text.EndsWith("...")) Then
                    Me.OrdersSearch.Text = Me.OrdersSearch.Text.Substring(0, (Me.OrdersSearch.Text.Length - 3))
                End If
                Dim formatedSearchValue As String = Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch))
                If (Utils.MiscUtils.IsValueSelected(Me.OrdersSearch)) Then
                    Dim search As New WhereClause
                    ' The three Contains tests are OR-ed into one sub-clause and then AND-ed with
                    ' the date and country conditions. A row must match the search in at least one
                    ' of postal code, customer or employee and also pass every other filter. The
                    ' session copy of the search box is passed as the fallback argument of
                    ' GetSelectedValue.
                    search.iOR(Business.OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    search.iOR(Business.OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    search.iOR(Business.OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
                    wc.iAND(search)
                End If
            End If


            If Utils.MiscUtils.IsValueSelected(Me.ShipCountryFilter) Then
                ' Country is an exact match on the selected item's value, unlike the substring
                ' search above.
                wc.iAND(Business.OrdersTable.ShipCountry, BaseFilter.ComparisonOperator.EqualsTo, Utils.MiscUtils.GetSelectedValue(Me.ShipCountryFilter, Me.GetFromSession(Me.ShipCountryFilter)), False, False)
            End If


            Return wc
        End Function

        ''' <summary>
        ''' Variant used for autocomplete. The date and country conditions come from the session
        ''' copies that SaveControlsToSession_Ajax writes during Load, and the search text comes in
        ''' as a parameter. The session keys combine the session ID, the app-relative page path
        ''' saved in session, and the filter name with an _Ajax suffix.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ' Create a where clause for the filter OrdersFilterButton.
            ' It is called by the GetAutoCompletionList method defined in the AutoComplete TextBox.
            ' The filter values are read from the session, where the Load event saved them.
            Business.OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
            Dim OrderDateFromFilterSelectedValue As String
            OrderDateFromFilterSelectedValue = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "OrderDateFromFilter_Ajax"))
            If (Utils.MiscUtils.IsValueSelected(OrderDateFromFilterSelectedValue)) Then

                Dim date1 As DateTime = DateParser.ParseDate(OrderDateFromFilterSelectedValue, "G")
                OrderDateFromFilterSelectedValue = date1.ToShortDateString() & " 00:00:00"

                wc.iAND(OrdersTable.OrderDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, OrderDateFromFilterSelectedValue, False, False)
            End If

            Dim OrderDateToFilterSelectedValue As String
            OrderDateToFilterSelectedValue = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "OrderDateToFilter_Ajax"))
            If (Utils.MiscUtils.IsValueSelected(OrderDateToFilterSelectedValue)) Then
                Dim date1 As DateTime = DateParser.ParseDate(OrderDateToFilterSelectedValue,"G")
                OrderDateToFilterSelectedValue = date1.ToShortDateString() & " 23:59:59"
                wc.iAND(OrdersTable.OrderDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, OrderDateToFilterSelectedValue, False, False)
            End If
            ' The search text is applied only when the request names the OrdersSearch box; any
            ' other control name leaves the clause with just the date and country conditions.
            If ((Utils.MiscUtils.IsValueSelected(searchText)) And fromSearchControl = "OrdersSearch") Then
                Dim formatedSearchValue As String = searchText

                ' Strip the '...'
                If (searchText.StartsWith("...")) Then
                    formatedSearchValue = searchText.Substring(3, (searchText.Length - 3))
                End If
                If (formatedSearchValue.EndsWith("...")) Then
                    formatedSearchValue = formatedSearchValue.Substring(0, (formatedSearchValue.Length - 3))
                End If
                    ' Unlike the control-based overload, this one trims the value after stripping
                    ' the dots, so the suggestion ... Delhi searches for Delhi rather than for
                    ' text with a leading space.
                    formatedSearchValue = formatedSearchValue.Trim()

                If (Utils.MiscUtils.IsValueSelected(formatedSearchValue)) Then
                    Dim search As New WhereClause
                    ' In the words-starting mode each column gets two tests: the value at the very
                    ' start of the column, or the value prefixed with the separator pattern passed
                    ' in, anywhere inside. Any other mode uses one plain substring test per
                    ' column. GetAutoCompletionList_OrdersSearch passes the words-starting mode.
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

            Dim ShipCountrySelectedValue As String
            ShipCountrySelectedValue = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "ShipCountryFilter_Ajax"))
            If (Utils.MiscUtils.IsValueSelected(ShipCountrySelectedValue)) Then
                wc.iAND(OrdersTable.ShipCountry, BaseFilter.ComparisonOperator.EqualsTo, ShipCountrySelectedValue, False, False)
            End If
            Return wc
        End Function
#End Region

#Region "Autocomplete Methods"

        ''' <summary>
        ''' Search iteratively for suggestions 
        ''' </summary>
        ''' <remarks>
        ''' The function fetches matching records 100 at a time and collects the suggestions found in the
        ''' search columns. It stops when count suggestions have been found, when fewer than 100 records
        ''' are returned, or after 5 queries.
        ''' </remarks>
        ''' <param name="prefixText">Search string. </param>
        ''' <param name="count" Type="Integer">Max number of suggestion required. </param>
        ''' <returns> The returned value should correspond to the list of suggestions to be displayed. </returns>

        Public Overridable Function GetAutoCompletionList_OrdersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
            ' Collects up to count suggestions for the search box. It queries matching orders 100
            ' at a time, using the loop counter as the page index, and for each record tries the
            ' postal code, then the customer, then the employee. The loop ends when count
            ' suggestions exist, after five pages (500 records), or when a page comes back short.
            ' With count 10, 250 matching records and fewer than 10 distinct suggestions, pages 0,
            ' 1 and 2 are read, and the third page, holding 50 records, ends the loop.
            Dim resultList As New ArrayList
            Dim iCountOuter As Integer = 0
            Dim wc As WhereClause = New WhereClause()
            Dim rowColl As New ArrayList
            Dim recList() As OrdersRecord

            iCountOuter = 0

            ' If count is not exceeded and number of iterations are below 5 then this loop keeps executing the query to fetch 100 records per iteration.
            wc = CreateWhereClause(prefixText, "OrdersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
            While resultList.Count < count AndAlso iCountOuter < 5
                ' The count of records fetched per query.  

                recList = Business.OrdersTable.GetRecords(wc, Nothing, iCountOuter, 100) ' get 100 records
                'Set the important variables.
                Dim rec As OrdersRecord = Nothing
                Dim resultItem As String = ""

                If Not (recList Is Nothing) Then
                    For Each rec In recList
                        ' Checked per record, so the list does not grow past count even partway
                        ' through a page.
                        If resultList.Count >= count Then
                            Exit For
                        End If
                        resultItem = rec.Format(OrdersTable.ShipPostalCode)
                        Dim flag As Boolean
                        If Not (resultItem Is Nothing) Then
                            ' A cheap case-insensitive, culture-aware substring test runs before
                            ' FormatSuggestions, which applies the stricter word-start rule and
                            ' may still reject the value.
                            If resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                                flag = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                                If flag Then
                                    ' A column produced a new suggestion, so the other columns of
                                    ' this record are not examined. If the value was rejected or
                                    ' was a duplicate, the next column is tried.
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
                ' Fewer than 100 rows means this was the last page of matches, so another query
                ' would bring nothing new.
                If recList.Length < 100 Then
                    Exit While 'If number of  records fetched are less than 100 we dont want to execute another query.
                End If
                iCountOuter = iCountOuter + 1 ' Increment the outer while loop counter.
            End While
            ' Suggestions are sorted alphabetically in their stored form, quotes included.
            resultList.Sort()
            Dim strList() As String
            ' With no suggestions, ReDim to -1 produces an empty array, so the caller gets zero
            ' items rather than Nothing.
            ReDim strList(resultList.Count - 1)
            Array.Copy(resultList.ToArray(), strList, resultList.Count)
            Return strList
        End Function

        ''' <summary>
        ''' Returns a match that start with first word beginning with the searchstring or starts with subsequent words found in the searched string
        ''' For e.g. if you search "Del" it will match with "Delhi" and then with "New Delhi" and then with any word that contains a word beginning with "Del"
        ''' </summary>
        ''' <param name="prefixText"></param>
        ''' <param name="resultItem"></param>
        ''' <param name="columnLength"></param>
        ''' <param name="AutoTypeAheadDisplayFoundText"></param>
        ''' <param name="autoTypeAheadSearch"></param>
        ''' <param name="AutoTypeAheadWordSeparators"></param>
        ''' <param name="resultList"></param>
        ''' <returns>Boolean indicating whether to coninue with the CreateAutoCompleteRow or not</returns>
        ''' <remarks></remarks>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            'Finding the position of first occurence of the Searchstring (PrefixText) into the resultItem.
            Dim searchIndex As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))

            'Declaring the variables
            Dim wordStartPosition As Integer
            ' searchIndex, computed just above, is the first case-insensitive occurrence of the
            ' prefix. The code below may move it to the start of a word that begins with the
            ' prefix and decides whether the value qualifies. It then cuts a display window of at
            ' most columnLength characters around the match and adds the quoted result to
            ' resultList unless it is already there. The method returns True only when something
            ' was added.
            Dim wordEndPosition As Integer
            Dim wordPosition As Integer
            Dim searchResult As String = ""
            Dim matchIsAtWordBeginning As Boolean = False
            Dim addSuggestion As Boolean = False
            Dim filteredResult As Boolean = False

            ' In the words-starting mode, a match that is not at position 0 must start a word. The
            ' first regex looks, case-insensitively, for a separator character followed by the
            ' prefix. For New Delhi and del it finds the space at index 3, so searchIndex becomes
            ' 3 and the match counts. For Adelaide and del neither regex matches, searchIndex
            ' stays 1 and the value is rejected below.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And searchIndex <> 0) Then
                Dim expression As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If expression.IsMatch(resultItem) Then
                    searchIndex = expression.Match(resultItem).Index
                    matchIsAtWordBeginning = True
                End If
                ' When the index found is not a space, a second pattern that allows non-space text
                ' before the separator is tried. Its match start, which is the start of that whole
                ' non-space run, becomes searchIndex; for St.Delhi and del that is index 0.
                If resultItem(searchIndex).ToString() <> " " Then
                    Dim wordStartExp As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordStartExp.IsMatch(resultItem) Then
                        searchIndex = wordStartExp.Match(resultItem).Index
                        matchIsAtWordBeginning = True
                    End If
                End If
            End If

            ' A value qualifies when the prefix starts it, when the prefix starts a later word, or
            ' when the mode is anywhere-in-string; otherwise nothing is added and False is
            ' returned. The calls in this file reach only the at-beginning display branch.
            If searchIndex = 0 Or matchIsAtWordBeginning Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then 'Display name starting from the first occurence of the searchstring in the resultItem 
                    Dim anywhereWordRegex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If anywhereWordRegex.IsMatch(resultItem) Then
                            searchIndex = anywhereWordRegex.Match(resultItem).Index
                            matchIsAtWordBeginning = True
                        End If
                    End If

                    ' At-beginning display shows the text from searchIndex onward, fitted to
                    ' columnLength with ellipses. With columnLength 50, New Delhi at index 3
                    ' becomes ... Delhi, with the kept space. An 80-character value matching at 0
                    ' becomes its first 47 characters plus ..., and one matching at 10 becomes ...
                    ' plus 44 characters plus ...; both results are exactly 50 characters long.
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
                    ' In-middle display keeps a window of columnLength characters with the match
                    ' roughly centred, padding being half the width, so 25 for 50. Short values
                    ' are shown whole, and matches near either end pin the window to that end.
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
                    ' At-end display extends the match to the next whitespace after it, or to the
                    ' end of the value, and shows the text up to there. When that is longer than
                    ' columnLength, it is trimmed from the left with an ellipsis.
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

                ' Multi-line values are cut back to the line that holds the match. The prefix is
                ' located again in the display text, then everything from the first line break
                ' after it is dropped, keeping a trailing ellipsis if one was there.
                Dim resultItemSearchStringIndex As Integer = searchResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                'Now cut off any 'CrLf' and anything to the right (if any) of first 'CrLf' 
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

                'now cut off any 'CrLf' and anything to the left(if any) of last 'CrLf'
                Dim lastCrLfFromSearchString As Integer = -1
                ' RightToLeft makes the search run backwards from the prefix position, so it finds
                ' the last line break before the match. The text up to and including that break is
                ' dropped and a leading ellipsis is kept: a display text of an ellipsis, a first
                ' line, a break and then Delhi Road becomes ...Delhi Road.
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
                ' Suggestions are stored wrapped in double quotes, and the duplicate check uses
                ' that quoted form, so a value shared by many orders is listed once.
                If searchResult IsNot Nothing AndAlso Not resultList.Contains("""" & searchResult & """") Then
                    resultList.Add("""" & searchResult & """")
                    filteredResult = True
                End If
            End If
            Return filteredResult
        End Function

#End Region

        Protected Overridable Sub GetPageSize()
            ' Retrieve the PageSize and PageIndex parameters. These override the default values

            If OrdersPagination.PageSize.Text.Trim() <> "" Then
                Try
                Catch ex As Exception
                    ' Ignore Invalid page size passed
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Puts rows that are not yet saved at the front of DataSource, with their UI state at the
        ''' front of UIData in the same order. Unless ResetData is set, each visible new row on
        ''' screen is turned back into an OrdersRecord by parsing every non-empty input box. Then
        ''' AddNewRecord blank records are inserted ahead of those. With 10 fetched records, 2
        ''' unsaved rows and AddNewRecord 1, DataSource ends as the blank record, the two unsaved
        ''' rows, then the 10 fetched ones.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then return
                Dim repItem As System.Web.UI.WebControls.RepeaterItem
                For Each repItem In rep.Items
                    ' Loop through all rows in the table and collect the new records.
                    Dim recControl As OrdersTableControlRow = CType(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)

                    ' Rows hidden by a deferred delete are dropped here, which is how an unsaved
                    ' new row is discarded without any database call.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

                        Dim rec As OrdersRecord = New OrdersRecord()

                        ' Empty boxes are skipped, so Parse only sees text the user entered.
                        If recControl.CreatedOn.Text <> "" Then
                            rec.Parse(recControl.CreatedOn.Text, OrdersTable.CreatedOn)
                        End If
                        If recControl.CustomerID.Text <> "" Then
                            rec.Parse(recControl.CustomerID.Text, OrdersTable.CustomerID)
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
                        If recControl.ShipName.Text <> "" Then
                            rec.Parse(recControl.ShipName.Text, OrdersTable.ShipName)
                        End If
                        If recControl.ShippedDate.Text <> "" Then
                            rec.Parse(recControl.ShippedDate.Text, OrdersTable.ShippedDate)
                        End If
                        If recControl.ShipVia.Text <> "" Then
                            rec.Parse(recControl.ShipVia.Text, OrdersTable.ShipVia)
                        End If
                        If recControl.UpdatedOn.Text <> "" Then
                            rec.Parse(recControl.UpdatedOn.Text, OrdersTable.UpdatedOn)
                        End If
                        ' Captured in the same order as newRecordList, so the two lists stay
                        ' aligned.
                        newUIDataList.Add(recControl.PreservedUIData())

                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            For index As Integer = 1 To Me.AddNewRecord
                ' Inserting at index 0 one at a time places the blank records ahead of the
                ' collected unsaved rows.
                newRecordList.Insert(0, New OrdersRecord())
                ' newUIDataList is expected to be in the same order as newRecordList.
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Cleared so that a later call does not add the same blank rows again.
            Me.AddNewRecord = 0

            'Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' The existing records follow the new ones.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(OrdersRecord)), OrdersRecord())
            End If

            ' Add the existing UI data corresponding to each record.
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

#Region "Helper Functions"
        ' <summary>
        ' Add to the deleted record list.
        ' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControlRow)
            ' Queues a saved row for deletion at the next SaveData. New rows are ignored because
            ' they have nothing in the database and are discarded by being hidden. IDs are kept as
            ' bracketed entries separated by commas, for example [12],[31].
            If rec.IsNewRecord() Then
                Return
            End If

            If Me.DeletedRecordIds IsNot Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds += ","
            End If

            Me.DeletedRecordIds += "[" & rec.RecordUniqueId & "]"
        End Sub

        ' <summary>
        ' Checks to see if the record is in the deleted list.
        ' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If

            ' The brackets make the test match whole IDs: looking for [12] does not hit the entry
            ' [123], which a plain substring test on 12 would.
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ' <summary>
        ' This property stores a comma-delimmitted list of deleted records that is stored across post-backs.
        ' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        ''' <summary>
        ''' Kept across postbacks through view state and across redirects through session. Nothing
        ''' or a blank string means no deletions are pending.
        ''' </summary>
        Private _DeletedRecordIds As String

#End Region 'Helper Functions


#Region "Set Formula Control property Methods"


#Region "Page Level"


        'The following methods set the control properties as defined in the Formulas section.


        Public Overridable Sub SetAuditTrailLabel()
            ' The formula is a quoted string literal, so the label shows that text.
            Me.AuditTrailLabel.Text = EvaluateFormula("""Audit Trail""")
        End Sub

#End Region ' Page Level

#Region "Table Column Level"

        ' The Table level controls can be used to set control proporties at a column
        '  access level.  this is where you can control the visible, enable, and other
        '  properties for the column.  This is not for row level actions, but the entier
        '  columne for all the rows in the table.


        Public Overridable Sub SetCustomerIDLabel1()
        End Sub

        ''' <summary>
        ''' Like the other column-level setters around it, an empty hook that DataBind calls after
        ''' the rows are bound; override it to change a column header for all rows.
        ''' </summary>
        Public Overridable Sub SetEmployeeIDLabel1()
        End Sub

        Public Overridable Sub SetFreightLabel()
        End Sub

        Public Overridable Sub SetOrderDateLabel()
        End Sub

        Public Overridable Sub SetOrderDateLabel1()
        End Sub

        Public Overridable Sub SetRequiredDateLabel()
        End Sub

        Public Overridable Sub SetShipAddressLabel()
        End Sub

        Public Overridable Sub SetShipCountryLabel()
        End Sub

        Public Overridable Sub SetShipNameLabel()
        End Sub

        Public Overridable Sub SetShippedDateLabel()
        End Sub

        Public Overridable Sub SetShipViaLabel()
        End Sub

#End Region  'Table Level


#Region "Filter Forms"


        ''' <summary>
        ''' Empty hook that DataBind calls for the search box.
        ''' </summary>
        Public Overridable Sub SetOrdersSearch()
        End Sub


#End Region 'Filter Forms


#Region "Column Filters"

        ''' <summary>
        ''' Rebuilt on every DataBind so the list reflects current data. The selection is taken from
        ''' the control, with the session copy as fallback, and at most 500 values are loaded.
        ''' </summary>
        Public Overridable Sub SetShipCountryFilter()

            Me.PopulateShipCountryFilter(Utils.MiscUtils.GetSelectedValue(Me.ShipCountryFilter, Me.GetFromSession(Me.ShipCountryFilter)), 500)
        End Sub

        ''' <summary>
        ''' Clears the list and puts the localized All entry, with value --ANY--, first. It then
        ''' adds up to maxItems ShipCountry values in ascending order from GetValues and reselects
        ''' selectedValue. Non-boolean values are shown formatted but keep the raw value, so the
        ''' filter compares against stored data rather than display text.
        ''' </summary>
        Protected Overridable Sub PopulateShipCountryFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
            Me.ShipCountryFilter.Items.Clear()

            Dim wc As WhereClause = Me.CreateWhereClause_ShipCountryFilter()
            Dim sortOrder As OrderBy = New OrderBy(False, True)
            sortOrder.Add(OrdersTable.ShipCountry, OrderByItem.OrderDir.Asc)
            Me.ShipCountryFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
            Dim values() As String = Business.OrdersTable.GetValues(OrdersTable.ShipCountry, wc, sortOrder, maxItems)
            Dim itemValue As String
            For Each itemValue In values
                ' Create the item and add to the list.
                Dim fvalue As String
                If OrdersTable.ShipCountry.IsColumnValueTypeBoolean Then
                    fvalue = itemValue
                Else
                    fvalue = OrdersTable.ShipCountry.Format(itemValue)
                End If
                Dim item As ListItem = New ListItem(fvalue, itemValue)
                Me.ShipCountryFilter.Items.Add(item)
            Next

            Utils.MiscUtils.SetSelectedValue(Me.ShipCountryFilter, selectedValue)
        End Sub

        ''' <summary>
        ''' No conditions are added, so the list offers countries from all orders, not only those
        ''' passing the current date or search filters. Adding this control's own value here would
        ''' shrink the list to the selected country.
        ''' </summary>
        Public Overridable Function CreateWhereClause_ShipCountryFilter() As WhereClause
            ' Create a where clause for the filter ShipCountryFilter.
            ' This function is called by the SetShipCountryFilter method to load the items
            ' in the selection list.
            Dim wc As WhereClause = New WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            'This is the clause defined at design time.
            'The WHERE clause defined below will be used 
            'in retrieving the items for the ShipCountryFilter selection.
            ' Create a WhereClause that will be used to get the possible values for this control.
            ' If this control is dependent on other filter/search controls for its values, then add those
            ' conditions to this where clause.  However, DO NOT add this control's value to the where clause.
            ' If this control is dependent on another filter which itself is dependent on this control's
            ' value, then make sure to ignore that dependents filter value as well.
            Return wc
        End Function

#End Region  'Column Filters

#End Region ' Set Fomula properties Methods


#Region "Control Event Functions"

        ''' <summary>
        ''' The control's reload point. Button and header handlers, which ASP.NET raises before
        ''' PreRender, only set DataChanged or ResetData, and this method then runs LoadData and
        ''' DataBind once inside a transaction. The reload is skipped when a handler set
        ''' ErrorOnPage, so the grid keeps what was on screen next to the alert. Any exception
        ''' becomes a client alert, and EndTransaction runs in Finally either way.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Handling this method allows you to catch the page PreRender event in your base class control. 
            ' If you handle this method, then you should call 
            ' DbUtils.StartTransaction() 
            ' and finally DbUtils.EndTransaction() to setup and close your database connection.

            Try
                DbUtils.StartTransaction()

                ' RegisterPostbacks
                Me.RegisterPostback()

                ' A page refresh also forces a reload, so the grid shows the current database
                ' state.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data again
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
        ''' Writes the state that Control_Init restores after a redirect: the four filter values,
        ''' the sort as XML, the page index and size, and the pending deletions. The base
        ''' implementation runs first.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter, sort and pagination state.
            Me.SaveToSession(Me.OrderDateFromFilter, Me.OrderDateFromFilter.Text)
            Me.SaveToSession(Me.OrderDateToFilter, Me.OrderDateToFilter.Text)
            Me.SaveToSession(Me.OrdersSearch, Me.OrdersSearch.Text)
            Me.SaveToSession(Me.ShipCountryFilter, Me.ShipCountryFilter.SelectedValue)
            
            ' The sort is skipped while it is Nothing, and Init then falls back to an empty
            ' OrderBy.
            If (Not (Me.CurrentSortOrder) Is Nothing) Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
       
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ''' <summary>
        ''' Called on every Load, unlike SaveControlsToSession. The page's app-relative path stored
        ''' here is what the autocomplete overload of CreateWhereClause uses to build its session
        ''' keys.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
			' Save filter and search controls to the session
            Me.SaveToSession("OrderDateFromFilter_Ajax", Me.OrderDateFromFilter.Text)
            Me.SaveToSession("OrderDateToFilter_Ajax", Me.OrderDateToFilter.Text)
            Me.SaveToSession("OrdersSearch_Ajax", Me.OrdersSearch.Text)
            Me.SaveToSession("ShipCountryFilter_Ajax", Me.ShipCountryFilter.SelectedValue)
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' Removes each key that SaveControlsToSession writes; the Ajax copies are not removed
        ''' here.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
	
            Me.RemoveFromSession(Me.OrderDateFromFilter)
            Me.RemoveFromSession(Me.OrderDateToFilter)
            Me.RemoveFromSession(Me.OrdersSearch)
            Me.RemoveFromSession(Me.ShipCountryFilter)
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Runs on postback after Init, so the sort and paging restored here replace the session or
        ''' default values set in Control_Init. An empty or missing sort string yields a new empty
        ''' OrderBy. SaveViewState stores page index and size as integers, and they are read back
        ''' through a string conversion and CInt.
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

            ' Nothing when the previous response had no pending deletions.
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)

        End Sub

        ''' <summary>
        ''' The values go into ViewState before the base call, which is the call that saves the
        ''' state bag, so they are included in the page's view state.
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
        ' The following are event handlers for button and link events.
        ' They are wired up with AddHandler in the Load event.


        ' Pagination events

        Public Overridable Sub OrdersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                ' Setting the page only records the request; PreRender reloads because DataChanged
                ' is set.
                Me.PageIndex = 0
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)


            Finally
            End Try

        End Sub

        Public Overridable Sub OrdersPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                ' Setting DisplayLastPage to true will cause the pagination logic
                ' to automatically go to the last page.
                Me.DisplayLastPage = True
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)


            Finally
            End Try

        End Sub

        Public Overridable Sub OrdersPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                ' No upper bound here, because LoadData clamps an index past the end: index 4 of 5
                ' pages becomes 5 and is then set back to 4.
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
                ' Both boxes are parsed as integers. Text such as abc throws, the alert is shown,
                ' and ErrorOnPage stops PreRender from reloading even though DataChanged was
                ' already set. Entering size 25 and page 3 gives PageSize 25 and the zero-based
                ' PageIndex 2.
                Me.DataChanged = True
                Me.PageSize = Integer.Parse(Me.OrdersPagination.PageSize.Text)
                Me.PageIndex = Integer.Parse(Me.OrdersPagination.CurrentPage.Text) - 1

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)


            Finally
            End Try

        End Sub

        Public Overridable Sub OrdersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                ' On the first page nothing changes and no reload is requested.
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = True
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)


            Finally
            End Try

        End Sub
        ' Header events

        Public Overridable Sub CustomerIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)

            ' A header click on a column that is not in the sort replaces the whole sort with that
            ' column in ascending order, and clicking it again flips the direction. The other
            ' header handlers follow the same rule. Clicking Freight twice gives ascending then
            ' descending, and a following click on Order Date drops Freight and sorts ascending by
            ' order date.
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
        Public Overridable Sub OrderDateLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.OrderDate)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.OrderDate, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True

        End Sub
        Public Overridable Sub RequiredDateLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.RequiredDate)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.RequiredDate, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True

        End Sub
        Public Overridable Sub ShipNameLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.ShipName)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.ShipName, OrderByItem.OrderDir.Asc)
            Else
                all.Reverse()
            End If
            Me.DataChanged = True

        End Sub
        Public Overridable Sub ShippedDateLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

            Dim all As OrderByItem = Me.CurrentSortOrder.Find(Business.OrdersTable.ShippedDate)
            If (all Is Nothing) Then
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(Business.OrdersTable.ShippedDate, OrderByItem.OrderDir.Asc)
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
        ''' The {PK} placeholder is filled through this control's ModifyRedirectUrl, which hands the
        ''' URL to the page together with this control. EvaluateExpressions on this control throws
        ''' the no-record-selected message when no row is ticked and the URL contains a brace. That
        ''' error is rolled back, shown as an alert, and blocks the redirect. The page's own
        ''' ModifyRedirectUrl then handles page-level expressions.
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
                ' Upon error, rollback the transaction
                Me.Page.RollBackTransaction(sender)
                okToRedirect = False
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            ' The redirect sits after the Try block, so the transaction is already closed. The
            ' ThreadAbortException that Response.Redirect raises when it ends the response is
            ' therefore not reported as an error. ShouldSaveControlsToSession is set before
            ' leaving the page.
            If okToRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf (Not (msg) Is Nothing) AndAlso Not (okToRedirect) Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If

        End Sub

        ''' <summary>
        ''' Deletes the ticked rows immediately inside a transaction. A page refresh, which
        ''' resubmits the earlier post, skips the delete so the same rows are not deleted twice.
        ''' With no row ticked, DeleteSelectedRecords throws, the transaction is rolled back and the
        ''' message is shown.
        ''' </summary>
        Public Overridable Sub OrdersDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction()

                ' Delete all selected records and their children. (using DeleteSelectedRecords)
                ' or defer the deletion to the page (using DeleteSelectedRecords(true))
                If Not Me.Page.IsPageRefresh Then
                    Me.DeleteSelectedRecords(False)
                End If
                Me.Page.CommitTransaction(sender)

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        Public Overridable Sub OrdersEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            ' Same flow as the copy button but to the edit page; the {PK} placeholder needs a
            ' ticked row.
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
                ' Upon error, rollback the transaction
                Me.Page.RollBackTransaction(sender)
                okToRedirect = False
                ' Report the error message to the end user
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

        Public Overridable Sub OrdersExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction()
                ' Exports every row that passes the grid's current filters, in its current sort,
                ' not just the visible page. The column array fixes which fields are written and
                ' in what order.
                Dim wc As WhereClause = CreateWhereClause()
                Dim orders As OrderBy = Nothing

                orders = CreateOrderBy()

                Dim columns() As BaseColumn = {OrdersTable.CustomerID, OrdersTable.EmployeeID, OrdersTable.OrderDate, OrdersTable.RequiredDate, OrdersTable.ShippedDate, OrdersTable.ShipVia, OrdersTable.Freight, OrdersTable.ShipName, OrdersTable.CreatedOn, OrdersTable.UpdatedOn, Nothing}

                Dim export As New ExportDataToCSV(OrdersTable.Instance, wc, orders, columns)

                ' invoking export will transfer records in Orders table to CSV file.
                export.Export(Me.Page.Response)
                Me.Page.CommitTransaction(sender)

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        Public Overridable Sub OrdersExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction()
                Dim wc As WhereClause = CreateWhereClause()
                Dim orders As OrderBy = Nothing

                orders = CreateOrderBy()

                ' Each column carries an Excel number format. The Freight format shows negatives
                ' in parentheses, so -12.5 appears as ($12.50).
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
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        Public Overridable Sub OrdersImportButton_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)

            'Button click event generated by the Import CSV Button
            Try
                DbUtils.StartTransaction()
                ' Nothing is imported here. The client script opens the import page in a pop-up
                ' and cancels the postback, so this only opens and commits a transaction if the
                ' click does reach the server.
                Me.Page.CommitTransaction(sender)

            Catch ex As Exception
                'Upon error report the error message to the user.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub
        Public Overridable Sub OrdersNewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            ' Unlike the copy and edit URLs, this one has no braces, so EvaluateExpressions does
            ' not demand a ticked row.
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
                ' Upon error, rollback the transaction
                Me.Page.RollBackTransaction(sender)
                okToRedirect = False
                ' Report the error message to the end user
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
        ''' Builds a PDF of every matching order from a report template located next to the page,
        ''' using the same filter and sort as the grid, and sends it as an attachment named after
        ''' the title, here Orders.pdf.
        ''' </summary>
        Public Overridable Sub OrdersPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction()

                Dim report As New PDFReport

                'The report format can be changed by modifying the RTF file.
                report.SpecificReportFileName = Me.Page.Server.MapPath("ShowOrdersDetailTableBelow.OrdersPDFButton.report")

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

                ' Records are fetched 5000 at a time with iCount as the page index, which advances
                ' after each non-empty batch. With 12000 matching orders, batches 0, 1 and 2 bring
                ' 5000, 5000 and 2000 rows, and numRows reaching 12000 ends the loop. A where
                ' clause whose RunQuery is False writes no rows and stops after the first pass.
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

                            ' Write the data from the table.
                            report.WriteRow()
                        Next
                        iCount = iCount + 1
                        numRows += records.Length
                    End If
                Loop While records IsNot Nothing AndAlso (numRows < totalRows) AndAlso wc.RunQuery
                ' The report is closed before its bytes are taken for the response.
                report.Close()
                Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title + ".pdf", report.ReportInByteArray, 0, True)
                Me.Page.CommitTransaction(sender)

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        Protected Overridable Sub ShipCountryFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub


        Public Overridable Sub OrdersRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                ' Discards pending changes in both grids. ResetData makes PreRender reload and
                ' stops AddNewRecords from collecting unsaved new rows. Clearing DeletedRecordIds
                ' in session and in memory brings back rows hidden by deferred deletes.
                Dim OrderDetailsControl As Order_DetailsTableControl = CType(Me.Page.FindControlRecursively("Order_DetailsTableControl"), Order_DetailsTableControl)
                OrderDetailsControl.ResetData = True
                OrderDetailsControl.RemoveFromSession(OrderDetailsControl, "DeletedRecordIds")
                OrderDetailsControl.DeletedRecordIds = Nothing

                ' This grid is looked up by its ID, like the details grid, rather than through Me;
                ' the flags are set on whichever control carries that ID.
                Dim OrdersControl As OrdersTableControl = CType(Me.Page.FindControlRecursively("OrdersTableControl"), OrdersTableControl)
                OrdersControl.ResetData = True
                OrdersControl.RemoveFromSession(OrdersControl, "DeletedRecordIds")
                OrdersControl.DeletedRecordIds = Nothing
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Reset the filters and the sort order of the table and set DataChanged to true
        ''' </summary>
        ''' <param name="sender">Reset Button</param>
        ''' <param name="args">Event Args</param>
        Public Overridable Sub OrdersResetButton_Click(ByVal Sender As Object, ByVal args As ImageClickEventArgs) 

            ' Clears the filters and sort in the same way as ResetControl but leaves PageIndex as
            ' it was; LoadData clamps it if the new result has fewer pages.
            Try

                ' Reset Filter Controls
                Me.ShipCountryFilter.ClearSelection()


                Me.OrderDateFromFilter.Text = ""
				Me.OrderDateToFilter.Text = ""
                Me.OrdersSearch.Text = ""

                'Set the Current Sort Order
                Me.CurrentSortOrder.Reset()
                If Me.InSession(Me, "Order_By") Then
                    Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(true, true)
                End If

                'Set DataChanged to True
                ' assures that table data is reloaded from the database
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Same batching and columns as the PDF export, but filled into its own Word template and
        ''' sent as Orders.doc.
        ''' </summary>
        Public Overridable Sub OrdersWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction()
                Dim report As New WordReport

                'The report format can be changed by modifying the RTF file.
                report.SpecificReportFileName = Me.Page.Server.MapPath("ShowOrdersDetailTableBelow.OrdersWordButton.word")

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

                            ' Write the data from the table.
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
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        Public Overridable Sub OrdersFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try
                ' The filter values are not read here; CreateWhereClause reads them from the
                ' controls during the PreRender reload.
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)


            Finally
            End Try

        End Sub

        Public Overridable Sub OrdersSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try
                ' As with the filter button, the search text is read later by CreateWhereClause
                ' during the reload.
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)


            Finally
            End Try

        End Sub
#End Region ' Event Handlers


#Region "Properties"

        ''' <summary>
        ''' Preserved input for each row, kept parallel to DataSource by index. LoadData and
        ''' AddNewRecords fill it, and DataBind hands each entry to its row.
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


        ''' <summary>
        ''' Rows per page. It is set from session, view state or the page-size button, and the
        ''' TotalRecords setter reads it.
        ''' </summary>
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get

            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        End Property
        Private _PageSize As Integer

        ''' <summary>
        ''' Zero-based page number. Handlers may push it out of range, and LoadData clamps it.
        ''' </summary>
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
                ' Setting the record count also derives the page count: 45 records at 10 per page
                ' give Ceiling(4.5) = 5 pages, and 0 records give 0. With a page size of 0, the
                ' old page count is left unchanged.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CType(value, Double) / CType(Me.PageSize, Double)))
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Private _TotalRecords As Integer

        ''' <summary>
        ''' Normally set through TotalRecords; BindPaginationControls and LoadData read it.
        ''' </summary>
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
        ''' LoadData reads this flag to jump to the last page once the count is known.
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

        ''' <summary>
        ''' Set by handlers to ask PreRender for a reload. It is a per-request field and is not kept
        ''' in view state.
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

        ' Public Property SetField to cause the OrdersTableControl
        '  to re-load its data

        Public Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        ''' <summary>
        ''' Besides forcing the PreRender reload, ResetData makes AddNewRecords ignore unsaved new
        ''' rows on screen.
        ''' </summary>
        Private _ResetData As Boolean = False

        ' Public Property SetField to cause the OrdersTableControl
        '  to add new records to the list

        Public Property AddNewRecord() As Integer
            Get
                Return Me._AddNewRecord
            End Get
            Set(ByVal value As Integer)
                Me._AddNewRecord = value
            End Set
        End Property
        ''' <summary>
        ''' Number of blank rows to add on the next LoadData; AddNewRecords adds them and sets this
        ''' back to 0.
        ''' </summary>
        Private _AddNewRecord As Integer = 0

        ''' <summary>
        ''' The live sort. Header clicks change it in place, and it is saved as XML to view state
        ''' and to session.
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
        ''' Records for the current page, with new rows first. It is Nothing until LoadData runs,
        ''' and DataBind does nothing while it is Nothing.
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

        ' Public Properties to access each column, and the corresponde service methods get/set.

        Public ReadOnly Property AuditTrailLabel() As System.Web.UI.WebControls.Label
            Get
                ' Each of these accessors searches the control tree recursively by ID on every
                ' call, without caching, and casts the result to the expected control type.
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

        Public ReadOnly Property OrderDateFromFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDateFromFilter"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property OrderDateLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDateLabel1"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property OrderDateToFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDateToFilter"), System.Web.UI.WebControls.TextBox)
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

        ''' <summary>
        ''' Exposed through the theme button interface; its inner Button is what raises Click.
        ''' </summary>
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
        ''' The pager is reached through its interface, which exposes the navigation buttons and the
        ''' page, size and count boxes used above.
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

        Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public ReadOnly Property ShipCountryFilter() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountryFilter"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.LinkButton)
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
        ''' Hands the URL to the page's EvaluateExpressions and passes this control, so placeholders
        ''' can be filled from this grid's selected row.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Returns the URL unchanged unless AreAnyUrlParametersForMe reports parameters for this
        ''' control. In that case the first ticked row supplies the record. With no row ticked, a
        ''' URL containing a brace throws the localized no-record-selected error, while a URL
        ''' without braces is evaluated with no record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As OrdersTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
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
        ''' Counts every row, hidden ones included, so the index matches the repeater position; -1
        ''' means no row is ticked.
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
        ''' With several rows ticked, the first one in display order is returned.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As OrdersTableControlRow
            Dim selectedList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
        End Function

        Public Overridable Function GetSelectedRecordControls() As OrdersTableControlRow()

            Dim recControl As OrdersTableControlRow
            ' 25 is only the starting capacity; the list grows as needed.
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
        ''' Deletes the ticked rows either now or at the next SaveData, and throws the localized
        ''' error before doing anything when no row is ticked. Deferred mode queues saved rows by
        ''' ID, hides every selected row and unticks it so later selection lookups skip it.
        ''' Immediate mode deletes each row and sets both reload flags, so PreRender reads the page
        ''' again.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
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

                    ' Setting the DataChanged to True results in page being refreshed with the current
                    ' data from the database. This happens in PreRender event based on the current sort,
                    ' search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub

#End Region

#Region "Get data from table"


        ''' <summary>
        ''' Returns the row controls in repeater order, or Nothing when the repeater is not found.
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
        '''  Returns a reference to the current Page.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                ' Shadows the base Page with the application page type so its resource,
                ' transaction and URL helpers can be called directly. DirectCast throws
                ' InvalidCastException if the control is placed on a page of another type.
                Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property


#End Region


    End Class

End Namespace
