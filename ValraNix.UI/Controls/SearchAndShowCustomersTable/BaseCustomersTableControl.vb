Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses.Web.UI.WebControls



Namespace Controls.SearchAndShowCustomersTable


''' <summary>
''' Base table control for the Customers list. It holds the search box, the country and city
''' filters, sorting, paging, deferred deletion and the export buttons. Between visits it keeps its
''' state in the session, and within postbacks in ViewState.
''' </summary>
Public Class BaseCustomersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
                ' Setup the filter and search events.
                AddHandler CountryDropDown.SelectedIndexChanged, AddressOf CountryDropDown_SelectedIndexChanged
                AddHandler CityFilter.SelectedIndexChanged, AddressOf CityFilter_SelectedIndexChanged
                ' This only runs on the first request. The restored filter values are shown
                ' without a postback, and posted values are not overwritten.
                If Not (Me.Page.IsPostBack) Then
                    Dim value As String = ""
                    If Me.InSession(Me.CountryDropDown) Then
                      value = Me.GetFromSession(Me.CountryDropDown)
                    End If
                    If ("" <> value) Then
                        ' Create a new item and add it.
                        Me.CountryDropDown.Items.Add(New ListItem(value, value))
                        Me.CountryDropDown.SelectedValue = value
                    End If
                End If

                If Not (Me.Page.IsPostBack) Then
                    Dim value As String = ""
                    If Me.InSession(Me.CustomersSearch) Then
                      value = Me.GetFromSession(Me.CustomersSearch)
                    End If
                    If ("" <> value) Then
                      ' Set the value from session.
                      Me.CustomersSearch.Text = value
                    End If
                End If

                If Not (Me.Page.IsPostBack) Then
                    Dim value As String = ""
                    If Me.InSession(Me.CityFilter) Then
                      value = Me.GetFromSession(Me.CityFilter)
                    End If
                    If ("" <> value) Then
                        ' The session value is built by SaveControlsToSession with a comma before
                        ' every item, so it always starts with a comma and the first split element
                        ' is empty. For example, the selections "Berlin" and "Paris" are saved as
                        ' ",Berlin,Paris" and split into "", "Berlin", "Paris". Only an empty
                        ' element seen before any item is added is skipped, because idx stays 0
                        ' until the first add.
                        Dim values() As String = value.Split(",")
                        Dim idx As Integer = 0
                        For Each val As String In values
                            ' The null or blank item is always present in the tree.
                            If idx = 0 AndAlso val.ToString.Equals("") Then
                                Continue For
                            End If
                            Me.CityFilter.Items.Add(val)
                            Me.CityFilter.Items(idx).Selected = True
                            idx = idx + 1
                        Next
                        Dim li As ListItem
                        ' Every item added from the session ends up selected, whatever the
                        ' index-based selection above did.
                        For Each li In Me.CityFilter.Items
                            li.Selected = True
                        Next
                    End If
                End If

            'Check if ordering is defined, override the settings.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
            End If
            ' When nothing is stored, the defaults are a page size of 10 and page 0. CInt throws
            ' on a non-numeric stored value.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

            ' Everything this control needs from the session is read above this line. After it,
            ' the filter, sort, paging and deleted-id entries are gone, so session values are
            ' applied once and do not leak into a later visit.
            Me.ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This runs on every load so that the autocomplete path, which reads from the session,
        ' sees the current search text and city selection.
        Me.SaveControlsToSession_Ajax()

            ' Show confirmation message on Click
            Me.CustomersDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
              ' Setup the pagination events.
              AddHandler Me.CustomersPagination.FirstPage.Click, AddressOf CustomersPagination_FirstPage_Click
              
              AddHandler Me.CustomersPagination.LastPage.Click, AddressOf CustomersPagination_LastPage_Click
              
              AddHandler Me.CustomersPagination.NextPage.Click, AddressOf CustomersPagination_NextPage_Click
              
              AddHandler Me.CustomersPagination.PageSizeButton.Click, AddressOf CustomersPagination_PageSizeButton_Click
        
              AddHandler Me.CustomersPagination.PreviousPage.Click, AddressOf CustomersPagination_PreviousPage_Click
              
            ' Setup the sorting events.
          AddHandler Me.AddressLabel.Click, AddressOf AddressLabel_Click
        AddHandler Me.CityLabel1.Click, AddressOf CityLabel1_Click
        AddHandler Me.CompanyNameLabel1.Click, AddressOf CompanyNameLabel1_Click
        AddHandler Me.ContactNameLabel.Click, AddressOf ContactNameLabel_Click
        AddHandler Me.ContactTitleLabel.Click, AddressOf ContactTitleLabel_Click
        AddHandler Me.CountryLabel.Click, AddressOf CountryLabel_Click
        AddHandler Me.CustomerIDLabel.Click, AddressOf CustomerIDLabel_Click
        AddHandler Me.EmailAddressLabel.Click, AddressOf EmailAddressLabel_Click
        AddHandler Me.FaxLabel.Click, AddressOf FaxLabel_Click
        AddHandler Me.PhoneLabel.Click, AddressOf PhoneLabel_Click
        AddHandler Me.PostalCodeLabel.Click, AddressOf PostalCodeLabel_Click
        AddHandler Me.RegionLabel.Click, AddressOf RegionLabel_Click
        
        

            ' Setup the button events.
          AddHandler Me.CustomersDeleteButton.Click, AddressOf CustomersDeleteButton_Click
          AddHandler Me.CustomersExportCSVButton.Click, AddressOf CustomersExportCSVButton_Click
          AddHandler Me.CustomersExportExcelButton.Click, AddressOf CustomersExportExcelButton_Click
          Me.CustomersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Customers"
            ' The script opens the import page in a centred pop-up and returns false, so the
            ' browser does not submit the form from this button.
            Me.CustomersImportButton.Attributes("onClick") = "window.open('" & Me.Page.EncryptUrlParameter(Me.CustomersImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
          AddHandler Me.CustomersImportButton.Click, AddressOf CustomersImportButton_Click
          AddHandler Me.CustomersPDFButton.Click, AddressOf CustomersPDFButton_Click
          AddHandler Me.CustomersRefreshButton.Click, AddressOf CustomersRefreshButton_Click
          AddHandler Me.CustomersResetButton.Click, AddressOf CustomersResetButton_Click
          AddHandler Me.CustomersWordButton.Click, AddressOf CustomersWordButton_Click
          ' These theme buttons expose their inner button through the Button property, and the
          ' handler is attached to that inner control.
          AddHandler Me.CustomersFilterButton.Button.Click, AddressOf CustomersFilterButton_Click
          AddHandler Me.CustomersSearchButton.Button.Click, AddressOf CustomersSearchButton_Click
        
        End Sub
        
        ''' <summary>
        ''' Counts the matching records, clamps the page index, and loads one page. It then adds any
        ''' new rows. Errors are rethrown for Control_PreRender to show.
        ''' </summary>
        Public Overridable Sub LoadData()

            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' WARNING: 
                '   If you get an error on the statement below, it is likely that 
                '   your database has not been created properly. Look in the 
                '   application's web.config file for the connection string and verify
                '   that the database server specified actually exists.
                Dim wc As WhereClause = CreateWhereClause()
                ' Even when the query is skipped, AddNewRecords runs, so blank rows the user asked
                ' for still appear.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    Dim list As ArrayList = New ArrayList(0)
                    ' The component should not be bound to the data source because 
                    ' the where clause is set to run the query and retrieve 0 records.
                    Me.DataSource = CType(list.ToArray(GetType(CustomersRecord)), CustomersRecord())
                    Me.AddNewRecords()
                    Return
                End If
                
                Dim orderBy As OrderBy = CreateOrderBy()
                
                GetPageSize()

                ' Get the total number of records to be displayed.
                Me.TotalRecords = BaseCustomersTable.GetRecordCount(wc)

                ' Make sure PageIndex---the index of the page to be displayed--- is within bounds and
                ' change it if necessary.
                If ((Me.TotalPages <= 0) OrElse (Me.PageIndex < 0)) Then
                  Me.PageIndex = 0
                ElseIf (Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages) Then
                  Me.PageIndex = Me.TotalPages - 1
                End If

                If (Me.TotalRecords <= 0) Then
                    ' Initialize an empty array of records
                    Dim list As ArrayList = New ArrayList(0)
                    Me.DataSource = DirectCast(list.ToArray(GetType(CustomersRecord)), CustomersRecord())
                ElseIf (AddNewRecord > 0) Then
              
                    ' Get the records from the database.
                    Dim tempList As ArrayList = New ArrayList()
                    
                    For Each recCtl As CustomersTableControlRow In Me.GetRecordControls()
                        If Not recCtl.IsNewRecord Then
                            recCtl.DataSource = recCtl.GetRecord()
                            recCtl.GetUIData()
                            tempList.Add(recCtl.DataSource)
                            Me.UIData.Add(recCtl.PreservedUIData())
                        End If
                    Next
                    
                    
                    
                    ' Convert the ArrayList to an array.
                    Me.DataSource = DirectCast(tempList.ToArray(GetType(CustomersRecord)), CustomersRecord())
                Else
              
                    ' Get the records from the database.
                    Me.DataSource = BaseCustomersTable.GetRecords(wc, orderBy, Me.PageIndex, Me.PageSize)
                          
                End If

                ' Add any new record requested by the user.
                Me.AddNewRecords()

                ' The select-all box is cleared because the rows just loaded start unselected.
                Me.CustomersToggleAll.Checked = False
            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
              ' Callers show only ex.Message to the user, so the inner exception's message is
              ' appended to it.
              If(ex.InnerException IsNot Nothing) Then
                 msg = msg & " InnerException: " & ex.InnerException.Message                 
              End If
              Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub
        
        Public Overrides Sub DataBind()

            ' The DataBind method binds the user interface controls
            ' to the data contained by the DataSource records.
            
        
            ' Allow the base class to bind it's own user interface elements.
            MyBase.DataBind()

            ' With no DataSource, only the base class binds. The pagination, the rows and the
            ' filter lists are left as they are.
            If(Me.DataSource Is Nothing) Then
              Return
            End If

            ' Setup the pagination controls.
            BindPaginationControls()
        
            ' Call the Set methods for each controls on the panel
                                
            ' By default, for each column and formula in the SQL statement, the web page contains 
            ' a component (Label, TextBox, etc.). After the record is retrieved from the database
            ' and the data is stored in the DataSource property of the TableControl objects, Set methods 
            ' are called to populate these components with the data.
            '  
            ' Methods are also available to set the visibility, enabled properties, CSS class, style, and more.
            ' By default, all Set methods are called.
            
          Dim recCtl As CustomersTableControlRow
          Dim i As Integer = 0

          Dim baseRepeater As Repeater = FindControl("CustomersTableControlRepeater")
          If (baseRepeater Is Nothing) Then
            Return
          End If
          
            baseRepeater.DataSource = Me.DataSource
            baseRepeater.DataBind()
            For Each repeaterItem As RepeaterItem In baseRepeater.Items
              
              ' Loop through all rows in the table, set its DataSource and call DataBind().
              recCtl = CType(repeaterItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
              ' The repeater items are created from the same array, so item i corresponds to
              ' DataSource(i). Rows past the end of UIData get no previous UI data.
              recCtl.DataSource = Me.DataSource(i)
              If(Me.UIData.Count > i) Then
                recCtl.PreviousUIData = Me.UIData(i)
              End If
              recCtl.DataBind()
              ' Rows queued for deferred deletion stay in the repeater but are hidden until
              ' SaveData deletes them.
              recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)

              i += 1
            Next
          
            Me.SetAddressLabel()
        
            Me.SetCityLabel()
        
            Me.SetCityLabel1()
        
            Me.SetCompanyNameLabel1()
        
            Me.SetContactNameLabel()
        
            Me.SetContactTitleLabel()
        
            ' The country drop-down must be populated and selected before SetCityFilter, because
            ' the city list is filtered by the country's selected value.
            Me.SetCountryDropDown()
        
            Me.SetCountryLabel()
        
            Me.SetCountryLabel1()
        
            Me.SetCustomerIDLabel()
        
            Me.SetCustomersSearch()
        
            Me.SetEmailAddressLabel()
        
            Me.SetFaxLabel()
        
            Me.SetPhoneLabel()
        
            Me.SetPostalCodeLabel()
        
            Me.SetRegionLabel()
        
            Me.SetCityFilter()
        

            Me.SetFormulaControls()
                
        End Sub
        
        Public Overridable Sub SetFormulaControls()
            ' WARNING: Since SetFormulaControls method is called on every postback, ViewState 
            ' values of any tablecontrol/panel in the page have not yet been reloaded 
            ' (the LoadViewState method is called after the Page_Load method). This implies that
            '  any ViewState variables CANNOT be used in this method.
        End Sub
        
        ''' <summary>
        ''' These four buttons write a file into the response. They are registered as postback
        ''' triggers so that they cause a full postback, because a partial-page update could not
        ''' carry the download.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersExportCSVButton"))
            Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersExportExcelButton"))
            Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersPDFButton"))
            Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "CustomersWordButton"))
        End Sub
        
        ''' <summary>
        ''' A Nothing result renders as "". Without a format, the value is converted with ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
          ' Instantiate a FormulaEvaluator object used to evaluate an expression in Flee Expression Syntax.
          ' An expression is a string that contains Field Values, Query Parameters, or both.
          Dim evaluator As FormulaEvaluator = New FormulaEvaluator()

          ' The DataSource of the evaluator is set so that its fields can be referred in the expression.
          evaluator.DataSource = dataSourceForEvaluate
          evaluator.CallingControl = Me

          Dim value As Object = evaluator.Evaluate(formula)

          ' Null values are always rendered as blank.
          If(value Is Nothing) Then
            Return ""
          End If
          
          ' If a format specifier was provided, apply it to the value to be displayed
          ' else, convert it to string and return it.
          If(format Is Nothing) Then
            Return value.ToString
          End If
          Return ValraNix.Data.BaseFormulaUtils.Format(value, format)
        End Function
              
        ''' <summary>
        ''' Clears the search and both filters, reloads the sort order from the session or the
        ''' default, and returns to page 0. PageSize is kept.
        ''' </summary>
        Public Overridable Sub ResetControl()
            
            Me.CityFilter.ClearSelection()
    
            
            Me.CountryDropDown.ClearSelection()
    
            Me.CustomersSearch.Text = ""
    
          Me.CurrentSortOrder.Reset()
          If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
          Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
          End If
          Me.PageIndex = 0
        
            
        End Sub
        
        ''' <summary>
        ''' The first and last page are identified by their index, so the case with no pages is
        ''' handled separately.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()

            ' Setup the pagination controls.

            ' Bind the buttons for CustomersTableControl pagination.

        
            Me.CustomersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
          
            Me.CustomersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
          ' With no records, TotalPages is 0 and PageIndex is 0. That is not equal to TotalPages -
          ' 1 = -1, so Last and Next would stay enabled without this check.
          If (Me.TotalPages = 0) Then
               Me.CustomersPagination.LastPage.Enabled = False
          End If

          
            Me.CustomersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
          If (Me.TotalPages = 0) Then
               Me.CustomersPagination.NextPage.Enabled = False
          End If

          
            Me.CustomersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
          
            
            
            ' Bind the pagination labels.
            
            If (Me.TotalPages > 0) Then
                ' Pages are shown 1-based. When there are no pages, "0" is shown instead of "1".
                Me.CustomersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.CustomersPagination.CurrentPage.Text = "0"
            End If
            Me.CustomersPagination.PageSize.Text = Me.PageSize.ToString()
          Me.CustomersPagination.TotalItems.Text = Me.TotalRecords.ToString()
          Me.CustomersPagination.TotalPages.Text = Me.TotalPages.ToString()
      End Sub
        
        ''' <summary>
        ''' Rows in DeletedRecordIds are deleted. Visible rows are saved. Hidden rows that are not
        ''' in the list, such as new rows removed with deferred deletion, are dropped without a
        ''' save.
        ''' </summary>
        Public Overridable Sub SaveData()

            ' Save functionality is achieved by calling the Save method of each the tablecontrolrow
            ' objects shown on this tablecontrol.
          For Each recCtl As CustomersTableControlRow In Me.GetRecordControls()

            If (Me.InDeletedRecordIds(recCtl)) Then
              recCtl.Delete()
            ElseIf recCtl.Visible Then
              recCtl.SaveData()
            End If

          Next

            ' After saving, the DataChanged and ResetData properties for the
            ' tablecontrol are set so that the data is reevaluated.
            Me.DataChanged = True
            Me.ResetData = True
          
          ' Finally, all new records are marked as saved.
          For Each recControl As CustomersTableControlRow In Me.GetRecordControls()
            ' Once saved, no row counts as new any more, so AddNewRecords will not rebuild them on
            ' the reload.
            recControl.IsNewRecord = False
          Next
          ' The pending deletions have now been carried out, so the list is cleared.
          Me.DeletedRecordIds = Nothing      
        End Sub
        Public Overridable Function CreateOrderBy() As OrderBy
          Return CurrentSortOrder
        End Function

        
        Public Overridable Function CreateWhereClause() As WhereClause
        
      ' The shared table instance may still carry an InnerFilter from an earlier query, which
      ' would add an unwanted join, so it is cleared before every where clause is built.
      ValraNix.Business.CustomersTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.     
    
      ' Get the Where Clause for the search section.
      
        If MiscUtils.IsValueSelected(Me.CustomersSearch) Then

          ' Autocomplete suggestions can begin or end with "..." when FormatSuggestions truncates
          ' them. Choosing such a suggestion puts the dots into the box, so they are stripped here
          ' before searching, and the box text itself is updated. A text of exactly "..." becomes
          ' empty.
          If Me.CustomersSearch.Text.StartsWith("...") Then
              Me.CustomersSearch.Text = Me.CustomersSearch.Text.Substring(3, Me.CustomersSearch.Text.Length - 3)
          End If
          If Me.CustomersSearch.Text.EndsWith("...") Then
            Me.CustomersSearch.Text = Me.CustomersSearch.Text.Substring(0, Me.CustomersSearch.Text.Length - 3)
          End If
      
        ' Add SEARCH clause.
        Dim searchClause As WhereClause
        Dim selectedSearchText As String = MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch))
    
        ' This repeats the check because stripping the dots can leave nothing. For example, "..."
        ' alone produces no search clause.
        If MiscUtils.IsValueSelected(Me.CustomersSearch) Then
          searchClause = New WhereClause()
          ' The search matches when any of the five columns contains the text. The whole group is
          ' then ANDed with the city filter below.
          searchClause.iOR(BaseCustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
          searchClause.iOR(BaseCustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
          searchClause.iOR(BaseCustomersTable.City, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
          searchClause.iOR(BaseCustomersTable.Region, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
          searchClause.iOR(BaseCustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
          wc.iAND(searchClause)
        
        End If
        End If
      Dim pivotSelectCount As Integer = 0 'Used to limit the selected record count in pivot table. 
      ' Get the Where Clause for the CityFilter section.
      
      If MiscUtils.IsValueSelected(Me.CityFilter) Then

        ' Add filter expression.
        Dim filterClause As WhereClause
        
        ' The selected items are counted before the clause is built because the placeholder rule
        ' in the next loop depends on the total. A placeholder is dropped only when at least one
        ' other item is selected.
        Dim selCount As Integer = 0
        Dim item As ListItem
        For Each item In Me.CityFilter.Items
          If item.Selected Then
            selCount += 1
            pivotSelectCount += 1
          End If
        Next

        filterClause = New WhereClause()
        For Each item In Me.CityFilter.Items
          If item.Selected Then

          
            If(item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--") Then
            ' Code to handle the case when '--ANY--' or '--PLEASE_SELECT--' is selected from the drop down list.
            If(selCount > 1) Then
                ' Here (selectedCount > 1) guarantees that there are other selected values in the list
                ' that are not '--ANY--' or '--PLEASE_SELECT--'. In this condition, the user selected value is ignored
                ' and the selection is cleared. 
                ' For example if a user selects '--ANY--' along with other items like 'a', 'b', etc. '--ANY--' is ignored.
                ' And the list of selected items will be only 'a', 'b', etc.  
                item.Selected = False
            End If
        
          End If
            
            If(item.Selected) Then
          
                filterClause.iOR(BaseCustomersTable.City, BaseFilter.ComparisonOperator.EqualsTo, item.Value, False, False)
          
            End If
          End If
        Next
        wc.iAND(filterClause)
      End If

      ' More than 50 selected cities raise an exception. It propagates out of LoadData and reaches
      ' the user as an alert through Control_PreRender. The {Limit} and {SelectedCount}
      ' placeholders in the resource text are replaced here.
      If (pivotSelectCount > 50) Then
        Throw New Exception(Me.Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix").Replace("{Limit}", "50").Replace("{SelectedCount}", pivotSelectCount.ToString()))
      End If
      
      ' Only the search box and the city filter count as a selection. The country drop-down only
      ' narrows the city list and never adds a clause to this query.
      Dim whereClauseChanged As Boolean = False
      
      If (MiscUtils.IsValueSelected(Me.CustomersSearch) OrElse  Me.InSession(Me.CustomersSearch)) Then

        whereClauseChanged = True
          
      End If
      
      If (MiscUtils.IsValueSelected(Me.CityFilter) OrElse  Me.InSession(Me.CityFilter)) Then

        whereClauseChanged = True
          
      End If
      
      ' With RunQuery set to False, LoadData binds an empty list instead of querying. The table
      ' therefore shows no rows until a search text or city is present in the controls or the
      ' session.
      If Not whereClauseChanged Then
      
            ' If no where-clause items are selected by the user, then it means "Show All".
          wc.RunQuery = False

      End If
        
        
          Return wc
        End Function

        ''' <summary>
        ''' Builds the where clause for autocomplete from its arguments and the session instead of
        ''' the page's controls. Unlike the overload above, it never sets RunQuery to False.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ' By default the Where Clause is built using the filters selected by the user in the FilterBar.
            ' To modify the where clause, modify the implementation of this function.
            
            ' Reset current InnerFIlter. 
            ' This is important because this object could be carring an old InnerFilter that is no longer valid,
            ' therefore this may result in incorrect records returned because of an incorrect InnerFilter (causing
            ' an incorrect JOIN to be added).
            ValraNix.Business.CustomersTable.Instance.InnerFilter = Nothing
            


          Dim wc As WhereClause = New WhereClause()

      Dim cityFilterValue As String = Nothing
      Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            ' Add SearchControl Where Clause.
            If MiscUtils.IsValueSelected(searchText)And fromSearchControl="CustomersSearch" Then

                ' Add SEARCH clause.
                Dim searchClause As WhereClause
                Dim tmpsearchText As String = searchText

                If searchText.StartsWith("...") Then

                    tmpsearchText = searchText.Substring(3, searchText.Length - 3)

                End If

                If tmpsearchText.EndsWith("...") Then

                    tmpsearchText = tmpsearchText.Substring(0, tmpsearchText.Length - 3)

                End If

                tmpsearchText = tmpsearchText.Trim
                If(MiscUtils.IsValueSelected(tmpsearchText)) Then
                    searchClause = New WhereClause()

                    ' In the words-starting mode, each column matches when it starts with the text
                    ' or contains the separator pattern followed by the text.
                    If(StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) Then
                            
                                searchClause.iOR(BaseCustomersTable.CustomerID, BaseFilter.ComparisonOperator.Starts_With, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.CompanyName, BaseFilter.ComparisonOperator.Starts_With, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.City, BaseFilter.ComparisonOperator.Starts_With, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.City, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.Region, BaseFilter.ComparisonOperator.Starts_With, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.Region, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.PostalCode, BaseFilter.ComparisonOperator.Starts_With, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + tmpsearchText,True,False)
                        
                    Else

                                searchClause.iOR(BaseCustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.City, BaseFilter.ComparisonOperator.Contains, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.Region, BaseFilter.ComparisonOperator.Contains, tmpsearchText,True,False)
                            searchClause.iOR(BaseCustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, tmpsearchText,True,False)
                        
                    End If

                    wc.iAND(searchClause)

                End If

            End If
            
            
            
            
            ' Get the Where Clause for the CityFilter section.
            
            cityFilterValue = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID  & appRelativeVirtualPath & "CityFilter_Ajax"), String)
            If MiscUtils.IsValueSelected(cityFilterValue) AndAlso Not IsNothing(cityFilterValue) Then
                Dim filterArray() As String = cityFilterValue.Split(",")
                Dim idx As Integer = 0
                Dim filterClause As WhereClause = New WhereClause()
                For Each filterValue As String In filterArray
                    
                    ' The null or blank item is always present in the tree.
                    If idx = 0 AndAlso filterValue.ToString.Equals("") Then
                        Continue For
                    End If
                    filterClause.iOR(BaseCustomersTable.City, BaseFilter.ComparisonOperator.EqualsTo, filterValue, False,False)
                     
                    idx = idx + 1
                Next
                wc.iAND(filterClause)
            End If
            
        
            
            
        Return wc
        End Function
        
        Public Overridable Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
            Dim list As ArrayList = New ArrayList
              Dim customersrecordlist() As CustomersRecord = Nothing
            Dim wc As WhereClause = Nothing
            Dim retArray() As String
            Dim retList As ArrayList = New ArrayList
            Dim i As Integer = 0
            ' The separator string given to the query differs from the one given to
            ' FormatSuggestions; only the latter is a .NET regular-expression character class. The
            ' where clause reads the city selection from the session, because this path does not
            ' use the page's posted controls.
            wc = CreateWhereClause(prefixText, "CustomersSearch","WordsStartingWithSearchString","[!a-zA-Z0-9]")
                      ' At most 5 pages of 100 records are scanned, which is 500 records. Scanning
                      ' also stops once count suggestions are collected.
                      Do While (list.Count < count AndAlso i < 5)
            
                ' Query the database for record(s) that match the search criteria.
                customersrecordlist = BaseCustomersTable.GetRecords(wc, Nothing, i, 100)

                Dim distinctRecord As CustomersRecord = Nothing
                Dim res As String = ""
                ' Each record adds at most one suggestion. The columns are tried in the order
                ' CustomerID, CompanyName, City, Region, PostalCode. A column is used only when
                ' its formatted text contains the prefix, compared without case in the current
                ' culture. FormatSuggestions must also accept it. When FormatSuggestions returns
                ' False, for example for a duplicate, the next column of the same record is tried.
                For Each distinctRecord In customersrecordlist
                    ' Add found item to the list of suggestions.
                    If(list.Count >= count) Then
                        Exit for
                    End If
                    res = distinctRecord.Format(BaseCustomersTable.CustomerID)
                    If(res IsNot Nothing AndAlso res.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture))) Then
                            Dim isItemAdded As Boolean = FormatSuggestions(prefixText, res, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", list)
                            If(isItemAdded) Then
                                Continue for
                   
                            End If
                    End If
                    res = distinctRecord.Format(BaseCustomersTable.CompanyName)
                    If(res IsNot Nothing AndAlso res.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture))) Then
                            Dim isItemAdded As Boolean = FormatSuggestions(prefixText, res, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", list)
                            If(isItemAdded) Then
                                Continue for
                   
                            End If
                    End If
                    res = distinctRecord.Format(BaseCustomersTable.City)
                    If(res IsNot Nothing AndAlso res.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture))) Then
                            Dim isItemAdded As Boolean = FormatSuggestions(prefixText, res, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", list)
                            If(isItemAdded) Then
                                Continue for
                   
                            End If
                    End If
                    res = distinctRecord.Format(BaseCustomersTable.Region)
                    If(res IsNot Nothing AndAlso res.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture))) Then
                            Dim isItemAdded As Boolean = FormatSuggestions(prefixText, res, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", list)
                            If(isItemAdded) Then
                                Continue for
                   
                            End If
                    End If
                    res = distinctRecord.Format(BaseCustomersTable.PostalCode)
                    If(res IsNot Nothing AndAlso res.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture))) Then
                            Dim isItemAdded As Boolean = FormatSuggestions(prefixText, res, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", list)
                            If(isItemAdded) Then
                      
                            End If
                    End If
                Next

                ' If the number of records returned is less than 100, then
                ' no need to requery.
                ' Else if 100 records were returned, then it makes sense 
                ' to query for the next set of 100 to check if any more 
                ' records are available.
                If (customersrecordlist.Length < 100) Then
          
                    Exit Do
                End If
            i = i + 1
          Loop
            ' The suggestions are sorted with their surrounding double quotes in place, so the
            ' quotes do not change the order among them.
            list.Sort()
            ' When no suggestion was found, ReDim with an upper bound of -1 gives a zero-length
            ' array rather than Nothing.
            ReDim retArray(list.Count - 1)
            Array.Copy(list.ToArray(), retArray, list.Count)
            Return retArray
        End Function
        
        
        ''' <summary>
        ''' Builds the display text for one autocomplete match and adds it to resultList wrapped in
        ''' double quotes. Returns True only when a new item was added. The caller at 662 always
        ''' passes "AtBeginningOfMatchedString", "WordsStartingWithSearchString" and a columnLength
        ''' of 50.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String,ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' The caller has already checked that resultItem contains prefixText, so resIdx starts
            ' at 0 or higher.
            Dim resIdx As Integer = resultItem.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture))
            Dim res As String = ""
            Dim isKeywordFound As Boolean = false
            Dim isItemfound As Boolean = false
            'If AutoTypeAheadSerch option is selected as 'WordsStartSwithSearchString'
            '1.Get the index of separator + searchstring. 
            '2.Increment the index by one and check if the matched string is present at the beginning. 
            If(StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And  resIdx <> 0) Then
                ' Get the index in resultItem when searched string matches starting with separator.
                Dim rgxWordsStartingWithString As Regex  = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If(rgxWordsStartingWithString.IsMatch(resultItem)) Then
                    resIdx =  rgxWordsStartingWithString.Match(resultItem).Index
                    isKeywordFound = True
                End If
        
                If(resultItem.Chars(resIdx).ToString() <> " ")Then
                        ' Get the index in resultItem when searched string matches starting just after a valid separator.
                        Dim rgxWordsStartingWithString1  = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                        If(rgxWordsStartingWithString1.IsMatch(resultItem)) Then
                            resIdx = rgxWordsStartingWithString1.Match(resultItem).Index
                            isKeywordFound = True
                        End If
                End If
            End If
          
      
            ' The match is used when the prefix starts the item, when it starts a word after a
            ' separator, or when the "anywhereinstring" mode accepts any position.
            If( resIdx = 0 Or isKeywordFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                'If isKeywordFound is true, then search string present next to the separator or the searched string is present in the begining,
                'which needs to be displayed as a suggestion in the autocomplete list.
                '1. If option selected is 'AtBeginningOfMatchedString' then AutoTypeAheadDisplayFoundText resultItem is retrieved from the start of the match to end of the string with maximum length of char
      
                '   But if it is at the end of the resultItem, then from the start of the match to end of match length, prepended by three dots.
                '   For example if prefixtext is 'www.xyz' and resultItem is 'http://www.xyz.com/enu/default.aspx' then suggestion disaplyed will be 'http://www.xyz.com/enu/default.aspx'
                '   when maxDispayedChar is set to 20, the AutoTypeAheadDisplayFoundText = '...default.aspx'.
                '   when maxDisplayedChar is set to 50, the AutoTypeAheadDisplayFoundText = 'www.xyz.com/enu/default.aspx'
                '   when maxDisplayedChar is set to 10. the AutoTypeAheadDisplayFoundText = 'http://ww...'
                'However, this should be displayed until the next line. So do not include '\n' in the suggestion to be displayed for better view of results in the suggestion box.
                '2. If option selected is 'InmiddleOfMatchedString' maximum maxDisplayedChar characters will be displayed before and after the AutoTypeAheadDisplayFoundText string.
                '   For example if prefixtext is 'xyz' and resultItem is 'vf.tgb.xyz.com/enu/default.aspx' then suggestion disaplyed will be 'vf.tgb.xyz.com/enu/default.aspx'
                '   when maxDispayedChar is set to 10, the AutoTypeAheadDisplayFoundText = 'f.tgb.xyz.co'
                '   when maxDisplayedChar is set to 8, the AutoTypeAheadDisplayFoundText = '.tgb.xyz.'
                '3. If AutoTypeAheadDisplayFoundText option selected is 'AtEndOfMatchedString' the AutoTypeAheadDisplayFoundText is retrieved from the first match until the next whitespace with maximium length of max gtxtautocompletionmaxlength prepended by three dots.
                '   For example if prefixText is 'www.xyz' and resultItem is ''http://www.xyz.com/enu/default.aspx' then suggestion displayed will be 'http://www.xyz.com/enu/default.aspx'
                '   when aximum display characters is set to 50, the autotypeaheaddisplayfound text is ' ...: http://www.xyz.com/enu/default.aspx '
                '   when maximum display characters is set to 25, the autotypeaheaddisplayfound text is ' ...tp://www.xyz.com/enu/default.aspx ' 

                'This will not be displayed as suggestion, if no match is found or equivalent string extracted is empty or already available in the suggestion list or found string display option selected is 'InmiddeOfMatchedString' and 
                'prefixtext is found at the end of the resultitem.
                If(StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    Dim rgxAnyWhereInString As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If(StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                        If(rgxAnyWhereInString.IsMatch(resultItem)) Then   
                            resIdx =  rgxAnyWhereInString.Match(resultItem).Index
                            isKeywordFound = True
                        End If
                    End If
                    ' With columnLength 50, an item whose text from resIdx to the end is 50
                    ' characters or fewer is shown whole, or from the match with a leading "...".
                    ' Otherwise the displayed part is cut to 47 characters plus "..." when it
                    ' starts at 0. Text starting later is cut to "..." plus 44 characters plus
                    ' "...". In both cases the result is 50 characters long. For example, an
                    ' 80-character item matched at index 10 shows characters 10 to 53 between the
                    ' dots.
                    If( Microsoft.VisualBasic.Len(resultItem)-resIdx <= columnLength) Then
                        If(resIdx = 0) Then
                            res = resultItem
                        Else     
                            res = "..." + resultItem.Substring(resIdx, Microsoft.VisualBasic.Len(resultItem)-resIdx)
                        End If
                    Else 
                        If(resIdx = 0) Then
                           res = resultItem.Substring(resIdx, columnLength - 3) + "..." 
                        Else
                           res = "..." + resultItem.Substring(resIdx, columnLength - 6) + "..." 
                        End If
              
                    End If
                ElseIf(StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' Integer assignment from VB's "/" rounds to even. 50 / 2 gives 25, and 51 / 2
                    ' = 25.5 gives 26.
                    Dim midChrIdx As Integer  = columnLength/2
                    If(Microsoft.VisualBasic.Len(resultItem) <= columnLength) Then
                        res = resultItem
                    ElseIf(resIdx + Microsoft.VisualBasic.Len(prefixText)=columnLength) Then
                        res = resultItem.Substring(0, columnLength) + "..."
                    ElseIf(Microsoft.VisualBasic.Len(resultItem)-resIdx < midChrIdx) Then
                        res = "..." + resultItem.Substring(Microsoft.VisualBasic.Len(resultItem) - columnLength, columnLength)
                    ElseIf(resIdx <= midChrIdx) Then
                        res = resultItem.Substring(0, columnLength) + "..."
                    Else
                        res = "..." + resultItem.Substring(resIdx - midChrIdx, columnLength) + "..."
                    End If
                ElseIf(StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    Dim rgxEndOfMatchedString As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    If(rgxEndOfMatchedString.IsMatch(resultItem, resIdx + 1)) Then   
                        resIdx = rgxEndOfMatchedString.Match(resultItem, resIdx + 1).Index
                    Else
                        resIdx = resultItem.Length
                    End If
                    If(resIdx > Microsoft.VisualBasic.Len(resultItem)) Then
                        resIdx = Microsoft.VisualBasic.Len(resultItem)
                    End If
                    ' In this mode resIdx now points at the first whitespace after the match, or
                    ' at the end of the item. The text up to that point is shown when it fits in
                    ' columnLength. Otherwise only its last columnLength - 3 or columnLength - 6
                    ' characters are shown behind "...".
                    If(resIdx <= columnLength) Then
                        If(resIdx = Microsoft.VisualBasic.Len(resultItem)) Then
                            res = resultItem.Substring(0, resIdx)
                        Else
                            res = resultItem.Substring(0, resIdx) + "..."
                        End If
            
                    Else
                        If(resIdx = Microsoft.VisualBasic.Len(resultItem)) Then
                            res = "..." + resultItem.Substring(resIdx-(columnLength-3), columnLength-3)
                        Else
                            res = "..." + resultItem.Substring(resIdx-(columnLength-6), columnLength-6) + "..."
                        End If
                    End If
                End If
                ' A suggestion is kept to the single line that holds the prefix. For example,
                ' "Line1" + vbLf + "Acme Corp" with the prefix "Acme" becomes "Acme Corp".
                Dim resPrefixIdx As Integer  = res.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                Dim rgx1 as Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim resEndIdx as integer = -1
                ' This cuts at the first line break at or after the prefix. A trailing "..." is
                ' kept when the text had one.
                If(resPrefixIdx >= 0 AndAlso rgx1.IsMatch(res, resPrefixIdx ))
                    resEndIdx = rgx1.Match(res, resPrefixIdx ).Index
                End If
                If(resEndIdx > -1)
                    If res.EndsWith("...") Then
                        res = res.Substring(0, resEndIdx) + "..."
                    Else
                        res = res.Substring(0, resEndIdx)
                    End If
                End If
                ' RightToLeft searches backwards from the prefix position for the nearest line
                ' break before it. Everything up to and including that break is dropped.
                Dim rgx as Regex = new Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim strtIdx as integer = -1
                If(resPrefixIdx >= 0 AndAlso rgx.IsMatch(res, resPrefixIdx))
                    strtIdx = rgx.Match(res, resPrefixIdx).Index
                End If
                If strtIdx > -1  Then
                    '++ To remove the carriage return.
                    If res.StartsWith("...") Then
                        ' The leading "..." is cut off together with the text before the line
                        ' break, so it is put back here.
                        res = "..." + res.substring(strtIdx + rgx.Match(res, resPrefixIdx).length)
                    Else
                        res = res.substring(strtIdx + rgx.Match(res, resPrefixIdx).length)
                    End If
                End If
                ' Duplicates are detected in the quoted form in which the items are stored. A
                ' duplicate returns False, which makes the caller try the record's next column.
                If(res IsNot Nothing AndAlso NOT resultList.Contains("""" + res + """")) Then
                    resultList.Add("""" + res + """")
                    isItemfound = True
                End If
            End If
            return isItemfound
        End Function
        
        Protected Overridable Sub GetPageSize()
            
        If (CustomersPagination.PageSize.Text.Trim() <> "") Then
            Try                       
            Catch ex As Exception
            End Try
        End If
        End Sub
        
        ''' <summary>
        ''' Unless ResetData is set, the rows still marked as new are rebuilt from their text boxes,
        ''' so unsaved input survives a reload. Empty boxes leave the field unset. Next,
        ''' AddNewRecord blank records are placed in front. The new records then go before the
        ''' database page. For example, two pending rows A and B plus AddNewRecord = 1 give [blank,
        ''' A, B, page records...].
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList
              
             Dim newUIDataList As Generic.List(Of Hashtable) = New Generic.List(Of Hashtable)
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If(Not Me.ResetData)

              Dim parentCtrl As Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)
              If(parentCtrl Is Nothing) Then
                Return
              End If
            
              Dim recControl As CustomersTableControlRow
              
              For Each repeatItem As RepeaterItem In parentCtrl.Items
                recControl = CType(repeatItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
              
                If((recControl.Visible) AndAlso (recControl.IsNewRecord())) Then
                    
                    Dim rec As CustomersRecord = New CustomersRecord()
                    
                    If (recControl.Address.Text <> "") Then
                        rec.Parse(recControl.Address.Text, BaseCustomersTable.Address)
                    End If
                    If (recControl.City.Text <> "") Then
                        rec.Parse(recControl.City.Text, BaseCustomersTable.City)
                    End If
                    If (recControl.CompanyName.Text <> "") Then
                        rec.Parse(recControl.CompanyName.Text, BaseCustomersTable.CompanyName)
                    End If
                    If (recControl.ContactName.Text <> "") Then
                        rec.Parse(recControl.ContactName.Text, BaseCustomersTable.ContactName)
                    End If
                    If (recControl.ContactTitle.Text <> "") Then
                        rec.Parse(recControl.ContactTitle.Text, BaseCustomersTable.ContactTitle)
                    End If
                    If (recControl.Country.Text <> "") Then
                        rec.Parse(recControl.Country.Text, BaseCustomersTable.Country)
                    End If
                    If (recControl.CustomerID.Text <> "") Then
                        rec.Parse(recControl.CustomerID.Text, BaseCustomersTable.CustomerID)
                    End If
                    If (recControl.EmailAddress.Text <> "") Then
                        rec.Parse(recControl.EmailAddress.Text, BaseCustomersTable.EmailAddress)
                    End If
                    If (recControl.Fax.Text <> "") Then
                        rec.Parse(recControl.Fax.Text, BaseCustomersTable.Fax)
                    End If
                    If (recControl.Phone.Text <> "") Then
                        rec.Parse(recControl.Phone.Text, BaseCustomersTable.Phone)
                    End If
                    If (recControl.PostalCode.Text <> "") Then
                        rec.Parse(recControl.PostalCode.Text, BaseCustomersTable.PostalCode)
                    End If
                    If (recControl.Region.Text <> "") Then
                        rec.Parse(recControl.Region.Text, BaseCustomersTable.Region)
                    End If
                      newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                    
                End If
              Next
              
            End If

            ' Add any new record to the list.
            For i As Integer = 1 To Me.AddNewRecord
                  newRecordList.Insert(0, New CustomersRecord())
                  newUIDataList.Insert(0, New Hashtable())
            Next
            ' The counter is reset so that the requested blank rows are added once and not again
            ' on the next reload.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If (newRecordList.Count > 0) Then
                
                ' DataSource must already be assigned; LoadData always sets it before calling this
                ' method.
                Dim finalList As ArrayList = new ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(CustomersRecord)), CustomersRecord())
            End If

            If(newUIDataList.Count > 0) Then
              ' UIData is prepended in the same order as the records, so DataBind can pair
              ' UIData(i) with DataSource(i).
              Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

        ''' <summary>
        ''' Ids are stored as "[id1],[id2]". The brackets let InDeletedRecordIds use a plain
        ''' substring search without an id such as "12" matching inside "[123]". A row that is still
        ''' new has no stored record yet and is never added.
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
        ''' A Nothing or blank list means that no row is pending deletion.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As CustomersTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            ' The brackets must match the format written by AddToDeletedRecordIds; searching for
            ' the bare id would give false matches between ids that share digits.
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        
      Private _DeletedRecordIds As String
      Public Property DeletedRecordIds() As String
          Get
              Return _DeletedRecordIds
          End Get
          Set(ByVal value As String)
              _DeletedRecordIds = value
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
        ''' <summary>
        ''' AutoPostBack makes a change of country post back at once.
        ''' CountryDropDown_SelectedIndexChanged then repopulates the city list.
        ''' </summary>
        Public Overridable Sub SetCountryDropDown()
            ' During LoadComplete, the framework code pre-populates the values based on Query String and 
            ' Expressions specified on the DropDown. The user can write code in the Set() to update the 
            ' pre-populated value.
            Me.CountryDropDown.AutoPostBack = True
    
      
            Me.PopulateCountryDropDown(MiscUtils.GetSelectedValue(Me.CountryDropDown, Me.GetFromSession(Me.CountryDropDown)), 500)
        
        End Sub
        Public Overridable Sub SetCountryLabel()
    
      End Sub
        Public Overridable Sub SetCountryLabel1()
    
      End Sub
        Public Overridable Sub SetCustomerIDLabel()
    
      End Sub
        Public Overridable Sub SetCustomersSearch()
    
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
        ''' The session string has a leading comma, so the first value passed on is empty.
        ''' </summary>
        Public Overridable Sub SetCityFilter()
          Dim values As ArrayList = New ArrayList
          Dim filterArray() As String
          Dim filterStr As String = Nothing
          If Me.InSession(Me.CityFilter) Then
            filterStr = Me.GetFromSession(Me.CityFilter)
          End If
          If (filterStr IsNot Nothing) Then
              filterArray = filterStr.Split(",")
              Dim filterValue As String
              For Each filterValue In filterArray
                  values.Add(filterValue)
              Next
          End If
          Me.PopulateCityFilter(MiscUtils.GetSelectedValueList(Me.CityFilter, values), 500)
        End Sub
        
        ''' <summary>
        ''' Clears the list, puts the placeholder at index 0, and adds distinct countries in
        ''' ascending order. It reads pages of maxItems records until a page comes back short or
        ''' maxItems items were added. Because many customers share a country, several pages may be
        ''' needed. For example, 1200 records read as 500, 500, 200 stop after the third page.
        ''' </summary>
        Protected Overridable Sub PopulateCountryDropDown(ByVal selectedValue As String, ByVal maxItems As Integer)
            Me.CountryDropDown.Items.Clear()
            ' Setup the WHERE and the ORDER BY clauses. The WHERE clause is created by calling 
            ' the CreateWhereClause_CountryDropDown function.
            Dim wc As WhereClause = Me.CreateWhereClause_CountryDropDown()
            Dim orderBy As OrderBy = New OrderBy(False, True)
            orderBy.Add(BaseCustomersTable.Country, OrderByItem.OrderDir.Asc)
      
            ' First add the "-PLEASE SELECT-" item.
            Me.CountryDropDown.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "ValraNix"), "--PLEASE_SELECT--"))

            Dim displayField As String = Me.Page.GetResourceValue("Txt:Other", "ValraNix")            

            ' Get the list of Country records.
            Dim recordList() As CustomersRecord = Nothing
             
            If (wc.RunQuery) Then
            ' Use pagination to prevent large number of records from being displayed at once
            Dim itemCount As Integer = 0
            Dim pageIndex As Integer = 0
            Do
                ' Query the database for a page full of records.
                recordList = BaseCustomersTable.GetRecords(wc, orderBy, pageIndex, maxItems)
                      
                For Each record As CustomersRecord In recordList
                    Dim fkVal As String = Nothing
                    Dim itemText As String = displayField
                    ' A record without a country shows the "Txt:Other" text. The duplicate check
                    ' below keeps just one such item.
                    If (record.CountrySpecified)
                        fkVal = record.Country.ToString()
                        itemText = Me.EvaluateFormula("Country", record, Nothing) 
                    End If
                        
                    ' Make sure the item's text is not empty.
                    If (itemText Is Nothing OrElse itemText.Trim() = "") Then
                        itemText = fkVal
                    End If
                  Dim item As ListItem = New ListItem(itemText, fkVal)
                    ' ListItem equality compares both text and value, so each distinct country is
                    ' added once.
                    If itemCount < maxItems AndAlso Not Me.CountryDropDown.Items.Contains(item) Then
                        Me.CountryDropDown.Items.Add(item)
                        itemCount = itemCount + 1
                    End If
                Next
                pageIndex += 1
             Loop While (recordList.Length = maxItems AndAlso itemCount < maxItems)
            End If
            ' Restore selection.
          
      MiscUtils.SetSelectedValue(Me.CountryDropDown, selectedValue)
            
        End Sub
        ''' <summary>
        ''' Works like PopulateCountryDropDown, except that records without a city are skipped
        ''' instead of shown as "Other". When no earlier selection is passed in, the placeholder is
        ''' selected.
        ''' </summary>
        Protected Overridable Sub PopulateCityFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
            Me.CityFilter.Items.Clear()
            ' Setup the WHERE and the ORDER BY clauses. The WHERE clause is created by calling 
            ' the CreateWhereClause_CityFilter function.
            Dim wc As WhereClause = Me.CreateWhereClause_CityFilter()
            Dim orderBy As OrderBy = New OrderBy(False, True)
            orderBy.Add(BaseCustomersTable.City, OrderByItem.OrderDir.Asc)
      
            ' First add the "-PLEASE SELECT-" item.
            Me.CityFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "ValraNix"), "--PLEASE_SELECT--"))

            Dim displayField As String = Me.Page.GetResourceValue("Txt:Other", "ValraNix")            

            ' Get the list of City records.
            Dim recordList() As CustomersRecord = Nothing
             
            ' RunQuery is False while no country is chosen, so the list then holds only the
            ' placeholder.
            If (wc.RunQuery) Then
            ' Use pagination to prevent large number of records from being displayed at once
            Dim itemCount As Integer = 0
            Dim pageIndex As Integer = 0
            Do
                ' Query the database for a page full of records.
                recordList = BaseCustomersTable.GetRecords(wc, orderBy, pageIndex, maxItems)
                      
                For Each record As CustomersRecord In recordList
                    Dim fkVal As String = Nothing
                    Dim itemText As String = Nothing
                    If (record.CitySpecified)
                        fkVal = record.City.ToString()
                        itemText = Me.EvaluateFormula("City", record, Nothing) 
                        ' Make sure the item's text is not empty.
                        If (itemText Is Nothing OrElse itemText.Trim() = "") Then
                            itemText = fkVal
                        End If
                        Dim item As ListItem = New ListItem(itemText, fkVal)
                        If itemCount < maxItems AndAlso Not Me.CityFilter.Items.Contains(item) Then
                            Me.CityFilter.Items.Add(item)
                            itemCount = itemCount + 1
                        End If
                    End If
                Next
                pageIndex += 1
             Loop While (recordList.Length = maxItems AndAlso itemCount < maxItems)
            End If
            ' Restore selection.
          
      MiscUtils.SetSelectedValue(Me.CityFilter, selectedValue)
            
             If CityFilter.SelectedValue IsNot Nothing Then
                If(IsNothing(selectedValue)) Then            
                    CityFilter.SelectedValue = "--PLEASE_SELECT--"
                Else If(selectedValue.Count = 0) Then
                    CityFilter.SelectedValue = "--PLEASE_SELECT--"
                End If
             Else        
                CityFilter.SelectedValue = "--PLEASE_SELECT--"
            End If
        End Sub
        
        Public Overridable Function CreateWhereClause_CountryDropDown() As WhereClause
            ' Create a where clause for the filter CountryDropDown.
            ' This function is called by the PopulateCountryDropDown() function to 
            ' filter the items of the CountryDropDown.
            Dim wc As WhereClause = New WhereClause()

            Return wc
        End Function
        ''' <summary>
        ''' Narrows the city list to the selected country. When the country is the placeholder or
        ''' "--ANY--", RunQuery is False and no cities are listed. An empty selected value adds no
        ''' country filter.
        ''' </summary>
        Public Overridable Function CreateWhereClause_CityFilter() As WhereClause
            ' Create a where clause for the filter CityFilter.
            ' This function is called by the PopulateCityFilter() function to 
            ' filter the items of the CityFilter.
            Dim cfwc As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator,Nothing)
            
            
            Dim wc As WhereClause = New WhereClause()
    
        If(EvaluateFormula("CustomersTableControl.CountryDropDown.SelectedValue") <> "") Then
            cfwc.AddFilter(New ColumnValueFilter(BaseClasses.Data.BaseTable.CreateInstance("ValraNix.Business.CustomersTable, ValraNix.Business").TableDefinition.ColumnList.GetByUniqueName("Customers_.Country"), EvaluateFormula("CustomersTableControl.CountryDropDown.SelectedValue"), BaseFilter.ComparisonOperator.EqualsTo, False))
        End If
        If(EvaluateFormula("CustomersTableControl.CountryDropDown.SelectedValue") = "--PLEASE_SELECT--" OrElse EvaluateFormula("CustomersTableControl.CountryDropDown.SelectedValue") = "--ANY--") Then
        
            wc.RunQuery = False
        
    
            End If
      wc.AddFilter(cfwc, CompoundFilter.CompoundingOperators.And_Operator)
          Return wc
        End Function
        
        ''' <summary>
        ''' All data access for the reload runs inside one transaction, and the Finally block always
        ''' ends it. Any exception, including the 50-city limit, is shown as an alert instead of
        ''' failing the page.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                ' The export buttons are registered on every request; see RegisterPostback.
                Me.RegisterPostback()
                ' A handler that set ErrorOnPage suppresses the reload, even when it also set
                ' DataChanged.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the web page if necessary.
                    ' This is typically done during a postback (filter button click, 
                    ' sort, pagination button click, delete). In each of these scenarios the
                    ' data has potentially changed and therefore needs to be re-loaded.
                    '   
                    Me.LoadData()            
                    Me.DataBind()
                End If

            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)    
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' The values are read back by Control_Init on the next request and then removed from the
        ''' session.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            
            
            ' Save filter controls to values to session.
            
          SaveToSession(Me.CountryDropDown, Me.CountryDropDown.SelectedValue)
        
          SaveToSession(Me.CustomersSearch, Me.CustomersSearch.Text)
        
          Dim values As ArrayList = MiscUtils.GetSelectedValueList(Me.CityFilter, Nothing)
		Dim CityItem As String = ""
          Dim value as String
          If (values IsNot Nothing) Then
              For Each value In values
                  ' Each value gets a comma before it, so the saved string starts with a comma.
                  ' For example, "Berlin" and "Paris" become ",Berlin,Paris". Control_Init and the
                  ' autocomplete overload of CreateWhereClause both depend on that leading empty
                  ' element and skip it.
                  CityItem += "," + value
              Next
          End If
          SaveToSession(Me.CityFilter, CityItem)
        

            ' Save table control properties to the session.
            If Not Me.CurrentSortOrder Is Nothing Then
              SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
            SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
            
        End Sub
        ''' <summary>
        ''' Stores the search text and city list under the separate "_Ajax" keys that the
        ''' autocomplete path reads. The page path is stored directly in the session and is needed
        ''' to build the city key there. Unlike SaveControlsToSession, nothing here is cleared by
        ''' ClearControlsFromSession.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            
            ' Save filter controls to values to session.
            
          SaveToSession(Me.CountryDropDown, Me.CountryDropDown.SelectedValue)
        
          SaveToSession("CustomersSearch_Ajax", Me.CustomersSearch.Text)
        
          Dim values As ArrayList = MiscUtils.GetSelectedValueList(Me.CityFilter, Nothing)
		Dim CityItem As String = ""
          Dim value as String
          If (values IsNot Nothing) Then
              For Each value In values
                  CityItem += "," + value
              Next
          End If
          SaveToSession("CityFilter_Ajax", CityItem)
        
        System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
              
            ' Clear filter controls values from the session.
            RemoveFromSession(Me.CountryDropDown)
            RemoveFromSession(Me.CustomersSearch)
            RemoveFromSession(Me.CityFilter)
              
            ' Clear table properties from the session.
            RemoveFromSession(Me, "Order_By")
            RemoveFromSession(Me, "Page_Index")
            RemoveFromSession(Me, "Page_Size")
        
            RemoveFromSession(Me, "DeletedRecordIds")
                  
        End Sub

        ''' <summary>
        ''' LoadViewState runs after Init. On a postback, the sort order, page index, page size and
        ''' deleted ids restored here replace whatever Control_Init read from the session.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

              ' The sort order uses the key "CustomersTableControl_OrderBy" in ViewState but
              ' "Order_By" in the session. The two keys are separate and must each stay in step
              ' with their writer.
              Dim orderByStr As String = CType(ViewState("CustomersTableControl_OrderBy"), String)

              If (orderByStr IsNot Nothing) AndAlso (orderByStr.Trim <> "") Then
                  Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
              Else
                  Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
              End If

              ' SaveViewState stores the page index and size as Integer. CType converts them back
              ' to String here before CInt parses them. When an entry is absent, the value set in
              ' Control_Init stays.
              Dim pageIndex As String = CType(ViewState("Page_Index"), String)

              If (pageIndex IsNot Nothing) Then
                  Me.PageIndex = CInt(pageIndex)
              End If

              Dim pageSize As String = CType(ViewState("Page_Size"), String)
            
              If (pageSize IsNot Nothing) Then
                  Me.PageSize = CInt(pageSize)
              End If
              Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
              
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' The values are written into ViewState before MyBase.SaveViewState is called, so they
            ' are part of the state that the base returns.
            If Not Me.CurrentSortOrder Is Nothing Then
              Me.ViewState("CustomersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize      
            
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.
        
      ' event handler for ImageButton
      Public Overridable Sub CustomersPagination_FirstPage_Click(sender As Object, args As ImageClickEventArgs) 
        
        ' The handlers below only change the paging or sort state and set DataChanged;
        ' Control_PreRender does the reload. On failure they set ErrorOnPage, which suppresses
        ' that reload, and show the message as an alert.
        Try
          Me.PageIndex = 0
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True

        Catch ex As Exception
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          
            End Try
      End Sub
      
      ' event handler for ImageButton
      Public Overridable Sub CustomersPagination_LastPage_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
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
      Public Overridable Sub CustomersPagination_NextPage_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          ' There is no upper bound here; LoadData clamps the index to the last page.
          Me.PageIndex += 1
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True

        Catch ex As Exception
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          
            End Try
      End Sub
      
      ' event handler for Button with Layout
      Public Overridable Sub CustomersPagination_PageSizeButton_Click(sender As Object, args As EventArgs) 
        
        Try
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
          ' Both boxes must hold integers, or the parse throws and an alert is shown. CurrentPage
          ' is 1-based, so 1 is subtracted; an out-of-range value is clamped by LoadData.
          Me.PageSize =  Integer.Parse(Me.CustomersPagination.PageSize.Text)
          Me.PageIndex =  Integer.Parse(Me.CustomersPagination.CurrentPage.Text) - 1

        Catch ex As Exception
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          
            End Try
      End Sub
      
      ' event handler for ImageButton
      Public Overridable Sub CustomersPagination_PreviousPage_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          If(Me.Pageindex > 0) Then
          
            Me.PageIndex -= 1 
            ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
            ' the currently displayed records with the data in the database. 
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
      
        Public Overridable Sub AddressLabel_Click(sender As Object, args As EventArgs) 
            ' Clicking a column that is not in the sort order replaces the whole sort with that
            ' column ascending. Clicking the current column reverses its direction. The other
            ' column handlers below follow the same pattern.
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.Address)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.Address, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub CityLabel1_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.City)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.City, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub CompanyNameLabel1_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.CompanyName)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.CompanyName, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub ContactNameLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.ContactName)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.ContactName, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub ContactTitleLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.ContactTitle)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.ContactTitle, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub CountryLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.Country)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.Country, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub CustomerIDLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.CustomerID)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.CustomerID, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub EmailAddressLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.EmailAddress)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.EmailAddress, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub FaxLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.Fax)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.Fax, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub PhoneLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.Phone)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.Phone, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub PostalCodeLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.PostalCode)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.PostalCode, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
        Public Overridable Sub RegionLabel_Click(sender As Object, args As EventArgs) 
            Dim orderByItem1 As OrderByItem = Me.CurrentSortOrder.Find(BaseCustomersTable.Region)
          If (orderByItem1 Is Nothing) Then
            Me.CurrentSortOrder.Reset
            Me.CurrentSortOrder.Add(BaseCustomersTable.Region, OrderByItem.OrderDir.Asc)
          Else
            ' Toggle the direction of the sort.
            orderByItem1.Reverse
          End If
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True
                  
        End Sub  
          
      
      ' Generate the event handling functions for button events.
      
      ' event handler for ImageButton
      Public Overridable Sub CustomersDeleteButton_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          DbUtils.StartTransaction
          
          ' The delete is skipped when the page reports a refresh, so reloading the browser does
          ' not repeat it.
          If Not Me.Page.IsPageRefresh Then
            
            
                ' Perform the Delete operation as a deferred operation
                Me.DeleteSelectedRecords(False)
      
              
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
      Public Overridable Sub CustomersExportCSVButton_Click(sender As Object, args As ImageClickEventArgs) 
        
          Dim exportedColumns() As BaseClasses.Data.BaseColumn
        Try
          DbUtils.StartTransaction
          
          
          ' Exports use the same where clause and sort as the list, so they reflect the current
          ' search, city filter and order.
          Dim wc As WhereClause = CreateWhereClause()
          Dim orderBy As OrderBy = Nothing
          
          orderBy = Me.CreateOrderBy()
        
              ReDim exportedColumns(12)
            
                ' The exported columns are in the same order as those of the Excel, PDF and Word
                ' exports.
                exportedColumns(0) = ValraNix.Business.BaseCustomersTable.CustomerID
              
                exportedColumns(1) = ValraNix.Business.BaseCustomersTable.CompanyName
              
                exportedColumns(2) = ValraNix.Business.BaseCustomersTable.ContactName
              
                exportedColumns(3) = ValraNix.Business.BaseCustomersTable.EmailAddress
              
                exportedColumns(4) = ValraNix.Business.BaseCustomersTable.ContactTitle
              
                exportedColumns(5) = ValraNix.Business.BaseCustomersTable.Address
              
                exportedColumns(6) = ValraNix.Business.BaseCustomersTable.City
              
                exportedColumns(7) = ValraNix.Business.BaseCustomersTable.Region
              
                exportedColumns(8) = ValraNix.Business.BaseCustomersTable.PostalCode
              
                exportedColumns(9) = ValraNix.Business.BaseCustomersTable.Country
              
                exportedColumns(10) = ValraNix.Business.BaseCustomersTable.Phone
              
                exportedColumns(11) = ValraNix.Business.BaseCustomersTable.Fax
              
            Dim exportReportData As ExportDataToCSV = New ExportDataToCSV(ValraNix.Business.CustomersTable.Instance, wc, orderBy, exportedColumns)
            exportReportData.Export(Me.Page.Response)
          Page.CommitTransaction(sender)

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
      Public Overridable Sub CustomersExportExcelButton_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          DbUtils.StartTransaction
          
          
          Dim wc As WhereClause = CreateWhereClause()
          Dim orderBy As OrderBy = Nothing
          
          orderBy = Me.CreateOrderBy()
        
            Dim exportReportData As ExportDataToExcel = New ExportDataToExcel(ValraNix.Business.CustomersTable.Instance, wc, orderBy)
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.CustomerID, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.CompanyName, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.ContactName, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.EmailAddress, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.ContactTitle, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.Address, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.City, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.Region, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.PostalCode, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.Country, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.Phone, "Default"))
            exportReportData.AddColumn(New ExcelColumn(ValraNix.Business.BaseCustomersTable.Fax, "Default"))
            exportReportData.Export(Me.Page.Response)
          Page.CommitTransaction(sender)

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
      Public Overridable Sub CustomersImportButton_Click(sender As Object, args As ImageClickEventArgs) 
        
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
      Public Overridable Sub CustomersPDFButton_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          DbUtils.StartTransaction
          
          Dim orderByClause as OrderBy
          Dim recordIndex As Integer
          Dim selected_records() As CustomersRecord
          Dim reportFormatter as ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
          
          reportFormatter.SpecificReportFileName = Me.Page.Server.MapPath("SearchAndShowCustomersTable.CustomersPDFButton.report")
          reportFormatter.Title= "Customers"
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.CustomerID.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${CustomerID}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.CompanyName.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${CompanyName}", ReportTools.Shared.ReportEnum.Align.LEFT,28)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.ContactName.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${ContactName}", ReportTools.Shared.ReportEnum.Align.LEFT,24)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.LEFT,30)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.ContactTitle.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${ContactTitle}", ReportTools.Shared.ReportEnum.Align.LEFT,24)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Address.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Address}", ReportTools.Shared.ReportEnum.Align.LEFT,30)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.City.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${City}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Region.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Region}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.PostalCode.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${PostalCode}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Country.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Country}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Phone}", ReportTools.Shared.ReportEnum.Align.LEFT,19)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Fax.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Fax}", ReportTools.Shared.ReportEnum.Align.LEFT,19)
          ' Records are read in pages of 5000, and recordIndex is the page number. For example,
          ' 12000 matching records are read as pages 0, 1 and 2 with 5000, 5000 and 2000 rows.
          Dim limit as Integer = 5000
          Dim totalRecCount as Integer = 0
  
          reportFormatter.page = Me.Page.GetResourceValue("Txt:Page","ValraNix") 
          
        reportFormatter.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
          
          Dim wc As WhereClause = CreateWhereClause()
          orderByClause = CreateOrderBy()
        
          recordIndex = 0
          Dim recordsToProcess As Integer = BaseCustomersTable.GetRecordCount(wc)
        
    
       Dim columns As ColumnList = BaseCustomersTable.GetColumnList()
    
          selected_records= Nothing
          Do
            selected_records = BaseCustomersTable.GetRecords(wc, orderByClause, recordIndex, limit)
            If Not (selected_records Is Nothing OrElse selected_records.Length <= 0) AndAlso wc.RunQuery Then
            
          Dim record as CustomersRecord
          For Each record In selected_records
            
              reportFormatter.AddData("${CustomerID}", record.Format(ValraNix.Business.BaseCustomersTable.CustomerID), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${CompanyName}", record.Format(ValraNix.Business.BaseCustomersTable.CompanyName), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${ContactName}", record.Format(ValraNix.Business.BaseCustomersTable.ContactName), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${EmailAddress}", record.Format(ValraNix.Business.BaseCustomersTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${ContactTitle}", record.Format(ValraNix.Business.BaseCustomersTable.ContactTitle), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Address}", record.Format(ValraNix.Business.BaseCustomersTable.Address), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${City}", record.Format(ValraNix.Business.BaseCustomersTable.City), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Region}", record.Format(ValraNix.Business.BaseCustomersTable.Region), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${PostalCode}", record.Format(ValraNix.Business.BaseCustomersTable.PostalCode), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Country}", record.Format(ValraNix.Business.BaseCustomersTable.Country), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Phone}", record.Format(ValraNix.Business.BaseCustomersTable.Phone), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Fax}", record.Format(ValraNix.Business.BaseCustomersTable.Fax), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
            reportFormatter.WriteRow
          Next
            recordIndex = recordIndex + 1
            totalRecCount = totalRecCount + selected_records.length
            End If
          Loop While ( Not selected_records Is Nothing AndAlso Not totalRecCount >= recordsToProcess AndAlso wc.RunQuery)
          reportFormatter.Close
          BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, reportFormatter.Title + ".pdf", reportFormatter.ReportInByteArray, 0, True)
          Page.CommitTransaction(sender)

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
      Public Overridable Sub CustomersRefreshButton_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          
          ' ResetData makes the next reload come from the database. That reload also discards
          ' unsaved new rows, because AddNewRecords skips them when ResetData is set.
          Dim CustomersTableControlObj As CustomersTableControl = DirectCast(Me.Page.FindControlRecursively("CustomersTableControl"), CustomersTableControl)
        ' Setting ResetData to True will cause the user interace components to be refreshed with
        ' the information from the records stored in the DataSource.
        CustomersTableControlObj.ResetData = True
        ' The queued deferred deletions are dropped from both the session and the control, so
        ' hidden rows reappear.
        CustomersTableControlObj.RemoveFromSession(CustomersTableControlObj, "DeletedRecordIds") 
	    CustomersTableControlObj.DeletedRecordIds = Nothing  

        Catch ex As Exception
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          
            End Try
      End Sub
      
      ' event handler for ImageButton
      Public Overridable Sub CustomersResetButton_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          
          Me.CityFilter.ClearSelection()
    
          Me.CountryDropDown.ClearSelection()
    
          Me.CustomersSearch.Text = ""
    
          ' The same as ResetControl, except that PageIndex is left as is; LoadData clamps it to
          ' the new page count.
          Me.CurrentSortOrder.Reset
          If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
          Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
          End If
          ' Setting MyBase.DataChanged to True will cause the user interace components to be refreshed with
          ' the information from the records stored in the DataSource.
          Me.DataChanged = True

        Catch ex As Exception
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          
            End Try
      End Sub
      
      ' event handler for ImageButton
      Public Overridable Sub CustomersWordButton_Click(sender As Object, args As ImageClickEventArgs) 
        
        Try
          DbUtils.StartTransaction
          
          Dim orderByClause as OrderBy
          Dim recordIndex As Integer
          Dim selected_records() As CustomersRecord
          Dim reportFormatter As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
          reportFormatter.SpecificReportFileName = Me.Page.Server.MapPath("SearchAndShowCustomersTable.CustomersWordButton.word")
           reportFormatter.Title= "Customers"
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.CustomerID.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${CustomerID}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.CompanyName.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${CompanyName}", ReportTools.Shared.ReportEnum.Align.LEFT,28)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.ContactName.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${ContactName}", ReportTools.Shared.ReportEnum.Align.LEFT,24)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.LEFT,30)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.ContactTitle.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${ContactTitle}", ReportTools.Shared.ReportEnum.Align.LEFT,24)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Address.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Address}", ReportTools.Shared.ReportEnum.Align.LEFT,30)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.City.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${City}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Region.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Region}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.PostalCode.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${PostalCode}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Country.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Country}", ReportTools.Shared.ReportEnum.Align.LEFT,15)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Phone}", ReportTools.Shared.ReportEnum.Align.LEFT,19)
          reportFormatter.AddColumn(ValraNix.Business.BaseCustomersTable.Fax.Name, ReportTools.Shared.ReportEnum.Align.LEFT, "${Fax}", ReportTools.Shared.ReportEnum.Align.LEFT,19)
          Dim wc As WhereClause = CreateWhereClause()
          orderByClause = CreateOrderBy()
        
          Dim limit as Integer = 5000
          recordIndex = 0
          Dim totalRecCount as Integer = 0
          Dim recordsToProcess As Integer = BaseCustomersTable.GetRecordCount(wc)
          reportFormatter.page = Me.Page.GetResourceValue("Txt:Page","ValraNix")
          
        reportFormatter.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
      
       Dim columns As ColumnList = BaseCustomersTable.GetColumnList()
    
          selected_records= Nothing
          Do
            selected_records = BaseCustomersTable.GetRecords(wc, orderByClause, recordIndex, limit)
            If Not (selected_records Is Nothing OrElse selected_records.Length <= 0) AndAlso wc.RunQuery Then
            
          Dim record as CustomersRecord
          For Each record In selected_records
            
              reportFormatter.AddData("${CustomerID}", record.Format(ValraNix.Business.BaseCustomersTable.CustomerID), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${CompanyName}", record.Format(ValraNix.Business.BaseCustomersTable.CompanyName), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${ContactName}", record.Format(ValraNix.Business.BaseCustomersTable.ContactName), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${EmailAddress}", record.Format(ValraNix.Business.BaseCustomersTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${ContactTitle}", record.Format(ValraNix.Business.BaseCustomersTable.ContactTitle), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Address}", record.Format(ValraNix.Business.BaseCustomersTable.Address), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${City}", record.Format(ValraNix.Business.BaseCustomersTable.City), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Region}", record.Format(ValraNix.Business.BaseCustomersTable.Region), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${PostalCode}", record.Format(ValraNix.Business.BaseCustomersTable.PostalCode), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Country}", record.Format(ValraNix.Business.BaseCustomersTable.Country), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Phone}", record.Format(ValraNix.Business.BaseCustomersTable.Phone), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
              reportFormatter.AddData("${Fax}", record.Format(ValraNix.Business.BaseCustomersTable.Fax), ReportTools.Shared.ReportEnum.Align.LEFT, 100)
            
            reportFormatter.WriteRow
          Next
            recordIndex = recordIndex + 1
            totalRecCount = totalRecCount + selected_records.length
            End If
          Loop While ( Not selected_records Is Nothing AndAlso Not totalRecCount >= recordsToProcess AndAlso wc.RunQuery)
          reportFormatter.save
          BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, reportFormatter.Title + ".doc", reportFormatter.ReportInByteArray, 0, True)
          Page.CommitTransaction(sender)

        Catch ex As Exception
          Me.Page.RollBackTransaction(sender)
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          DbUtils.EndTransaction
            End Try
      End Sub
      
      ' Generate the event handling functions for filter and search events.
      
      ' event handler for Button with Layout
      Public Overridable Sub CustomersFilterButton_Click(sender As Object, args As EventArgs) 
        
        Try
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True

        Catch ex As Exception
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          
            End Try
      End Sub
      
      ' event handler for Button with Layout
      Public Overridable Sub CustomersSearchButton_Click(sender As Object, args As EventArgs) 
        
        Try
          ' Setting MyBase.DataChanged to True will cause the webpage to synchronize
          ' the currently displayed records with the data in the database. 
          Me.DataChanged = True

        Catch ex As Exception
      
          ' Report the error message to the end user
          Me.Page.ErrorOnPage = True
          
                  Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
          
            End Try
      End Sub
      
      
        ''' <summary>
        ''' The city list is rebuilt right away so that its items follow the new country in this
        ''' same request.
        ''' </summary>
        Protected Overridable Sub CountryDropDown_SelectedIndexChanged(sender As Object, args As EventArgs) 
           
            Me.DataChanged=True
      SetCityFilter()
        
        End Sub
          
        Protected Overridable Sub CityFilter_SelectedIndexChanged(sender As Object, args As EventArgs) 
           
            Me.DataChanged=True
      
        
        End Sub
      
      Public Property UIData() As List(of Hashtable)
          Get 
              Return _UIData
          End Get
          Set 
              _UIData = value
          End Set
      End Property
      
      Private _UIData As List(of Hashtable) = new List(of Hashtable)
      
      Public Property PageSize() As Integer
          Get 
              Return _PageSize
          End Get
          Set 
              _PageSize = value
          End Set
      End Property

      Private _PageSize As Integer

      Public Property PageIndex() As Integer
          Get
              Return _PageIndex
          End Get
          Set
              _PageIndex = value
          End Set
      End Property

      Private _PageIndex As Integer

      Public Property TotalRecords() As Integer
          Get
              Return _TotalRecords
          End Get
          Set
            If Me.PageSize > 0 Then
              ' The division is done in floating point, so Ceiling rounds a partial page up. For
              ' example, 23 / 10 = 2.3 gives 3. When PageSize is 0 or negative, TotalPages keeps
              ' its previous value instead of dividing by zero.
              Me.TotalPages = CInt(System.Math.Ceiling(value / Me.PageSize))
            End If
            _TotalRecords = value
            
          End Set
      End Property

      Private _TotalRecords As Integer

      Public Property TotalPages() As Integer
          Get
              Return _TotalPages
          End Get
          Set
              _TotalPages = value
          End Set
      End Property
      Private _TotalPages As Integer

      Public Property DisplayLastPage() As Boolean
          Get
              Return _DisplayLastPage
          End Get
          Set
              _DisplayLastPage = value
          End Set
      End Property 

      Private _DisplayLastPage As Boolean

      Public Property DataChanged() As Boolean
          Get
              Return _DataChanged
          End Get
          Set
              _DataChanged = value
          End Set
      End Property 

      Private _DataChanged As Boolean = False

      Public Property ResetData() As Boolean
          Get
              Return _ResetData
          End Get
          Set
              _ResetData = value
          End Set
      End Property 

      Private _ResetData As Boolean = False

      Public Property AddNewRecord() As Integer
          Get
              Return _AddNewRecord
          End Get
          Set
              _AddNewRecord = value
          End Set
      End Property 

      Private _AddNewRecord As Integer = 0

      Public Property CurrentSortOrder() As OrderBy
          Get
              Return _CurrentSortOrder
          End Get
          Set
              _CurrentSortOrder = value
          End Set
      End Property

      Private _CurrentSortOrder As OrderBy = Nothing

      Public Property DataSource() As CustomersRecord()
          Get
              Return _DataSource
          End Get
          Set
              _DataSource = Value
          End Set
      End Property

      Private _DataSource() As CustomersRecord = Nothing


    ' Get properties to access the controls contained by 
    ' CustomersTableControl.
    
      Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.LinkButton
          Get
              ' Each accessor looks up the control by ID on every access, so the string must match
              ' the ID used in the markup.
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
          End Get
      End Property  
        Public ReadOnly Property CityLabel1() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CityLabel1"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property CompanyNameLabel1() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CompanyNameLabel1"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property ContactNameLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ContactNameLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property ContactTitleLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ContactTitleLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property CountryDropDown() As System.Web.UI.WebControls.DropDownList
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CountryDropDown"), System.Web.UI.WebControls.DropDownList)
          End Get
      End Property  
        Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property CountryLabel1() As System.Web.UI.WebControls.Label
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel1"), System.Web.UI.WebControls.Label)
          End Get
      End Property  
        Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersDeleteButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersDeleteButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersExportCSVButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersExportCSVButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersExportExcelButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersExportExcelButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersFilterButton() As IThemeButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersFilterButton"), IThemeButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersImportButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersImportButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersPagination() As IPagination
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersPagination"), IPagination)
          End Get
      End Property  
        Public ReadOnly Property CustomersPDFButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersPDFButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersRefreshButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersRefreshButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersResetButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersResetButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersSearch() As System.Web.UI.WebControls.TextBox
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersSearch"), System.Web.UI.WebControls.TextBox)
          End Get
      End Property  
        Public ReadOnly Property CustomersSearchButton() As IThemeButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersSearchButton"), IThemeButton)
          End Get
      End Property  
        Public ReadOnly Property CustomersTitle() As System.Web.UI.WebControls.Literal
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersTitle"), System.Web.UI.WebControls.Literal)
          End Get
      End Property  
        Public ReadOnly Property CustomersToggleAll() As System.Web.UI.WebControls.CheckBox
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersToggleAll"), System.Web.UI.WebControls.CheckBox)
          End Get
      End Property  
        Public ReadOnly Property CustomersWordButton() As System.Web.UI.WebControls.ImageButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersWordButton"), System.Web.UI.WebControls.ImageButton)
          End Get
      End Property  
        Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property FaxLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
        Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.LinkButton
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
      End Property  
      
    
      Public ReadOnly Property CityFilter() As System.Web.UI.WebControls.ListBox
          Get
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CityFilter"), System.Web.UI.WebControls.ListBox)
          End Get
      End Property

    
    Public Overrides Function ModifyRedirectUrl(url as String, arg as String, ByVal bEncrypt As Boolean) As String
        ' Modify the url by adding the actual Encrypted Url Parameters.
        ' This function is usually overidden at the RecordControl or Table Control level.
        ' The default bahavior is to pass the url to Modify the redirect url at the Page level.   
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        
    End Function
    Public Overrides Function EvaluateExpressions(url as String, arg as String, bEncrypt As Boolean) As String
        ' Replaces the expressions in the url that will not be replaced by the record control itself,
        ' using the record of the selected row.
            
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As CustomersTableControlRow = Me.GetSelectedRecordControl()
                ' A URL with "{" needs a selected row to fill in its values. Without one, the user
                ' gets the "no record selected" message.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As CustomersRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
            
        End Function

        ''' <summary>
        ''' The position counts all rows, including hidden ones. -1 means no row is checked.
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

        Public Overridable Function GetSelectedRecordControl() As CustomersTableControlRow
            Dim selectedList() As CustomersTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            return selectedList(0)
          
        End Function

        Public Overridable Function GetSelectedRecordControls() As CustomersTableControlRow()
        
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As CustomersTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.CustomersRecordRowSelection.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            return CType(selectedList.ToArray(GetType(CustomersTableControlRow)), CustomersTableControlRow())
        End Function

            
        ''' <summary>
        ''' Throws when no row is checked. With deferDeletion, existing rows are queued for SaveData
        ''' and new rows are only hidden. Each row is also unchecked so that it is not picked up
        ''' again. Without it, rows are deleted at once.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As CustomersTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            
            Dim recCtl As CustomersTableControlRow
            For Each recCtl In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                        
                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    recCtl.Visible = False
                        
                    recCtl.CustomersRecordRowSelection.Checked = False
                        
                Else
                
                    recCtl.Delete()
                  
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub
        

     ''' <summary>
     ''' Returns Nothing, not an empty array, when the repeater is absent.
     ''' </summary>
     Public Function GetRecordControls() As CustomersTableControlRow()
        Dim recList As ArrayList = New ArrayList 
      Dim parentCtrl As Repeater = CType(Me.FindControl("CustomersTableControlRepeater"), Repeater)
      If parentCtrl Is Nothing Then
          Return Nothing    
      End If
      Dim recControl As CustomersTableControlRow
      For Each repeatItem As RepeaterItem In parentCtrl.Items
        recControl = CType(repeatItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
        recList.Add(recControl)
      Next

      Return CType(recList.ToArray(GetType(CustomersTableControlRow)), CustomersTableControlRow())

    End Function


        ''' <summary>
        ''' Hides the base Page property with one typed as BaseApplicationPage, so the application's
        ''' page members can be called without a cast.
        ''' </summary>
        Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

    
    End Class

End Namespace
