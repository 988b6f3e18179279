' Serves an ASP.NET Web Forms table control that lists customer records with paging, per-column
' sorting, city and country drop-down filters, a free-text search with type-ahead suggestions, row
' deletion, and CSV, Excel, PDF and Word export. Within one request, Init seeds the filters,
' search text, sort and paging from session values, Load attaches the click handlers, and the
' handlers mostly change properties such as PageIndex, CurrentSortOrder, DataChanged or ResetData.
' PreRender then calls LoadData and DataBind when something changed. LoadData builds a WHERE
' clause from the filters and search box, counts matches, clamps PageIndex and fills DataSource;
' DataBind pairs each record with a repeater row and refills the filter lists. Sort order, page
' index, page size and the deferred-deletion list also travel across postbacks in view state, and
' DataSource and UIData are kept aligned by index.
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Namespace Controls.ShowCustomersTable

''' <summary>
''' The generated superclass for the <see cref="CustomersTableControl"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="CustomersTableControl"></see> class.
''' </remarks>
''' <seealso cref="CustomersTableControl"></seealso>
Public Class BaseCustomersTableControl
      Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Runs on Init, which comes before view state is restored, so the values set here are only a
    ''' starting point. On a postback, LoadViewState later replaces the sort order, and also the
    ''' page index and size when view state holds them. The filters and search box are seeded only
    ''' on a first visit, while sort and paging are read from session on every request.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      ' Both filter handlers only set DataChanged, so a new selection takes effect when PreRender
      ' reloads and rebinds the grid.
      AddHandler CityFilter.SelectedIndexChanged, New EventHandler(AddressOf CityFilter_SelectedIndexChanged) 
      AddHandler CountryFilter.SelectedIndexChanged, New EventHandler(AddressOf CountryFilter_SelectedIndexChanged)

      ' Setup the filter and search events.
        
            If Not Me.Page.IsPostBack  Then
              
                  ' The saved city is added as a temporary list item before it is selected, so the
                  ' SelectedValue assignment finds a matching item. PopulateCityFilter later
                  ' clears and rebuilds the list during DataBind and reselects the value.
                  Dim initialVal As String = ""
      
                      If (Me.InSession(Me.CityFilter))
                        initialVal = Me.GetFromSession(Me.CityFilter)
                      End If
                      
                  ' A blank session value leaves the drop-down as it was, with no extra item
                  ' added.
                  If initialVal <> "" Then
                    
                        Me.CityFilter.Items.Add(new ListItem(initialVal, initialVal))
                        Me.CityFilter.SelectedValue = initialVal
                      
                  End If
                
            End If
        
            If Not Me.Page.IsPostBack  Then
              
                  Dim initialVal As String = ""
      
                      If (Me.InSession(Me.CountryFilter))
                        initialVal = Me.GetFromSession(Me.CountryFilter)
                      End If
                      
                  If initialVal <> "" Then
                    
                        ' The country value is seeded the same way as the city, with a temporary
                        ' item that PopulateCountryFilter replaces later.
                        Me.CountryFilter.Items.Add(new ListItem(initialVal, initialVal))
                        Me.CountryFilter.SelectedValue = initialVal
                      
                  End If
                
            End If
        
            If Not Me.Page.IsPostBack  Then
              
                  Dim initialVal As String = ""
      
                      ' The search text needs no matching item, so the stored text is written
                      ' straight into the text box.
                      If (Me.InSession(Me.CustomersSearch))
                        initialVal = Me.GetFromSession(Me.CustomersSearch)
                      End If
                      
                  If initialVal <> "" Then
                    
                        Me.CustomersSearch.Text = initialVal
                      
                  End If
                
            End If
        
            ' The session stores the sort order as XML written by SaveControlsToSession through
            ' ToXmlString. If no value is stored, a fresh OrderBy built with both flags true is
            ' used.
            If InSession(Me,"Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
            End If
            ' When session holds nothing, page size defaults to 100 rows and page index to 0, the
            ' first page. The values are saved as integer text, so a stored "25" gives PageSize
            ' 25.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "100")) 
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0")) 
            
            ' The session copies are removed right after they are read, so they seed only this
            ' load and a later request does not re-apply stale values.
            Me.ClearControlsFromSession()
        
    End Sub

    ''' <summary>
    ''' Runs on every request, including postbacks. Handlers attached with AddHandler do not persist
    ''' between requests, and the click events are raised after Load, so they must be attached here
    ''' each time.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      
      ' Copies the current filter and search values, plus the page's app-relative path, into
      ' session. The four-argument CreateWhereClause rebuilds its filters from these entries
      ' because it works without reading the controls.
      Me.SaveControlsToSession_Ajax()
              
    'Do a test on client side for delete action.
    CustomersDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
               
    ' The pagination control exposes its buttons through the IPagination interface. First, Last,
    ' Next and Previous only adjust PageIndex or DisplayLastPage and set DataChanged.
    AddHandler CustomersPagination.FirstPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_FirstPage_Click)
    AddHandler CustomersPagination.LastPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_LastPage_Click)
    AddHandler CustomersPagination.NextPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_NextPage_Click)
    AddHandler CustomersPagination.PageSizeButton.Click, New EventHandler(AddressOf CustomersPagination_PageSizeButton_Click)
    AddHandler CustomersPagination.PreviousPage.Click, New ImageClickEventHandler(AddressOf CustomersPagination_PreviousPage_Click)
    
    ' Each column header is a LinkButton whose handler switches the sort to that column or
    ' reverses it; see AddressLabel_Click.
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
    
    ' The action buttons share one pattern: database work runs inside a transaction opened with
    ' DbUtils.StartTransaction and committed or rolled back through the page.
    AddHandler Me.CustomersDeleteButton.Click, New ImageClickEventHandler(AddressOf CustomersDeleteButton_Click)
    AddHandler Me.CustomersExportCSVButton.Click, New ImageClickEventHandler(AddressOf CustomersExportCSVButton_Click)
    AddHandler Me.CustomersExportExcelButton.Click, New ImageClickEventHandler(AddressOf CustomersExportExcelButton_Click)
    ' The import target is the shared file-selection page, told which table to load through its
    ' query string.
    Me.CustomersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Customers"
    ' The browser opens the encrypted import URL in a 700 by 500 pop-up centred on the screen, for
    ' example left = (1920 - 700) / 2 = 610 on a 1920-pixel-wide screen. The script returns false
    ' so the button does not also post back.
    Me.CustomersImportButton.Attributes("onClick") = "window.open('" & Me.Page.EncryptUrlParameter(Me.CustomersImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
    AddHandler Me.CustomersImportButton.Click, New ImageClickEventHandler(AddressOf CustomersImportButton_Click)
    AddHandler Me.CustomersPDFButton.Click, New ImageClickEventHandler(AddressOf CustomersPDFButton_Click)
    AddHandler Me.CustomersRefreshButton.Click, New ImageClickEventHandler(AddressOf CustomersRefreshButton_Click)
    AddHandler Me.CustomersResetButton.Click, New ImageClickEventHandler(AddressOf CustomersResetButton_Click)
    AddHandler Me.CustomersWordButton.Click, New ImageClickEventHandler(AddressOf CustomersWordButton_Click)
    ' The search button is a themed wrapper, and the click comes from its inner Button.
    AddHandler Me.CustomersSearchButton.Button.Click, New EventHandler(AddressOf CustomersSearchButton_Click)
  
    End Sub
    
    ''' <summary>
    ''' Fills DataSource for the current request. It builds the WHERE clause, counts matches (which
    ''' also sets TotalPages), clamps PageIndex, and then either fetches one page of records or,
    ''' when new blank rows were requested, reuses the rows already on screen. AddNewRecords then
    ''' puts new rows at the front. Any failure is rethrown, and PreRender shows it as an alert.
    ''' </summary>
    Public Overridable Sub LoadData()
    
      Try
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
      
          Dim wc As WhereClause = Me.CreateWhereClause()
                    
          ' When the clause says the query must not run, the grid gets an empty set plus any new
          ' rows. TotalRecords and TotalPages keep their earlier values because the method returns
          ' before counting.
          If wc IsNot Nothing AndAlso wc.RunQuery = false Then
            
                Dim alist As ArrayList =  new ArrayList(0)
                
                Me.DataSource = CType(alist.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())
                Me.AddNewRecords()
             
                Return
            
          End If
          
          ' Get Order By columns
          ' Call CreateOrderBy if a custom sort order has not been created for a specific need
          Dim sortOrder As OrderBy = CreateOrderBy()
        
          ' Page size must be settled before TotalRecords is assigned, because the TotalRecords
          ' setter divides by PageSize to derive TotalPages.
          Me.GetPageSize()
          
          ' For example, 250 matching records with PageSize 100 give TotalPages = Ceiling(2.5) =
          ' 3.
          Me.TotalRecords = ValraNix.Business.CustomersTable.GetRecordCount(wc)
          
          ' With no pages or a negative index, the grid goes to page 0. A Last-page request, or an
          ' index past the end, goes to TotalPages - 1; for example, PageIndex 5 with 3 pages
          ' becomes 2.
          If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then            
            PageIndex = 0
          ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
            PageIndex = Me.TotalPages - 1
          End If

        ' When nothing matches, DataSource becomes an empty typed array rather than Nothing, so
        ' DataBind still sets up the pagination and the filter lists.
        If Me.TotalRecords <= 0 Then
          
              ' No records matching query.
              Dim alist As ArrayList =  new ArrayList(0)                    
              Me.DataSource = CType(alist.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())
                        
        ElseIf Me.AddNewRecord > 0 Then
          
              ' Preserve the previously entered data on new rows.
              ' This block is only executed if new row is added
              
              Dim postdata As ArrayList = new ArrayList()
              
              ' Only rows already holding stored records are read here. Each row's record is
              ' reloaded, overlaid with the user's unsaved edits through GetUIData, and added to
              ' postdata. Rows marked new are left for AddNewRecords to collect.
              For Each childControl As CustomersTableControlRow In Me.GetRecordControls()
                
                If Not (childControl.IsNewRecord)
                  childControl.DataSource = childControl.GetRecord()
                  childControl.GetUIData()
                  postdata.Add(childControl.DataSource)
                  ' Each preserved UI state is appended to UIData in the same order as postdata,
                  ' so DataBind can hand entry n back to row n.
                  UIData.Add(childControl.PreservedUIData())
                End If
                
              Next
              
              ' Adding blank rows does not re-query the database, so the page keeps showing
              ' exactly the rows, and the edits, that were on screen.
              Me.DataSource = CType(postdata.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())
                    
            Else
          
              ' Get the records from the database
              Me.DataSource = ValraNix.Business.BaseCustomersTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
            
          End If
      
          ' Runs on both paths, so requested blank rows and pending new rows end up at the front
          ' of DataSource.
          Me.AddNewRecords()
            
            ' The rows have just been rebuilt, so the select-all box is cleared to match the
            ' unchecked state of the new rows.
            CustomersToggleAll.Checked = false
        
      Catch ex As Exception
        ' The new exception's text joins both messages, for example "Query failed InnerException:
        ' Timeout". Its InnerException is the original exception's inner exception, not the
        ' original itself.
        Dim msg As String = ex.Message
        
        If ex.InnerException IsNot Nothing Then
          
            msg = msg + " InnerException: " + ex.InnerException.Message
            
        End If
      
        Throw New Exception(msg, ex.InnerException)
      
      End Try
      
    End Sub

    Public overrides Sub DataBind()
      ' The DataBind method binds the user interface controls to the values
      ' from the database record for each row in the table.  To do this, it calls the 
      ' DataBind for each of the rows.
      ' It also performs any additional user interface formatting that is necessary.
      
      ' The DataBind method does not causes an update to the database.  
      
      MyBase.DataBind()
      
      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        ' DataSource is filled by LoadData; without it, nothing below runs, including pagination
        ' setup and filter population.
        Return
      End If
      
      ' Setup the pagination controls.
      Me.BindPaginationControls()
            
      ' Call the Set methods for each controls on the panel
      Dim recCtl As CustomersTableControlRow
      Dim index As Integer = 0
      
      ' The row repeater is found by ID. If it is missing, the method returns before the header
      ' and filter Set methods run.
      Dim panel As Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)
      If panel Is Nothing Then
        Return
      End If      
      
      ' Binding the repeater creates one item per record, so the repeater items and the DataSource
      ' entries line up by index.
      panel.DataSource = Me.DataSource
      panel.DataBind()
      
      For Each repItem As RepeaterItem in panel.Items
        recCtl = CType(repItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
        ' Each row control gets its record by the same index as its repeater item; reordering
        ' either side would pair rows with the wrong records.
        recCtl.DataSource = Me.DataSource(index)
        
        ' UIData can be shorter than DataSource. Rows without an entry bind from their record
        ' alone. Entries for new rows sit at the front, matching the new records that
        ' AddNewRecords put at the front of DataSource.
        If index < Me.UIData.Count Then
          recCtl.PreviousUIData = Me.UIData(index)
        End If
        recCtl.DataBind()
        ' Rows queued for deferred deletion are still bound but hidden, so SaveData can still find
        ' them and delete them.
        recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)

        index += 1
      Next
      
      ' Most of these Set methods are overridable hooks. SetCityFilter and SetCountryFilter
      ' rebuild their drop-downs from the database on every bind and keep the current choice.
      SetAddressLabel()
      SetCityFilter()
      SetCityLabel()
      SetCityLabel1()
      SetCompanyNameLabel1()
      SetContactNameLabel()
      SetContactTitleLabel()
      SetCountryFilter()
      SetCountryLabel()
      SetCountryLabel1()
      SetCustomerIDLabel()
      SetCustomersSearch()
      SetEmailAddressLabel()
      SetFaxLabel()
      SetOrdersPlacedLabel()
      SetPhoneLabel()
      SetPostalCodeLabel()
      SetRegionLabel()
      SetFormulaControls()
    End Sub 
    
    ''' <summary>
    ''' Called last in DataBind, after all rows are bound, so an override can fill computed controls
    ''' from the final data.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()
      
    End Sub
    
    ''' <summary>
    ''' The export handlers write a file straight into the response, which needs a full postback
    ''' rather than an asynchronous one. That is why the four export buttons are registered as
    ''' postback triggers on every PreRender.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
      
      ' Register the export buttons as Postback Triggers [For Enabling Client Callback]
      Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersExportCSVButton"))    
      Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersExportExcelButton"))    
      Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersPDFButton"))    
      Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersWordButton"))    
      
    End Sub
  
    ''' <summary>
    ''' Evaluates a formula with this control as the calling control and an optional record as its
    ''' data context. A Nothing result gives an empty string. A format string is applied through
    ''' BaseFormulaUtils.Format; otherwise ToString is used, so 12.5 becomes "12.5" in a culture
    ''' that uses a point as decimal separator.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
      
      ' Create the Formula evaluator.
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
    ''' Clears both filters and the search text, restores the sort order from session or the
    ''' default, and returns to the first page. It does not set DataChanged, so a caller that wants
    ''' the grid reloaded must trigger that itself.
    ''' </summary>
    Public Overridable Sub ResetControl()
    
      Me.CityFilter.ClearSelection()
      Me.CountryFilter.ClearSelection()
      Me.CustomersSearch.Text = ""
            
        Me.CurrentSortOrder.Reset()
        If InSession(Me,"Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
        End If
      
      ' Reset the current page index
            
        Me.PageIndex = 0
        
    End Sub

    ''' <summary>
    ''' Enables or disables the pagination buttons and fills the page labels. For example, with
    ''' PageIndex 0 and TotalPages 3, First and Previous are disabled, Next and Last are enabled,
    ''' and CurrentPage shows "1".
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
      
      ' Setup the Pagination controls.
      
      ' Bind the buttons for CustomersPagination pagination.
      
      Me.CustomersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      ' When there are no pages, PageIndex 0 is not equal to TotalPages - 1 (which is -1), so this
      ' test alone would enable Last. The zero-page checks below disable Last and Next in that
      ' case.
      Me.CustomersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      If Me.TotalPages = 0 Then
        Me.CustomersPagination.LastPage.Enabled = False
      End If
      
      Me.CustomersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      If Me.TotalPages = 0 Then
        Me.CustomersPagination.NextPage.Enabled = False
      End If
      
      Me.CustomersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

      ' Bind the pagination labels.
      
      If Me.TotalPages > 0 Then
        ' PageIndex is zero-based, while the label is one-based. With no pages the label shows "0"
        ' instead of "1".
        Me.CustomersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
      Else
        Me.CustomersPagination.CurrentPage.Text = "0"
      End If
      ' The PageSize and CurrentPage text set here are parsed back by
      ' CustomersPagination_PageSizeButton_Click.
      Me.CustomersPagination.PageSize.Text = Me.PageSize.ToString()
      Me.CustomersPagination.TotalItems.Text = Me.TotalRecords.ToString()
      Me.CustomersPagination.TotalPages.Text = Me.TotalPages.ToString()
    End Sub
    
    ''' <summary>
    ''' Goes through every row control. Rows whose IDs are in DeletedRecordIds are deleted, visible
    ''' rows are saved, and hidden rows that are not in the list are skipped, such as new rows
    ''' removed with deferred deletion.
    ''' </summary>
    Public Overridable Sub SaveData()
      ' The SaveData method is called by the Click handler for the
      ' Save button.  It performs all the saving interaction with the
      ' database. The UI information is moved into the
      ' the database record and then the record's Save method is called.
      ' Currently, saving the database record automatically
      ' causes a reload of the data on the panel.  
      
      ' To prevent reload, set DataChanged to false.
        
        For Each recCtl As CustomersTableControlRow In Me.GetRecordControls()
                    
          ' The deletion check comes before the visibility check, because rows queued for deletion
          ' are hidden and would otherwise be skipped.
          If Me.InDeletedRecordIds(recCtl) Then
            recCtl.Delete()
          Else
            If recCtl.Visible Then
              recCtl.SaveData()
            End If
          End If
          
        Next
        
        ' DataChanged makes PreRender reload the data. ResetData makes AddNewRecords ignore rows
        ' still marked new, so the reloaded page shows only stored records.
        Me.DataChanged = True
        Me.ResetData = True
        
        ' After a save, no row counts as new, so a later AddNewRecords pass does not collect these
        ' rows again as unsaved records.
        For Each recCtl As CustomersTableControlRow In Me.GetRecordControls()
          recCtl.IsNewRecord = false
        Next
        ' Clearing the list lets hidden rows become visible again after the reload, since their
        ' deletion has already been carried out.
        Me.DeletedRecordIds = Nothing
    
    End Sub
        
    ''' <summary>
    ''' Returns the same object held in CurrentSortOrder, so a caller that changes the result also
    ''' changes the grid's sort.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
      Return Me.CurrentSortOrder
    End Function
    
    ''' <summary>
    ''' Combines all parts with AND: the clause from CreateQueryClause, equality on City and on
    ''' Country when chosen, and an OR of Contains tests over five columns for the search text. For
    ''' example, City "Berlin" with search "ber" gives City = Berlin AND (CustomerID, CompanyName,
    ''' City, Region or PostalCode contains "ber").
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
	
      ' The shared table instance's InnerFilter is reset before the clause is built, so a filter
      ' set on it earlier does not carry into this query.
      Business.CustomersTable.Instance.InnerFilter = Nothing
      
      Dim wc As WhereClause = New WhereClause()
      Dim CriteriaClause As WhereClause
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.
      
      CriteriaClause = CreateQueryClause()
      ' Nothing from CreateQueryClause adds no criteria; an override can return a clause that is
      ' always applied.
      If Not IsNothing(CriteriaClause) Then
          
          wc.iAND(CriteriaClause)
      
      End If
      
              If IsValueSelected(CityFilter) Then
                
                ' The compared value comes from the list's selection, with the session copy passed
                ' to GetSelectedValue as a second source.
                wc.iAND(ValraNix.Business.CustomersTable.City, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(CityFilter, Me.GetFromSession(CityFilter)), False, False) 
              End If
      
              If IsValueSelected(CountryFilter) Then
                
                wc.iAND(ValraNix.Business.CustomersTable.Country, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(CountryFilter, Me.GetFromSession(CountryFilter)), False, False) 
              End If
      
              If IsValueSelected(CustomersSearch) Then
                
                ' Suggestions built by FormatSuggestions can start or end with "..." where text
                ' was cut off. Stripping the dots makes a chosen suggestion such as "...ner Str"
                ' search for "ner Str". Writing back to Text also updates what the box shows.
                If CustomersSearch.Text.StartsWith("...") Then
                  CustomersSearch.Text = CustomersSearch.Text.Substring(3, CustomersSearch.Text.Length -3)
                End If
                If CustomersSearch.Text.EndsWith("...") Then
                  CustomersSearch.Text = CustomersSearch.Text.Substring(0, CustomersSearch.Text.Length -3)
                End If
            
                Dim formatedSearchString As String = MiscUtils.GetSelectedValue(CustomersSearch, Me.GetFromSession(CustomersSearch))
              
                If (IsValueSelected(CustomersSearch)) Then
                
                    Dim search As WhereClause = new WhereClause()   
                    
            ' The search matches a record when any one of the five columns contains the text; the
            ' OR group is then joined to the filters with AND.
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
    ''' Does the same work as the parameterless overload for type-ahead lookups, but takes the
    ''' filters from session. Each session key is built from the session ID, the page path stored by
    ''' SaveControlsToSession_Ajax, and the filter name, so the choices of one page do not apply to
    ''' another. The search text is applied only when fromSearchControl names this search box.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As WhereClause

      Business.CustomersTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
        Dim CriteriaClause As WhereClause
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.
        Dim AppRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
      
      CriteriaClause = CreateQueryClause()
      If Not IsNothing(CriteriaClause) Then
          
          wc.iAND(CriteriaClause)
      
      End If
      
        ' Get the Session value of the CityFilter_Ajax ClientCallback selected values.
        Dim CityFilter As String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & AppRelativeVirtualPath & "CityFilter_Ajax"))
        ' A blank or missing session value adds no city condition.
        If BaseClasses.Utils.MiscUtils.IsValueSelected(CityFilter)
        
            wc.iAND(ValraNix.Business.CustomersTable.City, BaseFilter.ComparisonOperator.EqualsTo, CityFilter, False, False)
        
        End If
      
        ' Get the Session value of the CountryFilter_Ajax ClientCallback selected values.
        Dim CountryFilter As String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & AppRelativeVirtualPath & "CountryFilter_Ajax"))
        If BaseClasses.Utils.MiscUtils.IsValueSelected(CountryFilter)
        
            wc.iAND(ValraNix.Business.CustomersTable.Country, BaseFilter.ComparisonOperator.EqualsTo, CountryFilter, False, False)
        
        End If
      
          ' Get the search text for CustomersSearch
          If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "CustomersSearch"
              ' Works on a copy of the text, so the caller's searchText is left unchanged. For
              ' example, "...Main St..." becomes "Main St" after both strips and the Trim.
              Dim formatedSearchString As String = searchText
              If searchText.StartsWith("...") Then
                  formatedSearchString = searchText.Substring(3, searchText.Length - 3)
              End If
              If formatedSearchString.EndsWith("...") Then
                  formatedSearchString = formatedSearchString.Substring(0, formatedSearchString.Length - 3)
              End If
              ' Trimming removes the leading space that a word-start suggestion keeps after its
              ' "...". For example, "... Harbor Ltd" is reduced to "Harbor Ltd".
              formatedSearchString = formatedSearchString.Trim()
          
              ' If only dots or spaces were typed, nothing is left after stripping, and no search
              ' condition is added.
              If MiscUtils.IsValueSelected(formatedSearchString) Then
              
                  Dim search As WhereClause = new WhereClause() 
                  ' In word-start mode, each column is tested twice: once for starting with the
                  ' text, and once for containing AutoTypeAheadWordSeparators followed by the
                  ' text. Any other mode value falls through to plain Contains tests.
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
                  
                      search.iOR(Business.CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.City, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.Region, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                      search.iOR(Business.CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, formatedSearchString, true, false)
                  
                  End If
                  ' All search tests sit in one OR group, which is joined to the filters with AND.
                  wc.iAND(search)
              End If
          End If
            
    Return wc
  
    End Function

    ''' <summary>
    ''' Hook for fixed criteria that apply to every query. Returning Nothing means no fixed
    ''' criteria.
    ''' </summary>
    Protected Overridable Function CreateQueryClause() As WhereClause
      Return Nothing
    End Function
        
    ''' <summary>
    ''' Returns at most count suggestions, sorted and each wrapped in double quotes. Records are
    ''' read in pages of 100, with at most five pages (500 records) examined. For each record the
    ''' five columns are tried in order, and the first column that yields a new suggestion ends that
    ''' record, so a record adds at most one entry.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
      
      Dim resultList As New ArrayList()
      Dim resultItem As String = ""
      Dim index As Integer = 0
      Dim wc As WhereClause
      Dim resultEntries As New ArrayList()
      
      ' Read data from database. 
      wc = CreateWhereClause(prefixText, "CustomersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
      
      'Do while Loop is used because in one pass all the Records are not found, considering the user specified SearchListCount
      
      While resultList.Count < count AndAlso index < 5
                    
        ' The index passed here is a page number, not a record offset: 0, 1, 2 and so on, each
        ' page holding 100 records.
        Dim recordList() as ValraNix.Business.CustomersRecord = ValraNix.Business.CustomersTable.GetRecords(wc, Nothing, index, 100)
        Dim record As ValraNix.Business.CustomersRecord = Nothing
  
        ' Inside a page, reading stops as soon as enough suggestions exist. The While condition
        ' stops further pages too.
        For Each record In recordList
          If resultList.Count >= count Then
            Exit For
          End If
          resultItem = record.Format(Business.CustomersTable.CustomerID)
          ' This culture-aware, case-insensitive check means FormatSuggestions is called only when
          ' the prefix is somewhere in the value. FormatSuggestions relies on that.
          If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
           
            ' Asks for suggestions at most 50 characters wide, shown from the start of the matched
            ' word. Word boundaries are any character outside ASCII letters and digits.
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
                
        ' A page shorter than 100 records is the last one, so no further page is requested.
        If recordList.Length < 100 Then  
          ' If all records are fetched from database break the loop
          Exit While
        End If
        index = index + 1
      End While
      ' Every entry has the same quote characters around it, so sorting the quoted strings gives
      ' the same order as sorting the bare suggestions.
      resultList.Sort()
      ' An upper bound of Count - 1 sizes the array to Count elements. With zero suggestions the
      ' bound is -1, giving an empty array.
      Dim results(resultList.Count - 1) As String
      
      'Copy the resultList to a string array
      Array.Copy(resultList.ToArray(), results, resultList.Count)
      
      Return results
    
    End Function
  
    ' This function taked the resultItem and formats, i.e., searches for the prefixText in the resultItem obtains the index position
    ' If indexOf value is 0 and starts with the prefix text then a column of result is returned else
    ' the AutoTypeAheadWordSeparators is prefixed to prefixText until a match is found
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
      
      ' Finds where the prefix first appears, ignoring case in the current culture. The caller
      ' checked that the prefix is present, so this starts at zero or higher. For example, "North
      ' Harbor Ltd" with prefix "har" gives 6.
      Dim indexOfSearchkey As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim suggestion As String = ""
      Dim StartsWith As Boolean = False
      Dim AddSuggestion As Boolean = False
                
      ' In word-start mode, a match not at the very start must come right after a separator
      ' character, or no suggestion is made.
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (indexOfSearchkey = 0) Then 
        
        ' For "North Harbor Ltd" and "har", the pattern matches " Har" at 5. The index moves to
        ' the separator, so the shown text keeps that space.
        Dim regex_StartsWith As Regex = new Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If regex_StartsWith.IsMatch(resultItem) Then
          indexOfSearchkey = regex_StartsWith.Match(resultItem).Index
          StartsWith = True
        End If
        ' When the separator before the prefix is not a space, the start moves back to the
        ' beginning of the whole non-space run. For example, "Smith-Harbor" with "har" first
        ' matches "-Har" at 5, then "\S*" plus the separator match "Smith-Har" from 0.
        If resultItem.Chars(indexOfSearchkey).ToString() <> " " Then
          Dim regex_StartsWith_WithSearchText As Regex = new Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If regex_StartsWith_WithSearchText.IsMatch(resultItem) Then
            indexOfSearchkey = regex_StartsWith_WithSearchText.Match(resultItem).Index
            StartsWith = True
          End If
        End If
                          
      End If
      
      ' A suggestion is made only for a match at the start, a word-start match, or any match in
      ' anywhere mode. For example, "Harborview" with "bor" (index 3, no separator before it)
      ' returns False, and the caller tries the next column.
      If indexOfSearchkey = 0 Or StartsWith Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
        
          Dim regex_BeginsWith As Regex = new Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          ' In anywhere mode, the start moves back to the beginning of the word holding the match,
          ' found with "\S*" before the prefix.
          If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso regex_BeginsWith.IsMatch(resultItem) Then
            indexOfSearchkey = regex_BeginsWith.Match(resultItem).Index
            StartsWith = True
          End If
          ' If the text from the match to the end fits the width, it is shown whole, with "..." in
          ' front when it does not start at 0. For example, "North Harbor Ltd" from index 5 gives
          ' "... Harbor Ltd".
          If Len(resultItem) - indexOfSearchkey <= columnLength Then
            If indexOfSearchkey = 0 Then
              suggestion = resultItem
            Else
              suggestion = "..." & resultItem.Substring(indexOfSearchkey, Len(resultItem) - indexOfSearchkey)
            End If
          Else
            If indexOfSearchkey = 0 Then
              ' A long value that starts at the match keeps 47 characters plus "..." for a width
              ' of 50. A long value starting later gives "..." plus 44 characters plus "...",
              ' which is also 50.
              suggestion = resultItem.Substring(indexOfSearchkey, columnLength - 3) & "..."
            Else
              suggestion = "..." & resultItem.Substring(indexOfSearchkey, columnLength - 6) & "..."
            End If
          End If
         
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          ' For the middle layout, the window is centred on the match using half the width. With
          ' width 50 that half is 25.
          Dim searchKeyLengthToDisplay As Integer = CInt(columnLength / 2)
          If Len(resultItem) <= columnLength Then
            suggestion = resultItem
          Else
            ' Traced example: a 120-character value, match at 60, prefix of 3. Since 60 + 3 is not
            ' 50, 120 - 60 = 60 is not below 25, and 60 is above 25, the result is "..." plus
            ' characters 35 to 84 plus "...".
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
          ' For the end layout, the suggestion runs from the start of the value up to the first
          ' whitespace after the match.
          Dim regex_EndsWith As Regex
          regex_EndsWith = new Regex("\s", RegexOptions.IgnoreCase)
          ' For "North Harbor Ltd" with the match at 5, the search for whitespace starts at 6 and
          ' finds the space at 12, so the result is "North Harbor...".
          If regex_EndsWith.IsMatch(resultItem, indexOfSearchkey + 1) Then
            indexOfSearchkey = regex_EndsWith.Match(resultItem, indexOfSearchkey + 1).Index
          Else
            indexOfSearchkey = resultItem.Length
          End If
          ' Keeps the end position within the value's length before any substring is taken.
          If indexOfSearchkey > Len(resultItem) Then
            indexOfSearchkey = Len(resultItem)
          End If
          ' If the cut point fits within the width, the value is shown from its start. Otherwise
          ' only the last columnLength - 3 or columnLength - 6 characters before the cut are kept,
          ' with dots marking the removed parts.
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
                    
        ' Reduces a multi-line value to the line holding the match. Line-break handling is skipped
        ' when the prefix is not in the cut suggestion, which IndexOf reports as -1.
        Dim StartIndexOfPrefixText As Integer = suggestion.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase) 
        Dim regex_NewLineForward As Regex = new Regex("(\r\n|\n)", RegexOptions.IgnoreCase)            
        Dim positionOfNewLine_ForwardSearch As Integer = -1
        ' The forward search starts at the match, so it finds the first line break after it. The
        ' text is then cut there.
        If StartIndexOfPrefixText > -1 AndAlso regex_NewLineForward.IsMatch(suggestion, StartIndexOfPrefixText) Then
          positionOfNewLine_ForwardSearch = regex_NewLineForward.Match(suggestion, StartIndexOfPrefixText).Index                
        End If
      
        ' Suggestions will not contain new line character              
        If positionOfNewLine_ForwardSearch > -1 Then
          ' If dots had marked a cut at the end, they are kept after trimming at the line break.
          If suggestion.EndsWith("...") Then
            suggestion = suggestion.Substring(0, positionOfNewLine_ForwardSearch) & "..."
          Else
            suggestion = suggestion.Substring(0, positionOfNewLine_ForwardSearch)
          End If
        End If
        
        ' A right-to-left search that starts at the match finds the last line break before it. For
        ' example, "Line one" + newline + "Harbor x" with "har" finds the break at 8 and keeps
        ' "Harbor x".
        Dim regex_NewLineBackWard As Regex = new Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)            
        Dim positionOfNewLine_BackwardSearch As Integer = -1
        If StartIndexOfPrefixText > -1 AndAlso regex_NewLineBackWard.IsMatch(suggestion, StartIndexOfPrefixText) Then
          positionOfNewLine_BackwardSearch = regex_NewLineBackWard.Match(suggestion, StartIndexOfPrefixText).Index                
        End If
    
        ' Suggestions will not contain new line character              
            
        If positionOfNewLine_BackwardSearch > -1 Then
          ' If dots had marked a cut at the start, they are put back in front of the shortened
          ' text.
          If suggestion.StartsWith("...") Then
            suggestion = "..." & suggestion.Substring(positionOfNewLine_BackwardSearch + regex_NewLineBackWard.Match(suggestion, StartIndexOfPrefixText).Length)
          Else
            suggestion = suggestion.Substring(positionOfNewLine_BackwardSearch + regex_NewLineBackWard.Match(suggestion, StartIndexOfPrefixText).Length)
          End If
        End If
      
        ' The duplicate check compares the quoted form, which is how entries are stored. The
        ' method returns True only when a new entry was added, so a duplicate makes the caller try
        ' the record's next column.
        If suggestion IsNot Nothing AndAlso Not resultList.Contains("""" & suggestion & """") Then
          ' If an resultItemItem has both first name and last name, composed entries can match 
          ' the same resultItemItem twice, so we need to check for dupes.
          resultList.Add("""" & suggestion & """")
          AddSuggestion = True               
        End If
      End If
      Return AddSuggestion
    End Function
        
    Protected Overridable Sub GetPageSize()
    
      If CustomersPagination.PageSize.Text.Trim <> "" Then
        Try
        Catch ex As Exception
        End Try
      End If
      
    End Sub

    ''' <summary>
    ''' Unless ResetData is set, rows still marked new are collected from the repeater and turned
    ''' back into records with their UI state. Then AddNewRecord blank records are put in front. The
    ''' combined list goes ahead of DataSource, and the UI states ahead of UIData. DataSource must
    ''' already be set; LoadData sets it on every path before calling this method.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
    
      Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As List(Of Hashtable) = new List(Of Hashtable)()
      
      ' Loop though all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then
          ' Without the repeater, the method returns before handling requested blank rows, so
          ' AddNewRecord keeps its count.
          Dim CustomersTableControlRepeater As Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)
            If CustomersTableControlRepeater Is Nothing Then
              Return
            End If
              
              For Each repItem As RepeaterItem in CustomersTableControlRepeater.Items
            
                Dim recControl As CustomersTableControlRow = CType(repItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)

                ' Hidden rows were removed with deferred deletion; skipping them drops unsaved
                ' rows the user deleted.
                If Not recControl.Visible Then Continue For

                  ' Only rows flagged new are rebuilt here; existing rows come from the database
                  ' or from LoadData's preserve branch.
                  If recControl.IsNewRecord() Then
                     
                  Dim rec As ValraNix.Business.CustomersRecord = New ValraNix.Business.CustomersRecord()

                  ' Empty boxes are skipped, so the new record keeps its default for that field
                  ' instead of parsing empty text.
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
                            ' Each record and its UI state are added at matching positions in the
                            ' two lists, which keeps them aligned when both are inserted at index
                            ' 0 below.
                            newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)

                  End If
              
                Next
      
          End If
      
            ' Each blank record is inserted at index 0, before the collected rows. For example,
            ' one pending new row with AddNewRecord 2 gives [blank, blank, pending].
            For createCount As Integer = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New ValraNix.Business.CustomersRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next

            ' Resetting the count stops the next LoadData in this request or later from adding the
            ' same blank rows again.
            Me.AddNewRecord = 0
      
        If newRecordList.Count > 0 Then

            ' The new records go in front of the page's records, so new rows appear at the top of
            ' the grid.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = CType(finalList.ToArray(GetType(ValraNix.Business.CustomersRecord)), ValraNix.Business.CustomersRecord())

        End If
      
        ' UIData gains the same front entries as DataSource, keeping the index alignment that
        ' DataBind depends on.
        If newUIDataList.Count > 0 Then
            Me.UIData.InsertRange(0, newUIDataList)
        End If
      
    End Sub
        
    ''' <summary>
    ''' Adds a row's unique ID to a comma-separated list of bracketed IDs, for example "[12],[15]".
    ''' New rows are never added to the list; hiding them alone removes them.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As CustomersTableControlRow)
    
      If rec.IsNewRecord() Then     
        Return
      End If
          
      ' A comma is added only when the list already holds text, so the first entry has no leading
      ' comma.
      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
        Me.DeletedRecordIds &= ","
      End If
      
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As CustomersTableControlRow) As Boolean
    
      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
        Return False
      End If
      
      ' The brackets make the substring test match whole IDs only, so "[1]" is not found inside
      ' "[12]".
      Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
           
    End Function
  
    Private _DeletedRecordIds As String
    ''' <summary>
    ''' Holds the IDs queued by deferred deletion. It is carried across postbacks in view state and
    ''' in session, and SaveData clears it after deleting.
    ''' </summary>
    Public Property DeletedRecordIds() As String
      Get
        Return Me._DeletedRecordIds
      End Get
      Set
        Me._DeletedRecordIds = Value
      End Set
    End Property
    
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
  
    Public Overridable Sub SetOrdersPlacedLabel()
        
    End Sub
  
    Public Overridable Sub SetPhoneLabel()
        
    End Sub
  
    Public Overridable Sub SetPostalCodeLabel()
        
    End Sub
  
    Public Overridable Sub SetRegionLabel()
        
    End Sub
  
    ''' <summary>
    ''' Refills the city list with up to 500 values and keeps the current choice, using the session
    ''' copy when the list has none.
    ''' </summary>
    Public Overridable Sub SetCityFilter()
              PopulateCityFilter(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CityFilter, Me.GetFromSession(Me.CityFilter)), 500)
            End Sub
  
    ''' <summary>
    ''' Refills the country list the same way, also limited to 500 values.
    ''' </summary>
    Public Overridable Sub SetCountryFilter()
              PopulateCountryFilter(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CountryFilter, Me.GetFromSession(Me.CountryFilter)), 500)
            End Sub
  
    Public Overridable Sub SetCustomersSearch()
        
    End Sub
  
    ''' <summary>
    ''' Rebuilds the list from scratch: an "All" entry with value "--ANY--" at the top, then up to
    ''' maxItems city values read from the table in ascending order, then the earlier choice
    ''' selected again.
    ''' </summary>
    Protected Overridable Sub PopulateCityFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
      CityFilter.Items.Clear()
      
      Dim wc As WhereClause = CreateWhereClause_CityFilter()
          
      ' The filter order is built empty and given only the City column, so values are sorted on
      ' that column alone.
      Dim filterOrder As OrderBy = new OrderBy(false, true)
      
      filterOrder.Add(Business.CustomersTable.City, OrderByItem.OrderDir.Asc)
      
      CityFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
      ' The rows are limited by CreateWhereClause_CityFilter, which by default adds no condition,
      ' so the values come from all customers.
      Dim values() As String = ValraNix.Business.CustomersTable.GetValues(Business.CustomersTable.City, wc, filterOrder, maxItems)
      Dim itemValue As String
      For Each itemValue In values
        ' Create the item and add to the list.
        Dim fvalue As String
        ' Boolean values are shown as stored. Other values are shown through the column's Format,
        ' while the item value stays raw, so selecting an item compares the stored form.
        If Business.CustomersTable.City.IsColumnValueTypeBoolean()  Then
          fvalue = itemValue
        Else
          fvalue = Business.CustomersTable.City.Format(itemValue)
        End If
            
        Dim item As ListItem = new ListItem(fvalue, itemValue)
        CityFilter.Items.Add(item)
      Next
      
      ' Rebuilding the list drops the old selection, so the earlier value is selected again here.
      MiscUtils.SetSelectedValue(CityFilter, selectedValue)
    
    End Sub
      
    Protected Overridable Sub PopulateCountryFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
      CountryFilter.Items.Clear()
      
      Dim wc As WhereClause = CreateWhereClause_CountryFilter()
          
      Dim filterOrder As OrderBy = new OrderBy(false, true)
      
      filterOrder.Add(Business.CustomersTable.Country, OrderByItem.OrderDir.Asc)
      
      CountryFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
      Dim values() As String = ValraNix.Business.CustomersTable.GetValues(Business.CustomersTable.Country, wc, filterOrder, maxItems)
      Dim itemValue As String
      For Each itemValue In values
        ' Create the item and add to the list.
        Dim fvalue As String
        If Business.CustomersTable.Country.IsColumnValueTypeBoolean()  Then
          fvalue = itemValue
        Else
          fvalue = Business.CustomersTable.Country.Format(itemValue)
        End If
            
        Dim item As ListItem = new ListItem(fvalue, itemValue)
        CountryFilter.Items.Add(item)
      Next
      
      MiscUtils.SetSelectedValue(CountryFilter, selectedValue)
    
    End Sub
      
    ''' <summary>
    ''' Returns an empty clause, meaning the city list draws from every customer. An override can
    ''' narrow it.
    ''' </summary>
    Public Overridable Function CreateWhereClause_CityFilter() As WhereClause
      Dim wc As WhereClause = new WhereClause()
      Return wc
    End Function

    ''' <summary>
    ''' Same as the city version, for the country list.
    ''' </summary>
    Public Overridable Function CreateWhereClause_CountryFilter() As WhereClause
      Dim wc As WhereClause = new WhereClause()
      Return wc
    End Function
    
    ''' <summary>
    ''' The pending changes from this request are applied once here, after all click and change
    ''' handlers have run.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      ' PreRender event occurs just before the generated HTML For this
      ' control on the page is rendered.  Performing data binding at this
      ' point allows the last-minute binding of any data changes that might 
      ' have been posted back from the client.
            
      Try
        ' Registration, loading and binding run inside one transaction, which the Finally block
        ' always ends.
        DbUtils.StartTransaction()
        Me.RegisterPostback()
        
        ' Data reloads only when nothing failed and a refresh, a change or a reset was signalled.
        ' After an error, the grid keeps what the user sees instead of being overwritten.
        If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()
          Me.DataBind()
        End If       
      Catch ex As Exception
        ' The error appears in the browser as a script alert; it does not propagate to the page.
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub
    
    ''' <summary>
    ''' Writes the filter and search values, the sort order as XML, page index, page size and the
    ''' deferred-deletion list to session. Control_Init reads these back and then removes them.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
      Call MyBase.SaveControlsToSession    
    
            SaveToSession(Me.CityFilter, Me.CityFilter.SelectedValue)

            SaveToSession(Me.CountryFilter, Me.CountryFilter.SelectedValue)

            SaveToSession(Me.CustomersSearch, Me.CustomersSearch.Text)

          ' With no sort object, no Order_By entry is written, so Control_Init falls back to the
          ' default order.
          If Not Me.CurrentSortOrder Is Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
          End If
          
          Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
          Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

      SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)    
    End Sub
    
    ''' <summary>
    ''' Saves to session under the fixed names the type-ahead overload of CreateWhereClause looks
    ''' up, along with the page path that overload reads to build its keys.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        
      ' Ajax enabled events cause the page to post-back and result in the re-initialization of the search and filter controls.
      ' The following block of code is used to save the value of the search and filter controls to the session so that 
      ' the values are not lost.
      
            SaveToSession("CityFilter_Ajax", Me.CityFilter.SelectedValue)

            SaveToSession("CountryFilter_Ajax", Me.CountryFilter.SelectedValue)

            SaveToSession("CustomersSearch_Ajax", Me.CustomersSearch.Text)

      ' This value is read back by the four-argument CreateWhereClause as part of each session
      ' key.
      System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath      
    End Sub
    
    ''' <summary>
    ''' Removes every value that SaveControlsToSession writes, after the base class has cleared its
    ''' own.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
      Call MyBase.ClearControlsFromSession()
      
            RemoveFromSession(Me.CityFilter)
            RemoveFromSession(Me.CountryFilter)
            RemoveFromSession(Me.CustomersSearch)
          
          RemoveFromSession(Me, "Order_By")
          RemoveFromSession(Me, "Page_Index")
          RemoveFromSession(Me, "Page_Size")

      RemoveFromSession(Me, "DeletedRecordIds")

    End Sub
  
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)
    
      ' View state keeps the sort under its own key, separate from the session key Order_By.
      Dim orderByStr As String = CType(ViewState("CustomersTableControl_OrderBy"), String)
      
      ' A missing or blank value resets the sort to a fresh default order instead of keeping what
      ' Init restored from session.
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
      End If
      
            ' SaveViewState stores the page index and size as integers, which are read back as
            ' text and converted. When an entry is absent, the value set in Init stays.
            Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
            If pageIndexText IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexText)
            End If
              
            Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
            If pageSizeText IsNot Nothing Then
                Me.PageSize = CInt(pageSizeText)
            End If
            ' The deferred-deletion list is restored as is and can be Nothing.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
    End Sub
    
    ''' <summary>
    ''' The grid's own state is written into ViewState before MyBase.SaveViewState runs, so it is
    ''' included in the saved state.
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
    
    ' Generate the event handling functions for pagination events.
    
    ' event handler for ImageButton
    Public Overridable Sub CustomersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      ' CustomersTableControlRow Pagination FirstPage_Click for ImageButton 'FirstPage'
      Try
      
          ' Set PageIndex to the first page
          Me.PageIndex = 0
      
        ' Update the UI via a rebind.
          Me.DataChanged = True
        
      Catch ex As Exception
        ' ErrorOnPage stops PreRender from reloading, so after a failed click the grid keeps its
        ' current rows.
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub CustomersPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      ' CustomersTableControlRow Pagination LastPage_Click for ImageButton 'LastPage'
      Try
      
          ' Set DisplayLastPage so PageIndex will be set to a value of the last page.
          Me.DisplayLastPage = True
      
        ' Update the UI via a rebind.
          Me.DataChanged = True
        
      Catch ex As Exception
        ' Going to the last page works through DisplayLastPage, because the page count is known
        ' only after LoadData counts records; LoadData then sets PageIndex to TotalPages - 1.
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub CustomersPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      ' CustomersTableControlRow Pagination NextPage_Click for ImageButton 'NextPage'
      Try
      
          ' Increment PageIndex
          Me.PageIndex += 1
      
        ' Update the UI via a rebind.
          Me.DataChanged = True
        
      Catch ex As Exception
        ' Next page has no upper check here. An index past the end is moved back to the last page
        ' by LoadData.
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub
    
    ' event handler for Button with Layout
    Public Overridable Sub CustomersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
    
      ' CustomersTableControlRow Pagination PageSizeButton_Click for Button 'PageSizeButton'
      Try
      
          ' Set the Pagesize of Table CustomersTable.
          ' Choose the desired pagesize by setting the Text Property of Dropdownlist PageSizeDropdownList
        
          Me.DataChanged = True
          ' Both boxes are parsed as integers, and text that is not a number ends in the Catch
          ' block. For example, PageSize "50" and CurrentPage "3" give PageSize 50 and PageIndex
          ' 2.
          Me.PageSize = Integer.Parse(CustomersPagination.PageSize.Text)
          ' Set PageIndex from the current page box
          PageIndex = Integer.Parse(CustomersPagination.CurrentPage.Text) - 1
        
      Catch ex As Exception
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub CustomersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      ' CustomersTableControlRow Pagination PreviousPage_Click for ImageButton 'PreviousPage'
      Try
      
          ' On the first page nothing changes and DataChanged stays unset, so no reload happens.
          If Me.PageIndex > 0 Then
            ' Decrement PageIndex
            Me.PageIndex -= 1
            ' Update the UI via a rebind.
            Me.DataChanged = True
          End If
      
      Catch ex As Exception
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub
    
    ''' <summary>
    ''' Header click for the Address column.
    ''' </summary>
    Public Overridable Sub AddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      ' Looks for the clicked column in the current sort order to choose between the two cases
      ' below.
      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Address)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        ' A column not in the sort replaces the whole sort with itself, ascending. Clicking the
        ' same column again reverses it. For example, with City ascending, a City click gives
        ' descending, and then an Address click gives Address ascending alone.
        Me.CurrentSortOrder.Add(Business.CustomersTable.Address, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      ' The new order is used when PreRender reloads; the page index is not reset.
      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle as AddressLabel_Click, on the City column; the clickable header is CityLabel1.
    ''' </summary>
    Public Overridable Sub CityLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.City)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.City, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on CompanyName, through the CompanyNameLabel1 header.
    ''' </summary>
    Public Overridable Sub CompanyNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.CompanyName)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.CompanyName, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on ContactName.
    ''' </summary>
    Public Overridable Sub ContactNameLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.ContactName)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.ContactName, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on ContactTitle.
    ''' </summary>
    Public Overridable Sub ContactTitleLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.ContactTitle)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.ContactTitle, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on Country; the clickable header is CountryLabel.
    ''' </summary>
    Public Overridable Sub CountryLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Country)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Country, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on CustomerID.
    ''' </summary>
    Public Overridable Sub CustomerIDLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.CustomerID)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.CustomerID, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on EmailAddress.
    ''' </summary>
    Public Overridable Sub EmailAddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.EmailAddress)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.EmailAddress, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on Fax.
    ''' </summary>
    Public Overridable Sub FaxLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Fax)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Fax, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on Phone.
    ''' </summary>
    Public Overridable Sub PhoneLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Phone)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Phone, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on PostalCode.
    ''' </summary>
    Public Overridable Sub PostalCodeLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.PostalCode)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.PostalCode, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub
        
    ''' <summary>
    ''' Same toggle, on Region.
    ''' </summary>
    Public Overridable Sub RegionLabel_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(Business.CustomersTable.Region)

      If sortItem Is Nothing Then
          
        ' Click to sort.
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(Business.CustomersTable.Region, OrderByItem.OrderDir.Asc)
      Else
        
        ' Click to reverse the existing sort.     
        sortItem.Reverse()          
             
      End If

      Me.DataChanged = True  
      
    End Sub

    '
    ' Event handler for ImageButtons
    '
    Public Overridable Sub CustomersDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Deletes the checked rows right away inside a transaction. The client-side confirm added in
      ' Control_Load runs before this postback.
      Try
        
        Utils.DbUtils.StartTransaction()
        
        ' When the page reports a refresh, the delete is not repeated, but the commit still runs.
        If Not Page.IsPageRefresh Then
          
          ' Passing false deletes at once and sets DataChanged and ResetData, so PreRender shows
          ' the table without the removed rows.
          Me.DeleteSelectedRecords(false)

        End If
        
        ' Commit and rollback go through the page, with the clicked button as sender.
        Page.CommitTransaction(sender)
      Catch ex As Exception
        ' On failure, the transaction is rolled back, ErrorOnPage blocks the PreRender reload, and
        ' the message is shown as an alert.
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()
        
      End Try
    End Sub
    
    '
    ' Event handler for ImageButtons
    '
    Public Overridable Sub CustomersExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Exports every record matching the current filters, search and sort, not only the shown
      ' page, and writes the CSV into the response.
      Try
        
        Utils.DbUtils.StartTransaction()
        
        ' The export uses the same clause and order as the grid, so it matches what the user
        ' filtered and sorted.
        Dim wc as WhereClause = Me.CreateWhereClause()
        
        Dim sortOrder as OrderBy = Nothing
        sortOrder = Me.CreateOrderBy()
        
        Dim selectedColumns() As BaseColumn = new BaseColumn(){Business.CustomersTable.CustomerID, Business.CustomersTable.CompanyName, Business.CustomersTable.ContactName, Business.CustomersTable.EmailAddress, Business.CustomersTable.ContactTitle, Business.CustomersTable.Address, Business.CustomersTable.City, Business.CustomersTable.Region, Business.CustomersTable.PostalCode, Business.CustomersTable.Country, Business.CustomersTable.Phone, Business.CustomersTable.Fax, Nothing}
        
        Dim exporter As ExportDataToCSV = new ExportDataToCSV(Business.CustomersTable.Instance, wc, sortOrder, selectedColumns)
        
        ' The file goes straight into the page response. RegisterPostback makes this button cause
        ' a full postback, which lets the download reach the browser.
        exporter.Export(Page.Response)
        
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()
        
      End Try
    End Sub
    
    '
    ' Event handler for ImageButtons
    '
    Public Overridable Sub CustomersExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Exports the same records as the CSV export, with the same twelve columns in the same
      ' order, to an Excel file.
      Try
        
        Utils.DbUtils.StartTransaction()
        
        Dim wc as WhereClause = Me.CreateWhereClause()
        
        Dim sortOrder as OrderBy = Nothing
        sortOrder = Me.CreateOrderBy()
        
        Dim exporter As ExportDataToExcel = new ExportDataToExcel(Business.CustomersTable.Instance, wc, sortOrder)
        
        'Adding columns for export
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.CustomerID, "Default"))
        ' Columns appear in the file in the order they are added, each with the "Default" format.
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.CompanyName, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.ContactName, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.EmailAddress, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.ContactTitle, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.Address, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.City, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.Region, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.PostalCode, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.Country, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.Phone, "Default"))
        exporter.AddColumn(New ExcelColumn(Business.CustomersTable.Fax, "Default"))
        ' Like the CSV export, this writes into the response during a full postback.
        exporter.Export(Page.Response)
        
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()
        
      End Try
    End Sub
    
    '
    ' Button event handler for ImageButtons
    '
    Public Overridable Sub CustomersImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' The client script set in Control_Load returns false, so this handler runs only if that
      ' script does not; it only opens and commits an empty transaction.
      Try
        
        Utils.DbUtils.StartTransaction()
        
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()
        
      End Try
    End Sub
    
    '
    ' Event handler for ImageButtons
    '
    Public Overridable Sub CustomersPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      ' Builds a PDF of all matching records by reading them 5000 at a time, then sends the file
      ' as an attachment.
      Try
        
        Utils.DbUtils.StartTransaction()
        
        Dim _report As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
        
        ' The report layout file is looked up next to the page under this fixed name.
        _report.SpecificReportFileName = Page.Server.MapPath("ShowCustomersTable.CustomersPDFButton.report")
                
        _report.Title = "Customers"

        ' Each column gets its header from the column name, a "${Name}" placeholder that AddData
        ' fills, and a width; the twelve widths here range from 15 to 30.
        _report.AddColumn(Business.CustomersTable.CustomerID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CustomerID}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.CompanyName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CompanyName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
        _report.AddColumn(Business.CustomersTable.ContactName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactName}", ReportTools.Shared.ReportEnum.Align.Left, 24)
        _report.AddColumn(Business.CustomersTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.Left, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.Left, 30)
        _report.AddColumn(Business.CustomersTable.ContactTitle.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactTitle}", ReportTools.Shared.ReportEnum.Align.Left, 24)
        _report.AddColumn(Business.CustomersTable.Address.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Address}", ReportTools.Shared.ReportEnum.Align.Left, 30)
        _report.AddColumn(Business.CustomersTable.City.Name, ReportTools.Shared.ReportEnum.Align.Left, "${City}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.Region.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Region}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.PostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${PostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.Country.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Country}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Phone}", ReportTools.Shared.ReportEnum.Align.Left, 19)
        _report.AddColumn(Business.CustomersTable.Fax.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Fax}", ReportTools.Shared.ReportEnum.Align.Left, 19)

        ' Records are read 5000 per round, which limits how many are held in memory at once.
        Dim reportPageSize As Integer = 5000
        Dim exportedRecordCount As Integer = 0
        _report.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
        _report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
        Dim wc As WhereClause = Me.CreateWhereClause()
        Dim sortOrder As OrderBy = Me.CreateOrderBy()
        Dim reportPageIndex As Integer = 0
        
        ' The total count decides when the loop below ends.
        Dim totalRecordCount as Integer = Business.CustomersTable.GetRecordCount(wc)
        
        ' Since we need to call BaseCustomersTable.GetColumnList method twice, we create the column list once and use it for both calls.
         
        Dim columns As ColumnList = Business.CustomersTable.GetColumnList()
        
        Dim recordList() as ValraNix.Business.CustomersRecord = Nothing
        
        Do 
        
          ' Reads the next block of up to 5000 records in the current sort order.
          recordList = Business.CustomersTable.GetRecords(wc, sortOrder, reportPageIndex, reportPageSize)
          
          ' If the clause says not to run, no rows are written and the loop condition ends the
          ' loop.
          If recordList IsNot Nothing AndAlso recordList.Length > 0 AndAlso wc.RunQuery Then 
          
            For Each record as ValraNix.Business.CustomersRecord In recordList
                
              _report.AddData("${CustomerID}", record.Format(Business.CustomersTable.CustomerID), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${CompanyName}", record.Format(Business.CustomersTable.CompanyName), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${ContactName}", record.Format(Business.CustomersTable.ContactName), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${EmailAddress}", record.Format(Business.CustomersTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${ContactTitle}", record.Format(Business.CustomersTable.ContactTitle), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Address}", record.Format(Business.CustomersTable.Address), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${City}", record.Format(Business.CustomersTable.City), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Region}", record.Format(Business.CustomersTable.Region), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${PostalCode}", record.Format(Business.CustomersTable.PostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Country}", record.Format(Business.CustomersTable.Country), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Phone}", record.Format(Business.CustomersTable.Phone), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Fax}", record.Format(Business.CustomersTable.Fax), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              ' WriteRow finishes one report row from the values just added for each placeholder.
              _report.WriteRow()
            Next
            ' For example, 12,000 matches are read as 5000, 5000 and 2000, and the loop stops when
            ' exportedRecordCount reaches 12,000.
            reportPageIndex = reportPageIndex + 1            
            exportedRecordCount = exportedRecordCount + recordList.Length
          End If
        Loop While recordList IsNot Nothing AndAlso exportedRecordCount < totalRecordCount AndAlso wc.RunQuery
        
        ' The report is closed before its bytes are read below.
        _report.Close()
        
        ' The file name is the report title plus ".pdf", so the download is "Customers.pdf".
        Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, _report.Title & ".pdf", _report.ReportInByteArray, 0, true)
        
        Page.CommitTransaction(sender)
        
      Catch ex As Exception
        
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        Utils.DbUtils.EndTransaction()
      End Try
      
    End Sub
  
    '
    ' Event handler for ImageButtons
    '
    Public Overridable Sub CustomersRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Reloads the grid from the database and drops pending deferred deletions and unsaved new
      ' rows.
      Try
        ' The control is found on the page by its ID, and its state is changed there.
        Dim CustomersTableControlModule As CustomersTableControl = CType(Me.Page.FindControlRecursively("CustomersTableControl"), CustomersTableControl)
        ' ResetData makes PreRender reload and makes AddNewRecords skip rows still marked new.
        CustomersTableControlModule.ResetData = True
        ' Both the session copy and the in-memory list are cleared, so hidden rows come back and
        ' are not deleted by a later save.
        CustomersTableControlModule.RemoveFromSession(CustomersTableControlModule, "DeletedRecordIds")
        
        CustomersTableControlModule.DeletedRecordIds = Nothing
        
      Catch ex As Exception
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub
    
    '
    ' Event handler for ImageButtons
    '
    Public Overridable Sub CustomersResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Clears both filters and the search text and resets the sort. PageIndex is kept, and
      ' LoadData moves it back if it is past the new last page.
      Try
        
            Me.CityFilter.ClearSelection()
        
            Me.CountryFilter.ClearSelection()
        
            Me.CustomersSearch.Text = ""
        
        ' Resetting first and then reading session gives the stored order if one exists, or a
        ' fresh default.
        Me.CurrentSortOrder.Reset()
        If InSession(Me,"Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
        End If
        
        ' The reload happens in PreRender, where the cleared controls produce a WHERE clause with
        ' no filter or search.
        Me.DataChanged = True 
      Catch ex As Exception
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub
    
    '
    ' Event handler for ImageButtons
    '
    Public Overridable Sub CustomersWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      ' Produces a Word document the same way as the PDF export: rounds of 5000 records, then the
      ' file is sent as an attachment.
      Try
        
        Utils.DbUtils.StartTransaction()
        
        Dim _report As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
        
        ' The Word layout file is looked up next to the page under this fixed name.
        _report.SpecificReportFileName = Page.Server.MapPath("ShowCustomersTable.CustomersWordButton.word")
                
        _report.Title = "Customers"

        _report.AddColumn(Business.CustomersTable.CustomerID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CustomerID}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.CompanyName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CompanyName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
        _report.AddColumn(Business.CustomersTable.ContactName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactName}", ReportTools.Shared.ReportEnum.Align.Left, 24)
        _report.AddColumn(Business.CustomersTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.Left, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.Left, 30)
        _report.AddColumn(Business.CustomersTable.ContactTitle.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactTitle}", ReportTools.Shared.ReportEnum.Align.Left, 24)
        _report.AddColumn(Business.CustomersTable.Address.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Address}", ReportTools.Shared.ReportEnum.Align.Left, 30)
        _report.AddColumn(Business.CustomersTable.City.Name, ReportTools.Shared.ReportEnum.Align.Left, "${City}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.Region.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Region}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.PostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${PostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.Country.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Country}", ReportTools.Shared.ReportEnum.Align.Left, 15)
        _report.AddColumn(Business.CustomersTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Phone}", ReportTools.Shared.ReportEnum.Align.Left, 19)
        _report.AddColumn(Business.CustomersTable.Fax.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Fax}", ReportTools.Shared.ReportEnum.Align.Left, 19)

        Dim wc As WhereClause = Me.CreateWhereClause()
        Dim sortOrder As OrderBy = Me.CreateOrderBy()
        Dim reportPageSize As Integer = 5000

        Dim currentPageIndex As Integer = 0

        Dim currentRecordCount As Integer = 0

        ' Counting first gives the loop its stopping point, as in the PDF export.
        Dim totalRecordCount As Integer = Business.CustomersTable.GetRecordCount(wc)
        
        _report.Page = Page.GetResourceValue("Txt:Page", "ValraNix") 
        _report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
                      
        ' Since we need to call BaseCustomersTable.GetColumnList method twice, we create the column list once and use it for both calls.
         
        Dim columns As ColumnList = Business.CustomersTable.GetColumnList()
                
        Dim recordList() as ValraNix.Business.CustomersRecord = Nothing
        
        Do 
        
          ' currentPageIndex counts 5000-record rounds, starting at 0.
          recordList = Business.CustomersTable.GetRecords(wc, sortOrder, currentPageIndex, reportPageSize)
          
          If recordList IsNot Nothing AndAlso recordList.Length > 0 AndAlso wc.RunQuery Then 
           
            For Each record As ValraNix.Business.CustomersRecord In recordList
                    
              _report.AddData("${CustomerID}", record.Format(Business.CustomersTable.CustomerID), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${CompanyName}", record.Format(Business.CustomersTable.CompanyName), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${ContactName}", record.Format(Business.CustomersTable.ContactName), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${EmailAddress}", record.Format(Business.CustomersTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${ContactTitle}", record.Format(Business.CustomersTable.ContactTitle), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Address}", record.Format(Business.CustomersTable.Address), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${City}", record.Format(Business.CustomersTable.City), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Region}", record.Format(Business.CustomersTable.Region), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${PostalCode}", record.Format(Business.CustomersTable.PostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Country}", record.Format(Business.CustomersTable.Country), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Phone}", record.Format(Business.CustomersTable.Phone), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.AddData("${Fax}", record.Format(Business.CustomersTable.Fax), ReportTools.Shared.ReportEnum.Align.Left, 100 )
              
              _report.WriteRow()
            Next
            currentPageIndex = currentPageIndex + 1
            currentRecordCount = currentRecordCount + recordList.Length
            
          End If
          
        Loop While recordList IsNot Nothing AndAlso currentRecordCount < totalRecordCount AndAlso wc.RunQuery
      
        ' save() finishes the document before its bytes are sent.
        _report.save()
        
        ' The attachment is named from the title plus ".doc".
        Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, _report.Title & ".doc", _report.ReportInByteArray, 0, true)
        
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
    ''' Only sets DataChanged; the search text is read from the box when CreateWhereClause runs
    ''' during PreRender.
    ''' </summary>
    Public Overridable Sub CustomersSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try 
        Me.DataChanged = True 
      Catch ex As Exception
        Page.ErrorOnPage = True
      
          ' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
    End Sub 
    
    ''' <summary>
    ''' A new city choice takes effect when PreRender rebuilds the WHERE clause.
    ''' </summary>
    Protected Overridable Sub CityFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
      
       DataChanged = True
    
    End Sub
    
    ''' <summary>
    ''' Same as the city handler, for the country list.
    ''' </summary>
    Protected Overridable Sub CountryFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
      
       DataChanged = True
    
    End Sub
  
    ''' <summary>
    ''' Holds one hashtable of preserved UI state per row, in the same index order as DataSource.
    ''' LoadData and AddNewRecords fill it, and DataBind reads it.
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

    ''' <summary>
    ''' Number of rows per page. It starts at 0 until Init or LoadViewState sets it, and a value of
    ''' 0 stops the TotalRecords setter from recomputing TotalPages.
    ''' </summary>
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
    ''' Zero-based page number. LoadData clamps it to the range 0 to TotalPages - 1.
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
    
    Private _TotalRecords As Integer    
    Public Property TotalRecords() As Integer
      Get
        Return Me._TotalRecords
      End Get
      Set
        ' TotalPages is derived here, whenever the record count is set, by rounding up. For
        ' example, 201 records with PageSize 100 give 3 pages. With PageSize 0, TotalPages keeps
        ' its old value.
        If Me.PageSize > 0 Then            
            Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))            
        End If
        Me._TotalRecords = Value
      End Set
    End Property
    
    ''' <summary>
    ''' Set through TotalRecords; read by LoadData for clamping and by BindPaginationControls.
    ''' </summary>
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
    ''' Set by the Last-page handler; tells LoadData to move to the final page once the count is
    ''' known.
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
    ''' Set by handlers to ask PreRender to reload and rebind. It is not kept across requests.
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
    ''' Set after saves, deletes and refreshes; makes PreRender reload and makes AddNewRecords
    ''' discard rows still marked new.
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
    ''' Number of blank rows to add in front on the next AddNewRecords; reset to 0 there.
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
    ''' The active sort order, shared by LoadData, the exports and the header click handlers.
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
    ''' The records bound to the grid for this request; filled by LoadData, and Nothing until then.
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
    ''' Each helper property searches the control tree by ID on every access, and the cast returns
    ''' Nothing when the ID is not found.
    ''' </summary>
    Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
    
    ''' <summary>
    ''' The city filter list, read and written by Init, the WHERE clause builders and
    ''' PopulateCityFilter.
    ''' </summary>
    Public ReadOnly Property CityFilter() As System.Web.UI.WebControls.DropDownList
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityFilter"), System.Web.UI.WebControls.DropDownList)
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
    
    Public ReadOnly Property CountryFilter() As System.Web.UI.WebControls.DropDownList
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryFilter"), System.Web.UI.WebControls.DropDownList)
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
    
    Public ReadOnly Property CustomersDeleteButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersDeleteButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    
    Public ReadOnly Property CustomersExportCSVButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersExportCSVButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    
    Public ReadOnly Property CustomersExportExcelButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersExportExcelButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    
    Public ReadOnly Property CustomersImportButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersImportButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    
    ''' <summary>
    ''' Typed to the IPagination interface, so any control implementing it can serve as the pager.
    ''' </summary>
    Public ReadOnly Property CustomersPagination() As Global.ValraNix.UI.IPagination
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersPagination"), Global.ValraNix.UI.IPagination)
      End Get
    End Property
    
    Public ReadOnly Property CustomersPDFButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersPDFButton"), System.Web.UI.WebControls.ImageButton)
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
    
    ''' <summary>
    ''' Typed to the IThemeButton interface; Control_Load attaches to its inner Button's click.
    ''' </summary>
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
    
    ''' <summary>
    ''' The select-all check box, cleared by LoadData after every reload.
    ''' </summary>
    Public ReadOnly Property CustomersToggleAll() As System.Web.UI.WebControls.CheckBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersToggleAll"), System.Web.UI.WebControls.CheckBox)
      End Get
    End Property
    
    Public ReadOnly Property CustomersWordButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersWordButton"), System.Web.UI.WebControls.ImageButton)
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
    
    Public ReadOnly Property OrdersPlacedLabel() As System.Web.UI.WebControls.Label
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPlacedLabel"), System.Web.UI.WebControls.Label)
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
    ''' Passes redirect URLs to the page's expression evaluator, with this control as the context.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
      
      ' URLs with no parameters aimed at this control are returned unchanged.
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As CustomersTableControlRow = Me.GetSelectedRecordControl()
        ' A URL containing "{" needs a record to fill in, so having no checked row is an error
        ' shown through the localized message.
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If
        Dim rec As ValraNix.Business.CustomersRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        ' The first checked row's record is used. If no row is checked and the URL has no "{",
        ' Nothing is passed.
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return url
      
    End Function
    
    ''' <summary>
    ''' Returns the zero-based position of the first checked row in repeater order, or -1 if none is
    ''' checked. For example, if only the third row is checked the result is 2.
    ''' </summary>
    Public Overridable Function GetSelectedRecordIndex() As Integer

      Dim counter As Integer = 0
      Dim recControl As CustomersTableControlRow
      
      For Each recControl In Me.GetRecordControls()
        If recControl.CustomersRecordRowSelection.Checked Then
          Return counter
        End If
        counter += 1

      Next
      
      Return -1
      
    End Function
    
    ''' <summary>
    ''' When several rows are checked, only the first is returned.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As CustomersTableControlRow
      
      Dim selectedList() As CustomersTableControlRow = Me.GetSelectedRecordControls()
      If selectedList.Length = 0 Then
        Return Nothing
      End If
      
      Return selectedList(0)
      
    End Function
    
    Public Overridable Function GetSelectedRecordControls() As CustomersTableControlRow()
      
      ' The initial capacity of 25 only sizes the list; more rows can still be added.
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
    ''' Works on the checked rows. An empty selection throws the localized no-record message, which
    ''' the delete handler shows as an alert.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
      
      Dim recList() As CustomersTableControlRow = Me.GetSelectedRecordControls()
      If recList.Length = 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
      End If
      
      Dim recCtl As CustomersTableControlRow
      For Each recCtl In recList
        ' Deferred mode only hides and unchecks rows and queues their IDs; SaveData carries out
        ' the delete later.
        If deferDeletion Then
        
          If Not recCtl.IsNewRecord Then
            
            Me.AddToDeletedRecordIds(recCtl)
            
          End If
          ' Hiding the row makes AddNewRecords skip it and keeps it out of SaveData's save path.
          recCtl.Visible = false
          
          recCtl.CustomersRecordRowSelection.Checked = False
          
        Else
        
          ' Immediate mode deletes each row's record now and forces a reload without unsaved new
          ' rows.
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
    ''' Returns the row controls in repeater order, which is also their DataSource order.
    ''' </summary>
    Public Function GetRecordControls() As CustomersTableControlRow()
    
      Dim recList As ArrayList = new ArrayList()
      Dim recCtl As CustomersTableControlRow
      Dim CustomersTableControlRepeater as Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)
    
      If CustomersTableControlRepeater Is Nothing Then
        ' Returns Nothing instead of an empty array when the repeater is missing.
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
    ''' Hides the base Page with a version cast to the application page type, which gives access to
    ''' members such as ErrorOnPage, GetResourceValue and the transaction methods used here.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
      Get
        Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
      End Get
    End Property
#End Region

End Class

End Namespace
