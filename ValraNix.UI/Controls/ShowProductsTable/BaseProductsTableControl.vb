Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business

Namespace Controls.ShowProductsTable

''' <summary>
''' Table control for the products list: search, sort, paging, New/Edit/Copy/Delete, exports and import.
''' Sort and paging live in view state (and the session when the page leaves); a handler that sets
''' DataChanged or ResetData has the list reloaded in PreRender.
''' </summary>
Public Class BaseProductsTableControl
    Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Init runs before view state is restored, so on a postback LoadViewState later overwrites the
    ''' sort and paging set here; the session values only decide the first request after the page is
    ''' left. The search text is taken from the session only on a first request, because on a
    ''' postback the posted text box value is used instead.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If Not Me.Page.IsPostBack AndAlso Me.InSession(Me.ProductsSearch) Then
            Me.ProductsSearch.Text = Me.GetFromSession(Me.ProductsSearch)
        End If
        ' The session holds the sort order as XML written by SaveControlsToSession; without it a
        ' fresh OrderBy is used, which SortBy later fills with one column.
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If
        ' The defaults are 10 rows per page and page index 0 when the session holds no value; CInt
        ' throws if a stored value is not numeric.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        ' The keys are removed once read, so a later visit that was not preceded by a save starts
        ' from the defaults again.
        Me.ClearControlsFromSession()
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This runs on every load under a separate key from the one ClearControlsFromSession
        ' removes, so it stays in the session after the other entries are cleared.
        Me.SaveControlsToSession_Ajax()
        ' Returning the confirm result from the client click cancels the postback when the user
        ' declines, so ProductsDeleteButton_Click runs only after confirmation.
        Me.ProductsDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

        ' Handlers added with AddHandler do not survive a postback, so they are wired on every
        ' Load; Load precedes the raising of postback events, so the clicks still reach them.
        AddHandler Me.ProductsPagination.FirstPage.Click, AddressOf ProductsPagination_FirstPage_Click
        AddHandler Me.ProductsPagination.LastPage.Click, AddressOf ProductsPagination_LastPage_Click
        AddHandler Me.ProductsPagination.NextPage.Click, AddressOf ProductsPagination_NextPage_Click
        AddHandler Me.ProductsPagination.PageSizeButton.Click, AddressOf ProductsPagination_PageSizeButton_Click
        AddHandler Me.ProductsPagination.PreviousPage.Click, AddressOf ProductsPagination_PreviousPage_Click

        ' Each column header is a LinkButton whose handler passes its column to SortBy.
        AddHandler Me.CategoryIDLabel1.Click, AddressOf CategoryIDLabel1_Click
        AddHandler Me.DiscontinuedLabel.Click, AddressOf DiscontinuedLabel_Click
        AddHandler Me.ProductNameLabel.Click, AddressOf ProductNameLabel_Click
        AddHandler Me.QuantityPerUnitLabel.Click, AddressOf QuantityPerUnitLabel_Click
        AddHandler Me.ReorderLevelLabel.Click, AddressOf ReorderLevelLabel_Click
        AddHandler Me.SupplierIDLabel1.Click, AddressOf SupplierIDLabel1_Click
        AddHandler Me.UnitPriceLabel.Click, AddressOf UnitPriceLabel_Click
        AddHandler Me.UnitsInStockLabel.Click, AddressOf UnitsInStockLabel_Click
        AddHandler Me.UnitsOnOrderLabel.Click, AddressOf UnitsOnOrderLabel_Click

        AddHandler Me.ProductsCopyButton.Click, AddressOf ProductsCopyButton_Click
        AddHandler Me.ProductsDeleteButton.Click, AddressOf ProductsDeleteButton_Click
        AddHandler Me.ProductsEditButton.Click, AddressOf ProductsEditButton_Click
        AddHandler Me.ProductsExportCSVButton.Click, AddressOf ProductsExportCSVButton_Click
        AddHandler Me.ProductsExportExcelButton.Click, AddressOf ProductsExportExcelButton_Click
        ' The PostBackUrl holds the import page, but the client script opens that URL, encrypted,
        ' in a centred 700 by 500 window and returns false, so the button itself never posts back.
        Me.ProductsImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Products"
        Me.ProductsImportButton.Attributes("onClick") = "window.open('" & _
            Me.Page.EncryptUrlParameter(Me.ProductsImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
        AddHandler Me.ProductsNewButton.Click, AddressOf ProductsNewButton_Click
        AddHandler Me.ProductsPDFButton.Click, AddressOf ProductsPDFButton_Click
        AddHandler Me.ProductsRefreshButton.Click, AddressOf ProductsRefreshButton_Click
        AddHandler Me.ProductsResetButton.Click, AddressOf ProductsResetButton_Click
        AddHandler Me.ProductsWordButton.Click, AddressOf ProductsWordButton_Click
        AddHandler Me.ProductsSearchButton.Button.Click, AddressOf ProductsSearchButton_Click
    End Sub

    ''' <summary>
    ''' The record count is read before the page is fetched because the TotalRecords setter
    ''' recomputes TotalPages, which the clamp needs. For example, with 23 records and PageSize 10
    ''' there are 3 pages: a PageIndex of 5 becomes 2, DisplayLastPage also gives 2, and with 0
    ''' records TotalPages is 0 and PageIndex becomes 0.
    ''' </summary>
    Public Overridable Sub LoadData()
        Try
            Dim wc As WhereClause = Me.CreateWhereClause()
            Me.TotalRecords = ProductsTable.GetRecordCount(wc)
            If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                Me.PageIndex = 0
            ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                Me.PageIndex = Me.TotalPages - 1
            End If
            Me.DataSource = ProductsTable.GetRecords(wc, Me.CreateOrderBy(), Me.PageIndex, Me.PageSize)
            ' The newly fetched rows start unchecked, so the select-all box is cleared to match
            ' them.
            Me.ProductsToggleAll.Checked = False
        Catch ex As Exception
            ' The inner exception's message is appended to the outer one, and the new exception
            ' carries it to Control_PreRender, which shows the combined text as an alert.
            Dim strError As String = ex.Message
            If ex.InnerException IsNot Nothing Then strError &= " InnerException: " & ex.InnerException.Message
            Throw New Exception(strError, ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' Binding stops when there is no data. Otherwise the related CategoryID and SupplierID records
    ''' are fetched for the whole page before the rows bind, and the pagination labels are updated.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()
        If Me.DataSource Is Nothing Then Return
        Me.Page.PregetDfkaRecords(ProductsTable.CategoryID, Me.DataSource)
        Me.Page.PregetDfkaRecords(ProductsTable.SupplierID, Me.DataSource)
        Me.BindPaginationControls()
        Dim rep As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)
        If rep Is Nothing Then Return
        rep.DataSource = Me.DataSource
        rep.DataBind()
        Dim index As Integer = 0
        ' The repeater was bound to the same array, so item i pairs with DataSource(i). Each row
        ' control then gets its own record and binds it.
        For Each repItem As RepeaterItem In rep.Items
            Dim recCtl As ProductsTableControlRow = CType(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
            recCtl.DataSource = Me.DataSource(index)
            recCtl.DataBind()
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' These buttons write a file straight to the response, so they are registered as triggers for
    ''' a full postback rather than a partial one.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ProductsExportCSVButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ProductsExportExcelButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ProductsPDFButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ProductsWordButton"))
    End Sub

    ''' <summary>
    ''' For example, with PageIndex 0 of 3 pages, First and Previous are disabled and Next and Last
    ''' are enabled. With 0 pages, Next and Last stay disabled because 0 &lt; -1 is false, and the
    ''' current page reads "0" instead of "1".
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        Me.ProductsPagination.FirstPage.Enabled = Me.PageIndex > 0
        Me.ProductsPagination.PreviousPage.Enabled = Me.PageIndex > 0
        Me.ProductsPagination.NextPage.Enabled = Me.PageIndex < Me.TotalPages - 1
        Me.ProductsPagination.LastPage.Enabled = Me.PageIndex < Me.TotalPages - 1
        Me.ProductsPagination.CurrentPage.Text = If(Me.TotalPages > 0, (Me.PageIndex + 1).ToString(), "0")
        Me.ProductsPagination.PageSize.Text = Me.PageSize.ToString()
        Me.ProductsPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.ProductsPagination.TotalPages.Text = Me.TotalPages.ToString()
    End Sub

    ''' <summary>
    ''' Only visible rows are saved. Both flags are set so Control_PreRender reloads the list from
    ''' the database afterwards.
    ''' </summary>
    Public Overridable Sub SaveData()
        For Each recCtl As ProductsTableControlRow In Me.GetRecordControls()
            If recCtl.Visible Then recCtl.SaveData()
        Next
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    Public Overridable Function CreateOrderBy() As OrderBy
        ' The same OrderBy instance is returned, so a change made by SortBy takes effect in the
        ' next LoadData and in the exports without being copied.
        Return Me.CurrentSortOrder
    End Function

    Public Overridable Function CreateWhereClause() As WhereClause
        ' The table instance is shared, so any inner filter left on it is cleared before the
        ' clause is built. When no search value is selected the clause stays empty and adds no
        ' condition.
        ProductsTable.Instance.InnerFilter = Nothing
        Dim wc As New WhereClause()
        If MiscUtils.IsValueSelected(Me.ProductsSearch) Then
            wc.iAND(ProductsTable.ProductName, BaseFilter.ComparisonOperator.Contains, Me.ProductsSearch.Text, True, False)
        End If
        Return wc
    End Function

    ' Suggestions for the search box (the page method): product names with a word starting with the typed text.
    Public Overridable Function GetAutoCompletionList_ProductsSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        ' At most 100 products whose name contains the typed text are read. The count limit is
        ' checked before each call, so once it is reached the remaining records add nothing; the
        ' list is then sorted with the default string comparer.
        Dim wc As New WhereClause()
        wc.iAND(ProductsTable.ProductName, BaseFilter.ComparisonOperator.Contains, prefixText, True, False)
        Dim resultList As New ArrayList()
        For Each rec As ProductsRecord In ProductsTable.GetRecords(wc, Nothing, 0, 100)
            If resultList.Count < count Then FormatSuggestions(prefixText, rec.Format(ProductsTable.ProductName), 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
        Next
        resultList.Sort()
        Return CType(resultList.ToArray(GetType(String)), String())
    End Function

    ' A suggestion as EditProducts' products record control makes it.
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' A new ProductsRecordControl is created for each suggestion just to reuse its formatting
        ' rules.
        Return New ValraNix.UI.Controls.EditProducts.ProductsRecordControl().FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList)
    End Function

    ''' <summary>
    ''' PreRender runs after all event handlers, so the flags set by any click are seen here. The
    ''' reload is skipped when ErrorOnPage is set so the posted rows stay as entered, and a load
    ''' error becomes an alert instead of an exception. EndTransaction in Finally closes the
    ''' transaction on both paths.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            DbUtils.StartTransaction()
            Me.RegisterPostback()
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' This writes the keys that Control_Init reads back on the next visit.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        Me.SaveToSession(Me.ProductsSearch, Me.ProductsSearch.Text)
        ' The sort order is skipped when it is Nothing, and Init then falls back to a fresh
        ' OrderBy.
        If Me.CurrentSortOrder IsNot Nothing Then Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    End Sub

    Protected Sub SaveControlsToSession_Ajax()
        ' This key differs from the one ProductsSearch is saved under, so the search text can be
        ' held in the session twice.
        Me.SaveToSession("ProductsSearch_Ajax", Me.ProductsSearch.Text)
        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        Me.RemoveFromSession(Me.ProductsSearch)
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
    End Sub

    ''' <summary>
    ''' On a postback this runs after Control_Init, so the sort and paging carried in view state win
    ''' over those read from the session. A blank order string leaves Init's order in place.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim orderByStr As String = CType(ViewState("ProductsTableControl_OrderBy"), String)
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then Me.CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
        If ViewState("Page_Index") IsNot Nothing Then Me.PageIndex = CInt(ViewState("Page_Index"))
        If ViewState("Page_Size") IsNot Nothing Then Me.PageSize = CInt(ViewState("Page_Size"))
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' The values are put into ViewState before the base call serializes it, so they are
        ' included in the saved state. The keys must match those read in LoadViewState.
        If Me.CurrentSortOrder IsNot Nothing Then ViewState("ProductsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
        Return MyBase.SaveViewState()
    End Function

#Region "Pagination, sort and button handlers"

    Public Overridable Sub ProductsPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Setting DataChanged makes Control_PreRender reload with the new page.
        Me.PageIndex = 0
        Me.DataChanged = True
    End Sub

    Public Overridable Sub ProductsPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' The last page is resolved in LoadData, which sets PageIndex to TotalPages - 1 after
        ' recounting. This keeps the jump correct even if the record count has changed since the
        ' page was shown.
        Me.DisplayLastPage = True
        Me.DataChanged = True
    End Sub

    Public Overridable Sub ProductsPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' There is no upper bound here; LoadData clamps the index. For example, clicking Next on
        ' page index 2 of 3 gives 3, which LoadData turns back into 2.
        Me.PageIndex += 1
        Me.DataChanged = True
    End Sub

    Public Overridable Sub ProductsPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            ' Both values come from the pagination text boxes, and the page box is 1-based: typing
            ' 3 gives PageIndex 2. Non-numeric input throws, and setting ErrorOnPage then stops
            ' the reload in PreRender.
            Me.PageSize = Integer.Parse(Me.ProductsPagination.PageSize.Text)
            Me.PageIndex = Integer.Parse(Me.ProductsPagination.CurrentPage.Text) - 1
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    Public Overridable Sub ProductsPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        If Me.PageIndex > 0 Then Me.PageIndex -= 1
        Me.DataChanged = True
    End Sub

    ' A header click sorts by its column, or reverses the sort when the list is already sorted by it.
    Protected Sub SortBy(ByVal col As BaseColumn)
        ' For example, with the list sorted by UnitPrice ascending, a click on the ProductName
        ' header finds no item for it. The order is reset to ProductName ascending, and a second
        ' click finds that item and reverses it to descending. CurrentSortOrder is always set by
        ' Control_Init before any click reaches this method.
        Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(col)
        If sortItem Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(col, OrderByItem.OrderDir.Asc)
        Else
            sortItem.Reverse()
        End If
        Me.DataChanged = True
    End Sub

    Public Overridable Sub CategoryIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.CategoryID)
    End Sub
    Public Overridable Sub DiscontinuedLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.Discontinued)
    End Sub
    Public Overridable Sub ProductNameLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.ProductName)
    End Sub
    Public Overridable Sub QuantityPerUnitLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.QuantityPerUnit)
    End Sub
    Public Overridable Sub ReorderLevelLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.ReorderLevel)
    End Sub
    Public Overridable Sub SupplierIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.SupplierID)
    End Sub
    Public Overridable Sub UnitPriceLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.UnitPrice)
    End Sub
    Public Overridable Sub UnitsInStockLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.UnitsInStock)
    End Sub
    Public Overridable Sub UnitsOnOrderLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        SortBy(ProductsTable.UnitsOnOrder)
    End Sub

    ' New, Edit and Copy go to the product pages, {PK} filled from the first checked row.
    Protected Sub RedirectTo(ByVal url As String, ByVal sender As Object)
        ' The URL is first resolved by this control and then by the page. A failure, such as
        ' EvaluateExpressions throwing when {PK} needs a checked row and none is checked, rolls
        ' back, shows an alert and cancels the redirect.
        Dim bCommitTransactionOK As Boolean = True
        Try
            DbUtils.StartTransaction()
            url = Me.ModifyRedirectUrl(url, "", False)
            url = Me.Page.ModifyRedirectUrl(url, "", False)
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            bCommitTransactionOK = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        ' The redirect is kept outside the Try because Response.Redirect ends the request with a
        ' ThreadAbortException, which the Catch above would otherwise treat as an error.
        If bCommitTransactionOK Then
            ' The page is flagged to save control state before leaving; this lets
            ' SaveControlsToSession store the search, sort and paging that Control_Init restores
            ' when the user returns.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
    End Sub

    ''' <summary>
    ''' New opens the add page without a record, while Copy opens the same page with the checked
    ''' product's key filled into {PK}.
    ''' </summary>
    Public Overridable Sub ProductsNewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        RedirectTo("../Products/AddProducts.aspx", sender)
    End Sub
    Public Overridable Sub ProductsEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        RedirectTo("../Products/EditProducts.aspx?Products={PK}", sender)
    End Sub
    Public Overridable Sub ProductsCopyButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        RedirectTo("../Products/AddProducts.aspx?Products={PK}", sender)
    End Sub

    ''' <summary>
    ''' The delete is skipped on a page refresh, so re-posting the same request does not delete
    ''' again. When no row is checked, DeleteSelectedRecords throws and the message appears as an
    ''' alert.
    ''' </summary>
    Public Overridable Sub ProductsDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()
            If Not Me.Page.IsPageRefresh Then Me.DeleteSelectedRecords()
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' A new array is built on each access. Its order sets the column order in the CSV, Excel, PDF
    ''' and Word outputs.
    ''' </summary>
    Protected ReadOnly Property ExportColumns() As BaseColumn()
        Get
            Return New BaseColumn() {ProductsTable.ProductName, ProductsTable.CategoryID, ProductsTable.SupplierID, ProductsTable.QuantityPerUnit, _
                ProductsTable.UnitPrice, ProductsTable.UnitsInStock, ProductsTable.UnitsOnOrder, ProductsTable.ReorderLevel, ProductsTable.Discontinued}
        End Get
    End Property

    Public Overridable Sub ProductsExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()
            ' The export uses the grid's current search and sort but not its paging, so every
            ' matching product is written.
            Dim exporter As New ExportDataToCSV(ProductsTable.Instance, Me.CreateWhereClause(), Me.CreateOrderBy(), Me.ExportColumns)
            exporter.Export(Me.Page.Response)
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Public Overridable Sub ProductsExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()
            ' The Excel exporter takes its columns one at a time, each with the "Default" format
            ' name.
            Dim exporter As New ExportDataToExcel(ProductsTable.Instance, Me.CreateWhereClause(), Me.CreateOrderBy())
            For Each col As BaseColumn In Me.ExportColumns
                exporter.AddColumn(New ExcelColumn(col, "Default"))
            Next
            exporter.Export(Me.Page.Response)
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ' The PDF and Word reports: one column per exported field, a row per product of the current search.
    Protected Sub WriteReport(ByVal _report As ReportTools.ReportCreator.BaseReport, ByVal sender As Object)
        ' Columns are declared first, and each record then fills one "${name}" placeholder per
        ' column, matching the template given to AddColumn. At most the first 5000 matching
        ' records are written.
        Try
            DbUtils.StartTransaction()
            _report.Title = "Products"
            _report.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            _report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
            For Each col As BaseColumn In Me.ExportColumns
                _report.AddColumn(col.Name, ReportTools.Shared.ReportEnum.Align.Left, "${" & col.Name & "}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            Next
            For Each record As ProductsRecord In ProductsTable.GetRecords(Me.CreateWhereClause(), Me.CreateOrderBy(), 0, 5000)
                For Each col As BaseColumn In Me.ExportColumns
                    _report.AddData("${" & col.Name & "}", record.Format(col), ReportTools.Shared.ReportEnum.Align.Left, 100)
                Next
                _report.WriteRow()
            Next
            Dim ext As String = ".doc"
            ' A PDF report is closed and a Word report is saved before the bytes are read, which
            ' gives "Products.pdf" or "Products.doc" as the file name. Any other report type fails
            ' the Word cast, and the Catch shows that as an alert.
            If TypeOf _report Is ReportTools.ReportCreator.PDFReport Then
                CType(_report, ReportTools.ReportCreator.PDFReport).Close()
                ext = ".pdf"
            Else
                CType(_report, ReportTools.ReportCreator.WordReport).Save()
            End If
            NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, _report.Title & ext, _report.ReportInByteArray, 0, True)
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Public Overridable Sub ProductsPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim _report As New ReportTools.ReportCreator.PDFReport()
        ' The report template path is resolved relative to the current page's folder.
        _report.SpecificReportFileName = Me.Page.Server.MapPath("ShowProductsTable.ProductsPDFButton.report")
        WriteReport(_report, sender)
    End Sub

    Public Overridable Sub ProductsWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim _report As New ReportTools.ReportCreator.WordReport()
        _report.SpecificReportFileName = Me.Page.Server.MapPath("ShowProductsTable.ProductsWordButton.word")
        WriteReport(_report, sender)
    End Sub

    Public Overridable Sub ProductsRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Only ResetData is set, so the list reloads with the same search, sort and page.
        Me.ResetData = True
    End Sub

    Public Overridable Sub ProductsResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Clearing the search, sort and page returns the list to the state of a first visit, and
        ' the reload happens in PreRender.
        Me.ProductsSearch.Text = ""
        Me.CurrentSortOrder = New OrderBy(True, True)
        Me.PageIndex = 0
        Me.DataChanged = True
    End Sub

    Public Overridable Sub ProductsSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' A new filter can match fewer pages, so the search restarts at the first one.
        Me.PageIndex = 0
        Me.DataChanged = True
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' These auto-properties do not persist by themselves across requests; SaveViewState and
    ''' SaveControlsToSession carry the paging and sort. TotalPages is normally set through the
    ''' TotalRecords setter.
    ''' </summary>
    Public Property PageSize() As Integer
    Public Property PageIndex() As Integer
    Public Property TotalPages() As Integer
    Public Property DisplayLastPage() As Boolean
    Public Property DataChanged() As Boolean
    Public Property ResetData() As Boolean
    Public Property CurrentSortOrder() As OrderBy
    Public Property DataSource() As ProductsRecord()

    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' In VB, "/" divides as Double, so Ceiling rounds up: 23 records at PageSize 10 give 3
            ' pages. PageSize must be set before TotalRecords, and with a PageSize of 0 or less
            ' TotalPages keeps its old value.
            If Me.PageSize > 0 Then Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            Me._TotalRecords = value
        End Set
    End Property

    Private Function Ctl(Of T As Control)(ByVal id As String) As T
        ' The control is searched for by ID through the whole subtree on every property access.
        ' The result is Nothing when no control has that ID, and CType throws when the control
        ' found has a different type.
        Return CType(MiscUtils.FindControlRecursively(Me, id), T)
    End Function

    Public ReadOnly Property CategoryIDLabel1() As LinkButton
        Get
            Return Ctl(Of LinkButton)("CategoryIDLabel1")
        End Get
    End Property
    Public ReadOnly Property DiscontinuedLabel() As LinkButton
        Get
            Return Ctl(Of LinkButton)("DiscontinuedLabel")
        End Get
    End Property
    Public ReadOnly Property ProductNameLabel() As LinkButton
        Get
            Return Ctl(Of LinkButton)("ProductNameLabel")
        End Get
    End Property
    Public ReadOnly Property QuantityPerUnitLabel() As LinkButton
        Get
            Return Ctl(Of LinkButton)("QuantityPerUnitLabel")
        End Get
    End Property
    Public ReadOnly Property ReorderLevelLabel() As LinkButton
        Get
            Return Ctl(Of LinkButton)("ReorderLevelLabel")
        End Get
    End Property
    Public ReadOnly Property SupplierIDLabel1() As LinkButton
        Get
            Return Ctl(Of LinkButton)("SupplierIDLabel1")
        End Get
    End Property
    Public ReadOnly Property UnitPriceLabel() As LinkButton
        Get
            Return Ctl(Of LinkButton)("UnitPriceLabel")
        End Get
    End Property
    Public ReadOnly Property UnitsInStockLabel() As LinkButton
        Get
            Return Ctl(Of LinkButton)("UnitsInStockLabel")
        End Get
    End Property
    Public ReadOnly Property UnitsOnOrderLabel() As LinkButton
        Get
            Return Ctl(Of LinkButton)("UnitsOnOrderLabel")
        End Get
    End Property
    Public ReadOnly Property ProductsCopyButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsCopyButton")
        End Get
    End Property
    Public ReadOnly Property ProductsDeleteButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsDeleteButton")
        End Get
    End Property
    Public ReadOnly Property ProductsEditButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsEditButton")
        End Get
    End Property
    Public ReadOnly Property ProductsExportCSVButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsExportCSVButton")
        End Get
    End Property
    Public ReadOnly Property ProductsExportExcelButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsExportExcelButton")
        End Get
    End Property
    Public ReadOnly Property ProductsImportButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsImportButton")
        End Get
    End Property
    Public ReadOnly Property ProductsNewButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsNewButton")
        End Get
    End Property
    Public ReadOnly Property ProductsPagination() As IPagination
        Get
            ' This uses a direct cast because Ctl's type constraint requires a Control, which the
            ' IPagination interface type cannot satisfy.
            Return CType(MiscUtils.FindControlRecursively(Me, "ProductsPagination"), IPagination)
        End Get
    End Property
    Public ReadOnly Property ProductsPDFButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsPDFButton")
        End Get
    End Property
    Public ReadOnly Property ProductsRefreshButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsRefreshButton")
        End Get
    End Property
    Public ReadOnly Property ProductsResetButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsResetButton")
        End Get
    End Property
    Public ReadOnly Property ProductsSearch() As TextBox
        Get
            Return Ctl(Of TextBox)("ProductsSearch")
        End Get
    End Property
    Public ReadOnly Property ProductsSearchButton() As ThemeButton
        Get
            Return Ctl(Of ThemeButton)("ProductsSearchButton")
        End Get
    End Property
    Public ReadOnly Property ProductsToggleAll() As CheckBox
        Get
            Return Ctl(Of CheckBox)("ProductsToggleAll")
        End Get
    End Property
    Public ReadOnly Property ProductsWordButton() As ImageButton
        Get
            Return Ctl(Of ImageButton)("ProductsWordButton")
        End Get
    End Property

#End Region

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' A URL with no parameters for this control is returned unchanged. A URL containing "{"
        ' needs a checked row, so Edit or Copy with nothing checked throws here. New has no brace
        ' and passes with a Nothing record.
        If Not Me.AreAnyUrlParametersForMe(url, arg) Then Return url
        Dim selectedRecordControl As ProductsTableControlRow = Me.GetSelectedRecordControl()
        If selectedRecordControl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If
        Dim rec As ProductsRecord = Nothing
        If selectedRecordControl IsNot Nothing Then rec = selectedRecordControl.GetRecord()
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overridable Function GetSelectedRecordControl() As ProductsTableControlRow
        ' When several rows are checked, only the first one in repeater order is used.
        Dim selectedList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
        If selectedList.Length = 0 Then Return Nothing
        Return selectedList(0)
    End Function

    Public Overridable Function GetSelectedRecordControls() As ProductsTableControlRow()
        Dim selectedList As New ArrayList()
        For Each recControl As ProductsTableControlRow In Me.GetRecordControls()
            If recControl.ProductsRecordRowSelection.Checked Then selectedList.Add(recControl)
        Next
        Return CType(selectedList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
    End Function

    Public Overridable Sub DeleteSelectedRecords()
        Dim recList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
        ' When nothing is checked, the method throws before any row is deleted. Otherwise each
        ' checked row deletes its own record, and both flags make PreRender reload the list.
        If recList.Length = 0 Then Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        For Each recCtl As ProductsTableControlRow In recList
            recCtl.Delete()
        Next
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    Public Function GetRecordControls() As ProductsTableControlRow()
        ' Every row of the repeater is returned whether or not it is checked or visible; callers
        ' filter the list themselves.
        Dim recList As New ArrayList()
        Dim rep As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)
        If rep IsNot Nothing Then
            For Each repItem As RepeaterItem In rep.Items
                recList.Add(repItem.FindControl("ProductsTableControlRow"))
            Next
        End If
        Return CType(recList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
    End Function

End Class

End Namespace
