' Drives an editable, searchable, pageable grid of category records: it restores filter, sort and
' paging state, queries one page of records, binds each record to a repeater row, and offers
' delete, sort, export, import, PDF and Word actions. Control_Init restores state from session and
' Control_Load wires the button handlers. Each button handler only changes state and sets
' DataChanged or ResetData. Control_PreRender then calls LoadData and DataBind in one transaction,
' so all the state changes of a postback are applied by a single reload. Paging, sort and pending
' deletions survive postbacks through view state, and survive trips to other pages through
' session.
#Region "Imports statements"

Option Strict On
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
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ReportTools.ReportCreator
Imports ReportTools.[Shared]


#End Region

  
Namespace Controls.ShowCategoriesTableInTable

#If False Then

#Region "Section 1: Do not modify this section."
  
Public Class BaseCategoriesTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

Public Overloads Property DataSource() As ValraNix.Business.CategoriesRecord

Get

    Return CType(Me.CategoriesTableControlRow_DataSource, ValraNix.Business.CategoriesRecord)
    
End Get
Set(ByVal value As ValraNix.Business.CategoriesRecord)

Me.CategoriesTableControlRow_DataSource = value
End Set

        End Property

Private Property CategoriesTableControlRow_DataSource() As  ValraNix.Business.CategoriesRecord
                

#End Region
        
#Region "Section 4: Do not modify this section."

#End Region

#Region "Section 5: Do not modify this section."

End Class
#End Region
#End If


' Base class for the table control that lists the categories.
Public Class BaseCategoriesTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

    ''' <summary>
    ''' Pending deferred deletions, kept as bracketed unique IDs joined by commas, for example
    ''' "[5],[12]". Rows listed here are hidden in DataBind and deleted in SaveData.
    ''' </summary>
    Private _DeletedRecordIds As String
    ''' <summary>
    ''' Preserved per-row UI values, kept in the same index order as DataSource so that DataBind can
    ''' give row i the values for record i.
    ''' </summary>
    Private _UIData As New System.Collections.Generic.List(Of Hashtable)
    Private _PageSize As Integer
    Private _PageIndex As Integer
    ''' <summary>
    ''' Setting the TotalRecords property also recomputes _TotalPages from PageSize, so PageSize
    ''' must be set before TotalRecords is assigned.
    ''' </summary>
    Private _TotalRecords As Integer
    Private _TotalPages As Integer
    ''' <summary>
    ''' Set by the Last Page button; LoadData then moves PageIndex to TotalPages - 1 once the record
    ''' count is known.
    ''' </summary>
    Private _DisplayLastPage As Boolean
    ''' <summary>
    ''' Set by handlers that change filter, sort or paging, so that PreRender reloads the grid.
    ''' </summary>
    Private _DataChanged As Boolean = False
    ''' <summary>
    ''' Requests a full reload from the database; AddNewRecords then skips collecting unsaved new
    ''' rows from the repeater.
    ''' </summary>
    Private _ResetData As Boolean = False
    ''' <summary>
    ''' Number of blank new rows to prepend on the next load; AddNewRecords resets it to 0 after
    ''' inserting them.
    ''' </summary>
    Private _AddNewRecord As Integer = 0
    Private _CurrentSortOrder As OrderBy = Nothing
    Private _DataSource As ValraNix.Business.CategoriesRecord() = Nothing

    ''' <summary>
    ''' Runs on every request. The search text and filter are restored from session only on the
    ''' first GET, while sort order and paging are restored on every request. The session entries
    ''' are then cleared, so they are used once when returning to the page.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Attached here on every request so that a changed filter selection raises DataChanged
        ' during postback event handling.
        AddHandler Me.CategoryNameFilter.SelectedIndexChanged, AddressOf CategoryNameFilter_SelectedIndexChanged

        If Not Me.Page.IsPostBack Then
            Dim initialVal As String = ""
            If Me.InSession(Me.CategoriesSearch) Then
                initialVal = Me.GetFromSession(Me.CategoriesSearch)
            End If
            If initialVal <> "" Then
                Me.CategoriesSearch.Text = initialVal
            End If
        End If

        If Not Me.Page.IsPostBack Then
            Dim initialVal As String = ""
            If Me.InSession(Me.CategoryNameFilter) Then
                initialVal = Me.GetFromSession(Me.CategoryNameFilter)
            End If
            If initialVal <> "" Then
                ' The saved value is added as a temporary item so the drop-down can select it
                ' before PopulateCategoryNameFilter fills it. The populate call later clears the
                ' list and reselects the same value from its real items.
                Me.CategoryNameFilter.Items.Add(New ListItem(initialVal, initialVal))
                Me.CategoryNameFilter.SelectedValue = initialVal
            End If
        End If

        ' A sort saved in session wins; otherwise a fresh OrderBy is used, which
        ' CategoryNameLabel1_Click can later fill.
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If

        ' Defaults apply when nothing is in session: 10 rows per page, starting at the first page
        ' (index 0). On a postback, LoadViewState runs later and overwrites these values with the
        ' view state values.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

        ' Clears the restored entries so that a later fresh visit does not reuse stale filters,
        ' sort or paging.
        Me.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Stores the current search and filter values for the autocomplete path before any handler
    ''' runs, then attaches the click handlers of all buttons on every request.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SaveControlsToSession_Ajax()

        ' Adds a browser confirmation, using the localized DeleteConfirm text, so the delete
        ' postback is sent only if the user accepts.
        Me.CategoriesDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

        AddHandler Me.CategoriesPagination.FirstPage.Click, AddressOf CategoriesPagination_FirstPage_Click
        AddHandler Me.CategoriesPagination.LastPage.Click, AddressOf CategoriesPagination_LastPage_Click
        AddHandler Me.CategoriesPagination.NextPage.Click, AddressOf CategoriesPagination_NextPage_Click
        AddHandler Me.CategoriesPagination.PageSizeButton.Click, AddressOf CategoriesPagination_PageSizeButton_Click
        AddHandler Me.CategoriesPagination.PreviousPage.Click, AddressOf CategoriesPagination_PreviousPage_Click

        AddHandler Me.CategoryNameLabel1.Click, AddressOf CategoryNameLabel1_Click

        AddHandler Me.CategoriesDeleteButton.Click, AddressOf CategoriesDeleteButton_Click
        AddHandler Me.CategoriesExportCSVButton.Click, AddressOf CategoriesExportCSVButton_Click
        AddHandler Me.CategoriesExportExcelButton.Click, AddressOf CategoriesExportExcelButton_Click

        ' The import page receives the table name in its query string; the URL is encrypted before
        ' it is put into the script.
        Me.CategoriesImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Categories"
        ' Opens the encrypted import URL in a centered 700x500 popup and returns false to cancel
        ' the button's own postback. For example, on a screen with 1080 available pixels of
        ' height, the popup's top is (1080 - 500) / 2 = 290.
        Me.CategoriesImportButton.Attributes("onClick") = "window.open('" & Me.Page.EncryptUrlParameter(Me.CategoriesImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"

        AddHandler Me.CategoriesImportButton.Click, AddressOf CategoriesImportButton_Click
        AddHandler Me.CategoriesPDFButton.Click, AddressOf CategoriesPDFButton_Click
        AddHandler Me.CategoriesRefreshButton.Click, AddressOf CategoriesRefreshButton_Click
        AddHandler Me.CategoriesResetButton.Click, AddressOf CategoriesResetButton_Click
        AddHandler Me.CategoriesWordButton.Click, AddressOf CategoriesWordButton_Click
        AddHandler Me.CategoriesSearchButton.Button.Click, AddressOf CategoriesSearchButton_Click
    End Sub

    ''' <summary>
    ''' Builds the filter and sort, counts the matching records, clamps PageIndex into range, and
    ''' then fills DataSource in one of three ways: empty when nothing matches, rebuilt from the
    ''' posted rows when new rows are being added, or one page fetched from the table. In every case
    ''' AddNewRecords then prepends the new rows.
    ''' </summary>
    Public Overridable Sub LoadData()
        Try
            Dim wc As WhereClause = CreateWhereClause()

            ' A where clause can mark itself as not to be run; the grid is then shown empty, apart
            ' from any new rows, and no count query is made.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                Dim emptyList As New ArrayList(0)
                Me.DataSource = CType(emptyList.ToArray(GetType(ValraNix.Business.CategoriesRecord)), ValraNix.Business.CategoriesRecord())
                Me.AddNewRecords()
                Return
            End If

            Dim sortOrder As OrderBy = CreateOrderBy()

            ' GetPageSize runs before the count so that TotalPages, derived inside the
            ' TotalRecords setter, uses the final page size.
            Me.GetPageSize()
            Me.TotalRecords = ValraNix.Business.BaseCategoriesTable.GetRecordCount(wc)

            ' Clamps the page index. For example, with 23 records and page size 10, TotalPages is
            ' 3. A PageIndex of 5, or a Last Page request, becomes 2, and a negative index or zero
            ' pages gives 0.
            If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                Me.PageIndex = 0
            ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                Me.PageIndex = Me.TotalPages - 1
            End If

            If Me.TotalRecords <= 0 Then
                Dim emptyRecords As New ArrayList(0)
                Me.DataSource = CType(emptyRecords.ToArray(GetType(ValraNix.Business.CategoriesRecord)), ValraNix.Business.CategoriesRecord())
            ElseIf Me.AddNewRecord > 0 Then
                Dim postdata As New ArrayList
                For Each rc As CategoriesTableControlRow In Me.GetRecordControls()
                    If Not rc.IsNewRecord Then
                        ' Each row's record is refreshed from its current inputs, and its UI state
                        ' is captured into UIData in the same order as postdata.
                        rc.DataSource = rc.GetRecord()
                        rc.GetUIData()
                        postdata.Add(rc.DataSource)
                        UIData.Add(rc.PreservedUIData())
                    End If
                Next
                Me.DataSource = CType(postdata.ToArray(GetType(ValraNix.Business.CategoriesRecord)), ValraNix.Business.CategoriesRecord())
            Else
                ' Fetches only the current page, using the zero-based PageIndex and PageSize in
                ' the query.
                Me.DataSource = ValraNix.Business.BaseCategoriesTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
            End If

            Me.AddNewRecords()
            ' Clears the select-all checkbox, since the set of rows may have changed.
            Me.CategoriesToggleAll.Checked = False

        Catch ex As Exception
            ' Rethrows with the inner exception's message appended, so the alert shown by
            ' PreRender includes the root cause.
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(msg, ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the repeater to DataSource, then gives each repeater item the record and preserved UI
    ''' data at the same index. After that it refreshes the header and filter controls and sets
    ''' which rows start expanded.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' With no DataSource, because LoadData has not run this request, the rows keep their state
        ' from the previous request.
        If Me.DataSource Is Nothing Then
            Return
        End If

        Me.BindPaginationControls()

        Dim rep As Repeater = CType(Me.FindControl("CategoriesTableControlRepeater"), Repeater)
        If rep Is Nothing Then Return
        rep.DataSource = Me.DataSource
        rep.DataBind()

        Dim index As Integer = 0
        For Each repItem As RepeaterItem In rep.Items
            Dim recControl As CategoriesTableControlRow = CType(repItem.FindControl("CategoriesTableControlRow"), CategoriesTableControlRow)
            recControl.DataSource = Me.DataSource(index)
            ' UIData can be shorter than DataSource, for example after a plain page fetch that
            ' collects no UI data; those rows bind without preserved values.
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
            recControl.DataBind()
            ' Rows queued for deferred deletion are bound but hidden, so they disappear from view
            ' until SaveData deletes them or Refresh clears the queue.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next

        SetArticleLabel()
        SetCategoriesSearch()
        ' Rebuilds the filter drop-down on each bind, keeping its current selection.
        SetCategoryNameFilter()
        SetCategoryNameLabel()
        SetCategoryNameLabel1()
        SetDescriptionLabel()
        SetPictureLabel()

        ' Only the first row's detail row starts expanded, with the matching icon; every other row
        ' with a detail row starts collapsed with the alternate icon.
        Dim isExpandFirst As Boolean = True
        Dim recControls() As CategoriesTableControlRow = Me.GetRecordControls()
        For i As Integer = 0 To recControls.Length - 1
            Dim altRow As Control = MiscUtils.FindControlRecursively(recControls(i), "CategoriesTableControlAltRow")
            If altRow IsNot Nothing Then
                If isExpandFirst AndAlso i = 0 Then
                    altRow.Visible = True
                    recControls(i).CategoriesRowExpandCollapseRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
                Else
                    altRow.Visible = False
                    recControls(i).CategoriesRowExpandCollapseRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
                End If
            End If
        Next

        ' Overridable hook, called last so that overrides see fully bound rows.
        SetFormulaControls()
    End Sub

    Public Overridable Sub SetFormulaControls()
    End Sub

    ''' <summary>
    ''' Registers each export and report button with the page as a postback trigger, because these
    ''' handlers write a file into the response.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CategoriesExportCSVButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CategoriesExportExcelButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CategoriesPDFButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CategoriesWordButton"))
    End Sub

    ''' <summary>
    ''' Evaluates a formula against an optional record, with this control as the calling context. A
    ''' Nothing result becomes an empty string, and a format string, when given, is applied through
    ''' BaseFormulaUtils.Format.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
        evaluator.DataSource = dataSourceForEvaluate
        evaluator.CallingControl = Me

        Dim resultObj As Object = evaluator.Evaluate(formula)
        If resultObj Is Nothing Then
            Return ""
        End If

        If format IsNot Nothing Then
            Return ValraNix.Data.BaseFormulaUtils.Format(resultObj, format)
        Else
            Return resultObj.ToString()
        End If
    End Function

    ''' <summary>
    ''' Clears the search text and filter selection, restores the sort saved in session or a fresh
    ''' one, and returns to the first page. It does not set DataChanged, so the caller decides
    ''' whether to reload.
    ''' </summary>
    Public Overridable Sub ResetControl()
        Me.CategoryNameFilter.ClearSelection()
        Me.CategoriesSearch.Text = ""
        ' The old sort is reset before being replaced, in case other code still holds a reference
        ' to that OrderBy object.
        Me.CurrentSortOrder.Reset()
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If
        Me.PageIndex = 0
    End Sub

    ''' <summary>
    ''' Enables the navigation buttons from PageIndex and TotalPages. For example, on page index 0
    ''' of 1, all four buttons are disabled. With 0 pages, Next and Last are disabled explicitly,
    ''' since PageIndex 0 would otherwise not equal TotalPages - 1 = -1.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        Me.CategoriesPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        Me.CategoriesPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.CategoriesPagination.LastPage.Enabled = False
        End If
        Me.CategoriesPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.CategoriesPagination.NextPage.Enabled = False
        End If
        Me.CategoriesPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        If Me.TotalPages > 0 Then
            ' Shows a one-based page number, for example PageIndex 2 is shown as "3"; with no
            ' pages it shows "0".
            Me.CategoriesPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.CategoriesPagination.CurrentPage.Text = "0"
        End If
        Me.CategoriesPagination.PageSize.Text = Me.PageSize.ToString()
        Me.CategoriesPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.CategoriesPagination.TotalPages.Text = Me.TotalPages.ToString()
    End Sub

    ''' <summary>
    ''' Deletes the rows queued in DeletedRecordIds and saves every other visible row. It then sets
    ''' DataChanged and ResetData so PreRender reloads the grid from the database.
    ''' </summary>
    Public Overridable Sub SaveData()
        For Each recCtl As CategoriesTableControlRow In Me.GetRecordControls()
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            Else
                ' Rows hidden by immediate deletion, or otherwise made invisible, are not saved.
                If recCtl.Visible Then
                    recCtl.SaveData()
                End If
            End If
        Next

        Me.DataChanged = True
        Me.ResetData = True

        ' After saving, every row counts as existing, so AddNewRecords will not collect any of
        ' them again as unsaved new rows.
        For Each recCtl As CategoriesTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next

        ' The deletion queue is cleared only after all deletions above have run.
        Me.DeletedRecordIds = Nothing
    End Sub

    ''' <summary>
    ''' Overridable hook; the base returns the sort kept by Control_Init, LoadViewState and
    ''' CategoryNameLabel1_Click.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
        Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Builds the grid filter from the search box and the drop-down. The search is a
    ''' case-sensitivity-flagged Contains match on CategoryName, and the drop-down is an exact
    ''' EqualsTo match. Both are ANDed. Export and report handlers reuse it, so they output exactly
    ''' what the grid filters.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Clears any inner filter left on the shared table instance by an earlier request before
        ' this filter is built.
        ValraNix.Business.CategoriesTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        If MiscUtils.IsValueSelected(Me.CategoriesSearch) Then
            ' Strips the "..." markers that FormatSuggestions adds to autocomplete entries,
            ' writing the result back into the text box. For example, "...Seafood..." becomes
            ' "Seafood".
            If Me.CategoriesSearch.Text.StartsWith("...") Then
                Me.CategoriesSearch.Text = Me.CategoriesSearch.Text.Substring(3, Me.CategoriesSearch.Text.Length - 3)
            End If
            If Me.CategoriesSearch.Text.EndsWith("...") Then
                Me.CategoriesSearch.Text = Me.CategoriesSearch.Text.Substring(0, Me.CategoriesSearch.Text.Length - 3)
            End If

            Dim formatedSearchText As String = MiscUtils.GetSelectedValue(Me.CategoriesSearch, Me.GetFromSession(Me.CategoriesSearch))

            ' Checked again because stripping the markers can leave the box with different or no
            ' text.
            If MiscUtils.IsValueSelected(Me.CategoriesSearch) Then
                Dim search As WhereClause = New WhereClause()
                search.iOR(ValraNix.Business.BaseCategoriesTable.CategoryName, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.CategoriesSearch, Me.GetFromSession(Me.CategoriesSearch)), True, False)
                wc.iAND(search)
            End If
        End If

        ' An exact match on the selected drop-down value; the "--ANY--" item added by
        ' PopulateCategoryNameFilter is its no-filter entry.
        If MiscUtils.IsValueSelected(Me.CategoryNameFilter) Then
            wc.iAND(ValraNix.Business.BaseCategoriesTable.CategoryName, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.CategoryNameFilter, Me.GetFromSession(Me.CategoryNameFilter)), False, False)
        End If

        Return wc
    End Function

    ''' <summary>
    ''' Variant used by autocomplete, which runs outside the normal page lifecycle: the search text
    ''' comes from the argument, and the filter value is read straight from session. The session key
    ''' combines the session ID, the page path stored by SaveControlsToSession_Ajax and the
    ''' "CategoryNameFilter_Ajax" suffix.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ValraNix.Business.CategoriesTable.Instance.InnerFilter = Nothing
        Dim appRelativeVirtualPath As String
        Dim selectedValue As String
        Dim wc As WhereClause = New WhereClause()

        appRelativeVirtualPath = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

        ' The search applies only when the request comes from the CategoriesSearch box.
        If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "CategoriesSearch" Then
            Dim formatedSearchText As String = searchText
            ' Removes suggestion markers and spaces. For example, "...Dairy Pr... " becomes "Dairy
            ' Pr".
            If searchText.StartsWith("...") Then
                formatedSearchText = searchText.Substring(3, searchText.Length - 3)
            End If
            If formatedSearchText.EndsWith("...") Then
                formatedSearchText = formatedSearchText.Substring(0, formatedSearchText.Length - 3)
            End If
            formatedSearchText = formatedSearchText.Trim()

            If MiscUtils.IsValueSelected(formatedSearchText) Then
                Dim search As WhereClause = New WhereClause()
                ' In word-start mode, a name matches when it starts with the text, or contains the
                ' separator argument followed by the text. Otherwise it matches any name
                ' containing the text.
                If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                    search.iOR(ValraNix.Business.BaseCategoriesTable.CategoryName, BaseFilter.ComparisonOperator.Starts_With, formatedSearchText, True, False)
                    search.iOR(ValraNix.Business.BaseCategoriesTable.CategoryName, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchText, True, False)
                Else
                    search.iOR(ValraNix.Business.BaseCategoriesTable.CategoryName, BaseFilter.ComparisonOperator.Contains, formatedSearchText, True, False)
                End If
                wc.iAND(search)
            End If
        End If

        selectedValue = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "CategoryNameFilter_Ajax"))
        If MiscUtils.IsValueSelected(selectedValue) Then
            wc.iAND(ValraNix.Business.BaseCategoriesTable.CategoryName, BaseFilter.ComparisonOperator.EqualsTo, selectedValue, False, False)
        End If

        Return wc
    End Function

    ''' <summary>
    ''' Returns up to count suggestions for the search box. Records are read in batches of 100 for
    ''' at most 5 batches, so no more than 500 are scanned, and reading stops early at a short
    ''' batch. The suggestions are sorted, quoted and free of duplicates.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_CategoriesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim iteration As Integer
        Dim result() As String
        Dim resultList As ArrayList = New ArrayList
        Dim wc As WhereClause

        iteration = 0
        ' Uses word-start matching, so the database returns names whose start or an inner word
        ' starts with the prefix.
        wc = CreateWhereClause(prefixText, "CategoriesSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")

        ' Ends once enough suggestions exist or after 5 batches. For example, with count 10 and
        ' many matches, the first batch usually suffices.
        While resultList.Count < count AndAlso iteration < 5
            Dim recordList As ValraNix.Business.CategoriesRecord() = ValraNix.Business.BaseCategoriesTable.GetRecords(wc, Nothing, iteration, 100)
            Dim rec As ValraNix.Business.CategoriesRecord = Nothing
            Dim resultItem As String = ""
            Dim isAdded As Boolean
            For Each rec In recordList
                If resultList.Count >= count Then
                    Exit For
                End If
                resultItem = rec.Format(ValraNix.Business.BaseCategoriesTable.CategoryName)
                ' Re-checks the match in memory, ignoring case under the current culture, because
                ' the formatted value can differ from the stored one.
                If resultItem IsNot Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                    isAdded = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                End If
            Next
            ' A batch shorter than 100 means the last matching record has been read.
            If recordList.Length < 100 Then
                Exit While
            End If
            iteration += 1
        End While

        resultList.Sort()
        ' Copies the sorted list into a string array; an empty list yields a zero-length array.
        result = New String(resultList.Count - 1) {}
        Array.Copy(resultList.ToArray(), result, resultList.Count)
        Return result
    End Function

    ''' <summary>
    ''' Turns one matching value into a display suggestion and adds it to resultList if it is not
    ''' already there, returning whether it was added. It finds where the prefix matches, cuts a
    ''' window of at most columnLength characters around it with "..." markers, trims the window to
    ''' the line holding the match, and wraps it in double quotes.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' A case-insensitive position of the prefix under the current culture; -1 when the prefix
        ' is not found.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim isAdded As Boolean
        Dim isFound As Boolean
        Dim itemToAdd As String = ""
        isFound = False
        isAdded = False

        ' In word-start mode, when the prefix is not at the very start, the index moves to a match
        ' that follows a separator. If the character there is not a space, it moves further back
        ' to the start of the word before the separator.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
            Dim regex1 As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regex1.IsMatch(resultItem) Then
                index = regex1.Match(resultItem).Index
                isFound = True
            End If
            If resultItem.Chars(index).ToString() <> " " Then
                Dim regex As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regex.IsMatch(resultItem) Then
                    index = regex.Match(resultItem).Index
                    isFound = True
                End If
            End If
        End If

        ' Proceeds when the value starts with the prefix, a word-start match was found, or
        ' anywhere matching is in use; otherwise nothing is added.
        If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim regex1 As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex1.IsMatch(resultItem) Then
                    index = regex1.Match(resultItem).Index
                    isFound = True
                End If
                ' Trims from the match position. With columnLength 50, a 30-character value
                ' matched at 0 is kept whole. An 80-character value matched at 0 becomes 47
                ' characters plus "...". Matched at 10, it becomes "..." plus 44 characters plus
                ' "...", 50 in all.
                If Len(resultItem) - index <= columnLength Then
                    If index = 0 Then
                        itemToAdd = resultItem
                    Else
                        itemToAdd = "..." & resultItem.Substring(index, Len(resultItem) - index)
                    End If
                Else
                    If index = 0 Then
                        itemToAdd = resultItem.Substring(index, columnLength - 3) & "..."
                    Else
                        itemToAdd = "..." & resultItem.Substring(index, columnLength - 6) & "..."
                    End If
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Centres the window on the match. With columnLength 50, middleIndex is 25, so a
                ' late match shows the 50 characters starting 25 before it.
                Dim middleIndex As Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    itemToAdd = resultItem
                ElseIf index + Len(prefixText) = columnLength Then
                    itemToAdd = resultItem.Substring(0, columnLength) & "..."
                ElseIf Len(resultItem) - index < middleIndex Then
                    ' A match near the end shows the last columnLength characters, prefixed with
                    ' "...".
                    itemToAdd = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                ElseIf index <= middleIndex Then
                    itemToAdd = resultItem.Substring(0, columnLength) & "..."
                Else
                    itemToAdd = "..." & resultItem.Substring(index - middleIndex, columnLength) & "..."
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' Extends the index to the next whitespace after the match, or to the end of the
                ' value, and then shows the text up to that point. The text is cut from the left
                ' with "..." when it exceeds columnLength.
                Dim regex1 As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                If regex1.IsMatch(resultItem, index + 1) Then
                    index = regex1.Match(resultItem, index + 1).Index
                Else
                    index = resultItem.Length
                End If
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    If index = Len(resultItem) Then
                        itemToAdd = resultItem.Substring(0, index)
                    Else
                        itemToAdd = resultItem.Substring(0, index) & "..."
                    End If
                Else
                    If index = Len(resultItem) Then
                        itemToAdd = "..." & resultItem.Substring(index - (columnLength - 3), columnLength - 3)
                    Else
                        itemToAdd = "..." & resultItem.Substring(index - (columnLength - 6), columnLength - 6) & "..."
                    End If
                End If
            End If

            ' Locates the prefix again in the trimmed text, because the trimming changed the
            ' positions.
            Dim indexofMatchedString As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            Dim regex2 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim startIndex As Integer = -1
            ' Cuts the suggestion at the first line break after the match, keeping a trailing
            ' "..." if one was present.
            If indexofMatchedString > -1 AndAlso regex2.IsMatch(itemToAdd, indexofMatchedString) Then
                startIndex = regex2.Match(itemToAdd, indexofMatchedString).Index
            End If
            If startIndex > -1 Then
                If itemToAdd.EndsWith("...") Then
                    itemToAdd = itemToAdd.Substring(0, startIndex) & "..."
                Else
                    itemToAdd = itemToAdd.Substring(0, startIndex)
                End If
            End If

            ' Searches right to left from the match for the previous line break and drops
            ' everything up to and including it, so that only the line containing the match
            ' remains.
            Dim regex3 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim endIndex As Integer = -1
            If indexofMatchedString > -1 AndAlso regex3.IsMatch(itemToAdd, indexofMatchedString) Then
                endIndex = regex3.Match(itemToAdd, indexofMatchedString).Index
            End If
            If endIndex > -1 Then
                If itemToAdd.StartsWith("...") Then
                    itemToAdd = "..." & itemToAdd.Substring(endIndex + regex3.Match(itemToAdd, indexofMatchedString).Length)
                Else
                    itemToAdd = itemToAdd.Substring(endIndex + regex3.Match(itemToAdd, indexofMatchedString).Length)
                End If
            End If

            ' Suggestions are stored wrapped in double quotes, and the duplicate check compares
            ' the quoted form, so the same text from two records is listed once.
            If itemToAdd IsNot Nothing AndAlso Not resultList.Contains("""" & itemToAdd & """") Then
                resultList.Add("""" & itemToAdd & """")
                isAdded = True
            End If
        End If
        Return isAdded
    End Function

    ''' <summary>
    ''' LoadData calls this before counting records, so an override that sets PageSize here affects
    ''' the page count and the page fetched.
    ''' </summary>
    Protected Overridable Sub GetPageSize()
        If Me.CategoriesPagination.PageSize.Text.Trim() <> "" Then
            Try
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Puts new rows at the front of DataSource and their UI data at the front of UIData in
    ''' matching order. First come the AddNewRecord blank records, then any visible unsaved new rows
    ''' read back from the repeater, unless ResetData requests a clean reload. It expects LoadData
    ''' to have set DataSource already.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()

        If Not Me.ResetData Then
            Dim rep As Repeater = CType(Me.FindControl("CategoriesTableControlRepeater"), Repeater)
            If rep Is Nothing Then Return

            For Each repItem As RepeaterItem In rep.Items
                Dim recControl As CategoriesTableControlRow = CType(repItem.FindControl("CategoriesTableControlRow"), CategoriesTableControlRow)

                ' Only visible new rows are carried over; a new row hidden by deletion is dropped.
                If recControl.Visible AndAlso recControl.IsNewRecord() Then
                    Dim rec As ValraNix.Business.CategoriesRecord = New ValraNix.Business.CategoriesRecord()

                    ' Only non-empty fields are parsed into the rebuilt record, so blank inputs
                    ' leave the record's defaults in place.
                    If recControl.Article.Text <> "" Then
                        rec.Parse(recControl.Article.Text, ValraNix.Business.BaseCategoriesTable.Article)
                    End If
                    If recControl.CategoryName.Text <> "" Then
                        rec.Parse(recControl.CategoryName.Text, ValraNix.Business.BaseCategoriesTable.CategoryName)
                    End If
                    If recControl.Description.Text <> "" Then
                        rec.Parse(recControl.Description.Text, ValraNix.Business.BaseCategoriesTable.Description)
                    End If
                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Each blank record is inserted at position 0, so blanks appear above the carried-over
        ' rows. For example, with AddNewRecord 2 and one carried row, the order is blank, blank,
        ' carried.
        For index As Integer = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New ValraNix.Business.CategoriesRecord())
            newUIDataList.Insert(0, New Hashtable())
        Next
        ' Reset so the same blank rows are not added again on the next load.
        Me.AddNewRecord = 0

        If newRecordList.Count > 0 Then
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)
            Me.DataSource = CType(finalList.ToArray(GetType(ValraNix.Business.CategoriesRecord)), ValraNix.Business.CategoriesRecord())
        End If

        If newUIDataList.Count > 0 Then
            ' Inserted at the front so that UIData indexes keep lining up with the reordered
            ' DataSource used in DataBind.
            Me.UIData.InsertRange(0, newUIDataList)
        End If
    End Sub

    ''' <summary>
    ''' Queues a row for deletion on the next SaveData. New, unsaved rows are ignored because they
    ''' have nothing stored to delete. For example, queuing IDs 5 and then 12 gives "[5],[12]".
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As CategoriesTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If Me.DeletedRecordIds IsNot Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    ''' <summary>
    ''' Tests a row against the queue. The brackets make the search exact, so a row with ID 1 does
    ''' not match "[12]".
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As CategoriesTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
            Return False
        End If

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

    Public Overridable Sub SetArticleLabel()
    End Sub

    Public Overridable Sub SetCategoryNameLabel()
    End Sub

    Public Overridable Sub SetCategoryNameLabel1()
    End Sub

    Public Overridable Sub SetDescriptionLabel()
    End Sub

    Public Overridable Sub SetPictureLabel()
    End Sub

    Public Overridable Sub SetCategoriesSearch()
    End Sub

    ''' <summary>
    ''' Refills the drop-down with up to 500 distinct names, keeping the selection currently posted
    ''' or saved in session.
    ''' </summary>
    Public Overridable Sub SetCategoryNameFilter()
        Me.PopulateCategoryNameFilter(MiscUtils.GetSelectedValue(Me.CategoryNameFilter, Me.GetFromSession(Me.CategoryNameFilter)), 500)
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the drop-down: a localized "All" item with the value "--ANY--", followed
    ''' by distinct CategoryName values sorted ascending, limited to maxItems. It then reselects
    ''' selectedValue.
    ''' </summary>
    Protected Overridable Sub PopulateCategoryNameFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
        Me.CategoryNameFilter.Items.Clear()

        Dim cvalue As String
        Dim sortOrder As OrderBy
        Dim values() As String
        Dim wc As WhereClause = Me.CreateWhereClause_CategoryNameFilter()

        sortOrder = New OrderBy(False, True)
        sortOrder.Add(ValraNix.Business.BaseCategoriesTable.CategoryName, OrderByItem.OrderDir.Asc)

        Me.CategoryNameFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))

        values = ValraNix.Business.BaseCategoriesTable.GetValues(ValraNix.Business.BaseCategoriesTable.CategoryName, wc, sortOrder, maxItems)

        Dim fvalue As String
        Dim newItem As ListItem
        For Each cvalue In values
            ' Boolean columns keep their raw value as the display text; other columns show the
            ' column's formatted value while keeping the raw value as the item value.
            If ValraNix.Business.BaseCategoriesTable.CategoryName.IsColumnValueTypeBoolean() Then
                fvalue = cvalue
            Else
                fvalue = ValraNix.Business.BaseCategoriesTable.CategoryName.Format(cvalue)
            End If
            newItem = New ListItem(fvalue, cvalue)
            Me.CategoryNameFilter.Items.Add(newItem)
        Next

        MiscUtils.SetSelectedValue(Me.CategoryNameFilter, selectedValue)
    End Sub

    ''' <summary>
    ''' Overridable hook that limits the drop-down values; the base returns an empty clause, so
    ''' every name is offered.
    ''' </summary>
    Public Overridable Function CreateWhereClause_CategoryNameFilter() As WhereClause
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    ''' <summary>
    ''' Reloads and rebinds at most once per request, after all event handlers have run. It skips
    ''' the reload when a handler reported an error, so the user's posted input stays on screen. Any
    ''' failure is shown as a script alert instead of being thrown.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' The load and bind share one transaction, which the Finally block always ends.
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
    ''' Stores the search, filter, sort, paging and deletion queue in session when the page hands
    ''' over state. Control_Init reads them back on the next visit and then clears them.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        Me.SaveToSession(Me.CategoriesSearch, Me.CategoriesSearch.Text)
        Me.SaveToSession(Me.CategoryNameFilter, Me.CategoryNameFilter.SelectedValue)

        If Me.CurrentSortOrder IsNot Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If

        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

    ''' <summary>
    ''' Saves the search and filter under fixed keys for the autocomplete path, together with the
    ''' page's virtual path, which the autocomplete overload of CreateWhereClause combines into its
    ''' session key.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        Me.SaveToSession("CategoriesSearch_Ajax", Me.CategoriesSearch.Text)
        Me.SaveToSession("CategoryNameFilter_Ajax", Me.CategoryNameFilter.SelectedValue)

        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub

    ''' <summary>
    ''' Removes every entry that SaveControlsToSession writes, including the deletion queue.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        Me.RemoveFromSession(Me.CategoriesSearch)
        Me.RemoveFromSession(Me.CategoryNameFilter)

        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")

        Me.RemoveFromSession(Me, "DeletedRecordIds")
    End Sub

    ''' <summary>
    ''' Restores sort, paging and the deletion queue across postbacks. A missing or blank sort falls
    ''' back to a fresh OrderBy, and missing page values keep what Control_Init set.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CStr(ViewState("CategoriesTableControl_OrderBy"))
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim() <> "" Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If

        Dim pageIndexText As String = CStr(ViewState("Page_Index"))
        If pageIndexText IsNot Nothing Then
            ' SaveViewState stores the page values as integers; CStr and CInt convert them back.
            Me.PageIndex = CInt(pageIndexText)
        End If

        Dim pageSizeText As String = CStr(ViewState("Page_Size"))
        If pageSizeText IsNot Nothing Then
            Me.PageSize = CInt(pageSizeText)
        End If

        Me.DeletedRecordIds = CStr(Me.ViewState("DeletedRecordIds"))
    End Sub

    ''' <summary>
    ''' Writes the state that LoadViewState reads, before the base class serializes the view state.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        If Me.CurrentSortOrder IsNot Nothing Then
            Me.ViewState("CategoriesTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize

        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' Paging handlers only change the page state and set DataChanged; PreRender performs the
    ''' reload, and LoadData clamps any out-of-range index.
    ''' </summary>
    Public Overridable Sub CategoriesPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            Me.PageIndex = 0
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub CategoriesPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' The last page index is not known yet; LoadData resolves it once the record count is
            ' available.
            Me.DisplayLastPage = True
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub CategoriesPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' No upper bound is checked here; for example, moving past the last of 3 pages gives
            ' index 3, which LoadData clamps back to 2.
            Me.PageIndex += 1
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Applies the typed page size and one-based page number; for example "3" becomes PageIndex 2.
    ''' Non-numeric text raises a parse error, which is shown as an alert and sets ErrorOnPage, so
    ''' no reload happens.
    ''' </summary>
    Public Overridable Sub CategoriesPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            Me.DataChanged = True
            Me.PageSize = Integer.Parse(Me.CategoriesPagination.PageSize.Text)
            Me.PageIndex = Integer.Parse(Me.CategoriesPagination.CurrentPage.Text) - 1
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub CategoriesPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' On the first page nothing changes and no reload is requested.
            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                Me.DataChanged = True
            End If
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Sorts by CategoryName. The first click replaces any other sort with ascending order, and
    ''' each later click reverses the direction.
    ''' </summary>
    Public Overridable Sub CategoryNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ValraNix.Business.BaseCategoriesTable.CategoryName)
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ValraNix.Business.BaseCategoriesTable.CategoryName, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    ''' <summary>
    ''' Deletes the checked rows immediately inside a transaction, then sets DataChanged and
    ''' ResetData so the grid reloads. A page refresh that re-posts the click is ignored so nothing
    ''' is deleted twice.
    ''' </summary>
    Public Overridable Sub CategoriesDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            If Not Me.Page.IsPageRefresh Then
                Me.DeleteSelectedRecords(False)
            End If

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            ' On failure, the transaction is rolled back and ErrorOnPage stops PreRender from
            ' reloading, so the user's selection stays visible.
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Writes every record matching the current filter and sort, not just the current page, to the
    ''' response as CSV, with the CategoryName and Description columns.
    ''' </summary>
    Public Overridable Sub CategoriesExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            Dim wc As WhereClause = CreateWhereClause()
            Dim sortOrder As OrderBy = Nothing
            sortOrder = CreateOrderBy()

            Dim exportColumns() As BaseColumn = New BaseColumn() { _
                ValraNix.Business.BaseCategoriesTable.CategoryName, _
                ValraNix.Business.BaseCategoriesTable.Description, _
                Nothing}

            Dim exportData As ExportDataToCSV = New ExportDataToCSV(ValraNix.Business.CategoriesTable.Instance, wc, sortOrder, exportColumns)
            exportData.Export(Me.Page.Response)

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
    ''' Same data as the CSV export, written as an Excel file with the two columns in default
    ''' format.
    ''' </summary>
    Public Overridable Sub CategoriesExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            Dim excelReport As ExportDataToExcel
            Dim sortOrder As OrderBy
            Dim wc As WhereClause = CreateWhereClause()
            sortOrder = Nothing
            sortOrder = CreateOrderBy()

            excelReport = New ExportDataToExcel(ValraNix.Business.CategoriesTable.Instance, wc, sortOrder)
            excelReport.AddColumn(New ExcelColumn(ValraNix.Business.BaseCategoriesTable.CategoryName, "Default"))
            excelReport.AddColumn(New ExcelColumn(ValraNix.Business.BaseCategoriesTable.Description, "Default"))

            excelReport.Export(Me.Page.Response)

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
    ''' Only opens and commits an empty transaction; the client script set in Control_Load opens the
    ''' import page in a popup and cancels this postback.
    ''' </summary>
    Public Overridable Sub CategoriesImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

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
    ''' Builds a PDF of every record matching the current filter and sort, using the report template
    ''' next to the page. It reads the records in batches of 5000 and sends the result as a download
    ''' named "Categories.pdf".
    ''' </summary>
    Public Overridable Sub CategoriesPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            Dim report As PDFReport = New PDFReport()
            report.SpecificReportFileName = Me.Page.Server.MapPath("ShowCategoriesTableInTable.CategoriesPDFButton.report")
            report.Title = "Categories"

            report.AddColumn(ValraNix.Business.BaseCategoriesTable.CategoryName.Name, ReportEnum.Align.Left, "${CategoryName}", ReportEnum.Align.Left, 15)
            report.AddColumn(ValraNix.Business.BaseCategoriesTable.Description.Name, ReportEnum.Align.Left, "${Description}", ReportEnum.Align.Left, 30)

            Dim rowsPerQuery As Integer = 5000
            Dim recordCount As Integer = 0

            report.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)

            Dim wc As WhereClause = CreateWhereClause()
            Dim sortOrder As OrderBy = CreateOrderBy()
            Dim pageNum As Integer = 0
            Dim totalRows As Integer = ValraNix.Business.BaseCategoriesTable.GetRecordCount(wc)
            Dim columns As ColumnList = ValraNix.Business.BaseCategoriesTable.GetColumnList()
            Dim records As ValraNix.Business.CategoriesRecord() = Nothing

            ' Keeps fetching batches until the read count reaches the total from GetRecordCount.
            ' For example, 12000 matches take three queries, returning 5000, 5000 and 2000
            ' records.
            Do
                records = ValraNix.Business.BaseCategoriesTable.GetRecords(wc, sortOrder, pageNum, rowsPerQuery)
                If records IsNot Nothing AndAlso records.Length > 0 AndAlso wc.RunQuery Then
                    For Each record As ValraNix.Business.CategoriesRecord In records
                        report.AddData("${CategoryName}", record.Format(ValraNix.Business.BaseCategoriesTable.CategoryName), ReportEnum.Align.Left, 100)
                        report.AddData("${Description}", record.Format(ValraNix.Business.BaseCategoriesTable.Description), ReportEnum.Align.Left, 100)
                        report.WriteRow()
                    Next
                    pageNum += 1
                    recordCount += records.Length
                End If
            Loop While records IsNot Nothing AndAlso recordCount < totalRows AndAlso wc.RunQuery

            report.Close()
            ' The binary response is written before the commit, and errors after this point are
            ' reported as alerts.
            NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title & ".pdf", report.ReportInByteArray, 0, True)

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
    ''' Finds the grid by ID on the page, clears its deferred deletions from both session and memory
    ''' so hidden rows reappear, and sets ResetData so PreRender reloads from the database without
    ''' unsaved new rows.
    ''' </summary>
    Public Overridable Sub CategoriesRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            Dim CategoriesTableControlObj As CategoriesTableControl = CType(Me.Page.FindControlRecursively("CategoriesTableControl"), CategoriesTableControl)
            CategoriesTableControlObj.ResetData = True

            CategoriesTableControlObj.RemoveFromSession(CategoriesTableControlObj, "DeletedRecordIds")
            CategoriesTableControlObj.DeletedRecordIds = Nothing
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Clears the search and filter and restores the saved or default sort, then requests a reload.
    ''' Unlike ResetControl, it leaves PageIndex alone, and LoadData clamps it if the result has
    ''' fewer pages.
    ''' </summary>
    Public Overridable Sub CategoriesResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            Me.CategoryNameFilter.ClearSelection()
            Me.CategoriesSearch.Text = ""
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If

            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same as the PDF handler but writes a Word document from its own template, sent as
    ''' "Categories.doc".
    ''' </summary>
    Public Overridable Sub CategoriesWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            Dim report As WordReport = New WordReport()
            report.SpecificReportFileName = Me.Page.Server.MapPath("ShowCategoriesTableInTable.CategoriesWordButton.word")
            report.Title = "Categories"

            report.AddColumn(ValraNix.Business.BaseCategoriesTable.CategoryName.Name, ReportEnum.Align.Left, "${CategoryName}", ReportEnum.Align.Left, 15)
            report.AddColumn(ValraNix.Business.BaseCategoriesTable.Description.Name, ReportEnum.Align.Left, "${Description}", ReportEnum.Align.Left, 30)

            Dim wc As WhereClause = CreateWhereClause()
            Dim sortOrder As OrderBy = CreateOrderBy()
            Dim rowsPerQuery As Integer = 5000
            Dim pageNum As Integer = 0
            Dim recordCount As Integer = 0
            Dim totalRows As Integer = ValraNix.Business.BaseCategoriesTable.GetRecordCount(wc)

            report.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)

            Dim columns As ColumnList = ValraNix.Business.BaseCategoriesTable.GetColumnList()
            Dim records As ValraNix.Business.CategoriesRecord() = Nothing

            Do
                records = ValraNix.Business.BaseCategoriesTable.GetRecords(wc, sortOrder, pageNum, rowsPerQuery)
                If records IsNot Nothing AndAlso records.Length > 0 AndAlso wc.RunQuery Then
                    For Each record As ValraNix.Business.CategoriesRecord In records
                        report.AddData("${CategoryName}", record.Format(ValraNix.Business.BaseCategoriesTable.CategoryName), ReportEnum.Align.Left, 100)
                        report.AddData("${Description}", record.Format(ValraNix.Business.BaseCategoriesTable.Description), ReportEnum.Align.Left, 100)
                        report.WriteRow()
                    Next
                    pageNum += 1
                    recordCount += records.Length
                End If
            Loop While records IsNot Nothing AndAlso recordCount < totalRows AndAlso wc.RunQuery

            report.save()
            NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title & ".doc", report.ReportInByteArray, 0, True)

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
    ''' The search text is read from the box by CreateWhereClause during the reload, so setting
    ''' DataChanged is enough.
    ''' </summary>
    Public Overridable Sub CategoriesSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Protected Overridable Sub CategoryNameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Me.DataChanged = True
    End Sub

    ''' <summary>
    ''' Preserved UI values per row, in DataSource order; LoadData and AddNewRecords fill it, and
    ''' DataBind reads it by index.
    ''' </summary>
    Public Property UIData() As System.Collections.Generic.List(Of Hashtable)
        Get
            Return Me._UIData
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of Hashtable))
            Me._UIData = value
        End Set
    End Property

    Public Property PageSize() As Integer
        Get
            Return Me._PageSize
        End Get
        Set(ByVal value As Integer)
            Me._PageSize = value
        End Set
    End Property

    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the count also derives TotalPages. For example, 23 records with page size 10 gives
    ''' Ceiling(2.3) = 3 pages. With a page size of 0 or less, TotalPages keeps its previous value.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property

    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property

    Public Property DataChanged() As Boolean
        Get
            Return Me._DataChanged
        End Get
        Set(ByVal value As Boolean)
            Me._DataChanged = value
        End Set
    End Property

    Public Property ResetData() As Boolean
        Get
            Return Me._ResetData
        End Get
        Set(ByVal value As Boolean)
            Me._ResetData = value
        End Set
    End Property

    ''' <summary>
    ''' A positive value makes LoadData rebuild from the posted rows and AddNewRecords prepend that
    ''' many blank rows.
    ''' </summary>
    Public Property AddNewRecord() As Integer
        Get
            Return Me._AddNewRecord
        End Get
        Set(ByVal value As Integer)
            Me._AddNewRecord = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by the grid query and all exports; reset and sort handlers change this object in
    ''' place.
    ''' </summary>
    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Records for the rows currently bound, in repeater order, with new rows first.
    ''' </summary>
    Public Property DataSource() As ValraNix.Business.CategoriesRecord()
        Get
            Return Me._DataSource
        End Get
        Set(ByVal value As ValraNix.Business.CategoriesRecord())
            Me._DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Each control property looks up its child control by ID on every access.
    ''' </summary>
    Public ReadOnly Property ArticleLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ArticleLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property CategoriesDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CategoriesExportCSVButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesExportCSVButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CategoriesExportExcelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesExportExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CategoriesImportButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesImportButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    ''' <summary>
    ''' Exposes the first, previous, next, last and page-size buttons and the page text fields used
    ''' by BindPaginationControls.
    ''' </summary>
    Public ReadOnly Property CategoriesPagination() As IPagination
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesPagination"), IPagination)
        End Get
    End Property

    Public ReadOnly Property CategoriesPDFButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesPDFButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CategoriesRefreshButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesRefreshButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CategoriesResetButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesResetButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CategoriesSearch() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesSearch"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property CategoriesSearchButton() As IThemeButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesSearchButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property CategoriesTitle() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesTitle"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property CategoriesToggleAll() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesToggleAll"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    Public ReadOnly Property CategoriesWordButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesWordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CategoryNameFilter() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryNameFilter"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

    Public ReadOnly Property CategoryNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property CategoryNameLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryNameLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property DescriptionLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "DescriptionLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property PictureLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PictureLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    ''' <summary>
    ''' Passes URL expressions to the page, with this control as the context for resolving record
    ''' values.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Fills a URL's parameters from the first checked row's record when the URL has parameters for
    ''' this control. A URL containing "{" with no row checked raises the localized no-selection
    ''' error; otherwise it is evaluated with a Nothing record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If needToProcess Then
            Dim rec As ValraNix.Business.CategoriesRecord
            Dim recCtl As CategoriesTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            rec = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    ''' <summary>
    ''' Zero-based position of the first checked row, or -1 when no row is checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordIndex() As Integer
        Dim counter As Integer = 0
        For Each recControl As CategoriesTableControlRow In Me.GetRecordControls()
            If recControl.CategoriesRecordRowSelection.Checked Then
                Return counter
            End If
            counter += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the first checked row in repeater order, or Nothing when none is checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As CategoriesTableControlRow
        Dim selectedList() As CategoriesTableControlRow = Me.GetSelectedRecordControls()
        If selectedList.Length = 0 Then
            Return Nothing
        End If
        Return selectedList(0)
    End Function

    ''' <summary>
    ''' Collects the checked rows in repeater order; an empty array means nothing is checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As CategoriesTableControlRow()
        Dim selectedList As ArrayList = New ArrayList(25)
        For Each recControl As CategoriesTableControlRow In Me.GetRecordControls()
            If recControl.CategoriesRecordRowSelection.Checked Then
                selectedList.Add(recControl)
            End If
        Next
        Return CType(selectedList.ToArray(GetType(CategoriesTableControlRow)), CategoriesTableControlRow())
    End Function

    ''' <summary>
    ''' Deletes the checked rows, raising the localized error when none is checked. With
    ''' deferDeletion, existing rows are queued for SaveData, and new and existing rows are both
    ''' hidden and unchecked. Without it, each row is deleted at once and a full reload is
    ''' requested.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As CategoriesTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If

        For Each recCtl As CategoriesTableControlRow In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                    Me.AddToDeletedRecordIds(recCtl)
                End If
                recCtl.Visible = False
                recCtl.CategoriesRecordRowSelection.Checked = False
            Else
                recCtl.Delete()
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the row control of each repeater item in display order, or Nothing when the repeater
    ''' cannot be found.
    ''' </summary>
    Public Function GetRecordControls() As CategoriesTableControlRow()
        Dim recList As ArrayList = New ArrayList()
        Dim rep As Repeater = CType(Me.FindControl("CategoriesTableControlRepeater"), Repeater)
        If rep Is Nothing Then Return Nothing

        For Each repItem As RepeaterItem In rep.Items
            Dim recControl As CategoriesTableControlRow = CType(repItem.FindControl("CategoriesTableControlRow"), CategoriesTableControlRow)
            recList.Add(recControl)
        Next

        Return CType(recList.ToArray(GetType(CategoriesTableControlRow)), CategoriesTableControlRow())
    End Function

    ''' <summary>
    ''' Gives typed access to the application page's members, such as transactions, resources and
    ''' error state.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

End Class

    
End Namespace
