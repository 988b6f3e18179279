Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business
Imports Ciloci.Flee

Namespace Controls.SearchEditEmployees

''' <summary>
''' Record-editing panel for one employee at a time. The filters and search box narrow a query,
''' LoadData picks one matching record by PageIndex, DataBind pushes its fields into the controls,
''' and SaveData reads them back and saves them. Filter values are carried between pages through
''' session entries and between postbacks through view state. After its own record is handled, the
''' panel also loads and saves two table controls found elsewhere on the page. Most members are
''' Overridable, so a derived class can change one step without copying the rest.
''' </summary>
Public Class BaseEmployeesRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Runs late in the page cycle, after every click handler has had a chance to set
        ''' DataChanged or ResetData, so the reload here reflects the outcome of the current
        ''' request. The whole reload runs inside one database transaction, and the Finally block
        ''' ends it even when LoadData or DataBind throws.
        ''' </summary>
        Protected Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            
            Try
        
                DbUtils.StartTransaction
                
                ' Registered on every request, before any data work, so the save button always
                ' posts the whole page; see RegisterPostback.
                Me.RegisterPostback
                
        
                ' A reload happens only when it is needed. An error recorded by a handler
                ' suppresses it, so the user's unsaved input stays on screen. A page refresh, a
                ' handler that changed data, or an explicit reset forces it. On a plain postback
                ' with none of these flags, the controls keep the values restored from view state
                ' and the posted form.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    
                    Me.LoadData
                    Me.DataBind
                    
                End If
                
            Catch ex As Exception
                ' Errors are shown to the user as a browser alert instead of propagating, so a
                ' failed query still leaves the page rendered with whatever the controls already
                ' hold.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
        
        ''' <summary>
        ''' Persists the filter state under keys tied to each control. Control_Init restores it on
        ''' the next non-postback request of this control and then removes it through
        ''' ClearControlsFromSession.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            
            ' Save filter controls to values to session.
            
            Me.SaveToSession(Me.EmployeesSearch, Me.EmployeesSearch.Text)
            
            Me.SaveToSession(Me.HireDateFromFilter, Me.HireDateFromFilter.Text)
            
            Me.SaveToSession(Me.HireDateToFilter, Me.HireDateToFilter.Text)
            
            ' The multi-select list is flattened into one string with a comma before every value,
            ' so selected values 2 and 5 become ",2,5". The leading empty element this produces is
            ' expected and is skipped by the readers in Control_Init and the four-argument
            ' CreateWhereClause. An empty selection stores an empty string.
            Dim selectedVals As ArrayList = MiscUtils.GetSelectedValueList(Me.ReportsToFilter, Nothing)
            Dim strselected As String = ""
            Dim val As String
            If Not selectedVals Is Nothing Then
                For Each val In selectedVals
                    strselected = strselected + "," + val
                Next
            End If    
            Me.SaveToSession(Me.ReportsToFilter, strselected)
            
            ' The sort order is saved as XML so OrderBy.FromXmlString can rebuild it in
            ' Control_Init; when no order exists, nothing is stored and Control_Init falls back to
            ' the default order.
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            ' PageIndex is saved unconditionally, so the next non-postback request reopens at the
            ' same record position.
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        End Sub

        ''' <summary>
        ''' Publishes the current filter values under fixed suffixed keys on every load. The
        ''' four-argument CreateWhereClause, used by autocomplete, reads them back under keys built
        ''' from the session ID, the page path stored at the end of this method, and these same
        ''' suffixes. Those lookups therefore see the filters that were current when this page last
        ''' loaded.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            
            Me.SaveToSession("EmployeesSearch_Ajax", Me.EmployeesSearch.Text)
            
            Me.SaveToSession("HireDateFromFilter_Ajax", Me.HireDateFromFilter.Text)
            
            Me.SaveToSession("HireDateToFilter_Ajax", Me.HireDateToFilter.Text)
            
            ' Uses the same comma-prefixed format as SaveControlsToSession, for example ",2,5",
            ' which the four-argument CreateWhereClause splits and filters by.
            Dim selectedVals As ArrayList = MiscUtils.GetSelectedValueList(Me.ReportsToFilter, Nothing)
            Dim strselected As String = ""
            Dim val As String
            If Not selectedVals Is Nothing Then
                For Each val In selectedVals
                    strselected = strselected + "," + val
                Next
            End If    
            Me.SaveToSession("ReportsToFilter_Ajax", strselected)
            
            ' Stored in the shared session because the four-argument CreateWhereClause has no page
            ' of its own from which to rebuild the per-page key names.
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub
        
        ''' <summary>
        ''' Called at the end of Control_Init, so session-held filters are consumed once. They
        ''' restore the controls on the first request after being saved and are not reapplied
        ''' afterwards.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession
            
            ' Clear filter controls values from the session.
            Me.RemoveFromSession(Me.EmployeesSearch)
            Me.RemoveFromSession(Me.HireDateFromFilter)
            Me.RemoveFromSession(Me.HireDateToFilter)
            Me.RemoveFromSession(Me.ReportsToFilter)
            
            
            ' Only the page index and the four filter entries are removed here; the sort order
            ' entry stays in session.
            Me.RemoveFromSession(Me, "Page_Index")
            
        End Sub
        
        ''' <summary>
        ''' On a postback this runs after Control_Init, so the page index and sort order taken from
        ''' view state replace whatever Control_Init read from session.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            Dim isNewRecordStr As String = CType(ViewState("IsNewRecord"), String)
            ' Only a non-blank stored string is parsed. SaveViewState writes the flag as "True" or
            ' "False", which Boolean.Parse accepts.
            If Not isNewRecordStr Is Nothing AndAlso isNewRecordStr.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
            End If
            
            
            ' SaveViewState stores the index as an Integer; the VB conversions here turn the boxed
            ' value into a string and then back into an Integer.
            Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
            If Not pageIndexStr Is Nothing Then
                Me.PageIndex = CType(pageIndexStr, Integer)
            End If
            Dim orderByStr As String = CType(ViewState("EmployeesRecordControl_OrderBy"), String)
            
            ' With no saved order, the sort falls back to a new default OrderBy, the same default
            ' that Control_Init uses.
            If Not orderByStr Is Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, True)
            End If
            
        End Sub
        
        ''' <summary>
        ''' Captures the record state, page position and sort order before the base class serializes
        ''' view state, so LoadViewState can read the same keys on the next postback.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            
            ViewState("Page_Index") = Me.PageIndex
              
            ' Skipped when no sort order exists; LoadViewState then builds the default order.
            If Me.CurrentSortOrder IsNot Nothing
                ViewState("EmployeesRecordControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            Return MyBase.SaveViewState
        End Function

    
        ''' <summary>
        ''' Runs before view state is loaded. On a first request it restores filter text and
        ''' selections from session. On every request it restores sort order and page index, which
        ''' LoadViewState overrides on postbacks. It then clears the session copies.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
            ' Setup the filter and search events.
            
            AddHandler Me.ReportsToFilter.SelectedIndexChanged, AddressOf ReportsToFilter_SelectedIndexChanged
            
            Dim   EmployeesSearch_Text As String 
              
            ' Restores only on the first request. On a postback the text box already holds the
            ' posted value, which must not be overwritten with the older session copy.
            If Not Me.Page.IsPostBack Then
                
                EmployeesSearch_Text = ""
            
                If Me.InSession(Me.EmployeesSearch) Then
                    EmployeesSearch_Text = Me.GetFromSession(Me.EmployeesSearch)
                End If
                
                ' A blank session value leaves the control's markup default in place instead of
                ' clearing it.
                If EmployeesSearch_Text <> ""  Then
                   Me.EmployeesSearch.Text = EmployeesSearch_Text
                End If
                
            End If
            
            Dim   HireDateFromFilter_Text As String 
              
            ' Same first-request restore as the search box, applied to the lower hire date bound.
            If Not Me.Page.IsPostBack Then
                
                HireDateFromFilter_Text = ""
            
                If Me.InSession(Me.HireDateFromFilter) Then
                    HireDateFromFilter_Text = Me.GetFromSession(Me.HireDateFromFilter)
                End If
                
                If HireDateFromFilter_Text <> ""  Then
                   Me.HireDateFromFilter.Text = HireDateFromFilter_Text
                End If
                
            End If
            
            Dim   HireDateToFilter_Text As String 
              
            ' Same first-request restore, applied to the upper hire date bound.
            If Not Me.Page.IsPostBack Then
                
                HireDateToFilter_Text = ""
            
                If Me.InSession(Me.HireDateToFilter) Then
                    HireDateToFilter_Text = Me.GetFromSession(Me.HireDateToFilter)
                End If
                
                If HireDateToFilter_Text <> ""  Then
                   Me.HireDateToFilter.Text = HireDateToFilter_Text
                End If
                
            End If
            Dim ReportsToFilter_Value As String
              
            ' The manager filter selection is also restored only on a first request.
            If Not Me.Page.IsPostBack Then
                
                ReportsToFilter_Value = ""
                
                If Me.InSession(Me.ReportsToFilter) Then
                    ReportsToFilter_Value = Me.GetFromSession(Me.ReportsToFilter)
                End If
                
                ' Rebuilds the stored selection as temporary items whose text and value are both
                ' the stored value; SetReportsToFilter later repopulates the list from the
                ' database and reapplies the selection. Tracing ",2,5": the split gives "", "2"
                ' and "5". The empty first element is skipped without advancing idx2, then "2"
                ' becomes item 0 and "5" item 1, each marked selected.
                If ReportsToFilter_Value <> "" Then
                    Dim values As String() = ReportsToFilter_Value.Split(","c)
                    Dim val As String
                    Dim idx2 As Integer = 0
                    For Each val In values
                        ' Only an empty first element is skipped, which is the one the
                        ' comma-prefixed format always produces. An empty element later in the
                        ' string would be added as an item.
                        If idx2 = 0 AndAlso val.ToString().Equals("") Then
                            Continue For
                        End If
                        Me.ReportsToFilter.Items.Add(val)
                        ' Selecting by idx2 lines up with the item just added only while the list
                        ' was empty when this loop began.
                        Me.ReportsToFilter.Items.Item(idx2).Selected = True
                        idx2 = idx2 + 1
                    Next
                    Dim valueitem As ListItem
                    ' Marks every item selected, so each restored value counts as a selection even
                    ' if the index-based selection above did not reach it.
                    For Each valueitem In ReportsToFilter.Items
                        valueitem.Selected = True
                    Next
                End If
            End If
        
            'Load Current Sort Order
            If Me.InSession(Me, "Order_By")
                ' Restored on every request. On a postback, LoadViewState later replaces it with
                ' the view-state copy or a new default.
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, true)
            End If
            
            ' A missing entry yields "0", so a first request without saved state starts at the
            ' first record. A stored value that is not an integer makes the conversion throw.
            Me.PageIndex = CType(Me.GetFromSession(Me, "Page_Index", "0"), Integer)
            
            ' Clearing right after reading means that a later non-postback visit without a fresh
            ' SaveControlsToSession starts with empty filters.
            Me.ClearControlsFromSession
        End Sub
        
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Runs on every request after view state and posted values are loaded, so the session
            ' copy reflects the filter values the user just posted.
            Me.SaveControlsToSession_Ajax()
            
            ' add Confirmation to the delete buttons
            
            Me.EmployeesDeleteButton.Attributes.Add("onClick", "return (confirm('" + (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") + "'));")
            
            ' Registers a script that runs on every form submit and passes the notes editor's
            ' client ID to a client-side function. It is keyed by the editor type and "Notes", and
            ' ClientScriptManager ignores a second registration under the same key.
            Me.Page.ClientScript.RegisterOnSubmitStatement(Me.Notes.GetType(), "Notes", "FCKUpdateLinkedField('" + Me.Notes.ClientID + "');")
            
            ' Setup the button events.
            
            AddHandler Me.EmployeesPagination.FirstPage.Click, AddressOf EmployeesPagination_FirstPage_Click
            ' Handlers are attached on every request because the control instances, and any
            ' AddHandler wiring on them, are rebuilt per request. Postback events fire after Load,
            ' so attaching them here is early enough.
            AddHandler Me.EmployeesPagination.LastPage.Click, AddressOf EmployeesPagination_LastPage_Click
            
            AddHandler Me.EmployeesPagination.NextPage.Click, AddressOf EmployeesPagination_NextPage_Click
            
            AddHandler Me.EmployeesPagination.PageSizeButton.Click, AddressOf EmployeesPagination_PageSizeButton_Click
            
            AddHandler Me.EmployeesPagination.PreviousPage.Click, AddressOf EmployeesPagination_PreviousPage_Click
            
            AddHandler Me.EmployeesDeleteButton.Click, AddressOf EmployeesDeleteButton_Click
            
            AddHandler Me.EmployeesRefreshButton.Click, AddressOf EmployeesRefreshButton_Click
            
            AddHandler Me.EmployeesResetButton.Click, AddressOf EmployeesResetButton_Click
            
            AddHandler Me.EmployeesSaveButton.Click, AddressOf EmployeesSaveButton_Click
            
            ' The client script receives the localized save-record text, embedded between double
            ' quotes.
            Me.EmployeesSaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ + Me.Page.GetResourceValue("Txt:SaveRecord", "ValraNix") + """);")
                
            ' The filter and search buttons are theme buttons, so the click handler is attached to
            ' their inner Button.
            AddHandler Me.EmployeesFilterButton.Button.Click, AddressOf EmployeesFilterButton_Click	
                
            AddHandler Me.EmployeesSearchButton.Button.Click, AddressOf EmployeesSearchButton_Click	
                
            
            ' setup the lookup  events.
            
            AddHandler Me.ReportsTo.SelectedIndexChanged, AddressOf ReportsTo_SelectedIndexChanged
            
            ' Both lookup lists post their changes to handlers that add a posted value missing
            ' from the list.
            AddHandler Me.TitleOfCourtesy.SelectedIndexChanged, AddressOf TitleOfCourtesy_SelectedIndexChanged
            
            
            ' The text-change handlers are empty hooks for derived classes.
            AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
            AddHandler Me.BirthDate.TextChanged, AddressOf BirthDate_TextChanged
            AddHandler Me.City.TextChanged, AddressOf City_TextChanged
            AddHandler Me.Country.TextChanged, AddressOf Country_TextChanged
            AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
            AddHandler Me.Extension.TextChanged, AddressOf Extension_TextChanged
            AddHandler Me.FirstName.TextChanged, AddressOf FirstName_TextChanged
            AddHandler Me.HireDate.TextChanged, AddressOf HireDate_TextChanged
            AddHandler Me.HomePhone.TextChanged, AddressOf HomePhone_TextChanged
            AddHandler Me.LastName.TextChanged, AddressOf LastName_TextChanged
            AddHandler Me.Password.TextChanged, AddressOf Password_TextChanged
            AddHandler Me.PostalCode.TextChanged, AddressOf PostalCode_TextChanged
            AddHandler Me.Region.TextChanged, AddressOf Region_TextChanged
            AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged
        End Sub
        
        '''<summary>
        '''Load data from SQL tables and fill the UI fields.
        '''</summary>
        '''
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            
            Dim wc As WhereClause = CreateWhereClause()
                  
                  
            ' The panel is made visible first and hidden again below when there is nothing to
            ' show. If no panel with this ID exists, the visibility steps are skipped but loading
            ' continues.
            Dim recCtl As System.Web.UI.WebControls.Panel = CType(Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordControlPanel"), Panel)
            If (Not recCtl Is Nothing) Then
                recCtl.Visible = true
            End If
        
            ' Secondly, load the data and set the page controls  according to the search criteria.
            
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' A clause that is not meant to run leaves an empty new record as DataSource, so
                ' DataBind and the setters still have an object to read defaults from.
                Me.DataSource = New EmployeesRecord()
                 		
                If (Not recCtl Is Nothing) Then
                    recCtl.Visible = False
                End If
                Return
            End If
            ' Each page shows a single record, so the record count serves directly as the page
            ' count. For example, 7 matching records give TotalPages 7 and valid indexes 0 to 6.
            Me.TotalPages = BaseEmployeesTable.GetRecordCount(wc)
            
            ' Redirect to last page if DisplayLastPage is true.
            If Me.DisplayLastPage Then
                ' The last-page button only sets DisplayLastPage; the flag becomes an index here,
                ' once the count is known. With 7 records it yields 6. With 0 records it yields
                ' -1, which the empty-result branch below resets to 0.
                Me.PageIndex = Me.TotalPages - 1
            End If
            
            ' Get the records
            
            Dim orderBy As BaseClasses.Data.OrderBy = CreateOrderBy()
            
            
            ' Fetches the matching records in the current order, from the first page, in one batch
            ' of the largest allowed size, then picks the one at PageIndex. A position therefore
            ' only covers records within that batch.
            Dim recordList() As EmployeesRecord = BaseEmployeesTable.GetRecords(wc, orderBy, BaseClasses.Data.BaseTable.MIN_PAGE_NUMBER, BaseClasses.Data.BaseTable.MAX_BATCH_SIZE)
                
            ' An empty result resets the position and record ID and hides the panel, so stale
            ' values from an earlier record are not kept.
            If (recordList.Length = 0) Then
                Me.PageIndex=0
                Me.DataSource = New EmployeesRecord()
                Me.RecordUniqueId = Nothing
                If (Not recCtl Is Nothing) Then
                    recCtl.Visible = False
                End If
                Return
            End If
                
            ' Clamps out-of-range positions that come from Next clicks, typed page numbers or
            ' deletions. With 3 records, PageIndex 5 becomes 2 and -1 becomes 0.
            If (Me.PageIndex >= recordList.Length) Then
                Me.PageIndex = recordList.Length - 1
            ElseIf (Me.PageIndex < 0) Then
                Me.PageIndex = 0
            End If
        		    
            ' Re-reads the chosen record by its key instead of using the list entry directly,
            ' passing True as the second argument, as GetRecord does.
            Me.DataSource = BaseEmployeesTable.GetRecord(recordList(Me.PageIndex).GetID().ToXmlString(), True)
            
        End Sub
        
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the database record.  To do this, it calls the SetXXX method for each field
            ' on the panel.  These methods can be overridden to customize the
            ' translation between data and text in the UI controls.
            
            MyBase.DataBind()
            
            ' Without a DataSource nothing beyond the base call runs, so LoadData must have
            ' produced a record first.
            If Me.DataSource Is Nothing Then
                Return
            End If
        
            
            ' Setup the pagination controls.
            BindPaginationControls()
            
            ' Call the Set methods for each controls on the panel
            
            Me.SetAddress()
            ' The setters are independent of each other; the label setters are empty hooks a
            ' derived class can fill.
            Me.SetAddressLabel()
            Me.SetBirthDate()
            Me.SetBirthDateLabel()
            Me.SetCity()
            Me.SetCityLabel()
            Me.SetCountry()
            Me.SetCountryLabel()
            Me.SetEmailAddress()
            Me.SetEmailAddressLabel()
            Me.SetEmployeesSearch()
            Me.SetExtension()
            Me.SetExtensionLabel()
            Me.SetFirstName()
            Me.SetFirstNameLabel()
            Me.SetHireDate()
            Me.SetHireDateLabel()
            Me.SetHireDateLabel2()
            Me.SetHomePhone()
            Me.SetHomePhoneLabel()
            Me.SetLastName()
            Me.SetLastNameLabel1()
            Me.SetNotes()
            Me.SetNotesLabel()
            Me.SetPassword()
            Me.SetPasswordLabel()
            Me.SetPhotoImage()
            Me.SetPhotoLabel()
            Me.SetPostalCode()
            Me.SetPostalCodeLabel()
            Me.SetRegion()
            Me.SetRegionLabel()
            Me.SetReportsTo()
            Me.SetReportsToFilter()
            Me.SetReportsToLabel()
            Me.SetReportsToLabel1()
            Me.SetTitle()
            Me.SetTitleLabel()
            Me.SetTitleOfCourtesy()
            Me.SetTitleOfCourtesyLabel()
                  
            
            ' A record that does not exist in the database yet, such as the empty one LoadData
            ' builds when nothing matches, leaves IsNewRecord True and RecordUniqueId unchanged.
            ' Delete relies on this flag to do nothing for such records.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                
                ' The record key is kept as XML in view state, so GetRecord and Delete can find
                ' the record on later postbacks, when DataSource is no longer set.
                Me.RecordUniqueId = DataSource.GetID.ToXmlString()
            End If
            
            
            ' setup the sub tables panels.
                      
            Dim subCtl As EmployeesTableControl
            ' On an Ajax call or a page refresh, the table's own filters and position are reset
            ' before it reloads; on other requests it reloads with its current state.
            Dim forceReload As Boolean = DirectCast(Me.Page, BaseApplicationPage).IsAjaxCall
               
            ' The table is searched for from the page root, so it need not sit inside this panel.
            subCtl = CType(Utils.MiscUtils.FindControlRecursively(Me.Page, "EmployeesTableControl"), EmployeesTableControl)
            If (forceReload OrElse Page.IsPageRefresh) Then subCtl.ResetControl()
            subCtl.LoadData()
            subCtl.DataBind()
                  
            Dim subCtl_OrdersTableControl1 As OrdersTableControl1
            Dim forceReload_OrdersTableControl1 As Boolean = DirectCast(Me.Page, BaseApplicationPage).IsAjaxCall
               
            ' The orders table follows the same reset, load and bind sequence as the employees
            ' table.
            subCtl_OrdersTableControl1 = CType(Utils.MiscUtils.FindControlRecursively(Me.Page, "OrdersTableControl1"), OrdersTableControl1)
            If (forceReload_OrdersTableControl1 OrElse Page.IsPageRefresh) Then subCtl_OrdersTableControl1.ResetControl()
            subCtl_OrdersTableControl1.LoadData()
            subCtl_OrdersTableControl1.DataBind()
                  
        End Sub

        ''' <summary>
        ''' Shows the stored value formatted by its column when the record has one, otherwise the
        ''' column's formatted default. The other plain text setters below follow the same rule.
        ''' </summary>
        Public Overridable Sub SetAddress() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.Address)
            
                Me.Address.Text = ControlValue
            Else
                Me.Address.Text = EmployeesTable.Address.Format(EmployeesTable.Address.DefaultValue)
            End If
        End Sub
        ''' <summary>
        ''' The key-up script receives the current culture's short date pattern with single quotes
        ''' stripped and lowercased, because the pattern is embedded inside a single-quoted script
        ''' string. A pattern of M/d/yyyy is sent as m/d/yyyy. The attribute is added on every bind,
        ''' so it follows each request's culture.
        ''' </summary>
        Public Overridable Sub SetBirthDate() 
            BirthDate.Attributes.Add("onkeyup", 
                    "DateFormat(this, '', event, '" + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() + "')")
            
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.BirthDateSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.BirthDate)
            
                Me.BirthDate.Text = ControlValue
            Else
                Me.BirthDate.Text = EmployeesTable.BirthDate.Format(EmployeesTable.BirthDate.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetCity() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.City)
            
                Me.City.Text = ControlValue
            Else
                Me.City.Text = EmployeesTable.City.Format(EmployeesTable.City.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetCountry() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.CountrySpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.Country)
            
                Me.Country.Text = ControlValue
            Else
                Me.Country.Text = EmployeesTable.Country.Format(EmployeesTable.Country.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetEmailAddress() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.EmailAddress)
            
                Me.EmailAddress.Text = ControlValue
            Else
                Me.EmailAddress.Text = EmployeesTable.EmailAddress.Format(EmployeesTable.EmailAddress.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetExtension() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.ExtensionSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.Extension)
            
                Me.Extension.Text = ControlValue
            Else
                Me.Extension.Text = EmployeesTable.Extension.Format(EmployeesTable.Extension.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetFirstName() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstNameSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.FirstName)
            
                Me.FirstName.Text = ControlValue
            Else
                Me.FirstName.Text = EmployeesTable.FirstName.Format(EmployeesTable.FirstName.DefaultValue)
            End If
        End Sub
        ''' <summary>
        ''' Same date pattern handling as SetBirthDate.
        ''' </summary>
        Public Overridable Sub SetHireDate() 
            HireDate.Attributes.Add("onkeyup", 
                    "DateFormat(this, '', event, '" + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() + "')")
            
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.HireDateSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.HireDate)
            
                Me.HireDate.Text = ControlValue
            Else
                Me.HireDate.Text = EmployeesTable.HireDate.Format(EmployeesTable.HireDate.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetHomePhone() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.HomePhone)
            
                Me.HomePhone.Text = ControlValue
            Else
                Me.HomePhone.Text = EmployeesTable.HomePhone.Format(EmployeesTable.HomePhone.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetLastName() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastNameSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.LastName)
            
                Me.LastName.Text = ControlValue
            Else
                Me.LastName.Text = EmployeesTable.LastName.Format(EmployeesTable.LastName.DefaultValue)
            End If
        End Sub
        ''' <summary>
        ''' The editor's language follows the current UI culture in both branches, whether or not
        ''' the record has notes.
        ''' </summary>
        Public Overridable Sub SetNotes() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.NotesSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.Notes)
            
                Me.Notes.Value = ControlValue
                Me.Notes.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
            
            Else
                Me.Notes.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
                Me.Notes.Value = EmployeesTable.Notes.Format(EmployeesTable.Notes.DefaultValue)
            End If
        End Sub
        ''' <summary>
        ''' The stored password is written back as its formatted value; GetPassword compares against
        ''' that same formatted value to detect an unchanged entry.
        ''' </summary>
        Public Overridable Sub SetPassword() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.PasswordSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.Password)
            
                Me.Password.Text = ControlValue
            Else
                Me.Password.Text = EmployeesTable.Password.Format(EmployeesTable.Password.DefaultValue)
            End If
        End Sub
        ''' <summary>
        ''' The thumbnail and its hover popup name the table, the record and the column only through
        ''' the page's Encrypt results. With no photo stored, the image is hidden rather than shown
        ''' without a source.
        ''' </summary>
        Public Overridable Sub SetPhotoImage()
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified)
                Me.PhotoImage.Attributes.Add("onclick", "gPersist=true;")
                Me.PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                ' The popup call receives the record ID as URL-encoded text, while the image URL
                ' below receives the ID in its XML form; both are encrypted.
                Me.PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" + Me.Page.Encrypt("Employees") + "\"", \""" + Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString)) + "\"", \""" + Me.Page.Encrypt("Photo") + "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
                Me.PhotoImage.ImageUrl = Me.DataSource.FormatImageUrl(EmployeesTable.Photo, Me.Page.Encrypt("Employees"), Me.Page.Encrypt("Photo"), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString()), 50)
                Me.PhotoImage.Visible = True
            Else
                Me.PhotoImage.Visible = False
            End If	
        End Sub
        
        Public Overridable Sub SetPostalCode() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.PostalCodeSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.PostalCode)
            
                Me.PostalCode.Text = ControlValue
            Else
                Me.PostalCode.Text = EmployeesTable.PostalCode.Format(EmployeesTable.PostalCode.DefaultValue)
            End If
        End Sub
        Public Overridable Sub SetRegion() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.RegionSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.Region)
            
                Me.Region.Text = ControlValue
            Else
                Me.Region.Text = EmployeesTable.Region.Format(EmployeesTable.Region.DefaultValue)
            End If
        End Sub
        
        ''' <summary>
        ''' There are three cases. A stored manager value is preselected. An existing record with no
        ''' manager gets no preselection, which leaves the placeholder. A record not yet created
        ''' starts from the column default. The 100 caps how many employees the list loads.
        ''' </summary>
        Public Overridable Sub SetReportsTo() 
            ' PopulateReportsToDropDownList
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.ReportsToSpecified
                Me.PopulateReportsToDropDownList(Me.DataSource.ReportsTo.ToString(), 100)
            ElseIf (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then
                Me.PopulateReportsToDropDownList(Nothing, 100)
            Else
                Me.PopulateReportsToDropDownList(EmployeesTable.ReportsTo.DefaultValue, 100)
            End If
        End Sub
        Public Overridable Sub SetTitle() 
            If (Not Me.DataSource Is Nothing AndAlso Me.DataSource.TitleSpecified)
                Dim ControlValue As String = Me.DataSource.Format(EmployeesTable.Title)
            
                Me.Title.Text = ControlValue
            Else
                Me.Title.Text = EmployeesTable.Title.Format(EmployeesTable.Title.DefaultValue)
            End If
        End Sub
        ''' <summary>
        ''' Same three cases as SetReportsTo. The cap is passed too, but the title list is filled
        ''' from a fixed set of permitted values.
        ''' </summary>
        Public Overridable Sub SetTitleOfCourtesy() 
            ' PopulateTitleOfCourtesyDropDownList
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.TitleOfCourtesySpecified
                Me.PopulateTitleOfCourtesyDropDownList(Me.DataSource.TitleOfCourtesy, 100)
            ElseIf (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then
                Me.PopulateTitleOfCourtesyDropDownList(Nothing, 100)
            Else
                Me.PopulateTitleOfCourtesyDropDownList(EmployeesTable.TitleOfCourtesy.DefaultValue, 100)
            End If
        End Sub
        ''' <summary>
        ''' Label setters are empty hooks called by DataBind; the labels keep their markup text
        ''' unless a derived class fills them in.
        ''' </summary>
        Public Overridable Sub SetAddressLabel()
            
        End Sub
        Public Overridable Sub SetBirthDateLabel()
            
        End Sub
        Public Overridable Sub SetCityLabel()
            
        End Sub
        Public Overridable Sub SetCountryLabel()
            
        End Sub
        Public Overridable Sub SetEmailAddressLabel()
            
        End Sub
        Public Overridable Sub SetExtensionLabel()
            
        End Sub
        Public Overridable Sub SetFirstNameLabel()
            
        End Sub
        Public Overridable Sub SetHireDateLabel()
            
        End Sub
        Public Overridable Sub SetHireDateLabel2()
            
        End Sub
        Public Overridable Sub SetHomePhoneLabel()
            
        End Sub
        Public Overridable Sub SetLastNameLabel1()
            
        End Sub
        Public Overridable Sub SetNotesLabel()
            
        End Sub
        Public Overridable Sub SetPasswordLabel()
            
        End Sub
        Public Overridable Sub SetPhotoLabel()
            
        End Sub
        Public Overridable Sub SetPostalCodeLabel()
            
        End Sub
        Public Overridable Sub SetRegionLabel()
            
        End Sub
        Public Overridable Sub SetReportsToLabel()
            
        End Sub
        Public Overridable Sub SetReportsToLabel1()
            
        End Sub
        Public Overridable Sub SetTitleLabel()
            
        End Sub
        Public Overridable Sub SetTitleOfCourtesyLabel()
            
        End Sub
        ''' <summary>
        ''' Clears the filters, the record ID and the position without touching session. DataBind
        ''' calls the same-named method on the table controls before reloading them on Ajax calls
        ''' and refreshes.
        ''' </summary>
        Public Overridable Sub ResetControl()
            
            ' reset filter and search controls.
            
            Me.ReportsToFilter.ClearSelection()
            Me.EmployeesSearch.Text = ""
            Me.HireDateFromFilter.Text = ""
            Me.HireDateToFilter.Text = ""	   		
            
            
            Me.RecordUniqueId = Nothing 
            Me.PageIndex = 0
               
        End Sub

        ''' <summary>
        ''' Evaluates a formula against a record and returns text. It uses the given record if one
        ''' is passed, otherwise this panel's DataSource. A Nothing result becomes an empty string.
        ''' A format string, when given, is applied through BaseFormulaUtils.Format instead of
        ''' ToString.
        ''' </summary>
        Public Overridable function EvaluateFormula(ByVal formula as string, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing , Optional format as string = Nothing) as String

            Dim evaluator As new FormulaEvaluator

            If dataSourceForEvaluate  Is Nothing Then 
                 evaluator.DataSource = Me.DataSource 
            Else    
                 evaluator.DataSource = dataSourceForEvaluate 
            End If   	     
                        
            evaluator.CallingControl = Me

            Dim result as Object = evaluator.Evaluate(formula)
            
            If result Is Nothing Then 
                Return ""
            End If
            
            If Not format Is Nothing Then
                Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
            Else
                Return result.ToString
            End If
        
         End Function
        
         ''' <summary>
         ''' Forces the save button to post the whole page. A FileUpload control such as Photo only
         ''' receives its file on a full postback, which GetPhoto depends on.
         ''' </summary>
         Public Overridable Sub RegisterPostback()
            Me.Page.RegisterPostBackTrigger(utils.MiscUtils.FindControlRecursively(me, "EmployeesSaveButton"))
         End Sub		

       
        '''<summary>
        ''' Configure the pagination controls.
        '''</summary>
        Protected Overridable Sub BindPaginationControls()
            
            
            'Set the enabled property of the paginantion control in the panel.
            Me.EmployeesPagination.FirstPage.Enabled = (Me.PageIndex <> 0)
            ' With 3 pages and PageIndex 0, First and Previous are disabled, Next and Last are
            ' enabled, and the display reads 1 of 3. With 0 pages, the comparison with TotalPages
            ' - 1 is against -1 and would leave Last and Next enabled, so the two checks below
            ' force them off.
            Me.EmployeesPagination.LastPage.Enabled = (Me.PageIndex <> Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.EmployeesPagination.LastPage.Enabled = False
            End If
            Me.EmployeesPagination.NextPage.Enabled = (Me.PageIndex <> Me.TotalPages - 1) 
            If Me.TotalPages = 0 Then
                Me.EmployeesPagination.NextPage.Enabled = False
            End If
            Me.EmployeesPagination.PreviousPage.Enabled = (Me.PageIndex <> 0)
            
            If Me.TotalPages > 0 Then
                ' The display is one-based, so PageIndex 2 shows as 3. With no pages it shows 0,
                ' which the page-size button would turn into index -1; LoadData then resets that
                ' to 0.
                Me.EmployeesPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.EmployeesPagination.CurrentPage.Text = "0"
            End If
            Me.EmployeesPagination.TotalPages.Text = Me.TotalPages.ToString()
            
        End Sub
               
        ''' <summary>
        ''' Runs inside the transaction started by EmployeesSaveButton_Click. Reloading first
        ''' applies the edit to the record at the current position as freshly read from the
        ''' database; the posted field values are then copied onto it.
        ''' </summary>
        Public Overridable Sub SaveData()
            'Read data from database. Returns an array of records that can be assigned
            'to the DataSource table control property.
            Me.LoadData()
            
            
            ' The following code  sets the DataSource for all the sub tables on this page.
            ' The sub table will further use this DataSource to load the data.
            ' (If a sub table is using a dataset control to set its datasource, then the following 
            ' code has no effect. However, if the sub table is using a CurrentRecord control to set
            ' its DataSource, then the following sets the appropriate DataSource)
            
            ' Setup the Panel Controls on this panel				
            
            Dim panel As System.Web.UI.WebControls.Panel = CType(Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordControlPanel"), System.Web.UI.WebControls.Panel)
            ' A hidden panel means LoadData found nothing to edit, so nothing is saved.
            if (Not IsNothing(panel) AndAlso not panel.Visible) Then
                  Return
            End If
        		
            If (IsNothing(Me.DataSource)) Then
                  Return	
            End If
        	  	  	  
        	
            ' Validate is an empty hook here; a derived class can throw from it to stop the save
            ' before any value is copied.
            Me.Validate()
            Me.GetUIData()
            
            ' Saving only when a value changed avoids a write when the form is posted unchanged.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If
            
            ' These flags make Control_PreRender reload and rebind after the save, so the panel
            ' shows the stored values.
            Me.DataChanged = True
            Me.ResetData = true              
            ' Save data for the sub tables on this panel.
            ' This call would be ignored if the sub table is using
            ' a dataset control to populate its datasource. However,
            ' if the sub table is using a CurrentRecord control or if it is showing
            ' Master-Detail data, then the sub table's datasource is explicitely set 
            ' in the code and hence we need to call it's SaveData directly.
            
                  
            Dim subCtl As EmployeesTableControl
            subCtl  = CType(Utils.MiscUtils.FindControlRecursively(Me.Page, "EmployeesTableControl"), EmployeesTableControl) 
            ' An exception from either table propagates to EmployeesSaveButton_Click, which rolls
            ' back the whole transaction, including this record's save.
            subCtl.SaveData()
                  
            Dim subCtl_OrdersTableControl1 As OrdersTableControl1
            subCtl_OrdersTableControl1  = CType(Utils.MiscUtils.FindControlRecursively(Me.Page, "OrdersTableControl1"), OrdersTableControl1) 
            subCtl_OrdersTableControl1.SaveData()
                  
        End Sub
        
        '''<summary>
        ''' This function should be overridden in the derived class to read data 
        ''' from the panel controls 
        ''' and set values in to the DataSource property.
        '''</summary>
        Public Overridable Sub GetUIData()	
				
            ' Copies each control back into DataSource through the column's Parse. The password
            ' and photo getters skip the copy when their control holds nothing new.
            Me.GetAddress()
            Me.GetBirthDate()
            Me.GetCity()
            Me.GetCountry()
            Me.GetEmailAddress()
            Me.GetExtension()
            Me.GetFirstName()
            Me.GetHireDate()
            Me.GetHomePhone()
            Me.GetLastName()
            Me.GetNotes()
            Me.GetPassword()
            Me.GetPhoto()
            Me.GetPostalCode()
            Me.GetRegion()
            Me.GetReportsTo()
            Me.GetTitle()
            Me.GetTitleOfCourtesy()
            
        End Sub
        Public Overridable Sub GetAddress()
            Me.DataSource.Parse(Me.Address.Text, ValraNix.Business.EmployeesTable.Address)
        End Sub

        Public Overridable Sub GetBirthDate()
            Me.DataSource.Parse(Me.BirthDate.Text, ValraNix.Business.EmployeesTable.BirthDate)
        End Sub

        Public Overridable Sub GetCity()
            Me.DataSource.Parse(Me.City.Text, ValraNix.Business.EmployeesTable.City)
        End Sub

        Public Overridable Sub GetCountry()
            Me.DataSource.Parse(Me.Country.Text, ValraNix.Business.EmployeesTable.Country)
        End Sub

        Public Overridable Sub GetEmailAddress()
            Me.DataSource.Parse(Me.EmailAddress.Text, ValraNix.Business.EmployeesTable.EmailAddress)
        End Sub

        Public Overridable Sub GetExtension()
            Me.DataSource.Parse(Me.Extension.Text, ValraNix.Business.EmployeesTable.Extension)
        End Sub

        Public Overridable Sub GetFirstName()
            Me.DataSource.Parse(Me.FirstName.Text, ValraNix.Business.EmployeesTable.FirstName)
        End Sub

        Public Overridable Sub GetHireDate()
            Me.DataSource.Parse(Me.HireDate.Text, ValraNix.Business.EmployeesTable.HireDate)
        End Sub

        Public Overridable Sub GetHomePhone()
            Me.DataSource.Parse(Me.HomePhone.Text, ValraNix.Business.EmployeesTable.HomePhone)
        End Sub

        Public Overridable Sub GetLastName()
            Me.DataSource.Parse(Me.LastName.Text, ValraNix.Business.EmployeesTable.LastName)
        End Sub

        Public Overridable Sub GetNotes()
            Me.DataSource.Parse(Me.Notes.Value, ValraNix.Business.EmployeesTable.Notes)
        End Sub

        Public Overridable Sub GetPassword()
            ' ASP.NET does not render a password-mode text box's value back to the browser, so a
            ' blank value means the user left the field alone and the stored password is kept.
            If Me.Password.TextMode = TextBoxMode.Password AndAlso Me.Password.Text.Trim = "" Then
                  Return
            End If
            Dim dbValue As String
            dbValue = Me.DataSource.Format(ValraNix.Business.EmployeesTable.Password)
            
            ' Text equal to the formatted stored value is also treated as unchanged, so Parse does
            ' not run on a value that only round-tripped through the display.
            If Me.Password.Text.Trim = dbValue Then 
               Return
            End If
            Me.DataSource.Parse(Me.Password.Text, ValraNix.Business.EmployeesTable.Password)
        End Sub
        Public Overridable Sub GetPhoto()
            ' A photo is replaced only when a file with a name and some content was posted; an
            ' empty upload keeps the stored image.
            If Not Me.Photo.PostedFile Is Nothing AndAlso Me.Photo.PostedFile.FileName.Length > 0  AndAlso Me.Photo.PostedFile.ContentLength > 0
                Me.DataSource.Parse(MiscUtils.GetFileContent(Me.Photo.PostedFile), EmployeesTable.Photo)
            End If
            
        End Sub

        Public Overridable Sub GetPostalCode()
            Me.DataSource.Parse(Me.PostalCode.Text, ValraNix.Business.EmployeesTable.PostalCode)
        End Sub

        Public Overridable Sub GetRegion()
            Me.DataSource.Parse(Me.Region.Text, ValraNix.Business.EmployeesTable.Region)
        End Sub

        Public Overridable Sub GetReportsTo()
            ' The value comes from MiscUtils.GetValueSelectedPageRequest for the list rather than
            ' from the list's own selection.
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ReportsTo), ValraNix.Business.EmployeesTable.ReportsTo)
        End Sub

        Public Overridable Sub GetTitle()
            Me.DataSource.Parse(Me.Title.Text, ValraNix.Business.EmployeesTable.Title)
        End Sub

        Public Overridable Sub GetTitleOfCourtesy()
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.TitleOfCourtesy), ValraNix.Business.EmployeesTable.TitleOfCourtesy)
        End Sub

        ''' <summary>
        ''' Override point for sorting; LoadData passes the result straight to GetRecords.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
            Return Me.CurrentSortOrder
        End Function
        
        '''<summary>
        '''This function creates 	  where clause from the UI fields and sets 
        '''appropriate parameters.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            ' The table's shared inner filter is cleared before every clause is built, so a filter
            ' set elsewhere is not added to this query.
            ValraNix.Business.EmployeesTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Create a where clause for the filters.
            
            
            If (Utils.MiscUtils.IsValueSelected(Me.EmployeesSearch)) Then
                
                ' Suggestions from FormatSuggestions may start or end with "...". Stripping
                ' exactly three characters at each end turns a chosen suggestion such as
                ' "...beta..." back into "beta". The text box itself is updated, so the trimmed
                ' value is what the user sees after the postback.
                If (Me.EmployeesSearch.Text.StartsWith("...")) Then
                    Me.EmployeesSearch.Text = Me.EmployeesSearch.Text.Substring(3, Me.EmployeesSearch.Text.Length - 3)
                End If
                        
                If (Me.EmployeesSearch.Text.EndsWith("...")) Then
                    Me.EmployeesSearch.Text = Me.EmployeesSearch.Text.Substring(0, Me.EmployeesSearch.Text.Length - 3)
                End If
                        
                Dim EmployeesSearchSelectedValue As String = Utils.MiscUtils.GetSelectedValue(Me.EmployeesSearch, Me.GetFromSession(Me.EmployeesSearch))
                
                If (Utils.MiscUtils.IsValueSelected(Me.EmployeesSearch)) Then
                    
                    Dim EmployeesSearchWC As WhereClause = New WhereClause()
                    ' The search matches when any of these four columns contains the text; the
                    ' group as a whole is then ANDed with the other filters.
                    EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.LastName, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.EmployeesSearch, Me.GetFromSession(Me.EmployeesSearch)), True, False)
                    EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.EmployeesSearch, Me.GetFromSession(Me.EmployeesSearch)), True, False)
                    EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.EmployeesSearch, Me.GetFromSession(Me.EmployeesSearch)), True, False)
                    EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.EmployeesSearch, Me.GetFromSession(Me.EmployeesSearch)), True, False)
                    wc.iAND(EmployeesSearchWC)
                End If
            End If
                
            
                  
            If (Utils.MiscUtils.IsValueSelected(Me.HireDateFromFilter)) Then
                
                Dim HireDateFromFilterSelectedValue As String = Utils.MiscUtils.GetSelectedValue(Me.HireDateFromFilter, "")
                ' The text is parsed as a date and rewritten as its short date at midnight, so a
                ' From value includes the whole of that day.
                Dim HireDateFromFilterDateValue As DateTime = BaseClasses.Data.DateParser.ParseDate(HireDateFromFilterSelectedValue, "G")
                HireDateFromFilterSelectedValue = HireDateFromFilterDateValue.ToShortDateString() & " 00:00:00"
                wc.iAND(ValraNix.Business.EmployeesTable.HireDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, HireDateFromFilterSelectedValue, False, False)
                
            End If
                
            
                  
            If (Utils.MiscUtils.IsValueSelected(Me.HireDateToFilter)) Then
                
                Dim HireDateToFilterSelectedValue As String = Utils.MiscUtils.GetSelectedValue(Me.HireDateToFilter, "")
                Dim HireDateToFilterDateValue As DateTime = BaseClasses.Data.DateParser.ParseDate(HireDateToFilterSelectedValue, "G")
                ' The To bound is the last second of the given day, so records hired at any time
                ' on that day still match.
                HireDateToFilterSelectedValue = HireDateToFilterDateValue.ToShortDateString() & " 23:59:59"
                wc.iAND(ValraNix.Business.EmployeesTable.HireDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, HireDateToFilterSelectedValue, False, False)
                
            End If
                
            
            Dim totalSelectedItemCount As Integer = 0
                  
            If (Utils.MiscUtils.IsValueSelected(Me.ReportsToFilter)) Then
                
                Dim ReportsToFilterSelectionCount As Integer = 0
                
                Dim ReportsToFilteritem As ListItem				
                ' The first pass counts selected items, placeholders included. The count feeds
                ' both the placeholder rule below and the 50-item limit.
                For Each ReportsToFilteritem In Me.ReportsToFilter.Items
                
                    If (ReportsToFilteritem.Selected) Then
                    
                        ReportsToFilterSelectionCount = ReportsToFilterSelectionCount + 1
                        totalSelectedItemCount = totalSelectedItemCount + 1               	
                    End If
                
                Next				
            
                
                Dim ReportsToFilterWC As WhereClause = New WhereClause()
            
                Dim ReportsToFilteritem2 As ListItem
                For Each ReportsToFilteritem2 In Me.ReportsToFilter.Items
                
                    If ReportsToFilteritem2.Selected Then
                    
                        ' A placeholder selected together with real values is dropped, so
                        ' selecting the placeholder plus employees 2 and 5 filters on 2 OR 5 only.
                        ' The rule applies only when more than one item is selected.
                        If ReportsToFilteritem2.Value = "--ANY--" OrElse ReportsToFilteritem2.Value = "--PLEASE_SELECT--" Then
                        
                            If ReportsToFilterSelectionCount > 1 Then
                                ReportsToFilteritem2.Selected = False
                            End If
                        
                        End If
                        
                    End If
                    
                    If ReportsToFilteritem2.Selected Then
                        ReportsToFilterWC.iOR(ValraNix.Business.EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.EqualsTo, ReportsToFilteritem2.Value, False, False)
                        
                    End If
                    
                Next
                ' The selected values form one OR group, ANDed with the rest of the clause.
                wc.iAND(ReportsToFilterWC)
                        
            End If
            ' The limit is checked after the clause is built. More than 50 selected items throw a
            ' localized message whose {Limit} and {SelectedCount} placeholders are filled in, for
            ' example with 50 and 53.
            If totalSelectedItemCount > 50 Then
                Throw new Exception(Me.Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix").Replace("{Limit}", "50").Replace("{SelectedCount}", totalSelectedItemCount.ToString()))
            End If
		
            ' A clause only runs when some filter has a value now or a saved value in session;
            ' otherwise the page depends on a key in the query string.
            Dim isSearchClicked As Boolean = false
                  
            If (Utils.MiscUtils.IsValueSelected(Me.EmployeesSearch) OrElse InSession(Me.EmployeesSearch)) Then
                isSearchClicked = True 
            End If
                  
            If (Utils.MiscUtils.IsValueSelected(Me.HireDateFromFilter) OrElse InSession(Me.HireDateFromFilter)) Then
                isSearchClicked = True 
            End If
                  
            If (Utils.MiscUtils.IsValueSelected(Me.HireDateToFilter) OrElse InSession(Me.HireDateToFilter)) Then
                isSearchClicked = True 
            End If
                  
            If (Utils.MiscUtils.IsValueSelected(Me.ReportsToFilter) OrElse InSession(Me.ReportsToFilter)) Then
                isSearchClicked = True 
            End If
                  
            If isSearchClicked Then Return wc
            ' From here on the clause is marked not to run, so with no query string LoadData shows
            ' nothing and hides the panel.
            wc.RunQuery = false
                	
            ' The query string value names one employee. It is kept in session so the
            ' four-argument CreateWhereClause applies the same restriction.
            Dim qs As String = CType(Me.Page,BaseApplicationPage).Request.QueryString("Employees")
            If qs Is Nothing OrElse qs.Trim = "" Then Return wc
            System.Web.HttpContext.Current.Session("QueryString in SearchEditEmployees") = qs
            ' An XML key is decoded and its EmployeeID column value is used; any other text is
            ' compared to EmployeeID as given.
            If KeyValue.IsXmlKey(qs) Then
                Dim pk As KeyValue = KeyValue.XmlToKey(qs)
                wc.iAND(ValraNix.Business.EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValue(ValraNix.Business.EmployeesTable.EmployeeID).ToString)
                Return wc
            End If
            wc.iAND(ValraNix.Business.EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, qs)
            Return wc
                
        End Function
        
        ''' <summary>
        ''' Builds a clause for callers that lack the page's controls, such as
        ''' GetAutoCompletionList_EmployeesSearch. The search text comes from the arguments, and the
        ''' date and manager filters come from the session copies that SaveControlsToSession_Ajax
        ''' wrote.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause

            ' Cleared for the same reason as in the parameterless overload.
            ValraNix.Business.EmployeesTable.Instance.InnerFilter = Nothing
                  
            ' Create a where clause for the filters in the panel.
            ' This General Where Clause function is called from the QuickSearch of the Page and also to create a Where Clause for the Drilldown record counts
            ' This function will create a where clause based on the searchText which is a querystring value and the fromSearchControl which will specify
            ' which control on the UI is the searchText sourced from namely, the BaseFilter control, QuickSearch control of the page or the DrilldownCount
            ' The Autotypeaheadsearch and AutoTypeAheadWordSeparators are used within the where clause if a quicksearch is done using the autotypeahead
            ' feature.
                  
            Dim wc As WhereClause = New WhereClause()
                  
            Dim strAppRelativeVirtualPath As String
            ' Holds the page path that SaveControlsToSession_Ajax stored; it is part of each
            ' session key read below.
            strAppRelativeVirtualPath = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
                  
            ' Search text counts only when it came from the EmployeesSearch box; other sources
            ' leave the text filter off.
            If Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "EmployeesSearch" Then
                Dim searchTextLocal As String = searchText
                If (searchText.StartsWith("...")) Then
                    searchTextLocal = searchText.Substring(3, searchText.Length - 3)
                End If
                
                If (searchTextLocal.EndsWith("...")) Then
                    searchTextLocal = searchTextLocal.Substring(0, searchTextLocal.Length - 3)
                End If
                    
                ' Trimmed after stripping, so "...beta " becomes "beta".
                searchTextLocal = searchTextLocal.Trim()
                
                If (Utils.MiscUtils.IsValueSelected(searchTextLocal)) Then
                    Dim EmployeesSearchWC As WhereClause = New WhereClause()
                    ' The mode is compared in lower case, so any capitalization of the
                    ' words-starting name selects it. In that mode each column matches when it
                    ' starts with the text or contains the separator string followed by the text.
                    ' Any other mode uses a plain contains match on the four columns.
                    If Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.LastName, BaseFilter.ComparisonOperator.Starts_With, searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.LastName, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.Starts_With, searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.Starts_With, searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.Starts_With, searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + searchTextLocal, True, False)
                        
                    Else		
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.LastName, BaseFilter.ComparisonOperator.Contains, searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.Contains, searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.Contains, searchTextLocal, True, False)
                        EmployeesSearchWC.iOR(ValraNix.Business.EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.Contains, searchTextLocal, True, False)
                    End If
                    wc.iAND(EmployeesSearchWC)
                        
                End If
            End If
            Dim HireDateFromFilter_Ajax As String
            ' The session key joins the session ID, the stored page path and the suffix. With no
            ' stored value, this date bound is skipped.
            HireDateFromFilter_Ajax = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & strAppRelativeVirtualPath & "HireDateFromFilter_Ajax"), String)
					
            If Utils.MiscUtils.IsValueSelected(HireDateFromFilter_Ajax) Then
                Dim HireDateFromFilterDateValue As DateTime = BaseClasses.Data.DateParser.ParseDate(HireDateFromFilter_Ajax, "G")
                HireDateFromFilter_Ajax = HireDateFromFilterDateValue.ToShortDateString() & " 00:00:00"
                wc.iAND(ValraNix.Business.EmployeesTable.HireDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, HireDateFromFilter_Ajax, False, False)
            End If
		
            Dim HireDateToFilter_Ajax As String
            HireDateToFilter_Ajax = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & strAppRelativeVirtualPath & "HireDateToFilter_Ajax"), String)
					
            If Utils.MiscUtils.IsValueSelected(HireDateToFilter_Ajax) Then
                Dim HireDateToFilterDateValue As DateTime = BaseClasses.Data.DateParser.ParseDate(HireDateToFilter_Ajax, "G")
                HireDateToFilter_Ajax = HireDateToFilterDateValue.ToShortDateString() & " 23:59:59"
                wc.iAND(ValraNix.Business.EmployeesTable.HireDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, HireDateToFilter_Ajax, False, False)
            End If
		
            Dim ReportsToFilter_Ajax As String
            ReportsToFilter_Ajax = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & strAppRelativeVirtualPath & "ReportsToFilter_Ajax"), String)
            If Utils.MiscUtils.IsValueSelected(ReportsToFilter_Ajax) AndAlso Not IsNothing(ReportsToFilter_Ajax)
                ' Same comma-prefixed format as before, so ",2,5" yields ReportsTo = 2 OR
                ' ReportsTo = 5.
                Dim values As String() = ReportsToFilter_Ajax.Split(","c)
                Dim val As String
                Dim idx2 As Integer = 0
                Dim ReportsToFilterWC As WhereClause = new WhereClause()
                For Each val In values
                    If idx2 = 0 AndAlso val.ToString().Equals("") Then
                        Continue For
                    End If
                    ' Each value is compared for equality and ORed into one group.
                    ReportsToFilterWC.iOR(ValraNix.Business.EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.EqualsTo, val, false, False)
                    idx2 = idx2 + 1
                Next
                wc.iAND(ReportsToFilterWC)
            End If
		
            ' The employee key saved by the parameterless CreateWhereClause limits these lookups
            ' to the same employee, whether it is an XML key or a plain value.
            Dim qs As String = DirectCast(System.Web.HttpContext.Current.Session("QueryString in SearchEditEmployees"), String)
            If qs IsNot Nothing AndAlso qs.Trim <> "" Then
                If KeyValue.IsXmlKey(qs) Then
                    Dim pk As KeyValue = KeyValue.XmlToKey(qs)
                    wc.iAND(ValraNix.Business.EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValue(ValraNix.Business.EmployeesTable.EmployeeID).ToString)
                    Return wc
                End If
                wc.iAND(ValraNix.Business.EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, qs)
                Return wc 
            End If
		
            Return wc
        
        End Function
        
        ''' <summary>
        ''' Returns up to count sorted, distinct suggestions for prefixText. Records are scanned in
        ''' batches of 100, at most 5 batches or 500 records. The scan stops early once count
        ''' suggestions exist or a batch comes back short.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_EmployeesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
            
            
            Dim autoCompleteMatches As New ArrayList
            Dim autoCompleteListLocal As New ArrayList
            Dim pCount As Integer
            pCount = 0
                        
            ' Setting the search criteria into a where clause
            
            Dim wcAutoComplete As WhereClause = Me.CreateWhereClause(prefixText, "EmployeesSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
            
            ' Querying the database for records satisfying the search criteria and loading the datatexfield values in an arraylist for pagesize records
            ' and sets the relevancy for the matched record
            While autoCompleteMatches.Count < count AndAlso pCount < 5
                
                ' Reads batch number pCount of 100 records with no sort order, using the clause
                ' built from prefixText in words-starting mode.
                Dim autoCompleteMatchesArr() As ValraNix.Business.EmployeesRecord = ValraNix.Business.BaseEmployeesTable.GetRecords(wcAutoComplete, Nothing, pCount, 100)
                        
                Dim autoComplete As ValraNix.Business.EmployeesRecord = Nothing
                Dim resultItem As String = ""				
                Dim isLastNameStartsAdded As Boolean
                Dim isEmailAddressStartsAdded As Boolean
                Dim isPostalCodeStartsAdded As Boolean
                Dim isReportsToStartsAdded As Boolean
                
                For Each autoComplete In autoCompleteMatchesArr
                
                    ' The limit is checked before each record, so the list never grows past count.
                    If autoCompleteMatches.Count >= count
                        Exit For
                    End If
                    
                    resultItem = autoComplete.Format(ValraNix.Business.EmployeesTable.LastName)
                    ' Fields are tried in a fixed order: last name, email address, postal code,
                    ' then manager. The first field that contains the prefix, ignoring case under
                    ' the current culture, and that yields a new suggestion ends the work for this
                    ' record. A field whose suggestion duplicates one already listed lets the next
                    ' field try.
                    If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        isLastNameStartsAdded = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", autoCompleteMatches)
                        If isLastNameStartsAdded Then
                                
                            Continue For
                        End If
                    End If
                
                    resultItem = autoComplete.Format(ValraNix.Business.EmployeesTable.EmailAddress)
                    If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        isEmailAddressStartsAdded = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", autoCompleteMatches)
                        If isEmailAddressStartsAdded Then
                                
                            Continue For
                        End If
                    End If
                
                    resultItem = autoComplete.Format(ValraNix.Business.EmployeesTable.PostalCode)
                    If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        isPostalCodeStartsAdded = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", autoCompleteMatches)
                        If isPostalCodeStartsAdded Then
                                
                            Continue For
                        End If
                    End If
                
                    resultItem = autoComplete.Format(ValraNix.Business.EmployeesTable.ReportsTo)
                    If Not resultItem Is Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        isReportsToStartsAdded = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", autoCompleteMatches)
                        If isReportsToStartsAdded Then
                                
                        End If
                    End If
                
                Next
                
                ' A batch shorter than 100 means there are no more records; otherwise the next
                ' batch is requested.
                If autoCompleteMatchesArr.Length < 100
                    Exit While
                End If
                pCount = pCount + 1
            End While
            
            ' Sorting uses the default comparer, so suggestions appear in string order rather than
            ' by relevance.
            autoCompleteMatches.Sort()
            
            ' With no matches the upper bound is -1, which declares an empty array.
            Dim list(autoCompleteMatches.Count - 1) As String
            
            Array.Copy(autoCompleteMatches.ToArray(), list, autoCompleteMatches.Count)
            Return list 
        End Function
        
        ''' <summary>
        ''' Builds the display text for one match, cut to about columnLength characters with "..."
        ''' marking removed text, and adds it to resultList unless an equal string is already there.
        ''' Returns True only when it added an item. The caller only passes a resultItem that
        ''' contains prefixText, so startIndex starts at 0 or more.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            
            Dim startIndex As Integer
            startIndex = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim addReturn As Boolean
            Dim returnResult As String = ""
            'Setting a flag to check if the startindex of the search string in the result item moved to the starting of the result due to the searchText 
            ' part of AutoTypeAheadWordSeparators
            Dim movedStartIndex As Boolean = False
            addReturn = False
            
            ' In words-starting mode, a match inside a word is moved back to the start of the
            ' whole run of non-space characters around it. For "Alpha-Beta" with prefix "beta",
            ' IndexOf gives 6 and the separator match "-Beta" moves it to 5. That character is not
            ' a space, so the back search matches from 0 and the full text is shown.
            If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startIndex <> 0 Then
                Dim resultAfterSeparator As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If resultAfterSeparator.IsMatch(resultItem) Then
                    ' The index now points at the separator character, one position before the
                    ' prefix.
                    startIndex = resultAfterSeparator.Match(resultItem).Index
                    movedStartIndex = True
                End If
                
                ' Skipped when the separator found is a space, so the display then starts at that
                ' space.
                If Not resultItem(startIndex).ToString() = " " Then
                    Dim resultAfterSeparatorWithBackSearch As New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If resultAfterSeparatorWithBackSearch.IsMatch(resultItem) Then
                        startIndex = resultAfterSeparatorWithBackSearch.Match(resultItem).Index
                        movedStartIndex = True
                    End If
                End If
            End If
            
            ' Only a match at the start, one moved to a word boundary, or any match in anywhere
            ' mode is displayed. A match in the middle of a word in words-starting mode returns
            ' False without adding anything.
            If startIndex = 0 Or movedStartIndex Or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                
                If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    
                    
                    Dim resultAfterSearchText As New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' In anywhere mode the start also moves back to the beginning of the first
                    ' word that contains the prefix.
                    If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso resultAfterSearchText.IsMatch(resultItem)
                        startIndex = resultAfterSearchText.Match(resultItem).Index
                        movedStartIndex = True
                    End If
                    ' Short tails are shown whole, and long ones are cut to exactly columnLength
                    ' characters. With columnLength 50 and an 80-character text starting at 0, the
                    ' result is 47 characters plus "...". Starting at 10, it is "..." plus 44
                    ' characters plus "...".
                    If (Len(resultItem) - startIndex) <= columnLength Then
                        If startIndex = 0 Then
                            returnResult = resultItem
                        Else
                            returnResult = "..." + resultItem.Substring(startIndex, Len(resultItem) - startIndex)
                        End If
                    Else
                        If startIndex = 0 Then
                            returnResult = resultItem.Substring(startIndex, columnLength - 3) & "..."
                        Else
                            returnResult = "..." + resultItem.Substring(startIndex, columnLength - 6) & "..."
                        End If
                    End If
                    
                ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    
                    ' MidPoint is half of columnLength, 25 for 50. A text that fits is shown
                    ' whole; otherwise the window is taken from the start, from the end, or around
                    ' the match, depending on where the match falls.
                    Dim MidPoint As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        returnResult = resultItem
                    Else
                        ' A match that ends exactly at columnLength shows the first columnLength
                        ' characters.
                        If (startIndex + Len(prefixText)) = columnLength Then
                            returnResult = resultItem.Substring(0, columnLength) & "..."
                        ElseIf (Len(resultItem) - startIndex) < MidPoint Then
                            ' A match within the last MidPoint characters shows the final
                            ' columnLength characters.
                            returnResult = "..." + resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                        ElseIf startIndex <= MidPoint Then
                            returnResult = resultItem.Substring(0, columnLength) & "..."
                        Else
                            ' Otherwise the window starts MidPoint characters before the match,
                            ' with "..." on both sides.
                            returnResult = "..." + resultItem.Substring(startIndex - MidPoint, columnLength) & "..."
                                
                        End If
                    End If
                    
                    
                ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    
                    'Setting the start index as the whitespace before the search string starts
                    
                    Dim whitespaceRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' The cut point moves to the first whitespace after the match start, so the
                    ' word containing the match is shown whole.
                    If whitespaceRegex.IsMatch(resultItem, startIndex + 1) Then
                        startIndex = whitespaceRegex.Match(resultItem, startIndex + 1).Index
                    Else
                        ' With no whitespace after the match, the cut point is the end of the
                        ' text.
                        startIndex = resultItem.Length
                    End If
                
                    If startIndex > (Len(resultItem)) Then
                        startIndex = (Len(resultItem))
                    End If
                    
                    ' When the cut point fits within columnLength, text is taken from the start.
                    ' Otherwise the window ends at the cut point and leaves room for the "..."
                    ' marks.
                    If startIndex <= columnLength Then
                        If startIndex = (Len(resultItem)) Then
                            returnResult = resultItem.Substring(0, startIndex)
                        Else
                            returnResult = resultItem.Substring(0, startIndex) & "..."
                        End If
                    Else
                        If startIndex = (Len(resultItem)) Then
                            returnResult = "..." & resultItem.Substring(startIndex - (columnLength - 3), (columnLength - 3))
                        Else
                            returnResult = "..." & resultItem.Substring(startIndex - (columnLength - 6), (columnLength - 6)) & "..."
                        End If
                    End If
                        
                End If
            
                ' If the display text spans lines, it is trimmed to the line holding the match.
                ' For "Notes" followed by a line feed and "beta here", with prefix "bet", the
                ' match is at 6. No break follows it, and the break before it at 5 is cut away,
                ' leaving "beta here".
                Dim res As Integer = returnResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                Dim lineBreakRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim lbReturn As Integer = -1
                ' Runs only when the prefix is still in the display text; truncation can cut it
                ' out, and then the line trimming is skipped.
                If res >= 0 AndAlso lineBreakRegex.IsMatch(returnResult, res) Then
                    lbReturn = lineBreakRegex.Match(returnResult, res).Index
                End If
                ' Cuts at the first line break after the match and puts back a trailing "..." if
                ' the text had one.
                If (lbReturn > -1) Then
                    If (returnResult.EndsWith("...")) Then
                        returnResult = returnResult.Substring(0, lbReturn) + "..."
                    Else
                        returnResult = returnResult.Substring(0, lbReturn)
                    End If
                End If
							
                ' RightToLeft with a start position searches backwards from the match for the
                ' nearest line break before it.
                Dim lineBreakBackRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim rbReturn As Integer = -1
                If res >= 0 AndAlso lineBreakBackRegex.IsMatch(returnResult, res) Then
                    rbReturn = lineBreakBackRegex.Match(returnResult, res).Index
                End If
                    
                If (rbReturn > -1) Then
                    If (returnResult.StartsWith("...")) Then
                        ' Everything up to and including that line break is removed, and a leading
                        ' "..." is put back if the text had one.
                        returnResult = "..." + returnResult.Substring(rbReturn + lineBreakBackRegex.Match(returnResult, res).Length)
                    Else
                        returnResult = returnResult.Substring(rbReturn + lineBreakBackRegex.Match(returnResult, res).Length)
                    End If
                End If
                
                ' Equal strings are added once, so two records with the same display text give a
                ' single suggestion. The duplicate returns False, and the caller tries the
                ' record's next field.
                If Not returnResult Is Nothing AndAlso Not resultList.Contains(returnResult) Then
                    resultList.Add(returnResult)
                    addReturn = True
                End If
            
            End If
            Return addReturn
        
        End Function
        
        
        ''' <summary>
        ''' Empty hook; the search box keeps the text restored in Control_Init or posted by the
        ''' user.
        ''' </summary>
        Public Overridable Sub SetEmployeesSearch()
        End Sub
        
        ''' <summary>
        ''' Rebuilds the filter list from the database and reselects values, passing the comma-split
        ''' session copy as the second argument of GetSelectedValueList. Splitting the
        ''' comma-prefixed format yields a leading empty entry. Up to 500 employees are listed.
        ''' </summary>
        Public Overridable Sub SetReportsToFilter()
            Dim PreviousValue As String
            Dim PreviousValueList As ArrayList = New ArrayList()
            
            PreviousValue = Nothing
            
            If (Me.InSession(Me.ReportsToFilter)) Then
                PreviousValue = Me.GetFromSession(Me.ReportsToFilter)
            End If
            
            If Not PreviousValue Is Nothing Then
                
                Dim values() As String = PreviousValue.Split(","c)
                Dim val As String
                For Each val In values
                    PreviousValueList.Add(val)
                Next
            End If
            Me.PopulateReportsToFilter(Utils.MiscUtils.GetSelectedValueList(Me.ReportsToFilter, PreviousValueList), 500)	    
        End Sub
        
        
        '''<summary>
        '''Populates the list items of the 'Select' control with the values of the ReportsTo 
        '''field. 
        '''</summary>
        Protected Overridable Sub PopulateReportsToFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
            
            
            ' Cleared first, so the temporary items Control_Init added are replaced by database
            ' items.
            Me.ReportsToFilter.Items.Clear()
            
                        
            ' Setup the WhereClause and add filters.
            Dim wc As WhereClause = Me.CreateWhereClause_ReportsToFilter()
            
            ' Setup the OrderBy
            Dim orderBy As BaseClasses.Data.OrderBy = New BaseClasses.Data.OrderBy(False, True)
            
            orderBy.Add(ValraNix.Business.EmployeesTable.LastName, BaseClasses.Data.OrderByItem.OrderDir.Asc)
            
            ' The placeholder always sits at index 0, ahead of the database items.
            Me.ReportsToFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "ValraNix"), "--PLEASE_SELECT--"))
            
            Dim noValueFormat as String = Me.Page.GetResourceValue("Txt:Other", "ValraNix")
            
            ' Get the Distinct Employees that satisfy the where clause and sort order, and
            ' set the values in the list. Create maximum of maxItems records. 
            Dim itemList() As ValraNix.Business.EmployeesRecord
            itemList = Nothing
            
            ' Pages of maxItems records are read until a page comes back short or maxItems items
            ' have been added. With maxItems 500, one full page of 500 employees with IDs ends the
            ' loop, and so does a page of 120.
            If wc.RunQuery Then
                Dim itemLoopCount As Integer = 0
                Dim iterationCount As Integer = 0
                
                Do 
                    itemList = ValraNix.Business.BaseEmployeesTable.GetRecords(wc, orderBy, iterationCount, maxItems)
                    
                    For Each itemValue As ValraNix.Business.EmployeesRecord In itemList
                    
                        ' Create the item and add to the list.
                        Dim fvalue As String = Nothing
                        Dim ftext As String = Nothing
                                      
                        ' Records without an EmployeeID are skipped. The item text is the last
                        ' name, or the ID when the last name is blank.
                        If itemValue.EmployeeIDSpecified Then
                            fvalue = itemValue.EmployeeID.ToString()
                                        
                            ftext = itemValue.Format(ValraNix.Business.EmployeesTable.LastName)
                            
                            If ftext Is Nothing OrElse ftext.Trim() = "" Then
                                ftext = fvalue
                            End If
                                        
                            Dim newItem As New ListItem(ftext, fvalue)
                                      
                            ' ListItem equality compares both text and value, so the same employee
                            ' met twice is listed once.
                            If itemLoopCount < maxItems AndAlso Not Me.ReportsToFilter.Items.Contains(newItem) Then
                                        
                                Me.ReportsToFilter.Items.Add(newItem)
                                itemLoopCount = itemLoopCount + 1
                            End If
                        End If
                        
                    Next
                    iterationCount = iterationCount + 1
                Loop While ((itemList.Length = maxItems) AndAlso (itemLoopCount < maxItems))
                            
            End If
            
            ' Reapplies the saved selection to the rebuilt items; with no list or an empty one,
            ' the placeholder is selected instead.
            BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ReportsToFilter, selectedValue)
            
            If (Me.ReportsToFilter.SelectedValue Is Nothing) OrElse IsNothing(selectedValue) OrElse (selectedValue.Count = 0) Then
                Me.ReportsToFilter.SelectedValue = "--PLEASE_SELECT--"				
            End If 
            
            
        End Sub	
        
        
        
        
        ''' <summary>
        ''' Returns a clause with no conditions, so the filter list offers every employee; a derived
        ''' class can override it to narrow the choices.
        ''' </summary>
        Public Overridable Function CreateWhereClause_ReportsToFilter() As WhereClause
            
            ' Create a where clause for the filters in the panel.
            ' This function creates a this where clause while populating the items in the control.
            Dim wc As WhereClause
            wc = New WhereClause()
            
            Return wc

    
        End Function
        
        
        Public Overridable Sub Validate()
            ' All field validator controls set True, continue processing.
                  
        End Sub
    
        ''' <summary>
        ''' Deletes the current record by the key held in RecordUniqueId; a record that was never
        ''' saved has nothing to delete. Runs inside the transaction started by
        ''' EmployeesDeleteButton_Click.
        ''' </summary>
        Public Overridable Sub Delete()
            
            ' If this is a new record then just get out of here.
            If Me.IsNewRecord Then
                Return
            End If
            
            
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            ValraNix.Business.BaseEmployeesTable.DeleteRecord(pk)
                  
        End Sub             
                						 							
          	
        '''<summary>
        '''This section contains the event handlers for the buttons and other input events on this page
        '''</summary>
        
        '''<summary>
        '''Button click  method for the <see cref="EmployeesPagination"/> first page
        '''</summary>
        Public Overridable Sub EmployeesPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                ' The first page is index 0; DataChanged makes Control_PreRender reload at that
                ' position.
                Me.PageIndex = 0
                Me.DataChanged = True
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        '''<summary>
        '''Button click  method for the <see cref="EmployeesPagination"/> last page
        '''</summary>
        Public Overridable Sub EmployeesPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                ' Only a flag is set here; LoadData turns it into TotalPages - 1 once the record
                ' count is known.
                Me.DisplayLastPage = True
                Me.DataChanged = True
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        '''<summary>
        '''Button click  method for the <see cref="EmployeesPagination"/> next page
        '''</summary>
        Public Overridable Sub EmployeesPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                ' There is no upper check here; LoadData clamps an index past the last record back
                ' to the last one.
                Me.PageIndex += 1
                Me.DataChanged = True
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        '''<summary>
        '''Button click  method for Page Size Button <see cref="EmployeesPagination"/>
        '''</summary>
        Public Overridable Sub EmployeesPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
                ' The code here would be invoked after the click handler's code!
                Me.DataChanged = True
                ' The typed page is one-based, so "3" becomes index 2. Text that is not a number
                ' makes Integer.Parse throw. The catch then sets ErrorOnPage, which stops
                ' Control_PreRender from reloading, and shows the message.
                Me.PageIndex = Integer.Parse(Me.EmployeesPagination.CurrentPage.Text) - 1
                
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        '''<summary>
        '''Button click  method for the <see cref="EmployeesPagination"/> previous page
        '''</summary>
        Public Overridable Sub EmployeesPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                ' At the first record the click does nothing, and no reload is requested.
                If (Me.PageIndex > 0) Then
                    Me.PageIndex -= 1    
                    Me.DataChanged = True    
                End If
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        Protected Overridable Sub ReportsToFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)	
            ' Changing the manager selection requests a reload; CreateWhereClause then reads the
            ' new selection.
            Me.DataChanged = True        
        End Sub
            
        
        ''' <summary>
        ''' An empty clause, so the editing list offers every employee up to the cap the caller
        ''' passes.
        ''' </summary>
        Public Overridable Function CreateWhereClause_ReportsToDropDownList() As WhereClause
            
            ' Create a where clause for the filters in the panel.
            ' This function creates a this where clause while populating the items in the control.
            Dim wc As WhereClause
            wc = New WhereClause()
            
            Return wc

        End Function
        Public Overridable Function CreateWhereClause_TitleOfCourtesyDropDownList() As WhereClause
            
            ' Create a where clause for the filters in the panel.
            ' This function creates a this where clause while populating the items in the control.
            Dim wc As WhereClause
            wc = New WhereClause()
            
            Return wc

        End Function
        '''<summary>
        '''Populates the list items of the 'Select' control with the values of the ReportsTo 
        '''field. 
        '''</summary>
        Protected Overridable Sub PopulateReportsToDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            
            ' Cleared and refilled on every bind, starting with the placeholder, so an empty
            ' choice is always available.
            Me.ReportsTo.Items.Clear()
            
            Me.ReportsTo.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            
            ' Setup the WhereClause and add filters.
            Dim wc As WhereClause = Me.CreateWhereClause_ReportsToDropDownList()
            
            ' Setup the OrderBy
            Dim orderBy As BaseClasses.Data.OrderBy = New BaseClasses.Data.OrderBy(false, True)
            
            orderBy.Add(ValraNix.Business.EmployeesTable.LastName, BaseClasses.Data.OrderByItem.OrderDir.Asc)
                      
            ' Get the Distinct Employees that satisfy the where clause and sort order, and
            ' set the values in the list. Create maximum of maxItems records. 
            Dim itemList() As ValraNix.Business.EmployeesRecord
            itemList = Nothing
            
            ' Same paged loading as PopulateReportsToFilter: pages of maxItems are read until a
            ' page comes back short or maxItems items have been added.
            If wc.RunQuery Then
                Dim itemLoopCount As Integer = 0
                Dim iterationCount As Integer = 0
                
                Do 
                    itemList = ValraNix.Business.BaseEmployeesTable.GetRecords(wc, orderBy, iterationCount, maxItems)
                    
                    For Each itemValue As ValraNix.Business.EmployeesRecord In itemList
                    
                        ' Create the item and add to the list.
                        Dim fvalue As String = Nothing
                        Dim ftext As String = Nothing
                                      
                        If itemValue.EmployeeIDSpecified Then
                            fvalue = itemValue.EmployeeID.ToString()
                                        
                            ftext = itemValue.Format(ValraNix.Business.EmployeesTable.LastName)
                                        
                            
                            If ftext Is Nothing OrElse ftext.Trim() = "" Then
                                ftext = fvalue
                            End If
                                        
                            Dim newItem As New ListItem(ftext, fvalue)
                                      
                            If itemLoopCount < maxItems AndAlso Not Me.ReportsTo.Items.Contains(newItem) Then
                                        
                                Me.ReportsTo.Items.Add(newItem)
                                itemLoopCount = itemLoopCount + 1
                            End If
                        End If
                        
                    Next
                    iterationCount = iterationCount + 1
                Loop While ((itemList.Length = maxItems) AndAlso (itemLoopCount < maxItems))
                            
            End If
            
            ' A stored manager that is not among the loaded items, for instance one beyond the
            ' first 100 by last name, is looked up by EmployeeID and appended as a selected item,
            ' so saving the record keeps it. A value matched by item text also counts as found.
            If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" Then
               
                If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ReportsTo, selectedValue) AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.ReportsTo, selectedValue) Then
                    
                    Dim itemfilter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter(BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                    Dim itemWc As WhereClause = New WhereClause()
                
                    itemfilter.AddFilter(New ColumnValueFilter(ValraNix.Business.EmployeesTable.EmployeeID, selectedValue, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
                    itemWc.AddFilter(itemfilter, BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator)
                    ' Lookup errors are swallowed, which leaves the list without the extra item
                    ' rather than failing the bind.
                    Try
                        Dim dataItems() As ValraNix.Business.EmployeesRecord = ValraNix.Business.BaseEmployeesTable.GetRecords(itemWc, New BaseClasses.Data.OrderBy(false, false), 0, 1)
                        ' The item is added only when exactly one employee has that ID.
                        If dataItems IsNot Nothing AndAlso dataItems.Length = 1 Then
                            Dim fvalue As String = selectedValue
                            Dim ftext As String = ValraNix.Business.EmployeesTable.ReportsTo.Format(selectedValue)
                            
                            If ftext Is Nothing OrElse ftext.Trim() = "" Then
                                ftext = selectedValue
                            End If
                            Dim newItem As New ListItem(ftext, fvalue)
                            newItem.Selected = True
                                        
                            Me.ReportsTo.Items.Add(newItem)
                        End If
                    Catch
                    End Try
                End If
            End If
            
        End Sub
        
        
        '''<summary>
        '''Populates the list items of the 'Select' control with the values of the TitleOfCourtesy 
        '''field. 
        '''</summary>
        Protected Overridable Sub PopulateTitleOfCourtesyDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            
            Me.TitleOfCourtesy.Items.Clear()
                        
                    
            Me.TitleOfCourtesy.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            
            ' The titles come from a fixed list of permitted values rather than from the database.
            Utils.MiscUtils.PopulatePermittedValues(Me.TitleOfCourtesy, "'Dr.','Mr.','Miss','Mrs.','Ms.'")
                    
            If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" Then
               
                ' A stored title outside the permitted list is appended as a selected item, so it
                ' survives a save unchanged.
                If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.TitleOfCourtesy, selectedValue) AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.TitleOfCourtesy, selectedValue) Then
                    
                    
                    Dim fvalue As String = selectedValue
                    Dim ftext As String = ValraNix.Business.EmployeesTable.TitleOfCourtesy.Format(selectedValue)
                
                    If ftext Is Nothing OrElse ftext.Trim() = "" Then
                        ftext = selectedValue
                    End If
                    Dim newItem As New ListItem(ftext, fvalue)
                    newItem.Selected = True
                                
                    Me.TitleOfCourtesy.Items.Add(newItem)
                End If
            End If
            
        End Sub
        
        
        '''<summary>
        '''Button click  method for the <see cref="EmployeesDeleteButton"/>
        '''</summary>
        Public Overridable Sub EmployeesDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' The delete and its commit share one transaction. Any exception rolls it back, marks
            ' the page with an error and shows an alert, and the Finally block always ends the
            ' transaction.
            Try
            
                DbUtils.StartTransaction
                              
                ' On a page refresh the delete is skipped, but the commit below still runs with no
                ' changes.
                If (Not Me.Page.IsPageRefresh) Then
                    
                    ' With no DataSource and no stored key there is nothing to delete, which is
                    ' reported as an error.
                    If Me.GetRecord() Is Nothing Then
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                    End If
                    
                    Me.Delete()
                    Me.DataChanged = True
                    ' Both flags make Control_PreRender load another matching record in place of
                    ' the deleted one.
                    Me.ResetData = True
                End If
                
                
                Me.Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
            
        
        '''<summary>
        ''' 
        '''Button click  method for the  <see cref="EmployeesRefreshButton"/>
        '''</summary>
        Public Overridable Sub EmployeesRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Marks this panel and both tables for a reload in Control_PreRender and clears the
            ' tables' pending deletions, both in session and on the controls. A control missing
            ' from the page makes its access fail, which the catch reports as an alert.
            Try
                        
                'Refresh the data for the record control  
                Dim ctl As EmployeesRecordControl 
                ' The record control is found by ID from the page root, not taken from Me.
                ctl = CType(Me.Page.FindControlRecursively("EmployeesRecordControl"), EmployeesRecordControl)
                ctl.ResetData = True
    
                        
                'Refresh the data for the table control   				
                Dim tblcontrol As EmployeesTableControl
                tblcontrol = CType(Me.Page.FindControlRecursively("EmployeesTableControl"), EmployeesTableControl)
                tblcontrol.ResetData = True                         				
            				
                tblcontrol.RemoveFromSession(tblcontrol, "DeletedRecordIds")
                tblcontrol.DeletedRecordIds = Nothing
                   				
                'Refresh the data for the table control   				
                Dim tblcontrol_OrdersTableControl1 As OrdersTableControl1
                tblcontrol_OrdersTableControl1 = CType(Me.Page.FindControlRecursively("OrdersTableControl1"), OrdersTableControl1)
                tblcontrol_OrdersTableControl1.ResetData = True                         				
            				
                tblcontrol_OrdersTableControl1.RemoveFromSession(tblcontrol_OrdersTableControl1, "DeletedRecordIds")
                tblcontrol_OrdersTableControl1.DeletedRecordIds = Nothing
                   				
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        '''<summary>
        ''' 
        '''Button click  method for the  <see cref="EmployeesResetButton"/>
        '''</summary>
        Public Overridable Sub EmployeesResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Clears the filters and the current record; unlike ResetControl, it leaves the page
            ' index as it is.
            Try
                        
                ' Set controls to default values    			            
                
                Me.ReportsToFilter.ClearSelection()
                Me.EmployeesSearch.Text = ""
                Me.HireDateFromFilter.Text = ""
                Me.HireDateToFilter.Text = ""
                
                Me.RecordUniqueId = Nothing 
                ' The reload then runs with empty filters, so CreateWhereClause falls back to the
                ' query-string key or to no query at all.
                Me.DataChanged = True	   				
                   			
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        '''<summary>
        ''' 
        '''Button click  method for the  <see cref="EmployeesSaveButton"/>
        '''</summary>
        Public Overridable Sub EmployeesSaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Saves the record and its tables in one transaction. An exception rolls everything
            ' back, marks the page with an error and shows an alert, so Control_PreRender keeps
            ' the user's input instead of reloading.
            Try
                        
                DbUtils.StartTransaction
                
                
                ' A page refresh does not save again.
                If (Not Me.Page.IsPageRefresh) Then
                    
                    ' This explicit call is needed if the click event has been overriden. 
                    ' Processing this click might update the datasource, causing a 
                    ' refresh of the current record from the database. 
                    
                    Me.SaveData()
                    
                End If
                
                Me.Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
            
        
        
        '''<summary>
        '''Button click  method for the <see cref="EmployeesFilterButton"/>
        '''</summary>
        Public Overridable Sub EmployeesFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
                ' Filtering only requests a reload; CreateWhereClause reads the new filter values
                ' during Control_PreRender.
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
        '''<summary>
        '''Button click  method for the <see cref="EmployeesSearchButton"/>
        '''</summary>
        Public Overridable Sub EmployeesSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
                ' Same as the filter button: the search text is read during the reload.
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
            
        
                
        '''<summary>
        ''' This handler is invoked when the value of the record selector changes.
        ''' </summary>
        Protected Overridable Sub ReportsTo_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            
            Dim selVal As String
            
            ' With only the placeholder present there is nothing to reconcile.
            If Me.ReportsTo.Items.Count <= 1 Then
                Return
            End If
                      
            selVal = MiscUtils.GetValueSelectedPageRequest(Me.ReportsTo)
            If Not selVal Is Nothing AndAlso selVal.Trim() <> "" Then
           
                ' A posted value found among the items neither by value nor by text is checked
                ' against EmployeeID. If exactly one employee matches, it is added as a selected
                ' item; lookup errors are ignored.
                If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ReportsTo, selVal) AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.ReportsTo, selVal) Then
                
                    Dim itemfilter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter(BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                    Dim itemWc As WhereClause = New WhereClause()
                
                    itemfilter.AddFilter(New ColumnValueFilter(ValraNix.Business.EmployeesTable.EmployeeID, selVal, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
                    itemWc.AddFilter(itemfilter, BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator)
                
                    Try
                        Dim dataItems() As ValraNix.Business.EmployeesRecord = ValraNix.Business.BaseEmployeesTable.GetRecords(itemWc, New BaseClasses.Data.OrderBy(false, false), 0, 1)
            
                        If dataItems IsNot Nothing AndAlso dataItems.Length = 1 Then
                            Dim fvalue As String = selVal
                            Dim ftext As String = ValraNix.Business.EmployeesTable.ReportsTo.Format(selVal)
                    
                        
                            If ftext Is Nothing OrElse ftext.Trim() = "" Then
                                ftext = selVal
                            End If
                            Dim newItem As New ListItem(ftext, fvalue)
                            newItem.Selected = True
                                
                            Me.ReportsTo.Items.Add(newItem)
                        End If
                    Catch
                    End Try
                End If
            End If
                    
            
        End Sub
        '''<summary>
        ''' This handler is invoked when the value of the record selector changes.
        ''' </summary>
        Protected Overridable Sub TitleOfCourtesy_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            
            Dim selVal As String
            
            ' Same reconciliation as ReportsTo_SelectedIndexChanged, except that an unknown title
            ' is added without a database check.
            If Me.TitleOfCourtesy.Items.Count <= 1  Then
                Return
            End If
                      
            selVal = MiscUtils.GetValueSelectedPageRequest(Me.TitleOfCourtesy)
            
            If Not selVal Is Nothing AndAlso selVal.Trim() <> "" Then
           
                If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.TitleOfCourtesy, selVal) AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.TitleOfCourtesy, selVal) Then
                
                    Dim fvalue As String = selVal
                    Dim ftext As String = ValraNix.Business.EmployeesTable.TitleOfCourtesy.Format(selVal)
                
                    If ftext Is Nothing OrElse ftext.Trim() = "" Then
                        ftext = selVal
                    End If
                    Dim newItem As New ListItem(ftext, fvalue)
                    newItem.Selected = True
                            
                    Me.TitleOfCourtesy.Items.Add(newItem)
                End If
            End If
                    
            
        End Sub
        
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub BirthDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub Country_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub Extension_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub FirstName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub HireDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub HomePhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub LastName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub Notes_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub Password_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub PostalCode_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub Region_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        '''<summary>
        ''' This handler is invoked when the value of the text changes.
        ''' </summary>
        Protected Overridable Sub Title_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            
        End Sub
        
        
        '''<Summary>
        '''property to get previous values of UI variables stored in view state
        '''</Summary>
        Public Overridable Property  PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
            
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable
        
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
            End Get
            
            Set(ByVal value As Boolean)
                _IsNewRecord = value
            End Set
            
        End Property
        ''' <summary>
        ''' Defaults to True. DataBind sets it for each record, and the view state methods carry it
        ''' across postbacks.
        ''' </summary>
        Private _IsNewRecord As Boolean = True
        
        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            
            Set(ByVal value As Boolean)
                _DataChanged = value
            End Set
            
        End Property
        ''' <summary>
        ''' Plain fields, not view state: DataChanged and ResetData start False on every request and
        ''' are set only by handlers during that request.
        ''' </summary>
        Private _DataChanged As Boolean = False
        
        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            
            Set(ByVal value As Boolean)
                _ResetData = value
            End Set
            
        End Property
        Private _ResetData As Boolean = False
        
        ''' <summary>
        ''' Kept in view state under its own key, so the record key survives postbacks even though
        ''' DataSource does not.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseEmployeesRecordControl_Rec"), String)
            End Get
            
            Set(ByVal value As String)
                Me.ViewState("BaseEmployeesRecordControl_Rec") = value
            End Set
            
        End Property
        
        Public Property DataSource() As EmployeesRecord
            Get
                Return Me._DataSource
            End Get
            
            Set(ByVal value As EmployeesRecord)
                Me._DataSource = value
            End Set
            
        End Property
        ''' <summary>
        ''' Not persisted; LoadData fills it again on each request that reloads.
        ''' </summary>
        Private _DataSource As EmployeesRecord
        
        ''' <summary>
        ''' Written to view state by SaveViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                return _checkSum
            End Get
            Set
                _checkSum = value
            End Set
        End Property
        Private _checkSum As String
        
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
        
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        
        End Property
        Private _TotalPages As Integer
        
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
        
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        
        End Property
        ''' <summary>
        ''' Zero-based position of the shown record among the matches.
        ''' </summary>
        Private _PageIndex As Integer
        
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
        
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        
        End Property
        Private _PageSize As Integer
        
                 
        Public Property TotalRecords() As Integer 
            Get
                Return Me._TotalRecords 
            End Get
            Set(ByVal Value As Integer)
                ' Setting the total also derives TotalPages when PageSize is positive: 23 records
                ' with a page size of 10 give Math.Ceiling(2.3) = 3 pages. With a PageSize of 0,
                ' the page count is left as it was.
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
                End If    
                Me._TotalRecords = Value
            End Set
        End Property
        Private _TotalRecords As Integer 
        
        ''' <summary>
        ''' Set by the last-page button and consumed by LoadData.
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
            		 		
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal Value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = Value
            End Set
        End Property
        ''' <summary>
        ''' Nothing until Control_Init or LoadViewState assigns an order.
        ''' </summary>
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
			
        
        ''' <summary>
        ''' Each control property searches this panel's control tree by ID on every access, so
        ''' results are not cached. A control of a different type under the same ID makes the cast
        ''' throw.
        ''' </summary>
        Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property BirthDate() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDate"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property BirthDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDateLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property Country() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), Literal)
            End Get
        End Property
                                
                        
            
        Public ReadOnly Property EmployeesDeleteButton() As System.Web.UI.WebControls.ImageButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesDeleteButton"), ImageButton)
            End Get
        End Property
        
                                
                        
        Public ReadOnly Property EmployeesFilterButton() As IThemeButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesFilterButton"), IThemeButton)
            End Get
        End Property
        
                    
                        
        ''' <summary>
        ''' The pager is reached through an interface, so any control that implements it under this
        ''' ID works here.
        ''' </summary>
        Public ReadOnly Property EmployeesPagination() As IPaginationShort 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesPagination"), IPaginationShort)
            End Get
        End Property
        
                    
            
        Public ReadOnly Property EmployeesRefreshButton() As System.Web.UI.WebControls.ImageButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRefreshButton"), ImageButton)
            End Get
        End Property
        
                        
            
        Public ReadOnly Property EmployeesResetButton() As System.Web.UI.WebControls.ImageButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesResetButton"), ImageButton)
            End Get
        End Property
        
                        
            
        Public ReadOnly Property EmployeesSaveButton() As System.Web.UI.WebControls.ImageButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesSaveButton"), ImageButton)
            End Get
        End Property
        
                        
                
        Public ReadOnly Property EmployeesSearch() As System.Web.UI.WebControls.TextBox 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesSearch"), TextBox)
            End Get
        End Property
            
                    
                    
        Public ReadOnly Property EmployeesSearchButton() As IThemeButton 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesSearchButton"), IThemeButton)
            End Get
        End Property
        
                    
        
        Public ReadOnly Property EmployeesTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesTitle"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property Extension() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Extension"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property ExtensionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtensionLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property HireDate() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDate"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property HireDateFromFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateFromFilter"), TextBox)
            End Get
        End Property
                        
                                        
        
        Public ReadOnly Property HireDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property HireDateLabel2() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateLabel2"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property HireDateToFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateToFilter"), TextBox)
            End Get
        End Property
                        
                                        
        
        Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property LastNameLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel1"), Literal)
            End Get
        End Property
                                
                        
        
        ''' <summary>
        ''' The notes field is a rich-text editor whose content is read and written through Value
        ''' rather than Text.
        ''' </summary>
        Public ReadOnly Property Notes() As FredCK.FCKeditorV2.FCKeditor
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Notes"), FredCK.FCKeditorV2.FCKeditor)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property NotesLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NotesLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property Password() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Password"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property PasswordLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PasswordLabel"), Literal)
            End Get
        End Property
                                
                        
        
        ''' <summary>
        ''' The upload control that GetPhoto reads; PhotoImage shows the stored photo.
        ''' </summary>
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), FileUpload)
            End Get
        End Property
                        
                 
        
        Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage"), System.Web.UI.WebControls.Image)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property Region() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property ReportsTo() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsTo"), DropDownList)
            End Get
        End Property
                        
                        
                					
        
        ''' <summary>
        ''' A ListBox, so several managers can be selected at once; CreateWhereClause ORs all the
        ''' selected values.
        ''' </summary>
        Public ReadOnly Property ReportsToFilter() As System.Web.UI.WebControls.ListBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsToFilter"), ListBox)
            End Get
        End Property
                        
                                        
        
        Public ReadOnly Property ReportsToLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsToLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property ReportsToLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsToLabel1"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property Title() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), TextBox)
            End Get
        End Property
                        
                                
        
        Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), Literal)
            End Get
        End Property
                                
                        
        
        Public ReadOnly Property TitleOfCourtesy() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy"), DropDownList)
            End Get
        End Property
                        
                        
                					
        
        Public ReadOnly Property TitleOfCourtesyLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesyLabel"), Literal)
            End Get
        End Property
                                
                        
    			
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' Redirect URLs are expanded against this panel through the page's
            ' EvaluateExpressions.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        ''' <summary>
        ''' Resolves expressions in a URL using the current record. A failure to get the record is
        ''' ignored. A URL containing "{" needs a record and throws a localized error when none
        ''' exists, while other URLs pass through with a Nothing record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As EmployeesRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
        
        ''' <summary>
        ''' DataSource is preferred. Between reloads the record is re-read from the key in
        ''' RecordUniqueId, and with neither the result is Nothing, which the delete handler reports
        ''' as no selection.
        ''' </summary>
        Public Overridable Function GetRecord() As EmployeesRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing Then
                Return ValraNix.Business.BaseEmployeesTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Return Nothing
        End Function
        	  	
        ''' <summary>
        ''' Hides the base Page property behind the application page type, so members used
        ''' throughout this class, such as ErrorOnPage and GetResourceValue, need no cast.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
    
    
    End Class
  
End Namespace
