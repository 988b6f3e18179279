Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business

Namespace Controls.EditEmployeesTable

''' <summary>
''' The generated superclass for the <see cref="EmployeesTableControl"></see> class: the employees
''' edited in place, with rows added, saved and deleted (deletions are held until Save).
''' </summary>
Public Class BaseEmployeesTableControl
    Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Shows the employee records one page at a time in a repeater, where they can be edited in
    ''' place, sorted, searched, paged, extended with blank rows, marked for deletion and saved. The
    ''' click handlers only set state: PageIndex, DisplayLastPage, CurrentSortOrder, DataChanged,
    ''' ResetData and AddNewRecord. Control_PreRender then runs LoadData and DataBind once, after
    ''' every handler, inside a transaction. Paging, sort order and pending deletions travel between
    ''' postbacks in view state, and Control_Init reads them once from session and then clears them
    ''' there. A deleted row is only hidden and its id recorded in DeletedRecordIds until SaveData
    ''' removes it. New rows that are not yet saved are rebuilt from their posted inputs by
    ''' AddNewRecords, so a reload does not lose them.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      ' The stored search text is applied only on the first request. On a postback the text box
      ' keeps its posted value.
      If Not Me.Page.IsPostBack AndAlso Me.InSession(Me.EmployeesSearch) Then
        Me.EmployeesSearch.Text = Me.GetFromSession(Me.EmployeesSearch)
      End If
      ' Session keys written by SaveControlsToSession are read here, and the names must match.
      If InSession(Me, "Order_By") Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
      Else
        Me.CurrentSortOrder = New OrderBy(True, True)
      End If
      ' The defaults 10 and 0 apply when nothing is stored. On a postback LoadViewState runs after
      ' Init and replaces these values.
      Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
      Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
      ' Session values are used once. After this, view state carries paging and sort order.
      Me.ClearControlsFromSession()
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      Me.SaveControlsToSession_Ajax()
      ' The confirm dialog returns false when the user cancels, and the click then does not post
      ' back.
      EmployeesDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

      ' Dynamic handlers do not persist between requests, so they are attached on every Load,
      ' before the click events fire.
      AddHandler EmployeesPagination.FirstPage.Click, AddressOf EmployeesPagination_FirstPage_Click
      AddHandler EmployeesPagination.LastPage.Click, AddressOf EmployeesPagination_LastPage_Click
      AddHandler EmployeesPagination.NextPage.Click, AddressOf EmployeesPagination_NextPage_Click
      AddHandler EmployeesPagination.PageSizeButton.Click, AddressOf EmployeesPagination_PageSizeButton_Click
      AddHandler EmployeesPagination.PreviousPage.Click, AddressOf EmployeesPagination_PreviousPage_Click

      AddHandler LastNameLabel1.Click, AddressOf LastNameLabel1_Click
      AddHandler FirstNameLabel.Click, AddressOf FirstNameLabel_Click
      AddHandler TitleLabel.Click, AddressOf TitleLabel_Click
      AddHandler TitleOfCourtesyLabel.Click, AddressOf TitleOfCourtesyLabel_Click
      AddHandler BirthDateLabel.Click, AddressOf BirthDateLabel_Click
      AddHandler HireDateLabel.Click, AddressOf HireDateLabel_Click
      AddHandler AddressLabel.Click, AddressOf AddressLabel_Click
      AddHandler ReportsToLabel1.Click, AddressOf ReportsToLabel1_Click

      AddHandler Me.EmployeesAddButton.Click, AddressOf EmployeesAddButton_Click
      AddHandler Me.EmployeesDeleteButton.Click, AddressOf EmployeesDeleteButton_Click
      AddHandler Me.EmployeesSaveButton.Click, AddressOf EmployeesSaveButton_Click
      AddHandler Me.EmployeesRefreshButton.Click, AddressOf EmployeesRefreshButton_Click
      AddHandler Me.EmployeesResetButton.Click, AddressOf EmployeesResetButton_Click
      AddHandler Me.EmployeesSearchButton.Button.Click, AddressOf EmployeesSearchButton_Click
      AddHandler Me.EmployeesFilterButton.Button.Click, AddressOf EmployeesFilterButton_Click
    End Sub

    Public Overridable Sub LoadData()
      Try
        ' The record count is taken before any page is fetched, because setting TotalRecords
        ' recomputes TotalPages. The clamping below needs that value. For example, 23 records with
        ' PageSize 10 give 3 pages, and a PageIndex of 5 becomes 2.
        Dim wc As WhereClause = Me.CreateWhereClause()
        Dim sortOrder As OrderBy = CreateOrderBy()
        Me.TotalRecords = EmployeesTable.GetRecordCount(wc)
        ' With no records TotalPages is 0, so any index falls back to 0.
        If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
          PageIndex = 0
        ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
          PageIndex = Me.TotalPages - 1
        End If
        If Me.TotalRecords <= 0 Then
          ' An empty array rather than Nothing, so DataBind still runs and the pager shows zeros.
          Me.DataSource = New EmployeesRecord() {}
        ElseIf Me.AddNewRecord > 0 Then
          ' Adding a row keeps the rows on screen with their unsaved edits.
          Dim postdata As New ArrayList()
          ' When a row is being added, the table is not requeried. Each saved row on screen gets
          ' its record back with the posted edits applied, and its UI state is kept at the same
          ' position in UIData. New rows are skipped here because AddNewRecords collects them.
          For Each rc As EmployeesTableControlRow In Me.GetRecordControls()
            If Not rc.IsNewRecord Then
              rc.DataSource = rc.GetRecord()
              rc.GetUIData()
              postdata.Add(rc.DataSource)
              UIData.Add(rc.PreservedUIData())
            End If
          Next
          Me.DataSource = CType(postdata.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
        Else
          ' The normal path fetches only the current page, in the current sort order.
          Me.DataSource = EmployeesTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
        End If
        ' Runs on all three paths, so pending new rows appear even when the table has no records.
        Me.AddNewRecords()
        EmployeesToggleAll.Checked = False
      Catch ex As Exception
        Dim msg As String = ex.Message
        ' The inner message is appended to the outer one, so a single message reaches the alert
        ' shown by Control_PreRender.
        If ex.InnerException IsNot Nothing Then msg = msg & " InnerException: " & ex.InnerException.Message
        Throw New Exception(msg, ex.InnerException)
      End Try
    End Sub

    Public Overrides Sub DataBind()
      MyBase.DataBind()
      ' DataSource is Nothing when LoadData did not run this request, so the existing rows stay as
      ' posted.
      If Me.DataSource Is Nothing Then Return
      Me.BindPaginationControls()
      Dim panel As Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), Repeater)
      If panel Is Nothing Then Return
      panel.DataSource = Me.DataSource
      panel.DataBind()
      Dim index As Integer = 0
      For Each repItem As RepeaterItem In panel.Items
        Dim recCtl As EmployeesTableControlRow = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
        ' Row i is bound to record i and to UIData i. AddNewRecords inserts into both lists at the
        ' front, which keeps them aligned. UIData can be shorter than DataSource, hence the bound
        ' check.
        recCtl.DataSource = Me.DataSource(index)
        If index < Me.UIData.Count Then recCtl.PreviousUIData = Me.UIData(index)
        recCtl.DataBind()
        ' Rows pending deletion stay hidden after a rebind, until Save or Refresh clears the list.
        recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
        index += 1
      Next
    End Sub

    ''' <summary>
    ''' Empty here. Control_PreRender calls it on every request before loading.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    Protected Overridable Sub BindPaginationControls()
      ' Example: with 3 pages and PageIndex 2, Next and Last are disabled and CurrentPage shows 3.
      ' With 0 pages CurrentPage shows 0.
      Me.EmployeesPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      Me.EmployeesPagination.LastPage.Enabled = Me.TotalPages > 0 AndAlso Not (Me.PageIndex = Me.TotalPages - 1)
      Me.EmployeesPagination.NextPage.Enabled = Me.TotalPages > 0 AndAlso Not (Me.PageIndex = Me.TotalPages - 1)
      Me.EmployeesPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
      Me.EmployeesPagination.CurrentPage.Text = If(Me.TotalPages > 0, (Me.PageIndex + 1).ToString(), "0")
      Me.EmployeesPagination.PageSize.Text = Me.PageSize.ToString()
      Me.EmployeesPagination.TotalItems.Text = Me.TotalRecords.ToString()
      Me.EmployeesPagination.TotalPages.Text = Me.TotalPages.ToString()
    End Sub

    Public Overridable Sub SaveData()
      ' Marked rows are deleted, and visible rows are saved. A hidden row that is not in the
      ' deletion list is a new row that was deleted before it was saved, so it is skipped.
      For Each recCtl As EmployeesTableControlRow In Me.GetRecordControls()
        If Me.InDeletedRecordIds(recCtl) Then
          recCtl.Delete()
        ElseIf recCtl.Visible Then
          recCtl.SaveData()
        End If
      Next
      ' ResetData makes Control_PreRender reload from the database. It also stops AddNewRecords
      ' from rebuilding rows that were just saved.
      Me.DataChanged = True
      Me.ResetData = True
      For Each recCtl As EmployeesTableControlRow In Me.GetRecordControls()
        recCtl.IsNewRecord = False
      Next
      ' Pending deletions have been carried out, so the list is emptied. Otherwise the ids would
      ' hide rows again.
      Me.DeletedRecordIds = Nothing
    End Sub


    ' Rows added but not saved yet come back first, then AddNewRecord blank rows before them.
    Protected Overridable Sub AddNewRecords()
      Dim newRecordList As New ArrayList()
      Dim newUIDataList As New Generic.List(Of Hashtable)()
      ' After a save or a refresh, unsaved rows are dropped rather than carried over.
      If Not Me.ResetData Then
        For Each recCtl As EmployeesTableControlRow In Me.GetRecordControls()
          ' A new row deleted before saving is only hidden, so the visibility test drops it here.
          If recCtl.Visible AndAlso recCtl.IsNewRecord() Then
            Dim rec As New EmployeesRecord()
            For Each pair As KeyValuePair(Of TextBox, BaseColumn) In New Dictionary(Of TextBox, BaseColumn) From {
                {recCtl.Address, EmployeesTable.Address}, {recCtl.BirthDate, EmployeesTable.BirthDate}, {recCtl.City, EmployeesTable.City},
                {recCtl.Country, EmployeesTable.Country}, {recCtl.EmailAddress, EmployeesTable.EmailAddress}, {recCtl.Extension, EmployeesTable.Extension},
                {recCtl.FirstName, EmployeesTable.FirstName}, {recCtl.HireDate, EmployeesTable.HireDate}, {recCtl.HomePhone, EmployeesTable.HomePhone},
                {recCtl.LastName, EmployeesTable.LastName}, {recCtl.Notes, EmployeesTable.Notes}, {recCtl.PostalCode, EmployeesTable.PostalCode},
                {recCtl.Region, EmployeesTable.Region}, {recCtl.Title, EmployeesTable.Title}}
              ' Empty boxes are skipped, which leaves the field unset. Parse converts the text to
              ' the column's type.
              If pair.Key.Text <> "" Then rec.Parse(pair.Key.Text, pair.Value)
            Next
            ' Each drop-down is copied only when it has a selected value.
            If MiscUtils.IsValueSelected(recCtl.ReportsTo) Then rec.Parse(recCtl.ReportsTo.SelectedItem.Value, EmployeesTable.ReportsTo)
            If MiscUtils.IsValueSelected(recCtl.TitleOfCourtesy) Then rec.Parse(recCtl.TitleOfCourtesy.SelectedItem.Value, EmployeesTable.TitleOfCourtesy)
            newUIDataList.Add(recCtl.PreservedUIData())
            newRecordList.Add(rec)
          End If
        Next
      End If
      ' Example: AddNewRecord 1 with unsaved rows A and B gives blank, A, B, followed by the
      ' page's records.
      For index As Integer = 1 To Me.AddNewRecord
        newRecordList.Insert(0, New EmployeesRecord())
        newUIDataList.Insert(0, New Hashtable())
      Next
      ' Reset so that a later reload in the same request does not add another blank row.
      Me.AddNewRecord = 0
      If newRecordList.Count > 0 Then
        ' DataSource is set on every path of LoadData before this runs, so it is never Nothing
        ' here.
        Dim finalList As New ArrayList(Me.DataSource)
        finalList.InsertRange(0, newRecordList)
        Me.DataSource = CType(finalList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
        ' UIData gets matching entries at the front, keeping its indexes aligned with DataSource
        ' in DataBind.
        Me.UIData.InsertRange(0, newUIDataList)
      End If
    End Sub

    Public Sub AddToDeletedRecordIds(ByVal rec As EmployeesTableControlRow)
      ' A new row has no stored id, so it is only hidden by the caller.
      If rec.IsNewRecord() Then Return
      If Me.DeletedRecordIds IsNot Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then Me.DeletedRecordIds &= ","
      ' Ids are bracketed and comma-joined. For example, deleting 3 and then 7 gives [3],[7]. The
      ' brackets keep InDeletedRecordIds from matching [1] inside [12].
      Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As EmployeesTableControlRow) As Boolean
      ' No pending deletions means no row matches.
      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then Return False
      Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    ''' <summary>
    ''' Travels in view state between postbacks. SaveData and the Refresh button clear it.
    ''' </summary>
    Public Property DeletedRecordIds As String

    Public Overridable Function CreateOrderBy() As OrderBy
      ' The stored object itself is returned, so changes made by SortBy take effect on the next
      ' load.
      Return Me.CurrentSortOrder
    End Function

    Protected Overridable Function SearchColumns() As BaseColumn()
      ' These five columns drive the text search, the type-ahead filter and the suggestions.
      Return New BaseColumn() {EmployeesTable.LastName, EmployeesTable.FirstName, EmployeesTable.Title, EmployeesTable.City, EmployeesTable.Country}
    End Function

    Public Overridable Function CreateWhereClause() As WhereClause
      ' The table's InnerFilter is cleared first so that it does not add to this query.
      EmployeesTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      If IsValueSelected(EmployeesSearch) Then
        Dim search As WhereClause = New WhereClause()
        For Each col As BaseColumn In SearchColumns()
          ' Each column is tested with Contains and the tests are OR-ed, so a row matches when any
          ' one of the five fields contains the trimmed text. An empty search box leaves the
          ' clause empty, which selects all rows.
          search.iOR(col, BaseFilter.ComparisonOperator.Contains, EmployeesSearch.Text.Trim(), True, False)
        Next
        wc.iAND(search)
      End If
      Return wc
    End Function

    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
      EmployeesTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      ' Filters only when the request comes from the EmployeesSearch box.
      If MiscUtils.IsValueSelected(searchText) AndAlso fromSearchControl = "EmployeesSearch" Then
        Dim search As WhereClause = New WhereClause()
        For Each col As BaseColumn In SearchColumns()
          ' Starts_With, plus Contains with a leading space, matches text at the start of any
          ' word. Typing Ma matches Maria and Anna Maria, but not Emma.
          search.iOR(col, BaseFilter.ComparisonOperator.Starts_With, searchText.Trim(), True, False)
          search.iOR(col, BaseFilter.ComparisonOperator.Contains, " " & searchText.Trim(), True, False)
        Next
        wc.iAND(search)
      End If
      Return wc
    End Function

    Public Overridable Function GetAutoCompletionList_EmployeesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
      Dim resultList As New ArrayList()
      Dim wc As WhereClause = CreateWhereClause(prefixText, "EmployeesSearch", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
      ' Only the first 100 matching records, with no sort order, are considered for suggestions.
      For Each record As EmployeesRecord In EmployeesTable.GetRecords(wc, Nothing, 0, 100)
        For Each col As BaseColumn In SearchColumns()
          Dim resultItem As String = record.Format(col)
          ' Once count suggestions exist, the short-circuit skips FormatSuggestions. The inner
          ' loop stops at the first column of a record for which FormatSuggestions returns True.
          If resultList.Count < count AndAlso resultItem IsNot Nothing AndAlso resultItem.ToUpper().Contains(prefixText.ToUpper()) AndAlso FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList) Then Exit For
        Next
      Next
      ' Suggestions are returned in alphabetical order, not query order.
      resultList.Sort()
      Return CType(resultList.ToArray(GetType(String)), String())
    End Function

    ' A suggestion as SelectEditEmployees' employees table control makes it: a value whose word starts with the typed text.
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
      ' All arguments are passed through unchanged, including resultList, which the called method
      ' receives to fill.
      Return New ValraNix.UI.Controls.SelectEditEmployees.EmployeesTableControl().FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList)
    End Function

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      Try
        ' Loading and binding happen here, once and after all click handlers, so the flags they
        ' set are seen together.
        DbUtils.StartTransaction()
        Me.RegisterPostback()
        ' Skipped when a handler reported an error, so the posted input stays on screen. A browser
        ' refresh also forces a reload.
        If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()
          Me.DataBind()
        End If
      Catch ex As Exception
        ' Errors are shown to the user as a script alert and are not rethrown. The transaction is
        ' always ended in Finally.
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()
      SaveToSession(Me.EmployeesSearch, Me.EmployeesSearch.Text)
      ' The keys written here must match the ones read in Control_Init and removed in
      ' ClearControlsFromSession.
      If Me.CurrentSortOrder IsNot Nothing Then Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
      Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
      Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
      Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

    Protected Sub SaveControlsToSession_Ajax()
      ' Runs on every Load, so the type-ahead key always holds the latest posted search text.
      SaveToSession("EmployeesSearch_Ajax", Me.EmployeesSearch.Text)
      HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()
      RemoveFromSession(Me.EmployeesSearch)
      RemoveFromSession(Me, "Order_By")
      RemoveFromSession(Me, "Page_Index")
      RemoveFromSession(Me, "Page_Size")
      ' DeletedRecordIds is removed here, although Control_Init does not read it from session.
      RemoveFromSession(Me, "DeletedRecordIds")
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)
      ' The sort order uses a different key here than in session. Without a stored value, the
      ' default order is used.
      Dim orderByStr As String = CType(ViewState("EmployeesTableControl_OrderBy"), String)
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
      Else
        Me.CurrentSortOrder = New OrderBy(True, True)
      End If
      If ViewState("Page_Index") IsNot Nothing Then Me.PageIndex = CInt(ViewState("Page_Index"))
      If ViewState("Page_Size") IsNot Nothing Then Me.PageSize = CInt(ViewState("Page_Size"))
      ' Restores pending deletions so that hidden rows stay hidden across postbacks until Save.
      Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
    End Sub

    Protected Overrides Function SaveViewState() As Object
      ' The values are written before MyBase.SaveViewState so that they are included in the saved
      ' state.
      If Me.CurrentSortOrder IsNot Nothing Then ViewState("EmployeesTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
      ViewState("Page_Index") = Me.PageIndex
      ViewState("Page_Size") = Me.PageSize
      ViewState("DeletedRecordIds") = Me.DeletedRecordIds
      Return MyBase.SaveViewState()
    End Function

    Public Overridable Sub EmployeesPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Me.PageIndex = 0
      Me.DataChanged = True
    End Sub

    Public Overridable Sub EmployeesPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' A flag is used instead of an index because TotalPages is only known after LoadData counts
      ' the records.
      Me.DisplayLastPage = True
      Me.DataChanged = True
    End Sub

    Public Overridable Sub EmployeesPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' May go past the last page. LoadData clamps it.
      Me.PageIndex += 1
      Me.DataChanged = True
    End Sub

    Public Overridable Sub EmployeesPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try
        Me.DataChanged = True
        Me.PageSize = Integer.Parse(Me.EmployeesPagination.PageSize.Text)
        ' The text box is 1-based. For example, size 25 and page 2 give PageIndex 1. Non-numeric
        ' input sets ErrorOnPage, so Control_PreRender does not reload.
        Me.PageIndex = Integer.Parse(Me.EmployeesPagination.CurrentPage.Text) - 1
      Catch ex As Exception
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      End Try
    End Sub

    Public Overridable Sub EmployeesPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Never goes below 0.
      If Me.PageIndex > 0 Then Me.PageIndex -= 1
      Me.DataChanged = True
    End Sub

    Protected Overridable Sub SortBy(ByVal col As BaseColumn)
      ' Clicking a new column replaces the whole order with that column ascending, and clicking it
      ' again reverses the direction. Example: with LastName ascending, clicking First Name sorts
      ' by FirstName only, and a second click makes it descending.
      Dim sd As OrderByItem = Me.CurrentSortOrder.Find(col)
      If sd Is Nothing Then
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(col, OrderByItem.OrderDir.Asc)
      Else
        sd.Reverse()
      End If
      Me.DataChanged = True
    End Sub

    Public Overridable Sub LastNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.LastName)
    End Sub

    Public Overridable Sub FirstNameLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.FirstName)
    End Sub

    Public Overridable Sub TitleLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.Title)
    End Sub

    Public Overridable Sub TitleOfCourtesyLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.TitleOfCourtesy)
    End Sub

    Public Overridable Sub BirthDateLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.BirthDate)
    End Sub

    Public Overridable Sub HireDateLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.HireDate)
    End Sub

    Public Overridable Sub AddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.Address)
    End Sub

    Public Overridable Sub ReportsToLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
      SortBy(EmployeesTable.ReportsTo)
    End Sub

    Public Overridable Sub EmployeesAddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' One blank row is placed at the top by AddNewRecords during Control_PreRender.
      Me.AddNewRecord = 1
      Me.DataChanged = True
    End Sub

    Public Overridable Sub EmployeesSaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        DbUtils.StartTransaction()
        ' A browser refresh would resubmit the save, so the save is skipped then.
        If Not Page.IsPageRefresh Then Page.SaveData()
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

    Public Overridable Sub EmployeesDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        DbUtils.StartTransaction()
        ' Selected rows are only marked and hidden here. No database row is removed until Save.
        If Not Page.IsPageRefresh Then Me.DeleteSelectedRecords()
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

    Public Overridable Sub EmployeesRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' ResetData reloads from the database, drops unsaved rows and undoes pending deletions.
      ' Control_PreRender reloads on this flag alone.
      Me.ResetData = True
      Me.DeletedRecordIds = Nothing
    End Sub

    Public Overridable Sub EmployeesResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Search, sort order and page go back to their initial state.
      Me.EmployeesSearch.Text = ""
      Me.CurrentSortOrder = New OrderBy(True, True)
      Me.PageIndex = 0
      Me.DataChanged = True
    End Sub

    Public Overridable Sub EmployeesSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      ' The match count may shrink, so results restart at the first page.
      Me.PageIndex = 0
      Me.DataChanged = True
    End Sub

    Public Overridable Sub EmployeesFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Me.PageIndex = 0
      Me.DataChanged = True
    End Sub

    Public Property PageSize As Integer
    ''' <summary>
    ''' Zero-based. The pager displays it plus one.
    ''' </summary>
    Public Property PageIndex As Integer
    Public Property TotalPages As Integer
    Public Property DisplayLastPage As Boolean
    ''' <summary>
    ''' DataChanged and ResetData are per-request flags that Control_PreRender checks to decide
    ''' whether to reload.
    ''' </summary>
    Public Property DataChanged As Boolean = False
    Public Property ResetData As Boolean = False
    Public Property CurrentSortOrder As OrderBy = Nothing
    Public Property DataSource As EmployeesRecord() = Nothing
    ''' <summary>
    ''' The number of blank rows to add on the next load.
    ''' </summary>
    Public Property AddNewRecord As Integer = 0
    ''' <summary>
    ''' Posted UI state per row, kept parallel to DataSource for DataBind.
    ''' </summary>
    Public Property UIData As Generic.List(Of Hashtable) = New Generic.List(Of Hashtable)

    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
      Get
        Return _TotalRecords
      End Get
      Set(ByVal value As Integer)
        ' Uses floating-point division, so a partial page counts: 23 / 10 = 2.3, which rounds up
        ' to 3. With PageSize 0, TotalPages keeps its old value.
        If Me.PageSize > 0 Then Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
        _TotalRecords = value
      End Set
    End Property

#Region "Controls"
    Private Function Ctl(Of T As Control)(ByVal id As String) As T
      ' Each control property searches the tree again on every access, and nothing is cached.
      Return CType(MiscUtils.FindControlRecursively(Me, id), T)
    End Function
    Public ReadOnly Property LastNameLabel1() As LinkButton
      Get
        Return Ctl(Of LinkButton)("LastNameLabel1")
      End Get
    End Property
    Public ReadOnly Property FirstNameLabel() As LinkButton
      Get
        Return Ctl(Of LinkButton)("FirstNameLabel")
      End Get
    End Property
    Public ReadOnly Property TitleLabel() As LinkButton
      Get
        Return Ctl(Of LinkButton)("TitleLabel")
      End Get
    End Property
    Public ReadOnly Property TitleOfCourtesyLabel() As LinkButton
      Get
        Return Ctl(Of LinkButton)("TitleOfCourtesyLabel")
      End Get
    End Property
    Public ReadOnly Property BirthDateLabel() As LinkButton
      Get
        Return Ctl(Of LinkButton)("BirthDateLabel")
      End Get
    End Property
    Public ReadOnly Property HireDateLabel() As LinkButton
      Get
        Return Ctl(Of LinkButton)("HireDateLabel")
      End Get
    End Property
    Public ReadOnly Property AddressLabel() As LinkButton
      Get
        Return Ctl(Of LinkButton)("AddressLabel")
      End Get
    End Property
    Public ReadOnly Property ReportsToLabel1() As LinkButton
      Get
        Return Ctl(Of LinkButton)("ReportsToLabel1")
      End Get
    End Property
    Public ReadOnly Property EmployeesAddButton() As ImageButton
      Get
        Return Ctl(Of ImageButton)("EmployeesAddButton")
      End Get
    End Property
    Public ReadOnly Property EmployeesDeleteButton() As ImageButton
      Get
        Return Ctl(Of ImageButton)("EmployeesDeleteButton")
      End Get
    End Property
    Public ReadOnly Property EmployeesSaveButton() As ImageButton
      Get
        Return Ctl(Of ImageButton)("EmployeesSaveButton")
      End Get
    End Property
    Public ReadOnly Property EmployeesRefreshButton() As ImageButton
      Get
        Return Ctl(Of ImageButton)("EmployeesRefreshButton")
      End Get
    End Property
    Public ReadOnly Property EmployeesResetButton() As ImageButton
      Get
        Return Ctl(Of ImageButton)("EmployeesResetButton")
      End Get
    End Property
    Public ReadOnly Property EmployeesSearch() As TextBox
      Get
        Return Ctl(Of TextBox)("EmployeesSearch")
      End Get
    End Property
    Public ReadOnly Property EmployeesSearchButton() As IThemeButton
      Get
        ' The found control is converted to IThemeButton at run time, and the conversion fails if
        ' the control does not implement it.
        Return Ctl(Of Control)("EmployeesSearchButton")
      End Get
    End Property
    Public ReadOnly Property EmployeesFilterButton() As IThemeButton
      Get
        Return Ctl(Of Control)("EmployeesFilterButton")
      End Get
    End Property
    Public ReadOnly Property EmployeesPagination() As IPagination
      Get
        Return Ctl(Of Control)("EmployeesPagination")
      End Get
    End Property
    Public ReadOnly Property EmployeesToggleAll() As CheckBox
      Get
        Return Ctl(Of CheckBox)("EmployeesToggleAll")
      End Get
    End Property
#End Region

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      ' Redirect URLs are evaluated by the page, with this control passed as the source.
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      ' Only URLs with parameters for this control use a row. Any other URL is returned unchanged.
      If Me.AreAnyUrlParametersForMe(url, arg) Then
        Dim rc As EmployeesTableControlRow = Me.GetSelectedRecordControl()
        ' A URL that contains { needs a checked row, and raises an error when none is checked.
        If rc Is Nothing AndAlso url.IndexOf("{") >= 0 Then Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        Return Me.EvaluateExpressions(url, arg, If(rc Is Nothing, Nothing, rc.GetRecord()), bEncrypt)
      End If
      Return url
    End Function

    Public Overridable Function GetSelectedRecordControl() As EmployeesTableControlRow
      ' The first checked row, in repeater order.
      Dim selectedList() As EmployeesTableControlRow = Me.GetSelectedRecordControls()
      If selectedList.Length = 0 Then Return Nothing
      Return selectedList(0)
    End Function

    Public Overridable Function GetSelectedRecordControls() As EmployeesTableControlRow()
      Dim selectedList As New ArrayList()
      For Each recControl As EmployeesTableControlRow In Me.GetRecordControls()
        ' A row is selected when its selection checkbox is checked.
        If recControl.EmployeesRecordRowSelection.Checked Then selectedList.Add(recControl)
      Next
      Return CType(selectedList.ToArray(GetType(EmployeesTableControlRow)), EmployeesTableControlRow())
    End Function

    Public Overridable Sub DeleteSelectedRecords()
      Dim recList() As EmployeesTableControlRow = Me.GetSelectedRecordControls()
      ' Deleting with nothing checked is an error, which the delete button shows as an alert.
      If recList.Length = 0 Then Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
      For Each recCtl As EmployeesTableControlRow In recList
        Me.AddToDeletedRecordIds(recCtl)
        ' Hidden and unchecked right away. Saved rows are recorded for deletion, and new rows
        ' simply vanish in AddNewRecords.
        recCtl.Visible = False
        recCtl.EmployeesRecordRowSelection.Checked = False
      Next
    End Sub

    Public Function GetRecordControls() As EmployeesTableControlRow()
      Dim recList As New ArrayList()
      Dim panel As Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), Repeater)
      If panel IsNot Nothing Then
        ' Rows come back in repeater order, matching DataSource order. The list is empty when the
        ' repeater is missing.
        For Each repItem As RepeaterItem In panel.Items
          recList.Add(repItem.FindControl("EmployeesTableControlRow"))
        Next
      End If
      Return CType(recList.ToArray(GetType(EmployeesTableControlRow)), EmployeesTableControlRow())
    End Function

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        ' Typed access to the application page and its transaction and error members.
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property

End Class

End Namespace
