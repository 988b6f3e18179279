Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Namespace Controls.EditCustomersTable

''' <summary>
''' Shows customer records as an editable grid that can be paged, sorted and searched. Click
''' handlers only change state: they set flags, the page index, the sort order or the pending
''' deletions. Control_PreRender then reloads the records through LoadData and DataBind. Sort,
''' paging, search text and pending deletions survive postbacks in view state. They also pass
''' between requests through session entries, which Control_Init reads back once and then removes.
''' </summary>
Public Class BaseCustomersTableControl
      Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Runs before view state is loaded. Values restored here are the defaults for a first visit,
    ''' and LoadViewState overrides them on postbacks. The session entries it reads are the ones
    ''' that SaveControlsToSession writes.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
            ' The saved search text is only put back on the first request. On a postback the text
            ' box already holds the value the user posted.
            If Not Me.Page.IsPostBack  Then

                  Dim initialVal As String = ""

                      If (Me.InSession(Me.CustomersSearch))
                        initialVal = Me.GetFromSession(Me.CustomersSearch)
                      End If

                  ' An empty saved value is not applied, so the text box keeps whatever the markup
                  ' gives it.
                  If initialVal <> "" Then

                        Me.CustomersSearch.Text = initialVal

                  End If

            End If

            ' The sort order is stored as XML. When no entry exists, a fresh OrderBy(true, true)
            ' is used.
            If InSession(Me,"Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
            End If
            ' The defaults are 100 rows per page and the first page, which is index 0. CInt throws
            ' if a stored value is not numeric.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "100"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

            ' Each session entry is read once and then removed. A later visit therefore starts
            ' fresh unless SaveControlsToSession has stored the values again.
            Me.ClearControlsFromSession()

    End Sub

    ''' <summary>
    ''' Dynamically added handlers are not persisted across requests, so they are attached again on
    ''' every Load. Load runs before ASP.NET raises postback events, so the clicks reach them.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

      ' Keeps the current search text under its own key, and the page's app-relative path in
      ' session. The second CreateWhereClause overload reads that path.
      Me.SaveControlsToSession_Ajax()

    ' The client-side confirm returns false when the user cancels. That stops the postback, and
    ' CustomersDeleteButton_Click never runs.
    CustomersDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

    ' Pager buttons only move PageIndex or set flags. LoadData clamps the index later.
    AddHandler CustomersPagination.FirstPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_FirstPage_Click)
    AddHandler CustomersPagination.LastPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_LastPage_Click)
    AddHandler CustomersPagination.NextPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_NextPage_Click)
    AddHandler CustomersPagination.PageSizeButton.Click, New EventHandler(AddressOf CustomersPagination_PageSizeButton_Click)
    AddHandler CustomersPagination.PreviousPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_PreviousPage_Click)

    ' Column header link buttons toggle the sort on their column.
    AddHandler AddressLabel.Click, New EventHandler(AddressOf AddressLabel_Click)
    AddHandler CityLabel1.Click, New EventHandler(AddressOf CityLabel1_Click)
    AddHandler CompanyNameLabel1.Click, New EventHandler(AddressOf CompanyNameLabel1_Click)
    AddHandler ContactNameLabel.Click, New EventHandler(AddressOf ContactNameLabel_Click)
    AddHandler ContactTitleLabel.Click, New EventHandler(AddressOf ContactTitleLabel_Click)
    AddHandler CountryLabel.Click, New EventHandler(AddressOf CountryLabel_Click)
    AddHandler CustomerIDLabel.Click, New EventHandler(AddressOf CustomerIDLabel_Click)
    AddHandler EmailAddressLabel.Click, New EventHandler(AddressOf EmailAddressLabel_Click)
    AddHandler FaxLabel.Click, New EventHandler(AddressOf FaxLabel_Click)
    AddHandler PhoneLabel.Click, New EventHandler(AddressOf PhoneLabel_Click)
    AddHandler PostalCodeLabel.Click, New EventHandler(AddressOf PostalCodeLabel_Click)
    AddHandler RegionLabel.Click, New EventHandler(AddressOf RegionLabel_Click)

    ' Toolbar buttons.
    AddHandler Me.CustomersAddButton.Click, New ImageClickEventHandler(AddressOf CustomersAddButton_Click)
    AddHandler Me.CustomersDeleteButton.Click, New ImageClickEventHandler(AddressOf CustomersDeleteButton_Click)
    AddHandler Me.CustomersSaveButton.Click, New ImageClickEventHandler(AddressOf CustomersSaveButton_Click)
    AddHandler Me.CustomersRefreshButton.Click, New ImageClickEventHandler(AddressOf CustomersRefreshButton_Click)
    AddHandler Me.CustomersResetButton.Click, New ImageClickEventHandler(AddressOf CustomersResetButton_Click)
    ' The search button is reached through its inner Button, because the theme button wrapper is
    ' an interface.
    AddHandler Me.CustomersSearchButton.Button.Click, New EventHandler(AddressOf CustomersSearchButton_Click)

    End Sub

    ''' <summary>
    ''' Builds the filter and counts the matching rows, then clamps the page index. It fills
    ''' DataSource from one of three sources: an empty array, the row controls already on screen
    ''' (while a new row is being added), or one page from the table. Last, it puts any new rows at
    ''' the front. It must run before DataBind, which reads DataSource and UIData by position.
    ''' </summary>
    Public Overridable Sub LoadData()

      Try

          Dim wc As WhereClause = Me.CreateWhereClause()

          ' A where clause that says not to run the query yields no stored rows and skips the
          ' count. The early return still calls AddNewRecords, so pending new rows stay on screen.
          If wc IsNot Nothing AndAlso wc.RunQuery = false Then

                Dim alist As ArrayList =  new ArrayList(0)

                Me.DataSource = CType(alist.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())
                Me.AddNewRecords()

                Return

          End If

          Dim sortOrder As OrderBy = CreateOrderBy()

          ' Must come before TotalRecords is set, because the TotalRecords setter derives
          ' TotalPages from PageSize.
          Me.GetPageSize()

          ' Setting the count also sets TotalPages. For example, 250 records with a page size of
          ' 100 gives Ceiling(2.5) = 3 pages.
          Me.TotalRecords = ValraNix.Business.CustomersTable.GetRecordCount(wc)

          ' Keeps PageIndex inside 0 to TotalPages - 1. For example, with 3 pages, an index of 5
          ' (after repeated Next clicks) becomes 2. DisplayLastPage also jumps to 2, and zero
          ' pages forces 0.
          If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
            PageIndex = 0
          ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
            PageIndex = Me.TotalPages - 1
          End If

        ' An empty result still sets an empty array rather than Nothing. AddNewRecords copies
        ' DataSource into a new list, and DataBind returns early when DataSource is Nothing.
        If Me.TotalRecords <= 0 Then

              Dim alist As ArrayList =  new ArrayList(0)
              Me.DataSource = CType(alist.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())

        ElseIf Me.AddNewRecord > 0 Then

              ' While a row is being added, the table is not queried again. Each existing row
              ' control reloads its record and overlays the values typed into it, so unsaved edits
              ' survive the rebind. New rows are skipped here because AddNewRecords collects them.
              Dim postdata As ArrayList = new ArrayList()

              For Each childControl As CustomersTableControlRow In Me.GetRecordControls()

                If Not (childControl.IsNewRecord)
                  ' GetUIData copies the control values onto the record. PreservedUIData is added
                  ' to UIData in the same order as postdata, so DataBind can pair the two by
                  ' index.
                  childControl.DataSource = childControl.GetRecord()
                  childControl.GetUIData()
                  postdata.Add(childControl.DataSource)
                  UIData.Add(childControl.PreservedUIData())
                End If

              Next

              Me.DataSource = CType(postdata.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())

            Else

              ' Fetches only the rows for the current zero-based page, filtered by wc and ordered
              ' by the current sort.
              Me.DataSource = ValraNix.Business.BaseCustomersTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)

          End If

          ' Puts the blank records and the records for pending new rows in front of whatever was
          ' loaded.
          Me.AddNewRecords()

            ' Row checkboxes come back unchecked after a rebind, so the select-all box is cleared
            ' to match.
            CustomersToggleAll.Checked = false

      Catch ex As Exception
        ' The inner message is added to the outer one. The alert shown by Control_PreRender's
        ' catch block then carries both texts.
        Dim msg As String = ex.Message

        If ex.InnerException IsNot Nothing Then

            msg = msg + " InnerException: " + ex.InnerException.Message

        End If

        Throw New Exception(msg, ex.InnerException)

      End Try

    End Sub

    ''' <summary>
    ''' Binds the repeater to DataSource. Each row control then gets the record at the same
    ''' position, plus the preserved UI data when there is an entry for it. Rows listed in
    ''' DeletedRecordIds are hidden until the next save.
    ''' </summary>
    Public overrides Sub DataBind()

      MyBase.DataBind()

      ' Nothing has been loaded yet, so the rows and the pager are left as they are.
      If Me.DataSource Is Nothing Then
        Return
      End If

      Me.BindPaginationControls()

      Dim recCtl As CustomersTableControlRow
      Dim index As Integer = 0

      Dim panel As Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)
      If panel Is Nothing Then
        Return
      End If

      ' Repeater items are created one for each DataSource element and in the same order. That is
      ' why the running index can address DataSource directly.
      panel.DataSource = Me.DataSource
      panel.DataBind()

      For Each repItem As RepeaterItem in panel.Items
        recCtl = CType(repItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
        recCtl.DataSource = Me.DataSource(index)

        ' UIData can be shorter than DataSource. It only has entries for rows whose screen values
        ' were kept, and rows past its end bind from the record alone.
        If index < Me.UIData.Count Then
          recCtl.PreviousUIData = Me.UIData(index)
        End If
        recCtl.DataBind()
        ' A row marked for deferred deletion stays hidden after a rebind, because the mark lives
        ' in DeletedRecordIds and not in the row.
        recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)

        index += 1
      Next

      ' Overridable hooks for labels and the search box, called after the rows are bound. They are
      ' empty in this class.
      SetAddressLabel()
      SetCityLabel()
      SetCityLabel1()
      SetCompanyNameLabel1()
      SetContactNameLabel()
      SetContactTitleLabel()
      SetCountryLabel()
      SetCountryLabel1()
      SetCustomerIDLabel()
      SetCustomersSearch()
      SetEmailAddressLabel()
      SetFaxLabel()
      SetPhoneLabel()
      SetPostalCodeLabel()
      SetRegionLabel()
      SetFormulaControls()
    End Sub

    ''' <summary>
    ''' Hook for derived classes to fill formula-driven controls after binding.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()

    End Sub

    ''' <summary>
    ''' Hook called from Control_PreRender before any reload. It is empty here.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub

    ''' <summary>
    ''' Evaluates a formula with the given record as its data source and this control as the caller.
    ''' A Nothing result becomes an empty string. When format is given, the result goes through
    ''' BaseFormulaUtils.Format; otherwise ToString is used.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

      Dim evaluator As FormulaEvaluator = New FormulaEvaluator

      evaluator.DataSource = dataSourceForEvaluate
      evaluator.CallingControl = Me

      Dim result As Object = evaluator.Evaluate(formula)

      If result Is Nothing Then
        Return ""
      End If

      If format IsNot Nothing Then
        Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
      Else
        Return result.ToString()
      End If

    End Function

    ''' <summary>
    ''' Sets the pager from PageIndex and TotalPages. For example, index 0 of 3 pages disables First
    ''' and Previous, enables Next and Last, and shows page "1". Index 2 of 3 disables Next and
    ''' Last.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()

      Me.CustomersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      Me.CustomersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      ' With zero pages, TotalPages - 1 is -1, which PageIndex never equals. Last (and Next below)
      ' would stay enabled without these explicit checks.
      If Me.TotalPages = 0 Then
        Me.CustomersPagination.LastPage.Enabled = False
      End If

      Me.CustomersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      If Me.TotalPages = 0 Then
        Me.CustomersPagination.NextPage.Enabled = False
      End If

      Me.CustomersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

      ' The page shown is one-based. When there are no pages, "0" is shown instead of "1".
      If Me.TotalPages > 0 Then
        Me.CustomersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
      Else
        Me.CustomersPagination.CurrentPage.Text = "0"
      End If
      Me.CustomersPagination.PageSize.Text = Me.PageSize.ToString()
      Me.CustomersPagination.TotalItems.Text = Me.TotalRecords.ToString()
      Me.CustomersPagination.TotalPages.Text = Me.TotalPages.ToString()
    End Sub

    ''' <summary>
    ''' Goes through every row control. Rows marked for deferred deletion are deleted, visible rows
    ''' are saved, and other hidden rows are skipped. Afterwards it forces a full reload from the
    ''' table.
    ''' </summary>
    Public Overridable Sub SaveData()

        For Each recCtl As CustomersTableControlRow In Me.GetRecordControls()

          If Me.InDeletedRecordIds(recCtl) Then
            recCtl.Delete()
          Else
            If recCtl.Visible Then
              recCtl.SaveData()
            End If
          End If

        Next

        ' DataChanged makes Control_PreRender reload. ResetData stops AddNewRecords from
        ' rebuilding the new rows, which are stored records now.
        Me.DataChanged = True
        Me.ResetData = True

        ' The saved rows count as existing from now on. DeletedRecordIds is cleared because those
        ' deletions have been carried out.
        For Each recCtl As CustomersTableControlRow In Me.GetRecordControls()
          recCtl.IsNewRecord = false
        Next
        Me.DeletedRecordIds = Nothing

    End Sub

    ''' <summary>
    ''' Returns the live CurrentSortOrder object, not a copy, so changes made by the header click
    ''' handlers apply to the next query.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
      Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Combines the optional CreateQueryClause criteria with a search over five columns. A row
    ''' matches when any of CustomerID, CompanyName, City, Region or PostalCode contains the search
    ''' text.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause

      ' Cleared before every build, so a filter left on the shared table instance does not narrow
      ' this query.
      Business.CustomersTable.Instance.InnerFilter = Nothing

      Dim wc As WhereClause = New WhereClause()
      Dim CriteriaClause As WhereClause

      CriteriaClause = CreateQueryClause()
      If Not IsNothing(CriteriaClause) Then

          wc.iAND(CriteriaClause)

      End If

              If IsValueSelected(CustomersSearch) Then

                ' Suggestions chosen from autocomplete can carry "..." at either end, which marks
                ' truncation. The dots are removed and written back to the box. For example,
                ' "...Harbor..." becomes "Harbor".
                If CustomersSearch.Text.StartsWith("...") Then
                  CustomersSearch.Text = CustomersSearch.Text.Substring(3, CustomersSearch.Text.Length -3)
                End If
                If CustomersSearch.Text.EndsWith("...") Then
                  CustomersSearch.Text = CustomersSearch.Text.Substring(0, CustomersSearch.Text.Length -3)
                End If

                ' The search value is read through GetSelectedValue, which falls back to the
                ' session value for the box.
                Dim formatedSearchString As String = MiscUtils.GetSelectedValue(CustomersSearch, Me.GetFromSession(CustomersSearch))

                If (IsValueSelected(CustomersSearch)) Then

                    Dim search As WhereClause = new WhereClause()

            ' Each column gets a Contains test, and the tests are OR'ed together. The whole group
            ' is then AND'ed onto wc, so the search narrows any CreateQueryClause criteria and
            ' never widens them.
            search.iOR(Business.CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(CustomersSearch, Me.GetFromSession(CustomersSearch)), True, false)

            search.iOR(Business.CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(CustomersSearch, Me.GetFromSession(CustomersSearch)), True, false)

            search.iOR(Business.CustomersTable.City, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(CustomersSearch, Me.GetFromSession(CustomersSearch)), True, false)

            search.iOR(Business.CustomersTable.Region, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(CustomersSearch, Me.GetFromSession(CustomersSearch)), True, false)

            search.iOR(Business.CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(CustomersSearch, Me.GetFromSession(CustomersSearch)), True, false)

                    wc.iAND(search)

                End If

    End If

    Return wc

    End Function

    ''' <summary>
    ''' Builds the filter used for autocomplete from the given text, not from the text box. The
    ''' search part is added only when fromSearchControl is "CustomersSearch" and the text is not
    ''' empty.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As WhereClause

      Business.CustomersTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
        Dim CriteriaClause As WhereClause
        Dim AppRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

      CriteriaClause = CreateQueryClause()
      If Not IsNothing(CriteriaClause) Then

          wc.iAND(CriteriaClause)

      End If

          If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "CustomersSearch"
              Dim formatedSearchString As String = searchText
              ' Removes the truncation dots that suggestions carry, then trims. For example,
              ' "...Lon " becomes "Lon". Text that is only dots or spaces is empty after trimming,
              ' and the next check then adds no search.
              If searchText.StartsWith("...") Then
                  formatedSearchString = searchText.Substring(3, searchText.Length - 3)
              End If
              If formatedSearchString.EndsWith("...") Then
                  formatedSearchString = formatedSearchString.Substring(0, formatedSearchString.Length - 3)
              End If
              formatedSearchString = formatedSearchString.Trim()

              If MiscUtils.IsValueSelected(formatedSearchString) Then

                  Dim search As WhereClause = new WhereClause()
                  ' In word-start mode, each column gets two OR'ed tests. Starts_With matches the
                  ' text at the start of the value. Contains, with the separators string put in
                  ' front as given, matches the text at the start of a later word.
                  If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                      search.iOR(Business.CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Starts_With, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchString, true, false)

                      search.iOR(Business.CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Starts_With, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchString, true, false)

                      search.iOR(Business.CustomersTable.City, BaseFilter.ComparisonOperator.Starts_With, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.City, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchString, true, false)

                      search.iOR(Business.CustomersTable.Region, BaseFilter.ComparisonOperator.Starts_With, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.Region, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchString, true, false)

                      search.iOR(Business.CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Starts_With, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchString, true, false)

                  Else

                      ' In any other mode, each column only needs to contain the text.
                      search.iOR(Business.CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.City, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.Region, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)

                  End If
                  wc.iAND(search)
              End If
          End If

    Return wc

    End Function

    ''' <summary>
    ''' Hook for extra fixed criteria. Nothing means the grid is limited by the search alone.
    ''' </summary>
    Protected Overridable Function CreateQueryClause() As WhereClause
      Return Nothing
    End Function

    ''' <summary>
    ''' Returns up to count suggestions. It scans at most 5 pages of 100 records, so no more than
    ''' 500 records. Each record gives at most one suggestion: the first of its five columns that
    ''' contains the prefix and produces a suggestion not already in the list. The result is sorted,
    ''' and every entry is wrapped in double quotes.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()

      Dim resultList As New ArrayList()
      Dim resultItem As String = ""
      Dim index As Integer = 0
      Dim wc As WhereClause
      Dim resultEntries As New ArrayList()

      ' The records are filtered in word-start mode, so they already match the prefix at the start
      ' of a word in one of the five columns.
      wc = CreateWhereClause(prefixText, "CustomersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")

      While resultList.Count < count AndAlso index < 5

        ' No sort order is given. The page index advances by one on each pass of the loop.
        Dim recordList() as ValraNix.Business.CustomersRecord = ValraNix.Business.CustomersTable.GetRecords(wc, Nothing, index, 100)
        Dim record As ValraNix.Business.CustomersRecord = Nothing

        For Each record In recordList
          If resultList.Count >= count Then
            Exit For
          End If
          resultItem = record.Format(Business.CustomersTable.CustomerID)
          ' A cheap check, ignoring case under the current culture, that runs before the regex
          ' work in FormatSuggestions. A column whose formatted value is Nothing is skipped.
          If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then

            ' Snippets are at most 50 characters, shown from the match onward. When a suggestion
            ' is added, the loop moves to the next record. When it is rejected or a duplicate, the
            ' next column is tried.
            Dim Addsuggestion As Boolean = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
            If Addsuggestion Then
              Continue For
            End If

          End If

          resultItem = record.Format(Business.CustomersTable.CompanyName)
          If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then

            Dim Addsuggestion As Boolean = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
            If Addsuggestion Then
              Continue For
            End If

          End If

          resultItem = record.Format(Business.CustomersTable.City)
          If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then

            Dim Addsuggestion As Boolean = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
            If Addsuggestion Then
              Continue For
            End If

          End If

          resultItem = record.Format(Business.CustomersTable.Region)
          If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then

            Dim Addsuggestion As Boolean = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
            If Addsuggestion Then
              Continue For
            End If

          End If

          resultItem = record.Format(Business.CustomersTable.PostalCode)
          If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then

            Dim Addsuggestion As Boolean = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
            If Addsuggestion Then
              Continue For
            End If

          End If

        Next

        ' A page shorter than 100 records is the last one, so there is nothing more to fetch.
        If recordList.Length < 100 Then
          Exit While
        End If
        index = index + 1
      End While
      ' Every entry starts with the same quote mark, so sorting them orders them by their text.
      resultList.Sort()
      ' The upper bound is Count - 1. With no suggestions this declares results(-1), which is an
      ' empty array.
      Dim results(resultList.Count - 1) As String

      Array.Copy(resultList.ToArray(), results, resultList.Count)

      Return results

    End Function

    ''' <summary>
    ''' Decides whether prefixText matches resultItem under the chosen mode. When it does, it cuts a
    ''' snippet of at most columnLength characters around the match, marks each cut with "...", and
    ''' keeps only the line holding the match. It then adds the snippet to resultList in double
    ''' quotes, unless it is already there. It returns True only when something was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

      ' Case-insensitive position of the prefix under the current culture, or -1 when it is
      ' absent.
      Dim indexOfSearchkey As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim suggestion As String = ""
      Dim StartsWith As Boolean = False
      Dim AddSuggestion As Boolean = False

      ' In word-start mode, a match after position 0 only counts if it begins a word. The regex is
      ' the separator class followed by the escaped prefix. For example, "lon" in "New London"
      ' matches the space at index 3, so indexOfSearchkey is 3 and StartsWith is True.
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (indexOfSearchkey = 0) Then

        Dim regex_StartsWith As Regex = new Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If regex_StartsWith.IsMatch(resultItem) Then
          indexOfSearchkey = regex_StartsWith.Match(resultItem).Index
          StartsWith = True
        End If
        ' When the separator found is not a space, the match is widened back to the start of the
        ' run of non-space characters. For example, "lou" in "Saint-Louis" first matches '-' at 5,
        ' and the "\S*" pattern then moves the start to 0. A match inside a word, such as "ond" in
        ' "London", sets neither, and no suggestion is added.
        If resultItem.Chars(indexOfSearchkey).ToString() <> " " Then
          Dim regex_StartsWith_WithSearchText As Regex = new Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If regex_StartsWith_WithSearchText.IsMatch(resultItem) Then
            indexOfSearchkey = regex_StartsWith_WithSearchText.Match(resultItem).Index
            StartsWith = True
          End If
        End If

      End If

      ' The match qualifies if it is at the start, at a word start, or anywhere when the mode is
      ' "AnywhereInString".
      If indexOfSearchkey = 0 Or StartsWith Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

        ' This mode shows the text from the match onward.
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

          ' In anywhere mode, the start moves back to the beginning of the word that holds the
          ' match.
          Dim regex_BeginsWith As Regex = new Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso regex_BeginsWith.IsMatch(resultItem) Then
            indexOfSearchkey = regex_BeginsWith.Match(resultItem).Index
            StartsWith = True
          End If
          ' Examples with a column length of 50. For an 80-character item matched at 0, the result
          ' is 47 characters plus "...". Matched at 10, it is "..." plus 44 characters plus "...".
          ' Matched at 40, only 40 characters remain, so it is "..." plus the rest. Each result is
          ' at most 50 characters.
          If Len(resultItem) - indexOfSearchkey <= columnLength Then
            If indexOfSearchkey = 0 Then
              suggestion = resultItem
            Else
              suggestion = "..." & resultItem.Substring(indexOfSearchkey, Len(resultItem) - indexOfSearchkey)
            End If
          Else
            If indexOfSearchkey = 0 Then
              suggestion = resultItem.Substring(indexOfSearchkey, columnLength - 3) & "..."
            Else
              suggestion = "..." & resultItem.Substring(indexOfSearchkey, columnLength - 6) & "..."
            End If
          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          ' This mode centres the match. With a length of 50, up to 25 characters are kept before
          ' it. Short items are shown whole. A match near either end shows the first or last 50
          ' characters, with dots on the side that was cut.
          Dim searchKeyLengthToDisplay As Integer = CInt(columnLength / 2)
          If Len(resultItem) <= columnLength Then
            suggestion = resultItem
          Else
            If indexOfSearchkey + Len(prefixText) = columnLength
              suggestion = resultItem.Substring(0, columnLength) & "..."
            Else
              If Len(resultItem) - indexOfSearchkey < searchKeyLengthToDisplay Then
                suggestion = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
              Else
                If indexOfSearchkey <= searchKeyLengthToDisplay
                  suggestion = resultItem.Substring(0, columnLength) & "..."
                Else
                  suggestion = "..." & resultItem.Substring(indexOfSearchkey - searchKeyLengthToDisplay, columnLength) & "..."
                End If
              End If
            End If
          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          ' This mode shows the text up to the end of the word holding the match. The index moves
          ' to the next whitespace after the match start, or to the end of the item. For example,
          ' "Har" in "Blue Harbor Trading" gives index 11, so the result is "Blue Harbor...".
          Dim regex_EndsWith As Regex
          regex_EndsWith = new Regex("\s", RegexOptions.IgnoreCase)
          If regex_EndsWith.IsMatch(resultItem, indexOfSearchkey + 1) Then
            indexOfSearchkey = regex_EndsWith.Match(resultItem, indexOfSearchkey + 1).Index
          Else
            indexOfSearchkey = resultItem.Length
          End If
          If indexOfSearchkey > Len(resultItem) Then
            indexOfSearchkey = Len(resultItem)
          End If
          If indexOfSearchkey <= columnLength Then
            If indexOfSearchkey = Len(resultItem) Then
              suggestion = resultItem.Substring(0, indexOfSearchkey)
            Else
              suggestion = resultItem.Substring(0, indexOfSearchkey) & "..."
            End If
          Else
            If indexOfSearchkey = Len(resultItem) Then
              suggestion = "..." & resultItem.Substring(indexOfSearchkey - (columnLength - 3), columnLength - 3)
            Else
              suggestion = "..." & resultItem.Substring(indexOfSearchkey - (columnLength - 6), columnLength - 6) & "..."
            End If
          End If
        End If

        ' Multi-line values are reduced to the line holding the match. The snippet is cut at the
        ' first line break after the prefix, and any "..." already at the end is kept.
        Dim StartIndexOfPrefixText As Integer = suggestion.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
        Dim regex_NewLineForward As Regex = new Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
        Dim positionOfNewLine_ForwardSearch As Integer = -1
        If StartIndexOfPrefixText >= 0 AndAlso regex_NewLineForward.IsMatch(suggestion, StartIndexOfPrefixText) Then
          positionOfNewLine_ForwardSearch = regex_NewLineForward.Match(suggestion, StartIndexOfPrefixText).Index
        End If

        If positionOfNewLine_ForwardSearch > -1 Then
          If suggestion.EndsWith("...") Then
            suggestion = suggestion.Substring(0, positionOfNewLine_ForwardSearch) & "..."
          Else
            suggestion = suggestion.Substring(0, positionOfNewLine_ForwardSearch)
          End If
        End If

        ' A right-to-left search from the prefix position finds the nearest line break before it.
        ' Everything up to that break is dropped, and a leading "..." is kept.
        Dim regex_NewLineBackWard As Regex = new Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
        Dim positionOfNewLine_BackwardSearch As Integer = -1
        If StartIndexOfPrefixText >= 0 AndAlso regex_NewLineBackWard.IsMatch(suggestion, StartIndexOfPrefixText) Then
          positionOfNewLine_BackwardSearch = regex_NewLineBackWard.Match(suggestion, StartIndexOfPrefixText).Index
        End If

        If positionOfNewLine_BackwardSearch > -1 Then
          If suggestion.StartsWith("...") Then
            ' The match is run again to get its length: 1 for \n and 2 for \r\n. That way the kept
            ' text starts just after the break.
            suggestion = "..." & suggestion.Substring(positionOfNewLine_BackwardSearch + regex_NewLineBackWard.Match(suggestion, StartIndexOfPrefixText).Length)
          Else
            suggestion = suggestion.Substring(positionOfNewLine_BackwardSearch + regex_NewLineBackWard.Match(suggestion, StartIndexOfPrefixText).Length)
          End If
        End If

        ' Duplicates are checked in their quoted form, because that is how entries are stored. Two
        ' columns or records that give the same snippet add it only once.
        If suggestion IsNot Nothing AndAlso Not resultList.Contains("""" & suggestion & """") Then
          resultList.Add("""" & suggestion & """")
          AddSuggestion = True
        End If
      End If
      Return AddSuggestion
    End Function

    ''' <summary>
    ''' Called by LoadData just before the record count is set. PageSize as it stands after this
    ''' call is the value used to derive TotalPages.
    ''' </summary>
    Protected Overridable Sub GetPageSize()

      If CustomersPagination.PageSize.Text.Trim <> "" Then
        Try
        Catch ex As Exception
        End Try
      End If

    End Sub

    ''' <summary>
    ''' Puts new rows in front of DataSource. Unless ResetData is set, every visible row that is
    ''' still new is rebuilt from its text boxes, so typed values survive the rebind. Then
    ''' AddNewRecord blank records are inserted at the top. UIData receives matching entries at the
    ''' same positions.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()

      Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As List(Of Hashtable) = new List(Of Hashtable)()

      ' After a save or a refresh, ResetData is set and the new rows still being edited are
      ' dropped, not rebuilt.
      If Not Me.ResetData Then
          Dim CustomersTableControlRepeater As Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)
            If CustomersTableControlRepeater Is Nothing Then
              Return
            End If

              For Each repItem As RepeaterItem in CustomersTableControlRepeater.Items

                Dim recControl As CustomersTableControlRow = CType(repItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)

                ' A hidden new row was removed with deferred deletion. Skipping it here is what
                ' makes it disappear, because new rows have no stored id to record.
                If Not recControl.Visible Then Continue For

                  If recControl.IsNewRecord() Then

                  Dim rec As ValraNix.Business.CustomersRecord = New ValraNix.Business.CustomersRecord()

                  ' Only non-empty boxes are parsed into their column, so blank fields stay unset
                  ' on the new record.
                  If recControl.Address.Text <> "" Then
                    rec.Parse(recControl.Address.Text, Business.CustomersTable.Address)
                  End If
                  If recControl.City.Text <> "" Then
                    rec.Parse(recControl.City.Text, Business.CustomersTable.City)
                  End If
                  If recControl.CompanyName.Text <> "" Then
                    rec.Parse(recControl.CompanyName.Text, Business.CustomersTable.CompanyName)
                  End If
                  If recControl.ContactName.Text <> "" Then
                    rec.Parse(recControl.ContactName.Text, Business.CustomersTable.ContactName)
                  End If
                  If recControl.ContactTitle.Text <> "" Then
                    rec.Parse(recControl.ContactTitle.Text, Business.CustomersTable.ContactTitle)
                  End If
                  If recControl.Country.Text <> "" Then
                    rec.Parse(recControl.Country.Text, Business.CustomersTable.Country)
                  End If
                  If recControl.CustomerID.Text <> "" Then
                    rec.Parse(recControl.CustomerID.Text, Business.CustomersTable.CustomerID)
                  End If
                  If recControl.EmailAddress.Text <> "" Then
                    rec.Parse(recControl.EmailAddress.Text, Business.CustomersTable.EmailAddress)
                  End If
                  If recControl.Fax.Text <> "" Then
                    rec.Parse(recControl.Fax.Text, Business.CustomersTable.Fax)
                  End If
                  If recControl.Phone.Text <> "" Then
                    rec.Parse(recControl.Phone.Text, Business.CustomersTable.Phone)
                  End If
                  If recControl.PostalCode.Text <> "" Then
                    rec.Parse(recControl.PostalCode.Text, Business.CustomersTable.PostalCode)
                  End If
                  If recControl.Region.Text <> "" Then
                    rec.Parse(recControl.Region.Text, Business.CustomersTable.Region)
                  End If
                            ' The UI data and the record are added in the same order, so their
                            ' positions match when DataBind pairs them.
                            newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)

                  End If

                Next

          End If

            ' Each blank record is inserted at index 0. For example, with AddNewRecord = 1 and
            ' pending new rows A and B, the list becomes [blank, A, B], and DataSource becomes
            ' [blank, A, B, existing rows...].
            For createCount As Integer = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New ValraNix.Business.CustomersRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next

            ' Cleared so that the next reload does not add another blank row.
            Me.AddNewRecord = 0

        If newRecordList.Count > 0 Then

            ' Relies on DataSource being an array at this point. LoadData always sets it, empty or
            ' not, before calling here.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = CType(finalList.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())

        End If

        If newUIDataList.Count > 0 Then
            ' Inserted at 0 as well, so UIData matches DataSource from the top. The entries for
            ' existing rows, added in LoadData, come after these.
            Me.UIData.InsertRange(0, newUIDataList)
        End If

    End Sub

    ''' <summary>
    ''' Records a row for deletion at the next SaveData. Ids are stored as "[id]", separated by
    ''' commas, for example "[A1],[B2]". New rows have nothing stored to delete, so they are
    ''' ignored.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As CustomersTableControlRow)

      If rec.IsNewRecord() Then
        Return
      End If

      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
        Me.DeletedRecordIds &= ","
      End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    ''' <summary>
    ''' Checks whether "[id]" occurs anywhere in the list. The brackets keep "[1]" from matching
    ''' inside "[12]".
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As CustomersTableControlRow) As Boolean

      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
        Return False
      End If

      Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0

    End Function

    ''' <summary>
    ''' The pending deletions as a string. SaveViewState and SaveControlsToSession persist it, and
    ''' it is cleared after SaveData or a refresh.
    ''' </summary>
    Private _DeletedRecordIds As String
    Public Property DeletedRecordIds() As String
      Get
        Return Me._DeletedRecordIds
      End Get
      Set
        Me._DeletedRecordIds = Value
      End Set
    End Property

    ''' <summary>
    ''' Overridable hooks that DataBind calls for each header label. They are empty in this class.
    ''' </summary>
    Public Overridable Sub SetAddressLabel()

    End Sub

    Public Overridable Sub SetCityLabel()

    End Sub

    Public Overridable Sub SetCityLabel1()

    End Sub

    Public Overridable Sub SetCompanyNameLabel1()

    End Sub

    Public Overridable Sub SetContactNameLabel()

    End Sub

    Public Overridable Sub SetContactTitleLabel()

    End Sub

    Public Overridable Sub SetCountryLabel()

    End Sub

    Public Overridable Sub SetCountryLabel1()

    End Sub

    Public Overridable Sub SetCustomerIDLabel()

    End Sub

    Public Overridable Sub SetEmailAddressLabel()

    End Sub

    Public Overridable Sub SetFaxLabel()

    End Sub

    Public Overridable Sub SetPhoneLabel()

    End Sub

    Public Overridable Sub SetPostalCodeLabel()

    End Sub

    Public Overridable Sub SetRegionLabel()

    End Sub

    ''' <summary>
    ''' Hook for the search box, called from DataBind. It is empty here.
    ''' </summary>
    Public Overridable Sub SetCustomersSearch()

    End Sub

    ''' <summary>
    ''' Runs after all click handlers, which only set flags. It reloads and rebinds inside a
    ''' transaction when the page is being refreshed or the data changed or was reset. Any error
    ''' becomes a script alert, and EndTransaction always runs.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

      Try
        DbUtils.StartTransaction()
        Me.RegisterPostback()

        ' When a handler has set ErrorOnPage, the reload is skipped so the posted values and the
        ' alert stay on screen.
        If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()
          Me.DataBind()
        End If
      Catch ex As Exception
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

    ''' <summary>
    ''' Stores the search text, the sort as XML, the page index and size, and the pending deletions.
    ''' Control_Init reads them back on the next request, and ClearControlsFromSession removes them.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
      Call MyBase.SaveControlsToSession

            SaveToSession(Me.CustomersSearch, Me.CustomersSearch.Text)

          If Not Me.CurrentSortOrder Is Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
          End If

          Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
          Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

      SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

    ''' <summary>
    ''' Stores the search text under a separate key, plus the page's app-relative path.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()

            SaveToSession("CustomersSearch_Ajax", Me.CustomersSearch.Text)

      System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
    End Sub

    ''' <summary>
    ''' Removes exactly the entries that SaveControlsToSession writes, so nothing is restored twice.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
      Call MyBase.ClearControlsFromSession()

            RemoveFromSession(Me.CustomersSearch)

          RemoveFromSession(Me, "Order_By")
          RemoveFromSession(Me, "Page_Index")
          RemoveFromSession(Me, "Page_Size")

      RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    ''' <summary>
    ''' On postbacks this runs after Control_Init, so view state wins over the values taken from
    ''' session. When no sort was saved, the default OrderBy(true, true) is used.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Dim orderByStr As String = CType(ViewState("CustomersTableControl_OrderBy"), String)

      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
      End If

            ' Page index and size are only overwritten when they were saved, so values set in
            ' Control_Init otherwise remain.
            Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
            If pageIndexText IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexText)
            End If

            Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
            If pageSizeText IsNot Nothing Then
                Me.PageSize = CInt(pageSizeText)
            End If
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
    End Sub

    ''' <summary>
    ''' The entries are written before the base call, so they are included in the state it returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object

            If Not Me.CurrentSortOrder Is Nothing Then

                ViewState("CustomersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()

            End If
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize

      ViewState("DeletedRecordIds") = Me.DeletedRecordIds

      Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' Page handlers only set the target. Control_PreRender reloads because DataChanged is True.
    ''' </summary>
    Public Overridable Sub CustomersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

      Try

          Me.PageIndex = 0

          Me.DataChanged = True

      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' The last page index is not known until the count is taken, so LoadData turns this flag into
    ''' TotalPages - 1.
    ''' </summary>
    Public Overridable Sub CustomersPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

      Try

          Me.DisplayLastPage = True

          Me.DataChanged = True

      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' No upper bound here. LoadData clamps the index, so Next on the last of 3 pages gives index
    ''' 3, which is put back to 2.
    ''' </summary>
    Public Overridable Sub CustomersPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

      Try

          Me.PageIndex += 1

          Me.DataChanged = True

      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' Reads both pager boxes. The current page text is one-based, hence the minus one. Non-numeric
    ''' text throws, the alert is shown, and ErrorOnPage stops the reload.
    ''' </summary>
    Public Overridable Sub CustomersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)

      Try

          Me.DataChanged = True
          Me.PageSize = Integer.Parse(CustomersPagination.PageSize.Text)
          PageIndex = Integer.Parse(CustomersPagination.CurrentPage.Text) - 1

      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' On the first page nothing changes, and no reload is requested.
    ''' </summary>
    Public Overridable Sub CustomersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

      Try

          If Me.PageIndex > 0 Then
            Me.PageIndex -= 1
            Me.DataChanged = True
          End If

      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' Clicking a column that is not in the sort replaces the whole sort with that column,
    ''' ascending. Clicking it again reverses the direction. Either way, DataChanged requests a
    ''' reload.
    ''' </summary>
    Public Overridable Sub AddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Address)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Address, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle as AddressLabel_Click, for City.
    ''' </summary>
    Public Overridable Sub CityLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.City)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.City, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for CompanyName.
    ''' </summary>
    Public Overridable Sub CompanyNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.CompanyName)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.CompanyName, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for ContactName.
    ''' </summary>
    Public Overridable Sub ContactNameLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.ContactName)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.ContactName, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for ContactTitle.
    ''' </summary>
    Public Overridable Sub ContactTitleLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.ContactTitle)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.ContactTitle, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for Country.
    ''' </summary>
    Public Overridable Sub CountryLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Country)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Country, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for CustomerID.
    ''' </summary>
    Public Overridable Sub CustomerIDLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.CustomerID)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.CustomerID, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for EmailAddress.
    ''' </summary>
    Public Overridable Sub EmailAddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.EmailAddress)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.EmailAddress, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for Fax.
    ''' </summary>
    Public Overridable Sub FaxLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Fax)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Fax, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for Phone.
    ''' </summary>
    Public Overridable Sub PhoneLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Phone)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Phone, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for PostalCode.
    ''' </summary>
    Public Overridable Sub PostalCodeLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.PostalCode)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.PostalCode, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Same toggle, for Region.
    ''' </summary>
    Public Overridable Sub RegionLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Region)

      If sortItem Is Nothing Then

        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Region, OrderByItem.OrderDir.Asc)
      Else

        sortItem.Reverse()

      End If

      Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' Requests one blank row. AddNewRecords inserts it during the reload that DataChanged
    ''' triggers.
    ''' </summary>
    Public Overridable Sub CustomersAddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        Utils.DbUtils.StartTransaction()
        Me.AddNewRecord = 1
        Me.DataChanged = True
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()
      End Try
    End Sub

    ''' <summary>
    ''' Saves through the page only when the request is not a browser refresh and all validators
    ''' pass. On an error the transaction is rolled back and the message is shown as an alert.
    ''' </summary>
    Public Overridable Sub CustomersSaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        Utils.DbUtils.StartTransaction()
        If Not Page.IsPageRefresh AndAlso Page.IsValid Then
          Page.SaveData()
        End If
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()
      End Try
    End Sub

    ''' <summary>
    ''' Deletes the checked rows at once, inside the transaction. When nothing is checked,
    ''' DeleteSelectedRecords throws and the message appears as an alert.
    ''' </summary>
    Public Overridable Sub CustomersDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try

        Utils.DbUtils.StartTransaction()

        If Not Page.IsPageRefresh Then

          Me.DeleteSelectedRecords(false)

        End If

        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()

      End Try
    End Sub

    ''' <summary>
    ''' Finds the table control on the page and sets ResetData on it. That discards rows still being
    ''' added and pending deletions, both in memory and in session, and the rows are reloaded from
    ''' the table.
    ''' </summary>
    Public Overridable Sub CustomersRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        Dim CustomersTableControlModule As CustomersTableControl = CType(Me.Page.FindControlRecursively("CustomersTableControl"), CustomersTableControl)
        CustomersTableControlModule.ResetData = True
        CustomersTableControlModule.RemoveFromSession(CustomersTableControlModule, "DeletedRecordIds")

        CustomersTableControlModule.DeletedRecordIds = Nothing

      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' Clears the search text and puts the sort back to the one saved in session, or to the default
    ''' when there is none. DataChanged then requests a reload.
    ''' </summary>
    Public Overridable Sub CustomersResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try

            Me.CustomersSearch.Text = ""

        Me.CurrentSortOrder.Reset()
        If InSession(Me,"Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
        End If

        Me.DataChanged = True
      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' Only requests a reload. CreateWhereClause reads the search text during that reload.
    ''' </summary>
    Public Overridable Sub CustomersSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try
        Me.DataChanged = True
      Catch ex As Exception
        Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally

      End Try
    End Sub

    ''' <summary>
    ''' Holds preserved screen values for each row, in the same positions as DataSource.
    ''' </summary>
    Private _UIData As List(Of Hashtable) = New List(Of Hashtable)()
    Public Property UIData() As List(Of Hashtable)
      Get
        Return Me._UIData
      End Get
      Set
        Me._UIData = Value
      End Set
    End Property

    Private _PageSize As Integer
    Public Property PageSize() As Integer
      Get
        Return Me._PageSize
      End Get
      Set
        Me._PageSize = Value
      End Set
    End Property

    ''' <summary>
    ''' Zero-based index of the page shown.
    ''' </summary>
    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set
        Me._PageIndex = Value
      End Set
    End Property

    ''' <summary>
    ''' Setting the count also updates TotalPages when PageSize is positive. With PageSize 0,
    ''' TotalPages keeps its previous value.
    ''' </summary>
    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
      Get
        Return Me._TotalRecords
      End Get
      Set
        If Me.PageSize > 0 Then
            Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
        End If
        Me._TotalRecords = Value
      End Set
    End Property

    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set
        Me._TotalPages = Value
      End Set
    End Property

    ''' <summary>
    ''' Set by the Last button. LoadData reads it to jump to the final page.
    ''' </summary>
    Private _DisplayLastPage As Boolean

    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set
        Me._DisplayLastPage = Value
      End Set
    End Property

    ''' <summary>
    ''' When True, Control_PreRender reloads and rebinds the grid.
    ''' </summary>
    Private _DataChanged As Boolean = false
    Public Property DataChanged() As Boolean
      Get
        Return Me._DataChanged
      End Get
      Set
        Me._DataChanged = Value
      End Set
    End Property

    ''' <summary>
    ''' When True, Control_PreRender reloads and AddNewRecords does not rebuild new rows from the
    ''' screen.
    ''' </summary>
    Private _ResetData As Boolean = false
    Public Property ResetData() As Boolean
      Get
        Return Me._ResetData
      End Get
      Set
        Me._ResetData = Value
      End Set
    End Property

    ''' <summary>
    ''' Number of blank rows to put at the top during the next AddNewRecords. It is then reset to 0.
    ''' </summary>
    Private _AddNewRecord As Integer = 0
    Public Property AddNewRecord() As Integer
      Get
        Return Me._AddNewRecord
      End Get
      Set
        Me._AddNewRecord = Value
      End Set
    End Property

    ''' <summary>
    ''' Shared sort order. Header clicks change it in place, and CreateOrderBy hands it to the
    ''' query.
    ''' </summary>
    Private _CurrentSortOrder As OrderBy = Nothing
    Public Property CurrentSortOrder() As OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set
        Me._CurrentSortOrder = Value
      End Set
    End Property

    ''' <summary>
    ''' Records for the current rebind, in display order. It stays Nothing until LoadData runs.
    ''' </summary>
    Private _DataSource() As ValraNix.Business.CustomersRecord = Nothing
    Public Property DataSource() As ValraNix.Business.CustomersRecord()
      Get
        Return Me._DataSource
      End Get
      Set
        Me._DataSource = Value
      End Set
    End Property

#Region "Helper Properties"

    ''' <summary>
    ''' Each helper property searches the control tree by id on every access. Nothing is cached, and
    ''' Nothing comes back when the id is not found.
    ''' </summary>
    Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

    Public ReadOnly Property CityLabel1() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel1"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property CompanyNameLabel1() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyNameLabel1"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property ContactNameLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactNameLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property ContactTitleLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitleLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property CountryLabel1() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel1"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

    Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property CustomersAddButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersAddButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property CustomersSaveButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersSaveButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property CustomersDeleteButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersDeleteButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    ''' <summary>
    ''' The pager is reached through an interface that exposes its buttons and text boxes.
    ''' </summary>
    Public ReadOnly Property CustomersPagination() As Global.ValraNix.UI.IPagination
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersPagination"), Global.ValraNix.UI.IPagination)
      End Get
    End Property

    Public ReadOnly Property CustomersRefreshButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRefreshButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property CustomersResetButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersResetButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property CustomersSearch() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersSearch"), System.Web.UI.WebControls.TextBox)
      End Get
    End Property

    Public ReadOnly Property CustomersSearchButton() As Global.ValraNix.UI.IThemeButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersSearchButton"), Global.ValraNix.UI.IThemeButton)
      End Get
    End Property

    Public ReadOnly Property CustomersTitle() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersTitle"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

    Public ReadOnly Property CustomersToggleAll() As System.Web.UI.WebControls.CheckBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersToggleAll"), System.Web.UI.WebControls.CheckBox)
      End Get
    End Property

    Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property FaxLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

    Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Hands the URL to the page's evaluator, with this control as the context.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Only URLs with parameters for this control are processed. A URL containing "{" requires a
    ''' checked row, and the record of the first checked row supplies the values.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String

      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As CustomersTableControlRow = Me.GetSelectedRecordControl()
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If
        Dim rec As ValraNix.Business.CustomersRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return url

    End Function

    ''' <summary>
    ''' Returns the first checked row in display order, or Nothing when no row is checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As CustomersTableControlRow

      Dim selectedList() As CustomersTableControlRow = Me.GetSelectedRecordControls()
      If selectedList.Length = 0 Then
        Return Nothing
      End If

      Return selectedList(0)

    End Function

    ''' <summary>
    ''' Collects the rows whose selection checkbox is checked, in repeater order.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As CustomersTableControlRow()

      Dim selectedList As ArrayList = new ArrayList(25)
      Dim recControl As CustomersTableControlRow
      For Each recControl In Me.GetRecordControls()
        If recControl.CustomersRecordRowSelection.Checked Then
          selectedList.Add(recControl)
        End If

      Next
      Return CType(selectedList.ToArray(GetType(CustomersTableControlRow)), CustomersTableControlRow())

    End Function

    ''' <summary>
    ''' With deferDeletion, stored rows are listed in DeletedRecordIds, and every selected row is
    ''' hidden and unchecked until SaveData runs. Without it, each row is deleted immediately and a
    ''' full reload is forced.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

      Dim recList() As CustomersTableControlRow = Me.GetSelectedRecordControls()
      If recList.Length = 0 Then
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
      End If

      Dim recCtl As CustomersTableControlRow
      For Each recCtl In recList
        If deferDeletion Then

          If Not recCtl.IsNewRecord Then

            Me.AddToDeletedRecordIds(recCtl)

          End If
          recCtl.Visible = false

          recCtl.CustomersRecordRowSelection.Checked = False

        Else

          recCtl.Delete()

          Me.DataChanged = True
          Me.ResetData = True

        End If
      Next

    End Sub

    ''' <summary>
    ''' Returns the row controls in repeater order. It returns Nothing, not an empty array, when the
    ''' repeater is not found.
    ''' </summary>
    Public Function GetRecordControls() As CustomersTableControlRow()

      Dim recList As ArrayList = new ArrayList()
      Dim recCtl As CustomersTableControlRow
      Dim CustomersTableControlRepeater as Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)

      If CustomersTableControlRepeater Is Nothing Then
        Return Nothing
      End If

      Dim repeaterItem As RepeaterItem
      For Each repeaterItem In CustomersTableControlRepeater.Items

        recCtl = CType(repeaterItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
        recList.Add(recCtl)
      Next

      Return CType(recList.ToArray(GetType(CustomersTableControlRow)), CustomersTableControlRow())

    End Function

    ''' <summary>
    ''' Returns the base Page cast to the application page type, which gives access to its
    ''' transaction, validation and resource helpers.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
      Get
        Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
      End Get
    End Property
#End Region

End Class

End Namespace
