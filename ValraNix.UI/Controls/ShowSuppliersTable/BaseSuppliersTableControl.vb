Option Strict On

#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports System.ComponentModel
Imports System.Text.RegularExpressions

#End Region

  
Namespace Controls.ShowSuppliersTable

' Base class for the SuppliersTableControl control on the ShowSuppliers page.
' Do not modify this class. Instead override any method in SuppliersTableControl.
Public Class BaseSuppliersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl
        
        ' To customize, override this method in SuppliersTableControl.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Setup the filter events.
        AddHandler Me.CityFilter.SelectedIndexChanged, AddressOf CityFilter_SelectedIndexChanged
        ' Setup the filter events.
        AddHandler Me.CountryFilter.SelectedIndexChanged, AddressOf CountryFilter_SelectedIndexChanged

        ' Control Initializations.
        ' Restore the filter value from the session.
        If Not Me.Page.IsPostBack Then
            ' Filters and search are restored from session only on a first-time load; on postback
            ' the controls keep their posted values.
            Dim filterCityFilterValue As String = ""
            If Me.InSession(Me.CityFilter) Then
                filterCityFilterValue = Me.GetFromSession(Me.CityFilter)
            End If
            If filterCityFilterValue <> "" Then
                ' The saved value is added as an item before it is selected, because a
                ' DropDownList rejects a SelectedValue that is not among its items. SetCityFilter
                ' rebuilds the list later and reselects the value.
                Me.CityFilter.Items.Add(New ListItem(filterCityFilterValue, filterCityFilterValue))
                Me.CityFilter.SelectedValue = filterCityFilterValue
            End If
        End If

        ' Restore the filter value from the session.
        If Not Me.Page.IsPostBack Then
            Dim filterCountryFilterValue As String = ""
            If Me.InSession(Me.CountryFilter) Then
                filterCountryFilterValue = Me.GetFromSession(Me.CountryFilter)
            End If
            If filterCountryFilterValue <> "" Then
                ' Same rule as the City filter: the item must exist before it can be selected.
                Me.CountryFilter.Items.Add(New ListItem(filterCountryFilterValue, filterCountryFilterValue))
                Me.CountryFilter.SelectedValue = filterCountryFilterValue
            End If
        End If

        ' Restore the search text from the session.
        If Not Me.Page.IsPostBack Then
            Dim filterSuppliersSearchValue As String = ""
            If Me.InSession(Me.SuppliersSearch) Then
                filterSuppliersSearchValue = Me.GetFromSession(Me.SuppliersSearch)
            End If
            If filterSuppliersSearchValue <> "" Then
                Me.SuppliersSearch.Text = filterSuppliersSearchValue
            End If
        End If

        ' Initialize the table's current sort order.
        If Me.InSession(Me, "Order_By") Then
            ' Sort, page size and page index are read on every Init; on postbacks LoadViewState
            ' later replaces them.
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If
        
    
        ' Defaults to 10 rows on page index 0; CInt throws if the stored text is not numeric.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
    
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    
        ' Session state is consumed once. After restoring, it is removed, so a later visit starts
        ' from defaults unless SaveControlsToSession stored new values.
        Me.ClearControlsFromSession()
    End Sub

    ' To customize, override this method in SuppliersTableControl.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SaveControlsToSession_Ajax()

        ' Show confirmation message on Click.
        Me.SuppliersDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
        ' Setup the pagination events.
        AddHandler Me.SuppliersPagination.FirstPage.Click, AddressOf SuppliersPagination_FirstPage_Click
        ' Handlers added with AddHandler last only for the current request, so they are attached
        ' on every Load, before postback events fire.
        AddHandler Me.SuppliersPagination.LastPage.Click, AddressOf SuppliersPagination_LastPage_Click
        AddHandler Me.SuppliersPagination.NextPage.Click, AddressOf SuppliersPagination_NextPage_Click
        AddHandler Me.SuppliersPagination.PageSizeButton.Click, AddressOf SuppliersPagination_PageSizeButton_Click
        AddHandler Me.SuppliersPagination.PreviousPage.Click, AddressOf SuppliersPagination_PreviousPage_Click

        ' Setup the sort events.
        AddHandler Me.AddressLabel.Click, AddressOf AddressLabel_Click
        AddHandler Me.CityLabel.Click, AddressOf CityLabel_Click
        AddHandler Me.CompanyNameLabel1.Click, AddressOf CompanyNameLabel1_Click
        AddHandler Me.ContactNameLabel.Click, AddressOf ContactNameLabel_Click
        AddHandler Me.ContactTitleLabel.Click, AddressOf ContactTitleLabel_Click
        AddHandler Me.CountryLabel.Click, AddressOf CountryLabel_Click
        AddHandler Me.FaxLabel.Click, AddressOf FaxLabel_Click
        AddHandler Me.PhoneLabel.Click, AddressOf PhoneLabel_Click
        AddHandler Me.PostalCodeLabel1.Click, AddressOf PostalCodeLabel1_Click
        AddHandler Me.RegionLabel.Click, AddressOf RegionLabel_Click

        ' Setup the button events.
        AddHandler Me.SuppliersDeleteButton.Click, AddressOf SuppliersDeleteButton_Click
        AddHandler Me.SuppliersEditButton.Click, AddressOf SuppliersEditButton_Click
        AddHandler Me.SuppliersExportCSVButton.Click, AddressOf SuppliersExportCSVButton_Click
        AddHandler Me.SuppliersExportExcelButton.Click, AddressOf SuppliersExportExcelButton_Click
        Me.SuppliersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Suppliers"
        ' The popup is opened by client script with the encrypted URL, and the script returns
        ' false, so the click does not post back. The window is 700 by 500 and centred: on a
        ' 1920-wide screen, left is (1920 - 700) / 2 = 610.
        Me.SuppliersImportButton.Attributes("onClick") = "window.open('" & Me.Page.EncryptUrlParameter(Me.SuppliersImportButton.PostBackUrl) & "','importWindow', " & "'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, " & "scrollbars=yes,modal=yes'); return false;"
        AddHandler Me.SuppliersImportButton.Click, AddressOf SuppliersImportButton_Click
        AddHandler Me.SuppliersPDFButton.Click, AddressOf SuppliersPDFButton_Click
        AddHandler Me.SuppliersRefreshButton.Click, AddressOf SuppliersRefreshButton_Click
        AddHandler Me.SuppliersResetButton.Click, AddressOf SuppliersResetButton_Click
        AddHandler Me.SuppliersWordButton.Click, AddressOf SuppliersWordButton_Click

        ' Setup the filter and search events.
        AddHandler Me.SuppliersSearchButton.Button.Click, AddressOf SuppliersSearchButton_Click
    End Sub

    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
    Public Overridable Sub LoadData()
        Try
      
            ' Use the current filter parameter values to build the where clause.
            Dim wc As WhereClause = Me.CreateWhereClause()
            ' RunQuery False means the where clause must not be run. The table is shown empty,
            ' without counting, apart from any rows being added.
            If wc IsNot Nothing AndAlso wc.RunQuery = False Then
                Dim recList0 As New ArrayList(0)
                Me.DataSource = DirectCast(recList0.ToArray(GetType(SuppliersRecord)), SuppliersRecord())
                ' Add records to the list if needed.
                Me.AddNewRecords()
                Return
            End If

            ' Call OrderBy() to determine the order-by clause
            Dim orderBy As OrderBy = Me.CreateOrderBy()

            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

            ' Get the total number of records to be displayed and the total number of
            ' pages.
            Me.TotalRecords = BaseSuppliersTable.GetRecordCount(wc)

            ' TotalPages was derived when TotalRecords was assigned above, from the PageSize in
            ' effect at that moment. The index is then clamped: 23 records at 10 per page give 3
            ' pages, so an index of 5, or a last-page request, becomes 2. With 0 pages it becomes
            ' 0.
            If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                Me.PageIndex = 0
            ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                Me.PageIndex = Me.TotalPages - 1
            End If

            ' Retrieve the records and set the table DataSource.
            ' Only PageSize records are fetched starting at PageIndex (zero based).
            If Me.TotalRecords <= 0 Then

                ' No records matching query. Check if we are to add some records.
                Dim recList As New ArrayList(0)
                
                Me.DataSource = DirectCast(recList.ToArray(GetType(SuppliersRecord)), SuppliersRecord())
            
            ElseIf Me.AddNewRecord > 0 Then
                ' Get the records from the database starting with the first record
                ' Ignore PageIndex at this point.
                ' Records are not deleted from the db, so they need to be deleted
                ' from data source.
                Dim curList As New ArrayList()
                ' Merge the existing records in the table with the new records.
                Dim recCtl As SuppliersTableControlRow
                ' While rows are being added, the page is rebuilt from the rows already shown
                ' rather than re-queried, so typed edits survive. New rows are skipped here
                ' because AddNewRecords recreates them from their inputs.
                For Each recCtl In Me.GetRecordControls()
                    If Not recCtl.IsNewRecord Then
                        ' The row's record is fetched again and GetUIData runs on it before it
                        ' joins the list.
                        recCtl.DataSource = recCtl.GetRecord()
                        recCtl.GetUIData()
                        curList.Add(recCtl.DataSource)

                        ' UIData entries are kept in the same order as DataSource; DataBind pairs
                        ' them by index.
                        Me.UIData.Add(recCtl.PreservedUIData())
                    End If
                Next
                
                Me.DataSource = DirectCast(curList.ToArray(GetType(SuppliersRecord)), SuppliersRecord())
            Else
                'Get the records from the database
                Me.DataSource = BaseSuppliersTable.GetRecords(wc, orderBy, Me.PageIndex, Me.PageSize)
            End If

            ' Add records to the list if needed.
            Me.AddNewRecords()

            ' Clear the multi-select toggle.
            Me.SuppliersToggleAll.Checked = False
      
        Catch ex As Exception
            ' Report the error message to the end user
            Dim msg As String = ex.Message
            ' Only the message text and the inner exception are passed on; the outer exception
            ' object itself is not attached.
            If ex.InnerException IsNot Nothing Then msg &= " InnerException: " & ex.InnerException.Message
            Throw New Exception(msg, ex.InnerException)
        End Try
    End Sub

    ' Populate the UI controls using the DataSource.
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from 
        ' the database record for each row in the table.  To do this, it calls the 
        ' DataBind for each of the rows.  It also populates any database values 
        ' into the filters, and other controls outside of the table.
        MyBase.DataBind()

        ' The first step is to check to see if a SQL exception occurred when the 
        ' data was loaded, in which case we want to just skip the binding since
        ' there is no data
        If Me.DataSource Is Nothing Then Return

        ' Bind the pagination controls.
        Me.BindPaginationControls()
        
    
        Dim detailTableControl As ProductsTableControl 
      
        ' Bind the repeater with the list of records to expand the UI.
        
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("SuppliersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        ' Without the repeater nothing is bound, and the selection and detail table below are left
        ' untouched.
        If rep Is Nothing Then Return
        rep.DataSource = Me.DataSource
        rep.DataBind()

        Dim index As Integer = 0
        For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recControl As SuppliersTableControlRow = CType(repItem.FindControl("SuppliersTableControlRow"), SuppliersTableControlRow)
            ' Repeater items come from the same array in the same order, so the index pairs each
            ' row with its record.
            recControl.DataSource = Me.DataSource(index)
            ' UIData may hold fewer entries than there are rows; rows past its end bind without
            ' previous input.
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
            recControl.DataBind()
            ' Rows pending deferred deletion are bound but hidden, so SaveData can still find and
            ' delete them.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next

        ' Call the Set methods for each controls on the panel
        Me.SetAddressLabel()
        Me.SetCityFilter()
        Me.SetCityLabel()
        Me.SetCityLabel1()
        Me.SetCompanyNameLabel1()
        Me.SetContactNameLabel()
        Me.SetContactTitleLabel()
        Me.SetCountryFilter()
        Me.SetCountryLabel()
        Me.SetCountryLabel1()
        Me.SetFaxLabel()
        Me.SetHomePageLabel()
        Me.SetPhoneLabel()
        Me.SetPostalCodeLabel1()
        Me.SetRegionLabel()
        Me.SetSuppliersSearch()
        
        ' Set the default row selected for the master table.
        Dim defaultSelect As Boolean = True
        If rep.Items.Count > 0 Then
            Dim rec As SuppliersTableControlRow = DirectCast(rep.Items(0).FindControl("SuppliersTableControlRow"), SuppliersTableControlRow)
            ' The selected row is kept in the session as KeyValue XML built from SupplierID.
            Dim persistedRowId As String = Me.GetFromSession(Me, "selectedRowID", Nothing)
            If persistedRowId IsNot Nothing Then
                For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                    ' Loop through all rows in the table, select the current row for the master table detail.
                    Dim rowId As New KeyValue
                    Dim recordControl As SuppliersTableControlRow = CType(repItem.FindControl("SuppliersTableControlRow"), SuppliersTableControlRow)
                    If (recordControl.GetRecord().SupplierIDSpecified) Then         rowId.AddElement(SuppliersTable.SupplierID.InternalName, recordControl.GetRecord().SupplierID.ToString())
                    ' The stored selection is kept only if a row on this page has the same key and
                    ' that key parses back. Otherwise the first row becomes selected and is saved.
                    If persistedRowId = rowId.ToXmlString() Then
                        If KeyValue.XmlToKey(persistedRowId) IsNot Nothing Then
                            defaultSelect = False
                        End If
                    End If
                Next
            End If
            If defaultSelect Then

                ' Save the selected row in the session.
                Dim rowId As New KeyValue
                ' A row without a SupplierID gives an empty key, and that key is still saved.
                If (rec.GetRecord().SupplierIDSpecified) Then         rowId.AddElement(SuppliersTable.SupplierID.InternalName, rec.GetRecord().SupplierID.ToString())
                Me.SaveToSession(Me, "selectedRowID", rowId.ToXmlString)
                persistedRowId = rowId.ToXmlString()
            End If
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                ' Loop through all rows in the table, highlight the row which is selected for the master table detail.
                Dim recId As New KeyValue 
                Dim recordControl As SuppliersTableControlRow = CType(repItem.FindControl("SuppliersTableControlRow"), SuppliersTableControlRow)
                If (recordControl.GetRecord().SupplierIDSpecified) Then         recId.AddElement(SuppliersTable.SupplierID.InternalName, recordControl.GetRecord().SupplierID.ToString())
                ' Only the first matching row gets the highlighted icon.
                If persistedRowId = recId.ToXmlString() OrElse (recId.Count = 0 AndAlso persistedRowId Is Nothing) Then

                    ' Highlight the row which is selected.
                    recordControl.SuppliersRowUpdatePanelsButton.ImageUrl = "../Images/icon_updatepanels2.gif"
                    Exit For
                End If
            Next
        Else
            ' An empty page has no row to select, so any stored selection is dropped.
            Me.RemoveFromSession(Me, "selectedRowID")
        End If
    
        ' The detail table must exist on the page; the result is used without a null check.
        detailTableControl = CType(MiscUtils.FindControlRecursively(Page, "ProductsTableControl"), ProductsTableControl)
        ' The detail table loses its own filters, sort and page when the master selection was just
        ' reset to the first row, or on a page refresh. It is reloaded and rebound on every master
        ' DataBind so it follows the selected supplier.
        If defaultSelect OrElse Me.Page.IsPageRefresh Then
            detailTableControl.ResetControl()
        End If
                    
        detailTableControl.LoadData()
        detailTableControl.DataBind()
    
        ' Call the Set methods for each controls on the panel
        Me.SetFormulaControls()
    End Sub

    Public Overridable Sub SetFormulaControls()
  
    End Sub
        
        
    Public Overridable Sub RegisterPostback() 
        
        ' The exports write a file into the response, which an asynchronous UpdatePanel postback
        ' cannot deliver. Registering the buttons here makes them cause full postbacks.
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SuppliersExportCSVButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SuppliersExportExcelButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SuppliersPDFButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SuppliersWordButton"))
  
    End Sub
    
    ''' <summary>
    ''' Returns "" when the formula yields Nothing, plain ToString when no format is given, and the
    ''' formatted text otherwise.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
        Dim formulaEvaluator As New FormulaEvaluator()

        formulaEvaluator.DataSource = dataSourceForEvaluate
        formulaEvaluator.CallingControl = Me

        Dim value As Object = formulaEvaluator.Evaluate(formula)

        If value Is Nothing Then
            Return ""
        End If

        If format IsNot Nothing Then
            Return BaseFormulaUtils.Format(value, format)
        Else 
            Return value.ToString 
        End If
    End Function

    ' To customize, override this method in SuppliersTableControl.
    Public Overridable Sub ResetControl()
            
        ' Reset any filter controls.
        Me.CityFilter.ClearSelection()
        ' Search, filters and page index are cleared. The sort falls back to a session-saved order
        ' if one exists, else the default OrderBy(True, True). DataChanged is not set; the caller
        ' reloads.
        Me.CountryFilter.ClearSelection()
        Me.SuppliersSearch.Text = ""
        
        ' Reset sort order.
        Me.CurrentSortOrder.Reset()
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If
            
        
        ' Reset the page index to the first page.
        Me.PageIndex = 0            
      
    End Sub

    ' This function sets the enabled/disabled and visible/not visible status
    ' for the pagination controls.  You can override this in SuppliersTableControl
    ' to provide a custom pagination

    Protected Overridable Sub BindPaginationControls()
    
        ' Setup the pagination controls.
        
        ' Bind the buttons for SuppliersTableControl pagination.
        
        Me.SuppliersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        
        ' On the last page, Last and Next are off. With 0 pages, PageIndex 0 does not equal
        ' TotalPages - 1 = -1, so the buttons would stay on; the checks below turn them off.
        Me.SuppliersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.SuppliersPagination.LastPage.Enabled = False
        End If
        
    
        Me.SuppliersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
          
            Me.SuppliersPagination.NextPage.Enabled = False
        
        End If
    
        Me.SuppliersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        ' Bind the pagination labels.
        
        If Me.TotalPages > 0 Then
            ' The label is 1-based: PageIndex 0 shows "1", and an empty result shows "0".
            Me.SuppliersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else 
            Me.SuppliersPagination.CurrentPage.Text = "0"
        End If
        Me.SuppliersPagination.PageSize.Text = Me.PageSize.ToString()
        Me.SuppliersPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.SuppliersPagination.TotalPages.Text  = Me.TotalPages.ToString()
    End Sub

    ''' <summary>
    ''' Deferred deletes run before saves. Hidden rows that are not marked for deletion are neither
    ''' saved nor deleted.
    ''' </summary>
    Public Overridable Sub SaveData()
        Dim recCtl As SuppliersTableControlRow
        For Each recCtl In Me.GetRecordControls()
      
            If Me.InDeletedRecordIds(recCtl) Then 
                ' Delete any pending deletes.
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If
            
        Next
        
        Me.DataChanged = True 
        ' Set the flag so that the page is refreshed from the database.
        Me.ResetData = True
      
        ' Saved rows are no longer new, so AddNewRecords will not rebuild them from their inputs.
        ' Clearing DeletedRecordIds stops the same rows from being deleted again.
        For Each recCtl In Me.GetRecordControls()
            recCtl.IsNewRecord = False 
        Next
        ' Set the DeletedRecordsIds to null.
        Me.DeletedRecordIds = Nothing
        
    End Sub

    ' Return the current sort order of the table.
    Public Overridable Function CreateOrderBy() As OrderBy
        ' The table's own OrderBy object is returned, so changes made through it change the
        ' table's sort.
        Return Me.CurrentSortOrder
    End Function

    ' Create a where clause for the filters in SuppliersTableControl.
    ' This function is called by the LoadData method to create a WhereClause
    ' that will be used to filter the SuppliersTableControl table.
    Public Overridable Function CreateWhereClause() As WhereClause

        ' Cancels the built-in custom filtering feature
        SuppliersTable.Instance.InnerFilter = Nothing
        ' InnerFilter is cleared on the shared SuppliersTable.Instance on every call.
        CreateWhereClause = New WhereClause()

        ' Compose the WHERE clause consisting of the user selected
        ' filter and search criteria.
    	    
        ' Get the value for the City table control filter.
        
        If MiscUtils.IsValueSelected(Me.CityFilter) Then   
        	
            ' The filter compares with EqualsTo against the raw value stored in the list item, not
            ' its display text. The control's selection is used, with the session value only as a
            ' fallback.
            CreateWhereClause.iAND(SuppliersTable.City, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.CityFilter, Me.GetFromSession(Me.CityFilter)), False, False)
        End If
        ' Get the value for the Country table control filter.
        
        If MiscUtils.IsValueSelected(Me.CountryFilter) Then   
        	
            CreateWhereClause.iAND(SuppliersTable.Country, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.CountryFilter, Me.GetFromSession(Me.CountryFilter)), False, False)
        End If
        ' Get the search expression
    
      	  
        If MiscUtils.IsValueSelected(Me.SuppliersSearch)   Then
            ' Suggestions can start or end with "..." to mark cut text. It is removed here and
            ' written back into the box, so "...Exotic" searches for "Exotic" and the box then
            ' shows "Exotic".
            If Me.SuppliersSearch.Text.StartsWith("...") Then
                Me.SuppliersSearch.Text = Me.SuppliersSearch.Text.Substring(3, Me.SuppliersSearch.Text.Length - 3)
            End If
            If Me.SuppliersSearch.Text.EndsWith("...") Then
                Me.SuppliersSearch.Text = Me.SuppliersSearch.Text.Substring(0, Me.SuppliersSearch.Text.Length - 3)
            End If
            Dim searchFilterValue As String = MiscUtils.GetSelectedValue(Me.SuppliersSearch, Me.GetFromSession(Me.SuppliersSearch))
            If MiscUtils.IsValueSelected(Me.SuppliersSearch) Then
                Dim SuppliersSearchWC As New WhereClause()
                
                ' The search text is matched as Contains against CompanyName or PostalCode, and
                ' that group is ANDed with the filters, as in City = London AND (CompanyName
                ' contains "ex" OR PostalCode contains "ex").
                SuppliersSearchWC.iOR(SuppliersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SuppliersSearch, Me.GetFromSession(Me.SuppliersSearch)), True, False)
                SuppliersSearchWC.iOR(SuppliersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SuppliersSearch, Me.GetFromSession(Me.SuppliersSearch)), True, False)
                
                CreateWhereClause.iAND(SuppliersSearchWC)
        
            End If
        End If
        
      
    End Function   

    ' Create a where clause for the filters in SuppliersTableControl.
    ' This function is called by the GetAutoCompletionList_xxx function to create a WhereClause
    ' that will be used to filter the SuppliersTableControl table.
    ' It contains all the code from the Generated CreateWhereClause except the column
    ' being searched.
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        
        ' Cancels the built-in custom filtering feature
        SuppliersTable.Instance.InnerFilter = Nothing
        ' Used by the type-ahead request, which has no posted page controls. The City and Country
        ' filter values therefore come from the session entries that SaveControlsToSession_Ajax
        ' stores on every Load.
        CreateWhereClause = New WhereClause()
        ' Set by SaveControlsToSession_Ajax under one fixed key, so the filters read are those of
        ' the page that loaded last in this session.
        Dim appRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
    	
        ' Get the value for the City table control filter.
        Dim citySuppliersSearchValue As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "CityFilter_Ajax"), String)
        If MiscUtils.IsValueSelected(citySuppliersSearchValue) Then   CreateWhereClause.iAND(SuppliersTable.City, BaseFilter.ComparisonOperator.EqualsTo, citySuppliersSearchValue, False, False)
        ' Get the value for the Country table control filter.
        Dim countrySuppliersSearchValue As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "CountryFilter_Ajax"), String)
        If MiscUtils.IsValueSelected(countrySuppliersSearchValue) Then   CreateWhereClause.iAND(SuppliersTable.Country, BaseFilter.ComparisonOperator.EqualsTo, countrySuppliersSearchValue, False, False)
    
        ' The search condition applies only when the call comes from the SuppliersSearch box.
        If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SuppliersSearch" Then
            ' Search for all the SearchText in Search table control which are not filter controls.
            Dim sval As String = searchText
            If searchText.StartsWith("...") Then
                sval = searchText.Substring(3, searchText.Length - 3)
            End If
            If sval.EndsWith("...") Then
                sval = sval.Substring(0, sval.Length - 3)
            End If
            ' Surrounding spaces are dropped; text made only of spaces adds no search condition.
            sval = sval.Trim
             	
            If MiscUtils.IsValueSelected(sval) Then

                Dim SearchSuppliersSearchValueWC As New WhereClause()
                        
                ' The mode is compared case-insensitively; GetAutoCompletionList passes
                ' "WordsStartingWithSearchString". Starts_With covers a match at the start of a
                ' value, and the second condition puts the separator pattern in front so it
                ' targets words later in the value.
                If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
            
                    SearchSuppliersSearchValueWC.iOR(SuppliersTable.CompanyName, BaseFilter.ComparisonOperator.Starts_With, sval, True, False)
                    SearchSuppliersSearchValueWC.iOR(SuppliersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & sval, True, False)
                    SearchSuppliersSearchValueWC.iOR(SuppliersTable.PostalCode, BaseFilter.ComparisonOperator.Starts_With, sval, True, False)
                    SearchSuppliersSearchValueWC.iOR(SuppliersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & sval, True, False)
              
                Else 

                    ' Any other mode matches the text anywhere in either column.
                    SearchSuppliersSearchValueWC.iOR(SuppliersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, sval, True, False)
                    SearchSuppliersSearchValueWC.iOR(SuppliersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, sval, True, False)
                    
                End If

                CreateWhereClause.iAND(SearchSuppliersSearchValueWC)
            End If
        End If
        
    End Function
    
    ''' <summary>
    ''' Builds at most count suggestions. Records are read in pages of 100, at most five pages (500
    ''' records), under the City and Country filters held in session. Each row contributes a
    ''' CompanyName suggestion or, failing that, a PostalCode one.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_SuppliersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim results As New ArrayList(), Index As Integer = 0
        ' The query gets the separator "[!a-zA-Z0-9]", while FormatSuggestions gets
        ' "[^a-zA-Z0-9]", the .NET regex form for one character that is not a letter or digit.
        Dim wc As WhereClause = Me.CreateWhereClause(prefixText, "SuppliersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
        Dim rec As SuppliersRecord = Nothing
        ' Maximum five lookups, if count is still not satisfied, we will let autocomplete extender do it's search.
        While (results.Count < count AndAlso Index < 5)
            ' Index is a page number, not a row offset: Index 2 reads rows 200 to 299. No sort
            ' order is given here; results are sorted once at the end.
            Dim list As SuppliersRecord() = BaseSuppliersTable.GetRecords(wc , Nothing, Index, 100)
            rec = Nothing
            Dim FieldValue As String = ""

            Dim AutoCompleteResult As Boolean
            Dim CurrentTextResult As Boolean

            For Each rec In list
                ' No need to look further, We have enough items for AutoCompletion list 
                If (results.Count >= count) Then
                    Exit For
                End If

                FieldValue = rec.Format(SuppliersTable.CompanyName)
                If (FieldValue IsNot Nothing AndAlso FieldValue.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))) Then
                    ' Add column text so that fields like postal codes can be shown in case user enters city name "San Francisco" and postal code "94105"
                    ' If Contains returns false, FormatSuggestions does not parse the string
                    AutoCompleteResult = FormatSuggestions(prefixText, FieldValue, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", results)
                    ' A row yields at most one suggestion; once CompanyName produced one,
                    ' PostalCode is not examined for that row.
                    If AutoCompleteResult Then
                        ' No need to look further in this column, current row is already added in the AutoCompletion list
                        Continue For
                    End If
                End If

                FieldValue = rec.Format(SuppliersTable.PostalCode)
                If (FieldValue IsNot Nothing AndAlso FieldValue.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))) Then
                    ' Add column text so that fields like postal codes can be shown in case user enters city name "San Francisco" and postal code "94105"
                    ' If Contains returns false, FormatSuggestions does not parse the string
                    CurrentTextResult = FormatSuggestions(prefixText, FieldValue, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", results)
                    If CurrentTextResult Then
                        ' No need to look further in this column, current row is already added in the AutoCompletion list

                    End If
                End If

            Next
            ' If rows fetched are less than 100, No need to fire another select query.
            If list.Length < 100 Then  
                ' A page shorter than 100 means the table is exhausted; 37 matching rows end the
                ' loop after the first query.
                Exit While 
            End If
            Index += 1
        End While
        ' Sorted with the default comparer, so suggestions come back in alphabetical order
        ' regardless of row order.
        results.Sort()
        ' With no results the upper bound is -1, which in VB creates an empty array rather than
        ' failing.
        Dim str As String() = New String(results.Count - 1) {}
        ' Return these items as the AutoCompletion list.
        
        Array.Copy(results.ToArray(), str, results.Count)

        Return str
    End Function

    ' Format the suggestion text and add it, in quotes, to the result list.
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' The position is -1 when the prefix is absent. Both callers test Contains first with the
        ' same current-culture upper-casing, so on entry it is a real match position.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim stringToShow As String = ""
        Dim foundWithinString As Boolean = False
        Dim autoCompleteSuccess As Boolean = False 
        ' if search string is found in the middle or at the end of a word in string, change the index to the start of the word 
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not index = 0) Then
            ' In words mode a match inside a word does not count. The pattern looks for a
            ' separator character directly before the prefix, and the index becomes the
            ' separator's, one before the word. For "Supervisor-Enterprise Systems" and "Sys" the
            ' match is " Sys" at 21, the space before "Systems".
            Dim regEx As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

            If (regEx.IsMatch(resultItem)) Then
                    
                index = regEx.Match(resultItem).Index
                ' This flag lets a non-zero index pass the display test below. Without it, only
                ' matches at position 0 would produce a suggestion in words mode.
                foundWithinString = True
            End If 

        
            ' Following code checks if there are some non space characters before the Word separator. for example if resultItem is "Supervisor-Enterprise Systems"  
            ' and user enters gives "Sys" as the prefix text Following code would find "-Sys" and return Index of "S" 
            ' If resultItem is "Supervisor - Enterprise Systems"  and user enters "Sys" as prefix text there is a space 
            ' before "Sys", hence  Following code would not be executed Expression AutoTypeAhedWordSeparators & PrefixText would return "Systems"
            ' and return the index of "S". There is no non space character.
        
               
            If (resultItem(index).ToString() <> " ") Then
                Dim nonSpacesBeforeWordSeparatorRegEx As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)


                If (nonSpacesBeforeWordSeparatorRegEx.IsMatch(resultItem)) Then
                    ' Change the index to the start of the word plus any non space characters before word separator
                    index = nonSpacesBeforeWordSeparatorRegEx.Match(resultItem).Index
                    foundWithinString = True
                End If 
    
            End If
        
        End If
        
        
        ' A suggestion is built only for a match at the start, a match found after a separator, or
        ' any match in anywhere mode. Otherwise nothing is added and False is returned. For
        ' "Pavlova" and "lova" in words mode the index is 3 with no separator before it, so there
        ' is no suggestion.
        If (index = 0 Or foundWithinString Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then

                ' '\\S*" & prefixText(this resulted in indexes for both "somevalue" and "somevalue2" as the search text is "somevalue"
                Dim nonSpacesBeforePrefixText As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                ' If anywhere in string option is selected  find the index of the prefix text in middle words 
                ' For example if city name is "San Francisco" and user enters "fran" as the prefix text, code below would find Francisco
                ' and return index of F in Francisco.
                If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso nonSpacesBeforePrefixText.IsMatch(resultItem)) Then
                    index = nonSpacesBeforePrefixText.Match(resultItem).Index
                    foundWithinString = True
                End If 
            
                ' With columnLength 50, if at most 50 characters remain from the index, the rest
                ' of the value is shown, with "..." in front when the index is past 0. Continuing
                ' the example above, 29 - 21 = 8 characters remain, giving "... Systems".
                If (Len(resultItem) - index <= columnLength) Then
                    If (index = 0) Then
                        stringToShow = resultItem
                    Else 
                        ' Adding "..." to indicate there is other information in the string before search string
                        stringToShow = "..." & resultItem.Substring(index, Len(resultItem) - index)
                    End If 

                ElseIf (index = 0) Then
                    ' A value matched at its start but longer than 50 keeps its first 47
                    ' characters plus "...", 50 in all. A match further in with more than 50
                    ' characters left shows "..." plus 44 characters plus "...", also 50.
                    stringToShow = resultItem.Substring(index, columnLength - 3) & "..."
                Else 
                    ' Adding "..." to indicate there is other information in the string before search string
                    stringToShow = "..." & resultItem.Substring(index, columnLength - 6) & "..."
                End If
            
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Find the Maximum characters to show before or after the prefixText
                Dim maxCharsAfterOrBeforePrefixText As Integer = CInt(columnLength / 2)
                ' If length of complete string is less than number of character to show, show the total string
                If (Len(resultItem) <= columnLength) Then
                    stringToShow = resultItem
                ElseIf (index + Len(prefixText) = columnLength) Then
                    ' If the search string is at the end of the display window, show maximum number of characters concluding with search string
                    ' Adding 3 in the end to show "..." to indicate there is other information in the string after search string
                    stringToShow = resultItem.Substring(0, columnLength) & "..."
                ElseIf (Len(resultItem) - index) < maxCharsAfterOrBeforePrefixText Then
                    ' If search string in is in the end show maximum number of Characters from end
                    ' Adding 3 in the start to show "..." to indicate there is other information in the string before prefix text
                    stringToShow = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                
                ElseIf (index <= maxCharsAfterOrBeforePrefixText) Then
                    stringToShow = resultItem.Substring(0, columnLength) & "..."
                Else 
                    ' Adding "..." to indicate there are some other characters at the start and end of the string by taking maximumCharsAfterOrBeforePrefixText before and after PrefixText
                    stringToShow = "..." & resultItem.Substring(index - maxCharsAfterOrBeforePrefixText, columnLength) & "..."
                End If 
            
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' In at-end mode the window ends at the first whitespace after the match, or at
                ' the end of the value, so the whole matched word is shown.
                Dim whitespaceRegex As New Regex("\s", RegexOptions.IgnoreCase)

                If (whitespaceRegex.IsMatch(resultItem, index + 1)) Then
                    ' Index of first word separator after the prefix text.
                    index = whitespaceRegex.Match(resultItem, index + 1).Index
 
                Else 
                    index = resultItem.Length
                End If 
            
                '  Check if there are columnLength number of characters before the "index" 
                If (index > Len(resultItem)) Then
                    index = Len(resultItem)
                End If 
                ' With columnLength 50: a word ending at 30 in an 80-character value gives the
                ' first 30 characters plus "...". A word ending at 70 gives "..." plus the 44
                ' characters before 70 plus "...". When the end of the word is the end of the
                ' value and lies past 50, the last 47 characters follow "...".
                If (index <= columnLength) Then
                    If (index = Len(resultItem)) Then
                        stringToShow = resultItem.Substring(0, index)
                    Else 
                        ' Adding "..." to indicate there is more information in the string after search string
                        stringToShow = (resultItem.Substring(0, index) & "...")
                    End If 
                ElseIf (index = Len(resultItem)) Then
                    ' Adding "..." at the beginning to indicate there is more information in the string before search string
                    stringToShow = "..." & resultItem.Substring(index - (columnLength - 3), columnLength - 3)
                Else 

                    ' Adding "..." at the beginning and end to indicate there is more information in the string before and after search string
                    stringToShow = "..." & resultItem.Substring(index - (columnLength - 6), columnLength - 6) & "..."
                End If 
            
            End If
            
            ' Check if there are any carriage returns in the string and take only the part of the string before the carriage return as the suggestion
            
            ' Find '"\r" or "\n" in the string shown as suggestion. Take only the string part till carriage return as suggestion
            Dim carriageReturnChar As Integer = stringToShow.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            ' Only the line that holds the typed text is kept. Text from the first line break
            ' after the match is cut, then text up to the last line break before it. Both searches
            ' start where the prefix appears in the display string.
            Dim carriageReturnRegEx As New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
            Dim firstIndex As Integer = -1

            ' The forward search from the prefix position finds the first CRLF or LF after it. A
            ' trailing "..." is kept if the window already ended with one.
            If (carriageReturnChar > -1 AndAlso carriageReturnRegEx.IsMatch(stringToShow, carriageReturnChar)) Then
                firstIndex = carriageReturnRegEx.Match(stringToShow, carriageReturnChar).Index
            End If 

            If (firstIndex > -1) Then
                ' Adding "..." to indicate there is more information in the string after search string
                If (stringToShow.EndsWith("...")) Then
                    stringToShow = stringToShow.Substring(0, firstIndex) & "..."
                Else 
                    stringToShow = stringToShow.Substring(0, firstIndex)
                End If 
            End If 

            ' RightToLeft with a start position scans leftward from that position, so this finds
            ' the last line break before the prefix. In "Main St" & CrLf & "Suite 4" with prefix
            ' "Sui", only "Suite 4" is kept, after any leading "...".
            Dim SearchCarriageReturnRegEx As New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim lastIndex As Integer = -1

            If (carriageReturnChar > -1 AndAlso SearchCarriageReturnRegEx.IsMatch(stringToShow, carriageReturnChar)) Then            
                lastIndex = SearchCarriageReturnRegEx.Match(stringToShow, carriageReturnChar).Index
            End If
 
            If (lastIndex > -1) Then
      
                ' Adding "..." to indicate there is more information in the string before search string
                If (stringToShow.StartsWith("...")) Then
                    stringToShow = "..." & stringToShow.Substring(lastIndex + SearchCarriageReturnRegEx.Match(stringToShow, carriageReturnChar).Length)
                Else 
                    stringToShow = stringToShow.Substring(lastIndex + SearchCarriageReturnRegEx.Match(stringToShow, carriageReturnChar).Length)
                End If 

            End If
 
                
            ' If found text is already added to the list then dont add it again, string may get repeated if same string is found multiple time in the text
            If (stringToShow IsNot Nothing AndAlso Not resultList.Contains("""" & stringToShow & """")) Then
                ' Add column that caused the match to the results. This way the user can see why this
                ' particular row is being displayed
                resultList.Add("""" & stringToShow & """")
                ' True only when a new entry was added. GetAutoCompletionList uses this to skip
                ' the PostalCode check for the same row.
                autoCompleteSuccess = True
            End If 
        End If 

        Return autoCompleteSuccess
    End Function

    ' Get the page size from the pagination control.
    Protected Overridable Sub GetPageSize()
        If Me.SuppliersPagination.PageSize.Text.Trim <> "" Then
            Try
            Catch ex As Exception
            End Try
        End If
    End Sub
    
    ' Create a where clause for the filter CityFilter.
    ' This function is called by the PopulateCityFilter method 
    ' to load the items in the CityFilter list.
    Public Overridable Function CreateWhereClause_CityFilter() As WhereClause
        ' An empty where clause lists every distinct City, up to the maxItems limit (500 from
        ' SetCityFilter).
        CreateWhereClause_CityFilter = New WhereClause()
      
    End Function
    
    ' Create a where clause for the filter CountryFilter.
    ' This function is called by the PopulateCountryFilter method 
    ' to load the items in the CountryFilter list.
    Public Overridable Function CreateWhereClause_CountryFilter() As WhereClause
        ' An empty where clause lists every distinct Country, up to the maxItems limit (500 from
        ' SetCountryFilter).
        CreateWhereClause_CountryFilter = New WhereClause()
      
    End Function
    
    ' To customize, override this method in SuppliersTableControl.
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' LoadData and DataBind run inside one transaction, which is ended in Finally even on
            ' error.
            DbUtils.StartTransaction
            
            Me.RegisterPostback()
      
            ' Data is reloaded only when something asked for it; an ordinary postback keeps the
            ' rows the repeater rebuilt from view state. After an error elsewhere on the page
            ' nothing is reloaded, so the user's inputs stay visible.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Load data from database
        	
                Me.LoadData()
                    
                Me.DataBind()
            End If
            
        Catch ex As Exception
            ' Errors here are shown as a script alert and not rethrown.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    ' Save data from the Web page to the state.
    Protected Overrides Sub SaveControlsToSession()
        ' These values are read back only on the next first-time load, in Control_Init, which then
        ' removes them.
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
      
        Me.SaveToSession(Me.CityFilter, Me.CityFilter.SelectedValue)
        Me.SaveToSession(Me.CountryFilter, Me.CountryFilter.SelectedValue)
        
        Me.SaveToSession(Me.SuppliersSearch, Me.SuppliersSearch.Text)
                
    
        ' Save table control properties to the session.
        If Not Me.CurrentSortOrder Is Nothing Then
            ' The sort is stored as XML text and parsed back with OrderBy.FromXmlString.
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    
    End Sub

    ' Save data from the Web page to the state.
    Protected  Sub SaveControlsToSession_Ajax()
    
        ' Stored on every Load so the type-ahead request, which runs apart from this page, sees
        ' the current filters.
        Me.SaveToSession("CityFilter_Ajax", Me.CityFilter.SelectedValue)
    
        Me.SaveToSession("CountryFilter_Ajax", Me.CountryFilter.SelectedValue)
    
        Me.SaveToSession("SuppliersSearch_Ajax", Me.SuppliersSearch.Text)
                
        ' A single session key shared by all pages; the CreateWhereClause overload uses it to
        ' build the filter keys.
        HttpContext.Current.Session("AppRelativeVirtualPath")=Me.Page.AppRelativeVirtualPath
        
    End Sub
    
    ' Clear session data. 
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the state.
        
        Me.RemoveFromSession(Me.CityFilter)
        
        Me.RemoveFromSession(Me.CountryFilter)
        
        Me.RemoveFromSession(Me.SuppliersSearch)
    
        ' Clear table properties from state.
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
    
        Me.RemoveFromSession(Me, "DeletedRecordIds")
    
    End Sub

    ' Restore controls from the view state.
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        ' ViewState is loaded after Init, so on postbacks these values replace the sort, page
        ' index and size that Control_Init read from session.
        MyBase.LoadViewState(savedState)
       
        Dim orderByStr As String  = CType(ViewState("SuppliersTableControl_OrderBy"), String )
        
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, True)
        End If
        
        ' SaveViewState stores integers; CType turns them back into text and CInt into numbers.
        Dim pageIndexText As String  = CType(ViewState("Page_Index"), String )
        If pageIndexText IsNot Nothing Then
            Me.PageIndex = CInt(pageIndexText)
        End If

        Dim pageSizeText As String  = CType(ViewState("Page_Size"), String )
        If pageSizeText IsNot Nothing Then
            Me.PageSize = CInt(pageSizeText)
        End If
    
        ' Pending deferred deletions survive postbacks this way until SaveData runs or Refresh
        ' clears them.
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String )
    
    End Sub

    ' Save controls to the view state.
    Protected Overrides Function SaveViewState() As Object
    
        ' Values must go into ViewState before MyBase.SaveViewState, which serializes it.
        If Me.CurrentSortOrder IsNot Nothing Then
            Me.ViewState("SuppliersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
        
        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize
    
        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
    
        Return MyBase.SaveViewState()
    End Function

    ' Generate the event handling functions for pagination events.
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
      
            ' Set PageIndex to the first page.
            Me.PageIndex = 0
            
                    
            ' Setting the DataChanged to true results in page refresh which 
            ' binds the table control with the new data from the database.
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
      
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        ' LoadData turns this into the last page index once TotalPages is known.
        Try
      
            ' Fall in the last page.
            Me.DisplayLastPage = True
                    
            ' Setting the DataChanged to true results in page refresh which 
            ' binds the table control with the new data from the database.
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
      
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        ' There is no upper bound here; LoadData clamps an index past the last page.
        Try
      
            ' Set PageIndex to the next page.
            Me.PageIndex += 1
                        
        
            ' Setting the DataChanged to true results in page refresh which 
            ' binds the table control with the new data from the database.
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
      
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
      
            ' Set to look at the first page.
            Me.DataChanged = True
            
            ' DataChanged is set before parsing, but a parse failure sets ErrorOnPage, which keeps
            ' PreRender from reloading.
            Me.PageSize = Integer.Parse(Me.SuppliersPagination.PageSize.Text)
            
            ' The box shows a 1-based page, so "3" becomes index 2. Out-of-range numbers, "0"
            ' included, are clamped in LoadData.
            Me.PageIndex = Integer.Parse(Me.SuppliersPagination.CurrentPage.Text) - 1
            
                    
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
      
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
      
            ' Set PageIndex to the previous page.
            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                        
        
                ' Setting the DataChanged to true results in page refresh which 
                ' binds the table control with the new data from the database.
                Me.DataChanged = True
            End If
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
      
        End Try
    End Sub
    

    ' End of the generation of event handling functions for pagination events.

    ' Generate the event handling functions for sorting events.
    
    
    ' event handler for LinkButton
    Public Overridable Sub AddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by Address when clicked.

        ' Get previous sorting state for Address .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.Address)
        ' A column not in the current sort replaces the whole sort with that column ascending;
        ' clicking the same column again flips its direction. The other column header handlers
        ' follow the same rule.
        If sd Is Nothing Then
            ' First time sort, so add sort order for Address .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.Address, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by Address , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub CityLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by City when clicked.

        ' Get previous sorting state for City .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.City)
        If sd Is Nothing Then
            ' First time sort, so add sort order for City .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.City, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by City , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub CompanyNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by CompanyName when clicked.

        ' Get previous sorting state for CompanyName .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.CompanyName)
        If sd Is Nothing Then
            ' First time sort, so add sort order for CompanyName .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.CompanyName, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by CompanyName , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub ContactNameLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by ContactName when clicked.

        ' Get previous sorting state for ContactName .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.ContactName)
        If sd Is Nothing Then
            ' First time sort, so add sort order for ContactName .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.ContactName, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by ContactName , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub ContactTitleLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by ContactTitle when clicked.

        ' Get previous sorting state for ContactTitle .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.ContactTitle)
        If sd Is Nothing Then
            ' First time sort, so add sort order for ContactTitle .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.ContactTitle, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by ContactTitle , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub CountryLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by Country when clicked.

        ' Get previous sorting state for Country .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.Country)
        If sd Is Nothing Then
            ' First time sort, so add sort order for Country .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.Country, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by Country , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub FaxLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by Fax when clicked.

        ' Get previous sorting state for Fax .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.Fax)
        If sd Is Nothing Then
            ' First time sort, so add sort order for Fax .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.Fax, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by Fax , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub PhoneLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by Phone when clicked.

        ' Get previous sorting state for Phone .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.Phone)
        If sd Is Nothing Then
            ' First time sort, so add sort order for Phone .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.Phone, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by Phone , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub PostalCodeLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by PostalCode when clicked.

        ' Get previous sorting state for PostalCode .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.PostalCode)
        If sd Is Nothing Then
            ' First time sort, so add sort order for PostalCode .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.PostalCode, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by PostalCode , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    
    ' event handler for LinkButton
    Public Overridable Sub RegionLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Sorts by Region when clicked.

        ' Get previous sorting state for Region .
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(SuppliersTable.Region)
        If sd Is Nothing Then
            ' First time sort, so add sort order for Region .
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(SuppliersTable.Region, OrderByItem.OrderDir.Asc)
        Else 
            ' Previously sorted by Region , so just reverse.
            sd.Reverse()
        End If
        
        
        ' Setting the DataChanged to true results in page refresh which 
        ' binds the table control with the new data from the database.
            Me.DataChanged = True
        
    End Sub
    

    ' End of the generation of event handling functions for sorting events.

    ' Generate the event handling functions for button events.
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction()
            ' A page refresh resubmits the same postback; this check keeps it from deleting again.
            If Not Me.Page.IsPageRefresh Then
                    
                ' Deletes at once, inside this transaction. It throws when no row is checked,
                ' which shows up as an alert and a rollback.
                Me.DeleteSelectedRecords(False)
            End If
            
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        ' {PK} is replaced with values from the checked row by EvaluateExpressions. With no
        ' checked row it throws, the error is reported, and the redirect is skipped.
        Dim url As String = "../Suppliers/EditSuppliers.aspx?Suppliers={PK}"
        
        ' The redirect URL is set on the Properties, Bindings.
        
        Dim isValidated As Boolean = True
        Dim errorMessage As String = Nothing
        Dim DestName As String = Nothing
        Dim DestValue As String = Nothing
        Dim DestName2 As String = Nothing
        Try
            DbUtils.StartTransaction()
            
            ' For a master-detail relationship add the primary key of the currently
            ' selected record in the master table to the url.  This is done by extracting
            ' the values from the currently selected row and using these values to
            ' evaluate the expressions in the URL.
            
            url = Me.ModifyRedirectUrl(url,"",False)
            ' The URL is evaluated first by this control and then by the page.
            url = Me.Page.ModifyRedirectUrl(url,"",False)
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            isValidated = False
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
            
        ' The redirect happens only after the transaction has been ended in Finally.
        If isValidated Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
           
        ElseIf errorMessage IsNot Nothing AndAlso Not isValidated Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
        End If
        
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction()
                
            Dim wc As WhereClause = Me.CreateWhereClause
            Dim orderBy As OrderBy = Nothing

            ' Call OrderBy() to determine the order-by clause
            orderBy = Me.CreateOrderBy()
    
            Dim widths() As BaseColumn = New BaseColumn(){SuppliersTable.CompanyName, SuppliersTable.ContactName, SuppliersTable.ContactTitle, SuppliersTable.Address, SuppliersTable.City, SuppliersTable.Region, SuppliersTable.PostalCode, SuppliersTable.Country, SuppliersTable.Phone, SuppliersTable.Fax, SuppliersTable.HomePage, Nothing}

            ' The export is given the table's filter and sort but no page index or size.
            Dim exportDataToCSV As ExportDataToCSV = New ExportDataToCSV(SuppliersTable.Instance, wc, orderBy, widths)
            exportDataToCSV.Export(Me.Page.Response)
            
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction()
            
            Dim wc As WhereClause = Me.CreateWhereClause
            Dim orderBy As OrderBy = Nothing

            ' Call OrderBy() to determine the order-by clause
            orderBy = Me.CreateOrderBy()
    
            ' Same column order as the CSV export.
            Dim exportDataToExcel As ExportDataToExcel = New ExportDataToExcel(SuppliersTable.Instance, wc, orderBy)
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.CompanyName, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.ContactName, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.ContactTitle, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.Address, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.City, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.Region, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.PostalCode, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.Country, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.Phone, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.Fax, "Default"))
            exportDataToExcel.AddColumn(New ExcelColumn(SuppliersTable.HomePage, "Default"))
            exportDataToExcel.Export(Me.Page.Response)
            
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            ' The client script set in Control_Load returns false, so the browser normally does
            ' not post this click.
            DbUtils.StartTransaction()
            
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction()
      
            Dim rpt As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
            rpt.SpecificReportFileName = Me.Page.Server.MapPath("ShowSuppliersTable.SuppliersPDFButton.report")
            rpt.Title = "Suppliers"

            rpt.AddColumn(SuppliersTable.CompanyName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CompanyName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            rpt.AddColumn(SuppliersTable.ContactName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactName}", ReportTools.Shared.ReportEnum.Align.Left, 24)
            rpt.AddColumn(SuppliersTable.ContactTitle.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactTitle}", ReportTools.Shared.ReportEnum.Align.Left, 24)
            rpt.AddColumn(SuppliersTable.Address.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Address}", ReportTools.Shared.ReportEnum.Align.Left, 30)
            rpt.AddColumn(SuppliersTable.City.Name, ReportTools.Shared.ReportEnum.Align.Left, "${City}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.Region.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Region}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.PostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${PostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.Country.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Country}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Phone}", ReportTools.Shared.ReportEnum.Align.Left, 19)
            rpt.AddColumn(SuppliersTable.Fax.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Fax}", ReportTools.Shared.ReportEnum.Align.Left, 19)
            rpt.AddColumn(SuppliersTable.HomePage.Name, ReportTools.Shared.ReportEnum.Align.Left, "${HomePage}", ReportTools.Shared.ReportEnum.Align.Left, 30)
        
            ' Records are read 5000 per call, and currentIndex is a page number. 12,000 rows
            ' arrive as pages 0, 1 and 2, with 5000, 5000 and 2000 rows.
            Dim PageSize As Integer = 5000
            Dim itemsProcessed As Integer = 0
            rpt.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            rpt.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)

            Dim wc As WhereClause = Me.CreateWhereClause
            Dim orderBy As OrderBy = Me.CreateOrderBy()
            
            Dim currentIndex As Integer = 0
            Dim totalItems As Integer = BaseSuppliersTable.GetRecordCount(wc)
        
            Dim columns As ColumnList = BaseSuppliersTable.GetColumnList()
            Dim list As SuppliersRecord() = Nothing
            
            Do 
                list = BaseSuppliersTable.GetRecords(wc, orderBy, currentIndex, PageSize)
                ' When RunQuery is False, no rows are written and the loop ends, giving an empty
                ' report.
                If list IsNot Nothing AndAlso list.Length > 0 AndAlso wc.RunQuery Then
                    Dim rec As SuppliersRecord
                    For Each rec In list
                        rpt.AddData("${CompanyName}", rec.Format(SuppliersTable.CompanyName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${ContactName}", rec.Format(SuppliersTable.ContactName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${ContactTitle}", rec.Format(SuppliersTable.ContactTitle), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Address}", rec.Format(SuppliersTable.Address), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${City}", rec.Format(SuppliersTable.City), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Region}", rec.Format(SuppliersTable.Region), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${PostalCode}", rec.Format(SuppliersTable.PostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Country}", rec.Format(SuppliersTable.Country), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Phone}", rec.Format(SuppliersTable.Phone), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Fax}", rec.Format(SuppliersTable.Fax), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${HomePage}", rec.Format(SuppliersTable.HomePage), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.WriteRow()
                    Next 
                    currentIndex += 1
                    itemsProcessed += list.Length
                End If
            Loop While list IsNot Nothing AndAlso itemsProcessed < totalItems AndAlso wc.RunQuery
            rpt.Close()
            ' ReportInByteArray is read only after Close has finished the report.
            NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, rpt.Title & ".pdf", rpt.ReportInByteArray, 0, True)
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
      
          	Dim recordControl1 As ProductsTableControl
          	  			  
            recordControl1 = CType(Me.Page.FindControlRecursively("ProductsTableControl"), ProductsTableControl)
  
            ' Both tables are marked for reload and their pending deletions dropped, so PreRender
            ' rereads them from the database.
            recordControl1.ResetData = True
            recordControl1.RemoveFromSession(recordControl1, "DeletedRecordIds")
            recordControl1.DeletedRecordIds = Nothing
    
            Dim recordControl2 As SuppliersTableControl
          	  
            recordControl2 = CType(Me.Page.FindControlRecursively("SuppliersTableControl"), SuppliersTableControl)
  
            recordControl2.ResetData = True
            recordControl2.RemoveFromSession(recordControl2, "DeletedRecordIds")
            recordControl2.DeletedRecordIds = Nothing
    
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
      
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
      
            ' Unlike ResetControl, PageIndex is kept; LoadData clamps it if the cleared filters
            ' give fewer pages.
            Me.CityFilter.ClearSelection()
            Me.CountryFilter.ClearSelection()
            Me.SuppliersSearch.Text = ""
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
      
        End Try
    End Sub
    
    ' event handler for ImageButton
    Public Overridable Sub SuppliersWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction()
      
            Dim rpt As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
            rpt.SpecificReportFileName = Me.Page.Server.MapPath("ShowSuppliersTable.SuppliersWordButton.word")
            rpt.Title = "Suppliers"

            rpt.AddColumn(SuppliersTable.CompanyName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CompanyName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            rpt.AddColumn(SuppliersTable.ContactName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactName}", ReportTools.Shared.ReportEnum.Align.Left, 24)
            rpt.AddColumn(SuppliersTable.ContactTitle.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ContactTitle}", ReportTools.Shared.ReportEnum.Align.Left, 24)
            rpt.AddColumn(SuppliersTable.Address.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Address}", ReportTools.Shared.ReportEnum.Align.Left, 30)
            rpt.AddColumn(SuppliersTable.City.Name, ReportTools.Shared.ReportEnum.Align.Left, "${City}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.Region.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Region}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.PostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${PostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.Country.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Country}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            rpt.AddColumn(SuppliersTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Phone}", ReportTools.Shared.ReportEnum.Align.Left, 19)
            rpt.AddColumn(SuppliersTable.Fax.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Fax}", ReportTools.Shared.ReportEnum.Align.Left, 19)
            rpt.AddColumn(SuppliersTable.HomePage.Name, ReportTools.Shared.ReportEnum.Align.Left, "${HomePage}", ReportTools.Shared.ReportEnum.Align.Left, 30)
        
            Dim wc As WhereClause = Me.CreateWhereClause
            Dim orderBy As OrderBy = Me.CreateOrderBy()
            
            ' Same batching as the PDF export: pages of 5000, with currentIndex counting pages.
            Dim batchSize As Integer = 5000
            Dim currentIndex As Integer = 0
            Dim itemsProcessed As Integer = 0
            Dim totalItems As Integer = BaseSuppliersTable.GetRecordCount(wc)
            rpt.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            rpt.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
        
            Dim columns As ColumnList = BaseSuppliersTable.GetColumnList()
            Dim list As SuppliersRecord() = Nothing
            
            Do 
                list = BaseSuppliersTable.GetRecords(wc, orderBy, currentIndex, batchSize)
                If list IsNot Nothing AndAlso list.Length > 0 AndAlso wc.RunQuery Then
                    Dim rec As SuppliersRecord
                    For Each rec In list
                        rpt.AddData("${CompanyName}", rec.Format(SuppliersTable.CompanyName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${ContactName}", rec.Format(SuppliersTable.ContactName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${ContactTitle}", rec.Format(SuppliersTable.ContactTitle), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Address}", rec.Format(SuppliersTable.Address), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${City}", rec.Format(SuppliersTable.City), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Region}", rec.Format(SuppliersTable.Region), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${PostalCode}", rec.Format(SuppliersTable.PostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Country}", rec.Format(SuppliersTable.Country), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Phone}", rec.Format(SuppliersTable.Phone), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${Fax}", rec.Format(SuppliersTable.Fax), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.AddData("${HomePage}", rec.Format(SuppliersTable.HomePage), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        rpt.WriteRow()
                    Next 
                    currentIndex += 1
                    itemsProcessed += list.Length
                End If
            Loop While list IsNot Nothing AndAlso itemsProcessed < totalItems AndAlso wc.RunQuery
            rpt.save()
            ' ReportInByteArray is read only after save has finished the document.
            NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, rpt.Title & ".doc", rpt.ReportInByteArray, 0, True)
            
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
    

    ' End of the generation of event handling functions for button events.

    ' Generate the event handling functions for filter and search events.
  
    ' event handler for ImageButton
    Public Overridable Sub SuppliersSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
          
            ' The search itself happens in PreRender, where CreateWhereClause reads the box.
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          
        End Try
    End Sub
        
      
    ' event handler for FieldFilter
    Protected Overridable Sub CityFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' The new selection is read by CreateWhereClause when PreRender reloads.
        Me.DataChanged = True
    End Sub
    
      
    ' event handler for FieldFilter
    Protected Overridable Sub CountryFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Me.DataChanged = True
    End Sub
    


    ' End of the generation of event handling functions for filter/search events.
    
    Protected Overridable Sub PopulateCityFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
    
        ' Items are rebuilt from the database on each bind, with an All entry of value "--ANY--"
        ' first.
        Me.CityFilter.Items.Clear()
        Dim values As String() 
        Dim item As String
        Dim itemAdded As ListItem
        Dim wc As WhereClause = Me.CreateWhereClause_CityFilter()
        
        ' Order the list of items returned to the filter in ascending order.
        Dim orderBy As New OrderBy(False, True)
        orderBy.Add(SuppliersTable.City, OrderByItem.OrderDir.Asc)
    
        Me.CityFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))

        ' At most maxItems distinct values, in ascending order.
        values = BaseSuppliersTable.GetValues(SuppliersTable.City, wc, orderBy, maxItems)
        
        Dim displayValue As String
        
        For Each item In values
            If SuppliersTable.City.IsColumnValueTypeBoolean Then
                displayValue = item
            Else
                displayValue = SuppliersTable.City.Format(item)
            End If
            ' The item text is formatted for display, while the value keeps the raw stored text,
            ' which CreateWhereClause compares with EqualsTo.
            itemAdded = New ListItem(displayValue, item)
            Me.CityFilter.Items.Add(itemAdded)
        Next
        ' Select the corresponding filter popup value.
        
        MiscUtils.SetSelectedValue(Me.CityFilter, selectedValue)
    End Sub
    
    ''' <summary>
    ''' Same rules as PopulateCityFilter, applied to Country.
    ''' </summary>
    Protected Overridable Sub PopulateCountryFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
    
        Me.CountryFilter.Items.Clear()
        Dim values As String() 
        Dim item As String
        Dim itemAdded As ListItem
        Dim wc As WhereClause = Me.CreateWhereClause_CountryFilter()
        
        ' Order the list of items returned to the filter in ascending order.
        Dim orderBy As New OrderBy(False, True)
        orderBy.Add(SuppliersTable.Country, OrderByItem.OrderDir.Asc)
    
        Me.CountryFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))

        values = BaseSuppliersTable.GetValues(SuppliersTable.Country, wc, orderBy, maxItems)
        
        Dim displayValue As String
        
        For Each item In values
            If SuppliersTable.Country.IsColumnValueTypeBoolean Then
                displayValue = item
            Else
                displayValue = SuppliersTable.Country.Format(item)
            End If
            itemAdded = New ListItem(displayValue, item)
            Me.CountryFilter.Items.Add(itemAdded)
        Next
        ' Select the corresponding filter popup value.
        
        MiscUtils.SetSelectedValue(Me.CountryFilter, selectedValue)
    End Sub
    
      
    ' Get the filters' data for CityFilter
    Public Overridable Sub SetCityFilter() 
        
        ' Setup CityFilter. 
        Me.PopulateCityFilter(MiscUtils.GetSelectedValue(Me.CityFilter, Me.GetFromSession(Me.CityFilter)), 500)		
      
    End Sub
    
      
    ' Get the filters' data for CountryFilter
    Public Overridable Sub SetCountryFilter() 
        
        ' Setup CountryFilter. 
        Me.PopulateCountryFilter(MiscUtils.GetSelectedValue(Me.CountryFilter, Me.GetFromSession(Me.CountryFilter)), 500)		
      
    End Sub
    
    ' Get the search data.
    Public Overridable Sub SetSuppliersSearch() 
        
    End Sub
  
    Public Overridable Sub SetCityLabel() 
    
    End Sub
    
    Public Overridable Sub SetCityLabel1() 
        
    End Sub
    
    Public Overridable Sub SetCompanyNameLabel1() 
        
    End Sub
    
    Public Overridable Sub SetAddressLabel() 
        
    End Sub
    
    Public Overridable Sub SetContactNameLabel() 
        
    End Sub
    
    Public Overridable Sub SetContactTitleLabel() 
        
    End Sub
    
    Public Overridable Sub SetCountryLabel() 
        
    End Sub
    
    Public Overridable Sub SetCountryLabel1() 
        
    End Sub
    
    Public Overridable Sub SetFaxLabel() 
        
    End Sub
    
    Public Overridable Sub SetHomePageLabel() 
        
    End Sub
    
    Public Overridable Sub SetPhoneLabel() 
        
    End Sub
    
    Public Overridable Sub SetPostalCodeLabel1() 
        
    End Sub
    
    Public Overridable Sub SetRegionLabel() 
        
    End Sub
    

    ''' <summary>
    ''' Throws InvalidCastException if the control is hosted on a page not derived from
    ''' BaseApplicationPage.
    ''' </summary>
    Public ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
    

    ' Generate the event handling functions for others.
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Acts only when the URL has parameters for this control. The first checked row supplies the
    ''' values, and a URL containing "{" with no checked row throws Err:NoRecSelected.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal  bEncrypt As Boolean) As String
      ' check if the URL contains expressions and evaluate it if it does.
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As SuppliersTableControlRow = Me.GetSelectedRecordControl
        If recCtl Is Nothing AndAlso url.IndexOf("{") >=0 Then
          ' Localization.
            Throw new Exception(Page.GetResourceValue("Err:NoRecSelected","ValraNix"))
        End If
      
        Dim rec As SuppliersRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If      
      Return url      
    End Function

    ''' <summary>
    ''' Returns -1 when no row is checked. The position counts all repeater rows, hidden ones
    ''' included.
    ''' </summary>
    Public Overridable Function GetSelectedRecordIndex() As Integer
      Dim counter, retVal As Integer
      counter = 0
      retVal = -1
      Dim recControl As SuppliersTableControlRow
      For Each recControl In Me.GetRecordControls()
            
        If recControl.SuppliersRecordRowSelection.Checked Then
          retVal = counter
          Exit For
        End If
      
        counter = counter + 1
      Next
      Return retVal
    End Function

    ''' <summary>
    ''' With several rows checked, the first in repeater order is used.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As SuppliersTableControlRow
      Dim selectedList() As SuppliersTableControlRow = Me.GetSelectedRecordControls()
      If selectedList.Length = 0 Then
        Return Nothing
      End If
      Return selectedList(0)
      
    End Function

    Public Overridable Function GetSelectedRecordControls() As SuppliersTableControlRow()
    
      Dim selectedList As ArrayList = New ArrayList(25)
      Dim recControl As SuppliersTableControlRow
      For Each recControl In Me.GetRecordControls()
          
        If recControl.SuppliersRecordRowSelection.Checked Then
          selectedList.Add(recControl)
        End If
                
      Next
      Return CType(selectedList.ToArray(GetType(SuppliersTableControlRow)), SuppliersTableControlRow())
      
    End Function

    ''' <summary>
    ''' Deferred: rows are hidden and unchecked, and existing ones are queued in DeletedRecordIds
    ''' for SaveData, while new rows are only hidden. Otherwise each row is deleted now and the
    ''' table is marked for reload.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
      
      Dim recList() As SuppliersTableControlRow = Me.GetSelectedRecordControls()
      If recList.Length = 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
      End If
      
      Dim recCtl As SuppliersTableControlRow
      For Each recCtl In recList
        If deferDeletion Then
          If Not recCtl.IsNewRecord Then
            
            Me.AddToDeletedRecordIds(recCtl)
            
          End If
          recCtl.Visible = False
        
          recCtl.SuppliersRecordRowSelection.Checked = False
        
        Else
        
          recCtl.Delete()
          
          ' Setting the DataChanged to true results in page refresh which 
            ' binds the table control with the new data from the database.
          Me.DataChanged = True
          Me.ResetData = True
        End If
      Next
    End Sub

    Public Function GetRecordControls() As SuppliersTableControlRow()
      
      
      Dim recList As ArrayList = New ArrayList()
      Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("SuppliersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      ' Callers in this class loop over the result directly, so the repeater must exist when they
      ' run.
      If rep Is Nothing Then
        Return Nothing 
      End If
      Dim repItem As System.Web.UI.WebControls.RepeaterItem
      For Each repItem In rep.Items
        Dim recControl As SuppliersTableControlRow = CType(repItem.FindControl("SuppliersTableControlRow"), SuppliersTableControlRow)
       
        
        recList.Add(recControl)
      Next
      Return CType(recList.ToArray(GetType(SuppliersTableControlRow)), SuppliersTableControlRow())
    End Function
    
    ''' <summary>
    ''' Rebuilds unsaved new rows from their inputs so they survive the reload, then puts
    ''' AddNewRecord blank rows in front. With AddNewRecord 2 and one typed new row, the list starts
    ''' blank, blank, typed, followed by the database rows. The rebuild is skipped when ResetData is
    ''' set, which discards typed new rows.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
    
      Dim newRecordList As ArrayList = New ArrayList()
      Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()
      
      ' Loop though all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("SuppliersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then
          Return
        End If
        
        
        Dim repItem As System.Web.UI.WebControls.RepeaterItem
        
        For Each repItem In rep.Items
          ' Loop through all rows in the table, set its DataSource and call DataBind().
          Dim recControl As SuppliersTableControlRow = DirectCast(repItem.FindControl("SuppliersTableControlRow"), SuppliersTableControlRow)
  
          If recControl.Visible AndAlso recControl.IsNewRecord() Then
  
            Dim rec As SuppliersRecord = New SuppliersRecord()
    
            ' Empty boxes are not parsed, so the record keeps its default for that field.
            If recControl.Address.Text <> "" Then
              rec.Parse(recControl.Address.Text, SuppliersTable.Address)
            End If
            If recControl.City.Text <> "" Then
              rec.Parse(recControl.City.Text, SuppliersTable.City)
            End If
            If recControl.CompanyName.Text <> "" Then
              rec.Parse(recControl.CompanyName.Text, SuppliersTable.CompanyName)
            End If
            If recControl.ContactName.Text <> "" Then
              rec.Parse(recControl.ContactName.Text, SuppliersTable.ContactName)
            End If
            If recControl.ContactTitle.Text <> "" Then
              rec.Parse(recControl.ContactTitle.Text, SuppliersTable.ContactTitle)
            End If
            If recControl.Country.Text <> "" Then
              rec.Parse(recControl.Country.Text, SuppliersTable.Country)
            End If
            If recControl.Fax.Text <> "" Then
              rec.Parse(recControl.Fax.Text, SuppliersTable.Fax)
            End If
            If recControl.HomePage.Text <> "" Then
              rec.Parse(recControl.HomePage.Text, SuppliersTable.HomePage)
            End If
            If recControl.Phone.Text <> "" Then
              rec.Parse(recControl.Phone.Text, SuppliersTable.Phone)
            End If
            If recControl.PostalCode.Text <> "" Then
              rec.Parse(recControl.PostalCode.Text, SuppliersTable.PostalCode)
            End If
            If recControl.Region.Text <> "" Then
              rec.Parse(recControl.Region.Text, SuppliersTable.Region)
            End If
            newUIDataList.Add(recControl.PreservedUIData())
            
            newRecordList.Add(rec)
          End If
        Next
      
        End If
      
      
      ' Add any new record to the list.
      Dim index As Integer = 0
      For index = 1 To Me.AddNewRecord
        newRecordList.Insert(0, New SuppliersRecord())
        newUIDataList.Insert(0, New Hashtable())
      Next
      ' The request is consumed, so the next load adds no further rows.
      Me.AddNewRecord = 0

      ' Finally, add any new records to the DataSource.
      If newRecordList.Count > 0 Then
        ' DataSource must already be set; LoadData assigns it before calling here.
        Dim finalList As ArrayList = New ArrayList(Me.DataSource)
        finalList.InsertRange(0, newRecordList)
        
        Me.DataSource = DirectCast(finalList.ToArray(GetType(SuppliersRecord)), SuppliersRecord())
      End If
      
      ' Add the existing UI data
      If newUIDataList.Count > 0 Then
        ' Inserted at the same positions as the records, which keeps UIData aligned with
        ' DataSource.
        Me.UIData.InsertRange(0,newUIDataList)
        
      End If
    End Sub

    Public Sub AddToDeletedRecordIds(ByVal rec As SuppliersTableControlRow)
      If rec.IsNewRecord() Then
        ' New rows have no database record to delete.
        Return
      End If

      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
        Me.DeletedRecordIds &= ","
      End If

      ' Ids are kept as "[12],[40]"; the brackets make a lookup for "[12]" miss "[123]".
      Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As SuppliersTableControlRow) As Boolean
      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
        Return False
      End If

      Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    ' Create a property to hold list of all deleted record Ids
    Public Property DeletedRecordIds() As String
      Get
        Return Me._DeletedRecordIds
      End Get
      Set(ByVal value As String)
        Me._DeletedRecordIds = value
      End Set
    End Property
    Private _DeletedRecordIds As String

    ' Create a property to hold the preserved UI data of the rows.
    Public Property UIData() As System.Collections.Generic.List(Of Hashtable)
      Get
        Return Me._UIData
      End Get
      Set(ByVal value As System.Collections.Generic.List(Of Hashtable))
        Me._UIData = value
      End Set
    End Property
    Private _UIData As New System.Collections.Generic.List(Of Hashtable)()
    


    ' Create a property to hold the page size.
    Public Property PageSize() As Int32
      Get
        Return Me._PageSize
      End Get
      Set(ByVal value As Int32)
        Me._PageSize = value
      End Set
    End Property
    Private _PageSize As Int32

    ' Create a property to hold the current page index.
    Public Property PageIndex() As Int32
      Get
        Return Me._PageIndex
      End Get
      Set(ByVal value As Int32)
        Me._PageIndex = value
      End Set
    End Property
    Private _PageIndex As Int32

  
    Public Property TotalRecords() As Int32
      Get
        Return Me._TotalRecords
      End Get
      Set(ByVal value As Int32)
        ' With PageSize 10, 23 records give Ceiling(2.3) = 3 pages and 0 records give 0. With
        ' PageSize 0 or less, TotalPages keeps its old value, so PageSize must be set before
        ' TotalRecords.
        If Me.PageSize > 0 Then
          Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
        End If
        Me._TotalRecords = value
      End Set
    End Property
    Private _TotalRecords As Int32


    Public Property TotalPages() As Int32
      Get
        Return Me._TotalPages
      End Get
      Set(ByVal value As Int32)
        Me._TotalPages = value
      End Set
    End Property
    Private _TotalPages As Int32

    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property
    Private _DisplayLastPage As Boolean

    Private _DataChanged As Boolean = False
    Public Property DataChanged() As Boolean
      Get
        Return Me._DataChanged
      End Get
      Set(ByVal Value As Boolean)
        Me._DataChanged = Value
      End Set
    End Property

    Private _ResetData As Boolean = False
    Public Property ResetData() As Boolean
      Get
        Return Me._ResetData
      End Get
      Set(ByVal Value As Boolean)
        Me._ResetData = Value
      End Set
    End Property

    Private _AddNewRecord As Integer = 0
    ''' <summary>
    ''' Number of blank rows to add on the next load; AddNewRecords resets it to 0.
    ''' </summary>
    Public Property AddNewRecord() As Integer
      Get
        Return Me._AddNewRecord
      End Get
      Set(ByVal Value As Integer)
        Me._AddNewRecord = Value
      End Set
    End Property

    Private _CurrentSortOrder As OrderBy = Nothing
    Public Property CurrentSortOrder() As OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set(ByVal Value As OrderBy)
        Me._CurrentSortOrder = Value
      End Set
    End Property

    Private _DataSource() As SuppliersRecord = Nothing
    Public Property DataSource() As SuppliersRecord ()
      Get
        Return Me._DataSource
      End Get
      Set(ByVal Value As SuppliersRecord())
        Me._DataSource = Value
      End Set
    End Property
#Region "Helper Properties"
    
    ''' <summary>
    ''' Each of these accessors searches the control tree on every call and returns Nothing if the
    ''' control is absent.
    ''' </summary>
    Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
    
    Public ReadOnly Property CityFilter() As System.Web.UI.WebControls.DropDownList
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityFilter"), System.Web.UI.WebControls.DropDownList)
    End Get
    End Property
  
    Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
    
    Public ReadOnly Property CityLabel1() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel1"), System.Web.UI.WebControls.Literal)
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
    
    Public ReadOnly Property FaxLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
    
    Public ReadOnly Property HomePageLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePageLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    
    Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
    
    Public ReadOnly Property PostalCodeLabel1() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel1"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
    
    Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
  
    Public ReadOnly Property SuppliersDeleteButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersDeleteButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
  
    Public ReadOnly Property SuppliersEditButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersEditButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
  
    Public ReadOnly Property SuppliersExportCSVButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersExportCSVButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
  
    Public ReadOnly Property SuppliersExportExcelButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersExportExcelButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
  
    Public ReadOnly Property SuppliersImportButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersImportButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
  
    Public ReadOnly property SuppliersPagination() As ValraNix.UI.IPagination
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersPagination"), ValraNix.UI.IPagination)
      End Get
    End Property
    
    Public ReadOnly Property SuppliersPDFButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersPDFButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
  
    Public ReadOnly Property SuppliersRefreshButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersRefreshButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
  
    Public ReadOnly Property SuppliersResetButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersResetButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    
    Public ReadOnly Property SuppliersSearch() As System.Web.UI.WebControls.TextBox
    	Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersSearch"), System.Web.UI.WebControls.TextBox)
    	End Get
    End Property
    
    Public ReadOnly Property SuppliersSearchButton() As ValraNix.UI.IThemeButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersSearchButton"), ValraNix.UI.IThemeButton)
      End Get
    End Property
    
    Public ReadOnly Property SuppliersTitle() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersTitle"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    
    Public ReadOnly Property SuppliersToggleAll() As System.Web.UI.WebControls.CheckBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersToggleAll"), System.Web.UI.WebControls.CheckBox)
      End Get
    End Property
    
    Public ReadOnly Property SuppliersWordButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersWordButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

#End Region

End Class

End Namespace
