' Shows one Orders record at a time and chooses it with two multi-select list boxes (customer and
' employee), a free-text search box and a shipped-date range. The pager steps through the matching
' records one per page. Init restores filter values saved in session, Load attaches the button and
' pager handlers, and those handlers mostly just set flags or redirect. PreRender then reloads
' through LoadData, which builds the condition in CreateWhereClause and picks the record at
' PageIndex, and through DataBind, which formats the fields and rebinds three related record
' controls. Filter state goes into session twice: per-control entries for later visits, and _Ajax
' entries that the autocomplete search reads.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Text
Imports System.Data.SqlClient

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports System.Collections.Generic
Imports System.Text.RegularExpressions


#End Region

  
Namespace Controls.SelectEditOrders

#Region "BaseOrdersRecordControl Class"
'
' Base class for the OrdersRecordControl Control.
'
' This class is intended to contain the 
' generated web form code that would have been in the base class. This allows 
' us to regenerate the base class anytime we add or remove controls. In our 
' record control class we will write the event handlers and all other code.
'
Public Class BaseOrdersRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl
        
        ''' <summary>
        ''' Backing store for PreviousUIData. It starts as an empty table rather than Nothing, so a
        ''' caller can read from it without checking for Nothing first.
        ''' </summary>
        Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable
        ''' <summary>
        ''' Starts True and stays True until DataBind finds a record that IsCreated. SaveViewState
        ''' and LoadViewState carry it across postbacks, and Delete does nothing while it is True.
        ''' </summary>
        Private _IsNewRecord As Boolean = true
        ''' <summary>
        ''' Request-scoped flag raised by the pager, filter, search and reset handlers. PreRender
        ''' reloads and rebinds when it is set. It is not stored in ViewState, so every request
        ''' starts with False.
        ''' </summary>
        Private _DataChanged As Boolean = false
        ''' <summary>
        ''' Second reload trigger for PreRender, raised after a save, a delete or a refresh. Like
        ''' DataChanged, it is not persisted and only lasts for the current request.
        ''' </summary>
        Private _ResetData As Boolean = false
       
              
        ''' <summary>
        ''' The record currently displayed. LoadData fills it on each reload, either with a record
        ''' fetched by key or with an empty OrdersRecord when nothing matches. GetRecord returns it
        ''' before falling back to RecordUniqueId.
        ''' </summary>
        Private _DataSource As OrdersRecord
        ''' <summary>
        ''' Backing store for CheckSum. SaveViewState writes it to ViewState, but LoadViewState in
        ''' this class does not read it back.
        ''' </summary>
        Private _checkSum As String
                
        

#Region "Page Event Handlers"

        ''' <summary>
        ''' This event handler is invoked when the control is instantiated
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As  System.EventArgs) Handles MyBase.Init
        
            ' Setup the filter and search events.
            AddHandler CustomerIDFilter.SelectedIndexChanged, AddressOf CustomerIDFilter_SelectedIndexChanged
            ' The handlers are attached during Init, before postback change events are raised, so
            ' a changed selection in either list box reaches its SelectedIndexChanged handler in
            ' the same request and sets DataChanged.
            AddHandler EmployeeIDFilter.SelectedIndexChanged, AddressOf EmployeeIDFilter_SelectedIndexChanged
    
            ' Restores the customer list box from session only on the first GET. On postbacks the
            ' list box keeps the selection the browser posted. The saved string is a comma-joined
            ' list that starts with a comma, because SaveControlsToSession writes "," before each
            ' value.
            If (Not Me.Page.IsPostBack)
            
                Dim initialVal As String = ""
                If (InSession(CustomerIDFilter))
                    initialVal = GetFromSession(CustomerIDFilter)
                End If
                If (initialVal <> "")
                
                        ' Translate the comma delimited multi-selectlist selected item string to string array 
                        Dim selItems As String() = initialVal.Split(New Char (){","c})
                        ' selItemCount counts the items added so far and is also the index of the
                        ' item just added. For the saved string ",A,B", Split gives "", "A", "B";
                        ' the empty first piece is skipped, then A is added at index 0 and B at
                        ' index 1.
                        Dim selItemCount As Integer = 0
                        For Each item As String In selItems
                             
                            ' Find and select the items from the multi-select.
                            If selItemCount = 0 AndAlso item.ToString.Equals("") Then
                            ' An empty piece is skipped only while nothing has been added yet, so
                            ' only the leading empty element produced by the leading comma is
                            ' dropped.
                            Continue For
                            End If
                            ' These items are placeholders that carry only the saved values.
                            ' SetCustomerIDFilter in DataBind clears the list and refills it from
                            ' the database. Because ClearControlsFromSession runs at the end of
                            ' Init, these selected items are what later code sees of the saved
                            ' choice.
                            CustomerIDFilter.Items.Add(item)
                            CustomerIDFilter.Items(selItemCount).Selected = True
                            selItemCount = selItemCount + 1
                        Next
                        
                        ' Marks every item in the box as selected. After the loop above, each
                        ' added item is already selected, so this pass only confirms that the
                        ' whole restored list counts as the selection.
                        For Each item As ListItem In CustomerIDFilter.Items
                            item.Selected = True
                        Next 
                                                                        
                    End If
            
                
            End If
            
            ' Same first-load restore for the employee list box, using the same comma-joined
            ' format and the same rule of skipping the leading empty piece.
            If (Not Me.Page.IsPostBack)
            
                Dim initialVal As String = ""
                If (InSession(EmployeeIDFilter))
                    initialVal = GetFromSession(EmployeeIDFilter)
                End If
                If (initialVal <> "")
                
                        ' Translate the comma delimited multi-selectlist selected item string to string array 
                        Dim selItems As String() = initialVal.Split(New Char (){","c})
                        Dim selItemCount As Integer = 0
                        For Each item As String In selItems
                             
                            ' Find and select the items from the multi-select.
                            If selItemCount = 0 AndAlso item.ToString.Equals("") Then
                            Continue For
                            End If
                            EmployeeIDFilter.Items.Add(item)
                            EmployeeIDFilter.Items(selItemCount).Selected = True
                            selItemCount = selItemCount + 1
                        Next
                        
                        For Each item As ListItem In EmployeeIDFilter.Items
                            item.Selected = True
                        Next 
                                                                        
                    End If
            
                
            End If
            
            ' The free-text search box is restored on first load only, and only when the saved
            ' text is not empty.
            If (Not Me.Page.IsPostBack)
            
                Dim initialVal As String = ""
                If (InSession(OrdersSearch))
                    initialVal = GetFromSession(OrdersSearch)
                End If
                
                If (initialVal <> "")
                                          
                                OrdersSearch.Text = initialVal
                            
                    
                End If
                
            
            End If
            
            ' The lower bound of the shipped-date range is restored as raw text. CreateWhereClause
            ' parses it later, so whatever text was saved here is what gets parsed.
            If (Not Me.Page.IsPostBack)
            
                Dim initialVal As String = ""
                If (InSession(ShippedDateFromFilter))
                    initialVal = GetFromSession(ShippedDateFromFilter)
                End If
                
                If (initialVal <> "")
            
                    ShippedDateFromFilter.Text = initialVal
                
                End If
                
            
            End If

            ' The upper bound of the shipped-date range is restored the same way, as raw text to
            ' be parsed later by CreateWhereClause.
            If (Not Me.Page.IsPostBack)
            
                Dim initialVal As String = ""
                If (InSession(ShippedDateToFilter))
                    initialVal = GetFromSession(ShippedDateToFilter)
                End If
                
                If (initialVal <> "")
            
                    ShippedDateToFilter.Text = initialVal
                
                End If
                
            
            End If


            ' Control Initializations.
            ' Initialize the table's current sort order.
            If InSession(Me, "Order_By") Then
            
                ' Sort order comes from the session as XML when present. Otherwise a default
                ' OrderBy is built. On postbacks, LoadViewState sets CurrentSortOrder again, after
                ' this point.
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
                
            Else
            
                Me.CurrentSortOrder = New OrderBy(true, true)
                
            End If

            ' Setup default pagination settings.
            
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
            
            ' This must run last in Init. Every value above is read from session before
            ' ClearControlsFromSession removes the filter entries and Page_Index. Moving it
            ' earlier would restore nothing. It leaves Order_By in session.
            Me.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' This event handler is invoked when the control is loaded
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As  System.EventArgs) Handles MyBase.Load

            ' Show confirmation message on Click
            Me.SaveControlsToSession_Ajax()
            ' Adds a browser confirm in front of the postback; returning false from onClick
            ' cancels the click, so OrdersDeleteButton_Click runs only after the user agrees.
            ' Before this, SaveControlsToSession_Ajax writes the _Ajax session copies on every
            ' Load, so the autocomplete query sees this request's posted filter values.
            Me.OrdersDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

            ' Setup the pagination events.
            AddHandler Me.OrdersPagination.FirstPage.Click, AddressOf OrdersPagination_FirstPage_Click
            ' Handlers attached with AddHandler are not kept between requests, so they are
            ' attached again on every Load. Each pager button only changes PageIndex or
            ' DisplayLastPage and raises DataChanged.
            AddHandler Me.OrdersPagination.LastPage.Click, AddressOf OrdersPagination_LastPage_Click
            ' Next has no upper-bound check. LoadData clamps PageIndex back into range when it
            ' reloads.
            AddHandler Me.OrdersPagination.NextPage.Click, AddressOf OrdersPagination_NextPage_Click
            ' The page-size button reads the typed page number from the pager's CurrentPage text
            ' box.
            AddHandler Me.OrdersPagination.PageSizeButton.Click, AddressOf OrdersPagination_PageSizeButton_Click
            ' Previous only moves when PageIndex is above zero; see its handler.
            AddHandler Me.OrdersPagination.PreviousPage.Click, AddressOf OrdersPagination_PreviousPage_Click
            

            ' Setup the button events.
            AddHandler Me.OrdersCopyButton.Click, AddressOf OrdersCopyButton_Click
            ' Delete runs inside a transaction and skips its work on a browser refresh; see
            ' OrdersDeleteButton_Click.
            AddHandler Me.OrdersDeleteButton.Click, AddressOf OrdersDeleteButton_Click
            ' Copy, Edit and New redirect to other pages; Copy and Edit put the current record's
            ' key into the URL.
            AddHandler Me.OrdersEditButton.Click, AddressOf OrdersEditButton_Click
            ' New redirects without a {PK} placeholder, so it works even when no record is
            ' selected.
            AddHandler Me.OrdersNewButton.Click, AddressOf OrdersNewButton_Click
            ' Refresh sets ResetData on all four record controls on the page, not only on this
            ' one.
            AddHandler Me.OrdersRefreshButton.Click, AddressOf OrdersRefreshButton_Click
            ' Reset clears the filter inputs and the record key, then raises DataChanged.
            AddHandler Me.OrdersResetButton.Click, AddressOf OrdersResetButton_Click
            ' The filter and search buttons are IThemeButton wrappers, so the Click event is taken
            ' from their inner Button.
            AddHandler Me.OrdersFilterButton.Button.Click, AddressOf OrdersFilterButton_Click
            AddHandler Me.OrdersSearchButton.Button.Click, AddressOf OrdersSearchButton_Click
        End Sub
#End Region

#Region "Control Methods"

        ''' <summary>
        ''' Loads the single record to display. It builds the condition from the filters, counts the
        ''' matching records into TotalPages (one record per page), fetches the matching keys in
        ''' sort order, clamps PageIndex, and then reads the record at that index again by its key.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' LoadData reads database data and assigns it to UI controls.
        
            ' Build the WHERE clause and the ORDER BY clause to include sort and search criteria.
        
            Dim wc As WhereClause = CreateWhereClause()
            
                
        
            ' The panel is looked up by ID anywhere below this control. It is shown first and
            ' hidden again only on the empty paths, so a panel hidden on an earlier request
            ' becomes visible once a record matches.
            Dim controlPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"), Panel)
            If Not controlPanel Is Nothing Then
                controlPanel.Visible = True
            End If
            ' If the WHERE clause is Null then we should exit.
            If wc Is Nothing OrElse (Not wc.RunQuery) Then
                ' Initialize the DataSource to a new empty record.
                Me.DataSource = New OrdersRecord
                
                ' With no condition, or one that says not to run, DataSource becomes a new empty
                ' OrdersRecord instead of Nothing. DataBind therefore still fills every field with
                ' column defaults, and IsCreated is False, so IsNewRecord stays True.
                If Not controlPanel Is Nothing Then
        
                    ' Set visibility for the entire control
                    controlPanel.Visible = False
        
                End If
                ' Exiting here will leave the control blank.
                Exit Sub
            End If
        
            ' Here we get the total number of records from the DB that satisfy the WHERE clause (if any).
            Me.TotalPages = BaseOrdersTable.GetRecordCount(wc)
            
            ' Here we check whether the current page index from the pagination control is greater 
            ' than the total number of pages.  This condition occurs when the last visible page
            ' is deleted completely.
            If Me.DisplayLastPage Then
                ' Set by the Last button. TotalPages holds the matching-record count, so with 7
                ' matches PageIndex becomes 6. DisplayLastPage is not cleared here, but it is not
                ' kept between requests either.
                Me.PageIndex = Me.TotalPages - 1
            End If
            
            ' Here we load the DataSource for the control.  If there is sort criteria, then we pass it in 
            ' in order to load the sorted data.
            Dim orderByClause As OrderBy = CreateOrderBy()
            ' Fetches the first batch of matching records in the current sort order. Only their
            ' primary keys are used afterwards, because the displayed record is read again by key
            ' below.
            Dim recs() As OrdersRecord = BaseOrdersTable.GetRecords(wc, orderByClause, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
        
        
            ' No matches: the index goes back to 0, the placeholder record is installed and
            ' RecordUniqueId is cleared. Clearing the key stops GetRecord and Delete from acting
            ' on a key left over from an earlier request.
            If recs.Length = 0 Then
            
                        
                ' Here we set Page_Index to 0 if no records were found with non-zero page index.
                Me.PageIndex = 0
                        
                        
                
                            
                ' Initialize the DataSource to a new empty record.
                Me.DataSource = New OrdersRecord 
                ' Because the key lives in ViewState, clearing it here also clears it for the next
                ' postback.
                Me.RecordUniqueId = Nothing  
                
                ' Hiding the panel also makes SaveData stop early, before it saves anything.
                If Not controlPanel Is Nothing Then
        
                    ' Set visibility for the entire control
                    controlPanel.Visible = False
        
                End If
                ' Exiting here will leave the control blank.
                Exit Sub
            End If
                    
                    
                    
      
            ' Keeps PageIndex inside the fetched array. For example, with 3 records a PageIndex of
            ' 5 becomes 2, and -1 becomes 0. The record at that index is then reloaded through
            ' GetRecord using its ID as an XML key, with caching allowed.
            If Me.PageIndex >= recs.Length
                Me.PageIndex = recs.Length - 1
                        
            ElseIf Me.PageIndex < 0
                ' Here we handle the case where the pagination control specified a negative page index.
                ' This would occur only if the value in OrdersPagination_CurrentPage was manually modified.
                Me.PageIndex = 0
                        
            End If
            
            ' Initialize the DataSource by Getting the record from the DB, honoring the caching setting.
            Me.DataSource = BaseOrdersTable.GetRecord(CType(recs(Me.PageIndex), PrimaryKeyRecord).GetID.ToXmlString(), True)
            
      
                    
                              
        End Sub
        
        ''' <summary>
        ''' Binds the current DataSource to the screen in a fixed order: the base DataBind, then the
        ''' pager, then each field setter, then the new-record state and saved key, and finally a
        ''' reload and bind of the related Customers, Employees and Shippers record controls.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the data to the UI controls. It handles all of the 
            ' tasks required to get the data ready for display.
            ' It also stores the data values into ControlState so that they can be compared
            ' later on to determine if the user made changes.
      
            ' Call DataBind on the parent class
            ' This implementation assumes that you will call DataBind before doing anything else.
            MyBase.DataBind()
            
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then 
                ' Guards against a DataBind without a prior LoadData, or a key lookup in LoadData
                ' that returned Nothing. In that case the pager, fields and related controls keep
                ' their previous state.
                Return
            End If

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Call the Set methods for each controls on the panel
            
                SetCreatedOn()
            
                ' The *Label setters are empty in this class. They are override points, called on
                ' every bind, for a derived class that wants to change the caption literals.
                SetCreatedOnLabel()
                
                ' Rebuilds the customer list box from the database on every bind and restores the
                ' previous selection into the new items.
                SetCustomerIDFilter()
            
                SetCustomerIDLabel()
                
                ' Rebuilds the employee list box in the same way, but from the Employees table.
                SetEmployeeIDFilter()
            
                SetEmployeeIDLabel()
                
                SetFreight()
            
                SetFreightLabel()
                
                SetOrderDate()
            
                SetOrderDateLabel()
                
                ' Empty hook. The search box text is not touched here, so it keeps the posted
                ' text, or the text restored in Init.
                SetOrdersSearch()
            
                
                SetRequiredDate()
            
                SetRequiredDateLabel()
                
                SetShipAddress()
            
                SetShipAddressLabel()
                
                SetShipCity()
            
                SetShipCityLabel()
                
                SetShipCountry()
            
                SetShipCountryLabel()
                
                SetShipName()
            
                SetShipNameLabel()
                
                SetShippedDate()
            
                SetShippedDateLabel()
                
                ' A second caption next to the shipped-date range; it is also only an override
                ' point.
                SetShippedDateLabel1()
            
                SetShipPostalCode()
            
                SetShipPostalCodeLabel()
                
                SetShipRegion()
            
                SetShipRegionLabel()
                
                SetUpdatedOn()
            
                SetUpdatedOnLabel()
            
            ' setting IsNewRecord to true, so that the save button is handled correctly at the end of this method.
            Me.IsNewRecord = True
            ' IsCreated separates a record read from the database from the empty placeholder
            ' LoadData installs. Only a real record stores its primary key as XML in
            ' RecordUniqueId, which Delete and GetRecord depend on.
            If Me.DataSource.IsCreated Then
                ' Persisted through SaveViewState, so the next postback knows an existing record
                ' is on screen.
                Me.IsNewRecord = False
    
                ' Setting the record pk in '_Rec' which is viewstate variable.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
            Dim toSave As Boolean = False
                
            
            
            Dim tempCustomersRecordControl As CustomersRecordControl
            ' The page must contain a control with this ID and type. FindControlRecursively
            ' searches the whole page, and if the control is missing, the LoadData call below
            ' fails.
            tempCustomersRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "CustomersRecordControl"), CustomersRecordControl)
            ' The related control is reloaded and rebound every time this control binds, after
            ' this control's own fields are set.
            tempCustomersRecordControl.LoadData()
            tempCustomersRecordControl.DataBind()
                    
            Dim tempEmployeesRecordControl As EmployeesRecordControl
            ' Same reload-then-bind sequence for the employees control found on the page.
            tempEmployeesRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "EmployeesRecordControl"), EmployeesRecordControl)
            tempEmployeesRecordControl.LoadData()
            tempEmployeesRecordControl.DataBind()
                    
            Dim tempShippersRecordControl As ShippersRecordControl
            ' Same reload-then-bind sequence for the shippers control found on the page.
            tempShippersRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "ShippersRecordControl"), ShippersRecordControl)
            tempShippersRecordControl.LoadData()
            tempShippersRecordControl.DataBind()
                                
            
        
        End Sub

        ''' <summary>
        ''' Writes the creation date as a short date ("d", in the current culture). When the record
        ''' has no value, it writes the column default in the same pattern instead.
        ''' </summary>
        Public Overridable Sub SetCreatedOn()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreatedOnSpecified Then
                ' Format is applied only when the record marks the field as specified, so an unset
                ' value is never formatted as if it were real data.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.CreatedOn, "d")
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                ' The Literal renders its text as raw markup, so the value is HTML-encoded before
                ' it is assigned.
                Me.CreatedOn.Text = formattedValue
                    
            Else
                    ' The default text takes the column's DefaultValue through the column's own
                    ' Format, with the same "d" pattern.
                    Me.CreatedOn.Text = BaseOrdersTable.CreatedOn.Format(BaseOrdersTable.CreatedOn.DefaultValue, "d")
                    
            End If
            ' An empty or all-blank result becomes a non-breaking space, so the Literal always
            ' renders some content in its cell.
            If Me.CreatedOn.Text Is Nothing OrElse Me.CreatedOn.Text.Trim() = "" Then
                Me.CreatedOn.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Writes freight with the pattern "$#,##0.00;($#,##0.00)". In .NET custom numeric
        ''' formatting, the value 1234.5 reads "$1,234.50" and -12 reads "($12.00)". The group and
        ''' decimal symbols follow the current culture.
        ''' </summary>
        Public Overridable Sub SetFreight()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FreightSpecified Then
                ' The section after ";" applies to negative numbers, so negatives are shown in
                ' parentheses instead of with a minus sign.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                ' The encoded text goes into the Literal, which outputs it without escaping it
                ' again.
                Me.Freight.Text = formattedValue
                    
            Else
                    ' Without a value, the column default is formatted with the same currency
                    ' pattern.
                    Me.Freight.Text = BaseOrdersTable.Freight.Format(BaseOrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
                    
            End If
            If Me.Freight.Text Is Nothing OrElse Me.Freight.Text.Trim() = "" Then
                Me.Freight.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' The order date uses the column's own default format, not the "d" pattern used for
        ''' CreatedOn and UpdatedOn.
        ''' </summary>
        Public Overridable Sub SetOrderDate()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.OrderDateSpecified Then
                ' Format without a pattern argument leaves the choice of format to the column
                ' definition.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.OrderDate)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.OrderDate.Text = formattedValue
                    
            Else
                    Me.OrderDate.Text = BaseOrdersTable.OrderDate.Format(BaseOrdersTable.OrderDate.DefaultValue)
                    
            End If
            If Me.OrderDate.Text Is Nothing OrElse Me.OrderDate.Text.Trim() = "" Then
                Me.OrderDate.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' The required date follows the same steps: format when specified, otherwise the column
        ''' default, then a non-breaking space if blank.
        ''' </summary>
        Public Overridable Sub SetRequiredDate()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RequiredDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.RequiredDate)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.RequiredDate.Text = formattedValue
                    
            Else
                    Me.RequiredDate.Text = BaseOrdersTable.RequiredDate.Format(BaseOrdersTable.RequiredDate.DefaultValue)
                    
            End If
            If Me.RequiredDate.Text Is Nothing OrElse Me.RequiredDate.Text.Trim() = "" Then
                Me.RequiredDate.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' The ship address is plain text, HTML-encoded, with the same default and blank handling
        ''' as the other fields.
        ''' </summary>
        Public Overridable Sub SetShipAddress()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipAddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipAddress)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.ShipAddress.Text = formattedValue
                    
            Else
                    Me.ShipAddress.Text = BaseOrdersTable.ShipAddress.Format(BaseOrdersTable.ShipAddress.DefaultValue)
                    
            End If
            If Me.ShipAddress.Text Is Nothing OrElse Me.ShipAddress.Text.Trim() = "" Then
                Me.ShipAddress.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Ship city, bound the same way as ShipAddress.
        ''' </summary>
        Public Overridable Sub SetShipCity()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCitySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipCity)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.ShipCity.Text = formattedValue
                    
            Else
                    Me.ShipCity.Text = BaseOrdersTable.ShipCity.Format(BaseOrdersTable.ShipCity.DefaultValue)
                    
            End If
            If Me.ShipCity.Text Is Nothing OrElse Me.ShipCity.Text.Trim() = "" Then
                Me.ShipCity.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Ship country, bound the same way as ShipAddress.
        ''' </summary>
        Public Overridable Sub SetShipCountry()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCountrySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipCountry)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.ShipCountry.Text = formattedValue
                    
            Else
                    Me.ShipCountry.Text = BaseOrdersTable.ShipCountry.Format(BaseOrdersTable.ShipCountry.DefaultValue)
                    
            End If
            If Me.ShipCountry.Text Is Nothing OrElse Me.ShipCountry.Text.Trim() = "" Then
                Me.ShipCountry.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Ship name, bound the same way as ShipAddress.
        ''' </summary>
        Public Overridable Sub SetShipName()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipName)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.ShipName.Text = formattedValue
                    
            Else
                    Me.ShipName.Text = BaseOrdersTable.ShipName.Format(BaseOrdersTable.ShipName.DefaultValue)
                    
            End If
            If Me.ShipName.Text Is Nothing OrElse Me.ShipName.Text.Trim() = "" Then
                Me.ShipName.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Shipped date, formatted by the column's own format, like OrderDate.
        ''' </summary>
        Public Overridable Sub SetShippedDate()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShippedDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShippedDate)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.ShippedDate.Text = formattedValue
                    
            Else
                    Me.ShippedDate.Text = BaseOrdersTable.ShippedDate.Format(BaseOrdersTable.ShippedDate.DefaultValue)
                    
            End If
            If Me.ShippedDate.Text Is Nothing OrElse Me.ShippedDate.Text.Trim() = "" Then
                Me.ShippedDate.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Ship postal code. The same column also drives the search box and its autocomplete
        ''' suggestions.
        ''' </summary>
        Public Overridable Sub SetShipPostalCode()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipPostalCodeSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipPostalCode)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.ShipPostalCode.Text = formattedValue
                    
            Else
                    Me.ShipPostalCode.Text = BaseOrdersTable.ShipPostalCode.Format(BaseOrdersTable.ShipPostalCode.DefaultValue)
                    
            End If
            If Me.ShipPostalCode.Text Is Nothing OrElse Me.ShipPostalCode.Text.Trim() = "" Then
                Me.ShipPostalCode.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Ship region, bound the same way as ShipAddress.
        ''' </summary>
        Public Overridable Sub SetShipRegion()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipRegionSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipRegion)
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.ShipRegion.Text = formattedValue
                    
            Else
                    Me.ShipRegion.Text = BaseOrdersTable.ShipRegion.Format(BaseOrdersTable.ShipRegion.DefaultValue)
                    
            End If
            If Me.ShipRegion.Text Is Nothing OrElse Me.ShipRegion.Text.Trim() = "" Then
                Me.ShipRegion.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
        
        ''' <summary>
        ''' Writes the update date as a short date ("d"), matching CreatedOn.
        ''' </summary>
        Public Overridable Sub SetUpdatedOn()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UpdatedOnSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.UpdatedOn, "d")
                    
                
                    ' Encode the value to be displayed.
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                                                    
                Me.UpdatedOn.Text = formattedValue
                    
            Else
                    Me.UpdatedOn.Text = BaseOrdersTable.UpdatedOn.Format(BaseOrdersTable.UpdatedOn.DefaultValue, "d")
                    
            End If
            If Me.UpdatedOn.Text Is Nothing OrElse Me.UpdatedOn.Text.Trim() = "" Then
                Me.UpdatedOn.Text = "&nbsp;"
                    
            End If
                                
        End Sub
        
              
            
        
        ''' <summary>
        ''' Empty override point for the CreatedOn caption. DataBind calls it on every bind.
        ''' </summary>
        Public Overridable Sub SetCreatedOnLabel()
            
        End Sub
            
        ''' <summary>
        ''' Empty override point for the customer caption.
        ''' </summary>
        Public Overridable Sub SetCustomerIDLabel()
            
        End Sub
            
        ''' <summary>
        ''' Empty override point for the employee caption.
        ''' </summary>
        Public Overridable Sub SetEmployeeIDLabel()
            
        End Sub
            
        Public Overridable Sub SetFreightLabel()
            
        End Sub
            
        Public Overridable Sub SetOrderDateLabel()
            
        End Sub
            
        Public Overridable Sub SetRequiredDateLabel()
            
        End Sub
            
        Public Overridable Sub SetShipAddressLabel()
            
        End Sub
            
        Public Overridable Sub SetShipCityLabel()
            
        End Sub
            
        Public Overridable Sub SetShipCountryLabel()
            
        End Sub
            
        Public Overridable Sub SetShipNameLabel()
            
        End Sub
            
        ''' <summary>
        ''' Empty override point for the shipped-date caption.
        ''' </summary>
        Public Overridable Sub SetShippedDateLabel()
            
        End Sub
            
        ''' <summary>
        ''' Empty override point for the second shipped-date caption.
        ''' </summary>
        Public Overridable Sub SetShippedDateLabel1()
            
        End Sub
            
        Public Overridable Sub SetShipPostalCodeLabel()
            
        End Sub
            
        Public Overridable Sub SetShipRegionLabel()
            
        End Sub
            
        ''' <summary>
        ''' Empty override point for the UpdatedOn caption.
        ''' </summary>
        Public Overridable Sub SetUpdatedOnLabel()
            
        End Sub
            
        
            
        ''' <summary>
        ''' Clears every filter input, the record key and the page index in one call. Unlike
        ''' OrdersResetButton_Click, it does not raise DataChanged, so nothing reloads unless the
        ''' caller asks for it.
        ''' </summary>
        Public Overridable Sub ResetControl()
            
            ' ClearSelection keeps the items but unselects them, so CreateWhereClause then adds no
            ' customer condition for this list.
            CustomerIDFilter.ClearSelection()
            EmployeeIDFilter.ClearSelection()
            OrdersSearch.Text = ""
            ShippedDateFromFilter.Text = ""
            ShippedDateToFilter.Text = ""
                        
            ' Removing the key means GetRecord can only return DataSource, and Delete has nothing
            ' to act on after the next bind.
            Me.RecordUniqueId = Nothing
            Me.PageIndex = 0
    
        End Sub
        
        

        ''' <summary>
        ''' Evaluates a formula against a record and returns text. By default the record is this
        ''' control's DataSource; a caller can pass another one. A result of Nothing gives an empty
        ''' string, and a format argument is handed to BaseFormulaUtils.Format.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' This method evaluates a Formula and returns the result.  
            Dim evaluator As New FormulaEvaluator
            If (dataSourceForEvaluate Is Nothing)
                ' When no record is passed in, the control's current record is used, which may be
                ' the empty placeholder LoadData installs.
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            ' The evaluator is also given this control as its calling context.
            evaluator.CallingControl = Me
            
            Dim result As Object = evaluator.Evaluate(formula)

            ' if the formula evaluated to Null, then return as we do not need to display anything.
            If result Is Nothing Then
                ' A formula that evaluates to Nothing shows nothing, not the word "Nothing" or an
                ' error.
                Return ""
            End If

            If Not format Is Nothing Then
                ' The format string is applied only when one is passed; otherwise the result's
                ' ToString is used.
                Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
            End If

            Return result.ToString
        End Function
        
        

        ''' <summary>
        ''' Empty override point. PreRender calls it on every request, before deciding whether to
        ''' reload.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub
        
        ''' <summary>
        ''' Enables the pager buttons and writes the page labels from PageIndex and TotalPages. For
        ''' example, with TotalPages 5 and PageIndex 4, Next and Last are disabled and the pager
        ''' shows page "5" of "5".
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for OrdersPagination pagination.

            Me.OrdersPagination.FirstPage.Enabled = Not(Me.PageIndex = 0)
            ' Last is disabled on the final index, PageIndex = TotalPages - 1.
            Me.OrdersPagination.LastPage.Enabled = Not(Me.PageIndex = Me.TotalPages - 1)
            ' With no records, TotalPages - 1 is -1, so the check above would enable Last for
            ' PageIndex 0. This forces it off.
            If Me.TotalPages = 0 Then
                Me.OrdersPagination.LastPage.Enabled = False
            End If
            ' Next follows the same rule as Last, including the zero-records case handled just
            ' below.
            Me.OrdersPagination.NextPage.Enabled = Not(Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.OrdersPagination.NextPage.Enabled = False
            End If
            ' Previous and First are both disabled on the first page.
            Me.OrdersPagination.PreviousPage.Enabled = Not(Me.PageIndex = 0)

            ' Bind the pagination labels.
            
            If Me.TotalPages > 0 Then
                ' The displayed page number is 1-based. OrdersPagination_PageSizeButton_Click
                ' subtracts 1 when it reads the number back.
                Me.OrdersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                ' With no records, the label shows 0 rather than 1.
                Me.OrdersPagination.CurrentPage.Text = "0"
            End If
            Me.OrdersPagination.TotalPages.Text = Me.TotalPages.ToString()
            
        End Sub
    
        ''' <summary>
        ''' Reloads the record, stops if none is shown, runs Validate, copies UI values into the
        ''' record through GetUIData, and saves only if a value changed. It then raises both reload
        ''' flags and asks the three related record controls to save too.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Load the data from the database into the data source object and apply changes.
            ' Do not save or change data into the record in this method.  Saving is handled in the
            ' event handlers or the Ok_Clicked method. The logic to decide if the record should
            ' be saved is somewhat complex, so leave that logic in the event handlers and Ok_Clicked.

            ' First, reload the DataSource from the database so we have the latest data.
            Me.LoadData()

            ' If the record was deleted then we should not try to save the record.
                        
            
            Dim controlPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"), Panel)
            ' A hidden panel means LoadData found no record or did not run the query. Leaving here
            ' also skips saving the related controls.
            If Not IsNothing(controlPanel) AndAlso Not controlPanel.Visible Then 
                Exit Sub
            End If
        
            ' If the DataSource is Nothing, then abort.
            If IsNothing(Me.DataSource) Then Exit Sub
    
            ' Perform control validation.  
            Me.Validate()
                                    
            ' Call the Set methods for each controls on the panel
            Me.GetUIData()

            ' Save the record.
            If Me.DataSource.IsAnyValueChanged Then
                ' Save runs only when a field value differs from what was loaded. Since the Get*
                ' methods in this class are empty, nothing changes unless a derived class copies
                ' values in.
                Me.DataSource.Save()
            End If

            ' After save processing.
            Me.DataChanged = True
            ' Both flags are raised, so PreRender reloads and rebinds after the save and shows the
            ' stored values.
            Me.ResetData = True
            
                    
            Dim tempCustomersRecordControl As CustomersRecordControl
            tempCustomersRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "CustomersRecordControl"), CustomersRecordControl)
            ' The related controls save after this record, even when this record had no changes.
            tempCustomersRecordControl.SaveData()
                    
            Dim tempEmployeesRecordControl As EmployeesRecordControl
            tempEmployeesRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "EmployeesRecordControl"), EmployeesRecordControl)
            tempEmployeesRecordControl.SaveData()
                    
            Dim tempShippersRecordControl As ShippersRecordControl
            tempShippersRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "ShippersRecordControl"), ShippersRecordControl)
            tempShippersRecordControl.SaveData()
                    
                                            
            
        End Sub

        ''' <summary>
        ''' Calls every Get* method so a derived class can copy edited values into DataSource. In
        ''' this class they are all empty, because the bound fields are Literals that post no value
        ''' back.
        ''' </summary>
        Public Overridable Sub GetUIData()
            ' Get the values from the UI fields.
            GetCreatedOn()
            GetFreight()
            GetOrderDate()
            GetRequiredDate()
            GetShipAddress()
            GetShipCity()
            GetShipCountry()
            GetShipName()
            GetShippedDate()
            GetShipPostalCode()
            GetShipRegion()
            GetUpdatedOn()
        End Sub

            
        Public Overridable Sub GetCreatedOn()
        
        End Sub
                
            
        Public Overridable Sub GetFreight()
        
        End Sub
                
            
        Public Overridable Sub GetOrderDate()
        
        End Sub
                
            
        Public Overridable Sub GetRequiredDate()
        
        End Sub
                
            
        Public Overridable Sub GetShipAddress()
        
        End Sub
                
            
        Public Overridable Sub GetShipCity()
        
        End Sub
                
            
        Public Overridable Sub GetShipCountry()
        
        End Sub
                
            
        Public Overridable Sub GetShipName()
        
        End Sub
                
            
        Public Overridable Sub GetShippedDate()
        
        End Sub
                
            
        Public Overridable Sub GetShipPostalCode()
        
        End Sub
                
            
        Public Overridable Sub GetShipRegion()
        
        End Sub
                
            
        Public Overridable Sub GetUpdatedOn()
        
        End Sub


        ''' <summary>
        ''' Returns the current sort order unchanged. LoadData passes it to GetRecords, so the order
        ''' of the records determines which one each PageIndex shows.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            ' CreateOrderBy creates an instance of the OrderBy class based on the current sort order.
            ' It is called by the LoadData method.

            Return CurrentSortOrder
        End Function

        ''' <summary>
        ''' Builds the condition from the live filter controls. Selected items are ORed within each
        ''' list box and the lists are ANDed together, then the search text and the date bounds are
        ''' ANDed on. The "Orders" query-string key is used only when no filter is in use now or in
        ''' session.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            
            
            ' Clear the InnerFilter of the DataSource Table.  This is in case we're re-using 
            ' the existing DataSource of the page. 
            OrdersTable.Instance.InnerFilter = Nothing
            
            
            ' InnerFilter on the shared OrdersTable instance was cleared just above, so a filter
            ' left there by earlier use does not narrow this query.
            Dim wc As WhereClause = new WhereClause()
            ' Counts selected items across both list boxes, including --ANY-- entries. More than
            ' 50 in total makes the method throw at the end.
            Dim TotalSelected As Integer = 0
            
            Dim valuesSelected As Integer

            
            
            If MiscUtils.IsValueSelected(CustomerIDFilter) Then

                ' Show items are selected on the list based on which
                ' set the where clause. 
                
                valuesSelected = 0
                ' The first pass only counts. The second pass needs the count to know whether a
                ' catch-all item was selected together with real values.
                For Each li As ListItem In CustomerIDFilter.Items
                    If li.Selected Then
                        valuesSelected += 1
                        TotalSelected += 1
                    End If
                Next


                Dim searchWc As New WhereClause()
                
                For Each li As ListItem In CustomerIDFilter.Items
                    ' When --ANY-- or --PLEASE_SELECT-- is selected together with other items, it
                    ' is unselected and left out of the condition. For example, --ANY--, A and B
                    ' selected gives CustomerID = A OR CustomerID = B.
                    If li.Selected Then
                    
                        ' CheckAny condition.
                        If (li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--") AndAlso valuesSelected > 1 Then
                        ' If Any condition is checked, then don't add this where clause.
                            li.Selected = False
                        ElseIf li.Selected Then
                        
                    
                            ' Each remaining selected value becomes an equality test, ORed into
                            ' this list's own clause.
                            searchWc.iOR(BaseOrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
                          
                        End If
                    End If
                Next

                ' The list's OR group is ANDed into the main clause as a single unit, so it
                ' narrows the other filters instead of widening them.
                wc.iAND(searchWc)

                
            End If
            
            
            ' Employee list box, handled exactly like the customer list, including the catch-all
            ' rule and the shared TotalSelected count.
            If MiscUtils.IsValueSelected(EmployeeIDFilter) Then

                ' Show items are selected on the list based on which
                ' set the where clause. 
                
                valuesSelected = 0
                For Each li As ListItem In EmployeeIDFilter.Items
                    If li.Selected Then
                        valuesSelected += 1
                        TotalSelected += 1
                    End If
                Next


                Dim searchWc As New WhereClause()
                
                For Each li As ListItem In EmployeeIDFilter.Items
                    ' Same catch-all removal as for customers: a catch-all item is dropped only
                    ' when more than one item is selected.
                    If li.Selected Then
                    
                        ' CheckAny condition.
                        If (li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--") AndAlso valuesSelected > 1 Then
                        ' If Any condition is checked, then don't add this where clause.
                            li.Selected = False
                        ElseIf li.Selected Then
                        
                    
                            ' Each selected employee value becomes an equality test, ORed with the
                            ' other employee values.
                            searchWc.iOR(BaseOrdersTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
                          
                        End If
                    End If
                Next

                ' ANDed in, so the customer and employee selections must both match.
                wc.iAND(searchWc)

                
            End If
            
            
            ' The built in search for OrdersSearch.
            
            If MiscUtils.IsValueSelected(OrdersSearch) Then

                ' Removes the "..." that FormatSuggestions puts around autocomplete suggestions. A
                ' picked suggestion such as "...1234" searches for "1234". The trimmed text is
                ' written back into the box, so it is displayed and saved without the dots.
                If OrdersSearch.Text.StartsWith("...")
                    OrdersSearch.Text = OrdersSearch.Text.Substring(3, OrdersSearch.Text.Length - 3)
                End If
                ' The trailing-ellipsis strip is applied after the leading one, so "...12..."
                ' becomes "12".
                If OrdersSearch.Text.EndsWith("...")
                    OrdersSearch.Text = OrdersSearch.Text.Substring(0, OrdersSearch.Text.Length - 3)
                End If    
                Dim swc As WhereClause 
                Dim selectedValue As String            
                selectedValue = MiscUtils.GetSelectedValue(OrdersSearch, GetFromSession(OrdersSearch))			
            
                ' Checked again after trimming. A search text of only "..." is empty by now and
                ' adds no condition.
                If MiscUtils.IsValueSelected(OrdersSearch) Then 
                    
                    swc = new WhereClause()
                
                    ' The search text is tested with Contains against three columns, ORed: postal
                    ' code, customer ID and employee ID. Text "12" matches an order if any of the
                    ' three contains "12".
                    swc.iOR(BaseOrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(OrdersSearch, GetFromSession(OrdersSearch)), True, False) 
                    swc.iOR(BaseOrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(OrdersSearch, GetFromSession(OrdersSearch)), True, False) 
                    swc.iOR(BaseOrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(OrdersSearch, GetFromSession(OrdersSearch)), True, False) 

                    ' The search group is ANDed with the list-box filters.
                    wc.iAND(swc)
                
                                
                End If
                 
            End If
            
            
            ' The lower date bound is parsed and reduced to its date at 00:00:00, so any time of
            ' day typed in the box is ignored and the whole start day is included.
            If MiscUtils.IsValueSelected(ShippedDateFromFilter) Then
                Dim filterValue As String = MiscUtils.GetSelectedValue(ShippedDateFromFilter, "")

                
                
                Dim selectedDate As DateTime = DateParser.ParseDate(filterValue, "G")		
                    
                ' ToShortDateString uses the current culture, so the resulting string depends on
                ' the server's culture settings.
                filterValue = selectedDate.ToShortDateString() & " 00:00:00"
                    
                
                ' Greater than or equal, so records shipped at midnight on the start day are
                ' included.
                wc.iAND(BaseOrdersTable.ShippedDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal_To, filterValue, False, False)
                    
            End If
            
            
            If MiscUtils.IsValueSelected(ShippedDateToFilter) Then
                Dim filterValue As String = MiscUtils.GetSelectedValue(ShippedDateToFilter, "")

                
                
                Dim selectedDate As DateTime = DateParser.ParseDate(filterValue, "G")		
                    
                ' The upper bound is set to 23:59:59 of the chosen day, so records shipped any
                ' time that day still match.
                filterValue = selectedDate.ToShortDateString() & " 23:59:59"
                    
                
                ' Less than or equal against the end-of-day value makes the whole end day
                ' inclusive.
                wc.iAND(BaseOrdersTable.ShippedDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal_To, filterValue, False, False)
                    
            End If
              
      
            ' Enforces the 50-item limit across both list boxes; for example, 30 customers plus 25
            ' employees is 55 and throws. The message comes from a resource with {Limit} and
            ' {SelectedCount} filled in. In PreRender the exception becomes a browser alert.
            If TotalSelected > 50 Then
                Throw New Exception(Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix").Replace("{Limit}", "50").Replace("{SelectedCount}", TotalSelected.ToString))
            End If

            ' Check to see if a Quick Search "Record_Search" or other
            ' advanced search (non filter) expression has been performed.
            Dim bNoFilterSelect As Boolean = False
            ' True here means some filter has a value now or a saved value in session. In that
            ' case the query-string restriction is not applied.
            If (MiscUtils.IsValueSelected(CustomerIDFilter) OrElse InSession(CustomerIDFilter)) Then
                bNoFilterSelect = True
            End If
            If (MiscUtils.IsValueSelected(EmployeeIDFilter) OrElse InSession(EmployeeIDFilter)) Then
                bNoFilterSelect = True
            End If
            If (MiscUtils.IsValueSelected(OrdersSearch) OrElse InSession(OrdersSearch)) Then
                bNoFilterSelect = True
            End If
            If (MiscUtils.IsValueSelected(ShippedDateFromFilter) OrElse InSession(ShippedDateFromFilter)) Then
                bNoFilterSelect = True
            End If
            If (MiscUtils.IsValueSelected(ShippedDateToFilter) OrElse InSession(ShippedDateToFilter)) Then
                bNoFilterSelect = True
            End If

            ' Only use the URL value if no other Where clause for this control has already been generated 
            If bNoFilterSelect Then 
                ' Returns the filter-based clause, ignoring any "Orders" query-string value.
                Return wc
            End If
            
            ' Check the URL for a QueryString value
            Dim queryStr As String = Me.Page.Request.QueryString("Orders")
            ' A non-blank "Orders" query-string value limits the result to one OrderID. It is also
            ' copied into session under a fixed key, so the autocomplete overload applies the same
            ' restriction.
            If Not queryStr Is Nothing AndAlso queryStr.Trim <> "" Then
                System.Web.HttpContext.Current.Session("QueryString in SelectEditOrders") = queryStr

                ' The value may be an XML primary key, whose OrderID column value is used, or a
                ' plain value compared directly with OrderID.
                If BaseClasses.Data.KeyValue.IsXmlKey(queryStr) Then
                    Dim pk As KeyValue = KeyValue.XmlToKey(queryStr)

                    wc.iAND(BaseOrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValue(BaseOrdersTable.OrderID).ToString)
                Else
                    wc.iAND(BaseOrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, queryStr)
                End If
                ' The query-string clause is the result; it is combined with an otherwise empty
                ' condition because no filter was in use.
                Return wc
            End If
            
            ' Run the query for the Record list
            Return wc
        End Function

        ''' <summary>
        ''' Autocomplete version of the condition. It reads the list-box and date filters from the
        ''' _Ajax session entries that SaveControlsToSession_Ajax writes on each Load, not from the
        ''' controls. It adds the typed text, matched by the given search mode, and the query-string
        ''' restriction saved by the other overload.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ' CreateWhereClause method (for selection criteria).
            ' It is called by the GetAutoCompletionList_OrdersSearch() method, but could also be called independently.
            ' It creates a WhereClause based on the filter values saved in the session and the search text.
            
            ' Clear the InnerFilter of the DataSource Table.  This is in case we're re-using 
            ' the existing DataSource of the page. 
            OrdersTable.Instance.InnerFilter = Nothing

            Dim wc As WhereClause = New WhereClause()

            ' The page path saved by SaveControlsToSession_Ajax, used to build the session keys
            ' below. The keys combine session ID, this path and the filter name, and must match
            ' the keys SaveToSession uses for the same name.
            Dim AppRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            ' Declare the variables
            Dim customerIDFilterSelected As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + AppRelativeVirtualPath + "CustomerIDFilter_Ajax"),String)
            ' The saved string is comma-joined with a leading comma. ",A,B" splits into "", "A",
            ' "B", the leading empty piece is skipped, and the result is CustomerID = A OR
            ' CustomerID = B.
            If (MiscUtils.IsValueSelected(customerIDFilterSelected) AndAlso Not (IsNothing(customerIDFilterSelected))) 
                ' Translate the comma delimited multi-selectlist selected item string to string array 
                Dim selItems As String() = customerIDFilterSelected.Split(New Char () {","c})
                Dim selItemCount As Integer = 0
                Dim searchWc As New WhereClause()
                For Each item As String In selItems
                                        
                    ' Find and select the items from the multi-select.
                    If selItemCount = 0 AndAlso item.ToString.Equals("") Then
                    Continue For
                    End If
                                            
                    ' Session values are not checked for --ANY--. Any piece after the first empty
                    ' one becomes an equality test.
                    searchWc.iOR(BaseOrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, item, False, False)
                    selItemCount = selItemCount + 1
                Next
                ' ANDed into the main clause as a group, as in the control-based overload.
                wc.iAND(searchWc)                
            End If
            Dim employeeIDFilterSelected As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + AppRelativeVirtualPath + "EmployeeIDFilter_Ajax"),String)
            ' The employee selection is read from its own _Ajax entry and handled the same way.
            If (MiscUtils.IsValueSelected(employeeIDFilterSelected) AndAlso Not (IsNothing(employeeIDFilterSelected))) 
                ' Translate the comma delimited multi-selectlist selected item string to string array 
                Dim selItems As String() = employeeIDFilterSelected.Split(New Char () {","c})
                Dim selItemCount As Integer = 0
                Dim searchWc As New WhereClause()
                For Each item As String In selItems
                                        
                    ' Find and select the items from the multi-select.
                    If selItemCount = 0 AndAlso item.ToString.Equals("") Then
                    Continue For
                    End If
                                            
                    searchWc.iOR(BaseOrdersTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, item, False, False)
                    selItemCount = selItemCount + 1
                Next
                wc.iAND(searchWc)                
            End If
            
            ' Typed text counts only when the caller says it came from OrdersSearch. Otherwise
            ' only the saved filters apply.
            If (MiscUtils.IsValueSelected(searchText) And fromSearchControl = "OrdersSearch")
                Dim swc As WhereClause
                Dim searchValue As String
                searchValue = searchText            
                ' Remove any ellipsis in searchValue
                If searchText.StartsWith("...") Then
                    searchValue = searchText.Substring(3, searchText.Length-3)
                End If

                If searchValue.EndsWith("...") Then
                    searchValue = searchValue.Substring(0, searchValue.Length-3)
                End If
                ' Trim extra whitespace from searchValue.
                searchValue = searchValue.Trim
                    
                ' Text that is empty after trimming adds no search condition.
                If MiscUtils.IsValueSelected(searchValue) Then
                    swc = New WhereClause()

                    ' Words-starting mode: for each column, match values that begin with the text,
                    ' or that contain the separator argument followed by the text. The separator
                    ' string is put in front of the text exactly as the caller passed it.
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")
                        swc.iOR(BaseOrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Begins_With, searchValue, True, False)
                        swc.iOR(BaseOrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchValue, True, False)
                        swc.iOR(BaseOrdersTable.CustomerID, BaseFilter.ComparisonOperator.Begins_With, searchValue, True, False)
                        swc.iOR(BaseOrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchValue, True, False)
                        swc.iOR(BaseOrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Begins_With, searchValue, True, False)
                        swc.iOR(BaseOrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchValue, True, False)
                    Else
                        ' Any other mode matches the text anywhere in each of the three columns.
                        swc.iOR(BaseOrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, searchValue, True, False)
                        swc.iOR(BaseOrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, searchValue, True, False)
                        swc.iOR(BaseOrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, searchValue, True, False)
                    End If

                    ' The search group is ANDed with the session filters.
                    wc.iAND(swc)
                    
                End If
                
            End If
            Dim shippedDateFromFilterSelected As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + AppRelativeVirtualPath + "ShippedDateFromFilter_Ajax"),String)
            ' Date bounds are read from session as raw text and normalised to start of day and end
            ' of day, as in the other overload.
            If (MiscUtils.IsValueSelected(shippedDateFromFilterSelected)) 

                Dim selectedDate As DateTime = DateParser.ParseDate(shippedDateFromFilterSelected, "G")
                shippedDateFromFilterSelected = selectedDate.ToShortDateString() & " 00:00:00"
                wc.iAND(BaseOrdersTable.ShippedDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal_To, shippedDateFromFilterSelected, False, False)
                    
            End If
            Dim shippedDateToFilterSelected As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + AppRelativeVirtualPath + "ShippedDateToFilter_Ajax"),String)
            ' The upper bound becomes 23:59:59 of its day, so that whole day is included.
            If (MiscUtils.IsValueSelected(shippedDateToFilterSelected)) 

                Dim selectedDate As DateTime = DateParser.ParseDate(shippedDateToFilterSelected, "G")
                shippedDateToFilterSelected = selectedDate.ToShortDateString() & " 23:59:59"
                wc.iAND(BaseOrdersTable.ShippedDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal_To, shippedDateToFilterSelected, False, False)
                    
            End If

            ' Check the session for a QueryString value
            Dim queryStr As String = DirectCast(System.Web.HttpContext.Current.Session("QueryString in SelectEditOrders"), String)
            ' Reads the query-string value saved by the control-based overload. Here it is applied
            ' whether or not filters are in use.
            If Not queryStr Is Nothing AndAlso queryStr.Trim <> "" Then
                
                If BaseClasses.Data.KeyValue.IsXmlKey(queryStr) Then
                    Dim pk As KeyValue = KeyValue.XmlToKey(queryStr)

                    wc.iAND(BaseOrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValue(BaseOrdersTable.OrderID).ToString)
                Else
                    wc.iAND(BaseOrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, queryStr)
                End If
                
            End If

            
            ' Run the query for the Record list
            Return wc
        End Function

        ''' <summary>
        ''' Builds up to count suggestions for the search box. It pages through matching records 100
        ''' at a time for at most five pages (500 rows). For each record it tries postal code, then
        ''' customer ID, then employee ID. The sorted list is returned.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_OrdersSearch(prefixText As String, count As Integer) As String()
            ' This method returns a list of results that are displayed as you type.
            ' It retrieves the list from the database based on what you typed. 

            ' Create an Arraylist to store the result
            Dim resultList As New ArrayList
		
            ' Create a list of search results to be displayed as you type.
            Dim foundRecordList As New ArrayList
            ' Zero-based page counter for GetRecords, capped at 5 by the loop below.
            Dim pageNumber As Integer = 0

            ' Create a Where clause based on what you typed.
            Dim wc As WhereClause = CreateWhereClause(prefixText, "OrdersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")

            ' From the selection criteria, loop through from the top of the list 
            ' until you have atleast count number of distinct values, but no more than 5
            ' iterations because we do not want to get more than 500 rows unless the count
            ' is higher.
            
            Do While (resultList.Count < count)
                ' Return only if you have exceeded the max iteration count (generally 5).
                If pageNumber >= 5
                ' Pages 0 to 4 have been read, so the loop stops even if fewer than count
                ' suggestions were found.
                Exit Do
                End If

                ' Get as many records as the count value from the Table based on the Where clause.
                Dim records As OrdersRecord() = BaseOrdersTable.GetRecords(wc, Nothing, pageNumber, 100)
                Dim record as OrdersRecord = Nothing
                Dim result As String = ""
                
                            
                For Each record In records
                    
                    ' Stops as soon as enough suggestions are collected, even in the middle of a
                    ' page.
                    If resultList.Count >= count Then
                        Exit For

                    End If

                    ' In each iteration, get the One column value for each record.
                    ' Check to see whether it contains prefixText
                    result = record.Format(BaseOrdersTable.ShipPostalCode)
                    ' Case-insensitive containment check in the current culture, e.g. prefix "ab"
                    ' passes for "Xab1". FormatSuggestions requires this because it assumes the
                    ' prefix occurs in the value.
                    If result IsNot Nothing AndAlso result.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then    
                    ' Suggestions are cut to 50 characters, start at the matched word, and use
                    ' "[^a-zA-Z0-9]", a regex that matches one non-alphanumeric character, as the
                    ' word separator.
                    Dim itemAdded As Boolean = FormatSuggestions(prefixText, result, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                    If itemAdded = True Then
                        ' Each record contributes at most one suggestion. A later column is tried
                        ' only if the earlier ones added nothing new.
                        Continue For
                    End If
                    End If
                    result = record.Format(BaseOrdersTable.CustomerID)
                    If result IsNot Nothing AndAlso result.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then    
                    Dim itemAdded As Boolean = FormatSuggestions(prefixText, result, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                    If itemAdded = True Then
                        Continue For
                    End If
                    End If
                    result = record.Format(BaseOrdersTable.EmployeeID)
                    If result IsNot Nothing AndAlso result.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then    
                    Dim itemAdded As Boolean = FormatSuggestions(prefixText, result, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
                    If itemAdded = True Then
                        Continue For
                    End If
                    End If
                    
                Next
                
                ' Break from the while if no record is returned.
                If records.Length < 100 Then
                ' A short page means the table has no more matching rows.
                Exit Do
            End If

                ' Next page of 100.
                pageNumber += 1
            Loop

            ' Sort the result list based on the CompareTo method.
            resultList.Sort
		
            ' Return the result list in the form of an array.
            Dim returnResult((resultList.Count)-1) As String

            ' resultList has already been sorted with the default comparer; here it is copied into
            ' a string array of exactly its length.
            Array.Copy(resultList.ToArray, returnResult, resultList.Count)

            Return returnResult
        End Function

        ''' <summary>
        ''' Turns one column value into a display suggestion. It finds where the typed text starts
        ''' and may move that start back to a word boundary. It then cuts a string of about
        ''' columnLength characters around the match with "..." markers, trims at line breaks, and
        ''' adds the result if it is not already in the list.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
            ' This function updates the resultList ArrayList based on the column length passed
            ' in the parameters.
            Dim indexOfPrefix As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim formattedString As String = ""
            Dim itemAdded As Boolean = False
            Dim addKeyAtBeginningOfString As Boolean = False
            Dim stringMatch As Match
            
            
            ' In words-starting mode, a match that is not at position 0 is valid only if the
            ' separator pattern comes right before it. For "North-abc" with prefix "abc",
            ' "[^a-zA-Z0-9]abc" matches at index 5, the hyphen.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOfPrefix <> 0 
                ' The prefix is escaped so characters such as "." or "(" typed by the user are
                ' matched literally.
                Dim regexObj As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regexObj.IsMatch(resultItem) Then
                    stringMatch = regexObj.Match(resultItem)
                    indexOfPrefix = stringMatch.Index
                    addKeyAtBeginningOfString = True
                End If
                ' If the character at the match is not a space, the start moves back to the
                ' beginning of the whole non-space run: "\S*-abc" in "North-abc" matches at 0.
                ' Callers must ensure the value contains the prefix, or the index here would be
                ' -1.
                If resultItem.ToCharArray(indexOfPrefix,1)(0).ToString <> " " then
                    Dim regexObj1 As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If regexObj1.IsMatch(resultItem) Then
                        stringMatch = regexObj1.Match(resultItem)
                        indexOfPrefix = stringMatch.Index
                        addKeyAtBeginningOfString = True
                    End If
                End If
            End If
            
            ' Only matches at position 0, matches moved to a word boundary, or anywhere mode get
            ' through. "xabc" with prefix "abc" in words-starting mode has neither a start match
            ' nor a separator, so it is not added.
            If indexOfPrefix = 0 OR addKeyAtBeginningOfString OR StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
   
                ' If AutoTypeAheadDisplayFoundText is at beginning of matched string, retrieve substrings from prefixText 
                ' to columnLength.  If the computed substring is less than the columnLength, then don't add ellipses.  If the
                ' prefixText is containted within the word, then we need to show the whole word.  So, get the substring
                ' before and after the prefixText till the space. If the computed substring is higher than the column 
                ' length, then add ellipses.

                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")
                    
                    ' In anywhere mode, the start moves back to the beginning of the word that
                    ' contains the match.
                    Dim regexObj1 As New Regex("\S*" & Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regexObj1.IsMatch(resultItem) Then
                        stringMatch = regexObj1.Match(resultItem)
                        indexOfPrefix = stringMatch.Index
                        addKeyAtBeginningOfString = True
                    End If
                    ' The text from the match to the end fits: a 30-character value matched at 0
                    ' is shown whole, and one matched at 10 shows "..." plus its last 20
                    ' characters.
                    If (Len(resultItem) - indexOfPrefix)<= columnLength Then
                        If indexOfPrefix = 0 Then
                            formattedString = resultItem
                        Else
                            formattedString = "..." & resultItem.Substring(indexOfPrefix, (Len(resultItem) - indexOfPrefix))
                        End If
                    ElseIf indexOfPrefix = 0 Then
                        ' Longer value matched at 0: the first 47 characters plus "...", 50
                        ' characters in all for columnLength 50.
                        formattedString = resultItem.Substring(indexOfPrefix, (columnLength - 3)) & "..."
                    Else
                        ' Longer value matched inside: "...", 44 characters from the match, then
                        ' "...". This is safe because more than 50 characters remain after the
                        ' match.
                        formattedString = "..." & resultItem.Substring(indexOfPrefix, (columnLength - 6)) & "..."
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")
                    ' Middle mode keeps about half the width on the left of the match; 50 gives
                    ' 25.
                    Dim leftMatchLength As Integer = CInt(columnLength/2)
                    If (Len(resultItem) <= columnLength)
                        formattedString = resultItem
                    ElseIf (indexOfPrefix + Len(prefixText)) = columnLength 
                        formattedString = resultItem.Substring(0, columnLength) & "..."
                    ElseIf (Len(resultItem) - indexOfPrefix) < leftMatchLength
                        ' Match near the end: show the last columnLength characters behind a
                        ' leading "...".
                        formattedString = "..." & resultItem.Substring((Len(resultItem) - columnLength), columnLength)
                    ElseIf indexOfPrefix <= leftMatchLength 
                        formattedString = resultItem.Substring(0, columnLength) & "..."
                    Else
                        ' For an 80-character value with the match at 40, the window starts at 15
                        ' and takes 50 characters, with "..." on both sides.
                        formattedString = "..." & resultItem.Substring((indexOfPrefix - leftMatchLength), columnLength) & "..."
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")
                    ' If AutoTypeAheadDisplayFoundText is at end of matched string, retrieve substring 
                    ' from the indexOfPrefix minus (columnLength-3) to indexOfPrefix.  Then search for 
                    ' a word started at the end of the string towards the beginning.  Add substring
                    ' from the beginning to the end of the word.  If the computed substring is less than the
                    ' column length, then don't add ellipses.  If the computed substring is higher than column
                    ' length, then add ellipses.
                    Dim nextSpace As Integer 
                    ' End mode looks for the first whitespace after the match and ends the
                    ' suggestion there.
                    Dim tempRegexObj As New Regex("\s", Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If tempRegexObj.IsMatch(resultItem, indexOfPrefix+1) Then
                        stringMatch = tempRegexObj.Match(resultItem, indexOfPrefix+1)
                        nextSpace = stringMatch.Index
                    Else
                        ' With no later whitespace, the cut point is the end of the value.
                        nextSpace = resultItem.Length
                    End IF 
                    indexOfPrefix = nextSpace 
                    If indexOfPrefix > Len(resultItem) Then
                        indexOfPrefix = Len(resultItem)
                    End If
                    ' A cut point within the width shows everything before it, with "..." only
                    ' when text was dropped after it.
                    If indexOfPrefix <= columnLength Then
                        If indexOfPrefix = Len(resultItem) Then
                            formattedString = resultItem.Substring(0, indexOfPrefix)
                        Else
                            formattedString = resultItem.Substring(0, indexOfPrefix) & "..."
                        End If
                    ElseIf indexOfPrefix = Len(resultItem)
                        ' A long value that ends at the cut keeps its last columnLength - 3
                        ' characters after "...".
                        formattedString = "..." & resultItem.Substring((indexOfPrefix - (columnLength - 3)), (columnLength - 3))
                    Else
                        formattedString = "..." & resultItem.Substring((indexOfPrefix - (columnLength - 6)), (columnLength - 6)) & "..."
                    End If
                End If

                ' The line-break trimming below needs the typed text to still be inside
                ' formattedString. If the truncation above cut it off, IndexOf returns -1, and
                ' the trimming is skipped.
                Dim indexOfPrefix1 As Integer = formattedString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' Matches a Windows or Unix line break, so a multi-line value becomes a
                ' single-line suggestion.
                Dim regexObj2 As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                Dim indexOfBreakLine1 As Integer = -1
                ' Finds the first line break at or after the prefix and cuts the suggestion there,
                ' keeping a trailing "..." if the text had one.
                If indexOfPrefix1 > -1 AndAlso regexObj2.IsMatch(formattedString, indexOfPrefix1) Then
                    stringMatch = regexObj2.Match(formattedString, indexOfPrefix1)
                    indexOfBreakLine1 = stringMatch.Index
                End If
                If (indexOfBreakLine1 > -1)
                    If formattedString.EndsWith("...")
                        formattedString = formattedString.Substring(0, indexOfBreakLine1) & "..."
                    Else
                        formattedString = formattedString.Substring(0, indexOfBreakLine1)
                    End If
                End If
                    
                ' Searching right to left from the prefix finds the last line break before it.
                ' Everything up to and including that break is dropped: "...ab\ncd efg" with
                ' prefix "cd" becomes "...cd efg".
                Dim regexObj3 As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase or System.Text.RegularExpressions.RegexOptions.RightToLeft)

                Dim indexOfBreakLine2 As Integer = -1
                If indexOfPrefix1 > -1 AndAlso regexObj3.IsMatch(formattedString, indexOfPrefix1) Then
                    stringMatch = regexObj3.Match(formattedString, indexOfPrefix1)
                    indexOfBreakLine2 = stringMatch.Index
                End If
                If (indexOfBreakLine2 > -1)
                    If formattedString.StartsWith("...")
                        formattedString = "..." & formattedString.Substring(indexOfBreakLine2 + regexObj3.Match(formattedString, indexOfPrefix1).Length)
                    Else
                        formattedString = formattedString.Substring(indexOfBreakLine2 + regexObj3.Match(formattedString, indexOfPrefix1).Length)
                    End If
                End If
                    
                ' Duplicate display texts are not added again. The method then returns False, and
                ' the caller tries the record's next column.
                If formattedString IsNot Nothing AndAlso Not resultList.Contains(formattedString)
                    resultList.Add(formattedString)
                    itemAdded = True
                End If
            End If
                
            return itemAdded
        End Function
                      
        

        ''' <summary>
        ''' Collects the saved selection from session into a list, including the empty first entry
        ''' that the leading comma produces. It then hands that list and the list box to
        ''' GetSelectedValueList and refills the box with up to 500 customer values.
        ''' </summary>
        Public Overridable Sub SetCustomerIDFilter()
        ' Populate the UI 
            
            Dim selectedList As New ArrayList
            Dim searchCtl As String = Nothing
                
                
                    ' The selection is read from session only if the entry still exists. Init
                    ' removes it after the first-load restore.
                    If InSession(CustomerIDFilter) Then
                        searchCtl = GetFromSession(CustomerIDFilter)
                    End If
                
            If Not (searchCtl is Nothing)	

                      ' Translate the comma delimited multi-selectlist selected item string to string array 
                      Dim selItems As String() = searchCtl.Split(New Char (){","c})
                      Dim selItem As String
                      For Each selItem In selItems
                          selectedList.Add(selItem)
                      Next
                                    
                    
            End If
            ' 500 caps how many distinct customer values are loaded into the box.
            PopulateCustomerIDFilter(MiscUtils.GetSelectedValueList(CustomerIDFilter, selectedList), 500)
        End Sub    
            
        ''' <summary>
        ''' Same refill for the employee list box, also limited to 500 entries.
        ''' </summary>
        Public Overridable Sub SetEmployeeIDFilter()
        ' Populate the UI 
            
            Dim selectedList As New ArrayList
            Dim searchCtl As String = Nothing
                
                
                    If InSession(EmployeeIDFilter) Then
                        searchCtl = GetFromSession(EmployeeIDFilter)
                    End If
                
            If Not (searchCtl is Nothing)	

                      ' Translate the comma delimited multi-selectlist selected item string to string array 
                      Dim selItems As String() = searchCtl.Split(New Char (){","c})
                      Dim selItem As String
                      For Each selItem In selItems
                          selectedList.Add(selItem)
                      Next
                                    
                    
            End If
            PopulateEmployeeIDFilter(MiscUtils.GetSelectedValueList(EmployeeIDFilter, selectedList), 500)
        End Sub    
            
        ''' <summary>
        ''' Empty override point. DataBind calls it, and the search text is left as it is.
        ''' </summary>
        Public Overridable Sub SetOrdersSearch()
            
        End Sub
    
        ''' <summary>
        ''' Refills the customer box with "--ANY--" first, then up to maxItems customer IDs ordered
        ''' by display text. The value stays the ID, and the previous selection is reapplied
        ''' afterwards.
        ''' </summary>
        Protected Overridable Sub PopulateCustomerIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

            CustomerIDFilter.Items.Clear()
                        
        
            Dim wc As WhereClause = CreateWhereClause_CustomerIDFilter()
            Dim orderByClause As New OrderBy(False, True)
            orderByClause.Add(BaseOrdersTable.CustomerID, OrderByItem.OrderDir.Asc)
            
            ' The catch-all item is shown with the localized "Txt:All" text and carries the value
            ' --ANY--, which CreateWhereClause treats specially.
            CustomerIDFilter.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
            
            ' Build the array of values to filter. Do not include filtered items. 
            Dim values() As String = BaseOrdersTable.GetValues(BaseOrdersTable.CustomerID, wc, orderByClause, maxItems)
            
                        ' Pre-get any FKA values
            Page.PregetDfkaRecords(BaseOrdersTable.CustomerID, values)

            ' Get the sorted list of values to add and sort by its corresponding Dfka value. Without this the list will be sorted by its primary key. 
            Dim sortedList As New System.Collections.SortedList()
            Dim dfkaForamttedValue As String
            For Each val As String In values
                ' Each ID is formatted through the CustomerID column, after the display records
                ' were fetched in advance by PregetDfkaRecords, so the list shows display text
                ' instead of raw keys.
                dfkaForamttedValue = BaseOrdersTable.CustomerID.Format(val)
                If (Not val Is Nothing) Or (Not dfkaForamttedValue Is Nothing)
                    ' The key is display text followed by the ID, so the list sorts by text, and
                    ' two IDs with the same text still get distinct keys.
                    sortedList.Add(dfkaForamttedValue & val, val)                                          
                End If
            Next
        
            Dim index As Integer
            For index = 0 To sortedList.Count - 1
                Dim itemText As String = CType(sortedList.GetKey(index), String)
                Dim val As String = CType(sortedList.GetByIndex(index), String)
                ' Removes the appended ID from the key. LastIndexOf keeps a display text that
                ' contains the ID itself: the key "A1 CorpA1" for ID "A1" gives "A1 Corp".
                itemText = itemText.Substring(0, itemText.LastIndexOf(val))
                Dim filterItem As ListItem
                ' When the display text is empty, the ID itself is shown.
                If itemText <> "" Then
                    filterItem = New ListItem(itemText, val)
                Else
                    filterItem = New ListItem(val, val)
                End If
                CustomerIDFilter.Items.Add(filterItem)
            Next
        
            ' Reapplies the earlier selection to the new items. With no selection or no saved
            ' list, the box falls back to --ANY--.
            MiscUtils.SetSelectedValue(CustomerIDFilter, selectedValue)
            
            ' Only allow manual setting of selected value if the values are not faceted.
            If (CustomerIDFilter.SelectedValue Is Nothing) OrElse (selectedValue Is Nothing) OrElse (selectedValue.Count = 0) Then
                CustomerIDFilter.SelectedValue = "--ANY--"
            End If

            

        End Sub
        
        ''' <summary>
        ''' Fills the employee box from the Employees table ordered by LastName, reading pages of
        ''' maxItems records until maxItems items are added or a short page arrives. Each item shows
        ''' the formatted LastName, or the ID when that is blank.
        ''' </summary>
        Protected Overridable Sub PopulateEmployeeIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

            EmployeeIDFilter.Items.Clear()
                        
        
            Dim wc As WhereClause = CreateWhereClause_EmployeeIDFilter()
            Dim orderByClause As New OrderBy(False, True)
            orderByClause.Add(BaseEmployeesTable.LastName, OrderByItem.OrderDir.Asc)
            
            EmployeeIDFilter.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
            
            Dim customItemText As String = Page.GetResourceValue("Txt:Other", "ValraNix")
                
            
            Dim records() As EmployeesRecord = Nothing
                 
            ' When the condition says not to run, the box keeps only the --ANY-- entry.
            If wc.RunQuery
            
                ' Create the array list to add filter items
                ' count check. We must make at least one more query to check
                ' whether the selected items in the filter should be available on top
                ' of the list.
            
                Dim itemsAdded As Integer = 0
                Dim pageNumber As Integer = 0
            
                Do 
                    ' maxItems also serves as the page size for paging through the Employees
                    ' table.
                    records = BaseEmployeesTable.GetRecords(wc, orderByClause, pageNumber, maxItems)
                    For Each rec As EmployeesRecord In records
                        Dim pkValue As String = Nothing
                        Dim dfkaValue As String = Nothing
                        
                        ' Records without an EmployeeID value are skipped and do not count toward
                        ' itemsAdded.
                        If rec.EmployeeIDSpecified Then                           
                            pkValue = rec.EmployeeID.ToString()
                            
                            dfkaValue = rec.Format(BaseEmployeesTable.LastName)
                            
                            ' A blank last name would produce an empty item, so the ID is shown
                            ' instead.
                            If dfkaValue Is Nothing OrElse dfkaValue.Trim = "" Then 
                                dfkaValue = pkValue
                            End If
                            
                            
                            ' ListItem equality compares both text and value, so Contains below
                            ' skips exact duplicates only.
                            Dim filterItem As New ListItem(dfkaValue, pkValue)
                            
                            ' Add only if the maxItems count is not reached and the item is not already added.
                            If itemsAdded < maxItems AndAlso Not EmployeeIDFilter.Items.Contains(filterItem)
                                
                                EmployeeIDFilter.Items.Add(filterItem)
                                itemsAdded += 1
                                
                            End If
                            
                        End If
                        
                    Next
                    ' For example, with maxItems 500, a full page of 500 records that added only
                    ' 480 items leads to another query.
                    pageNumber += 1
                    ' Here we are paging through the table's data using the maxItems as the pagesize
                    ' The condition checks to see if we have reached the maxItems count. Until this is achieved, we make more
                    ' queries to the table.
                 Loop While records.Length = maxItems AndAlso itemsAdded < maxItems
            
        
            End If
        
            ' Reapplies the saved selection. With none, --ANY-- is selected.
            MiscUtils.SetSelectedValue(EmployeeIDFilter, selectedValue)
            
            ' Only allow manual setting of selected value if the values are not faceted.
            If (EmployeeIDFilter.SelectedValue Is Nothing) OrElse (selectedValue Is Nothing) OrElse (selectedValue.Count = 0) Then
                EmployeeIDFilter.SelectedValue = "--ANY--"
            End If

            

        End Sub
        

        ''' <summary>
        ''' Returns an empty condition, so the customer box lists values from all orders. An
        ''' override can narrow the choices.
        ''' </summary>
        Public Overridable Function CreateWhereClause_CustomerIDFilter() As WhereClause
            
            Dim wc As New WhereClause()
                
            
            Return wc
            
        End Function
        
        ''' <summary>
        ''' Empty condition for the employee box, so every employee record is eligible.
        ''' </summary>
        Public Overridable Function CreateWhereClause_EmployeeIDFilter() As WhereClause
            
            Dim wc As New WhereClause()
                
            
            Return wc
            
        End Function
        

        ''' <summary>
        ''' Empty hook. SaveData calls it before GetUIData; throwing an exception from an override
        ''' stops the save.
        ''' </summary>
        Public Overridable Sub Validate()
            ' Page Level Validate. Control Level validation is done in the Validate Method of each
            ' Field Control. Add any Custom Page Level Validation here.
            ' To abort the Save, throw an Exception.
            
                    
        End Sub

        ''' <summary>
        ''' Deletes the record whose key DataBind stored in RecordUniqueId. While IsNewRecord is
        ''' True, only the placeholder is shown, so nothing is deleted.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Delete loads the current record, calls the delete method and resets the data on the page
            ' so that no values remain on the screen.
            If Me.IsNewRecord Then Exit Sub

            ' The key was stored as XML by DataBind and is converted back to a KeyValue here.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            ' Only the database row is removed. The delete handler raises DataChanged and
            ' ResetData so PreRender reloads.
            BaseOrdersTable.DeleteRecord(pk)
        
        End Sub
     
#End Region

#Region "Helper Methods"
    
        ''' <summary>
        ''' Runs once per request, after the event handlers. It reloads and rebinds inside a
        ''' database transaction when a handler raised a flag or the browser refreshed, and skips
        ''' the reload when a handler reported an error.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' PreRender event is raised just before page is being displayed
        ' If you explicitly call this.DataBind() in the Control_Load event handler, there is
        ' no need to override this method.
            
            ' The code below helps to restore the state of the control on Browser Refresh, Back and Forward 
            ' navigations. You can write your own logic by overriding this method.
    
            Try
                ' The transaction covers LoadData, DataBind and everything they trigger in the
                ' related controls.
                DbUtils.StartTransaction()
                
                ' Note that PreRender is the only event executed when you refresh a page.
                Me.RegisterPostback()
                
                ' ErrorOnPage blocks the reload so a failed action leaves the posted values on
                ' screen. IsPageRefresh covers a browser refresh, where no button handler runs.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the controls.
                    Me.LoadData()
                    Me.DataBind()
                End If
                    
            Catch ex As Exception
                ' Errors become a browser alert. ErrorOnPage is not set here.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' EndTransaction is in Finally, so it runs whether or not the reload throws.
                DbUtils.EndTransaction()
            End Try
        End Sub
        
        ''' <summary>
        ''' Saves each filter's value to session for the next visit. Selected list values are joined
        ''' with a leading comma (A and B selected give ",A,B"), the text boxes are saved as typed,
        ''' and the sort order and page index are saved as well.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
        
                            
            
    Dim CustomerIDFilterSelectedList As  ArrayList  = MiscUtils.GetSelectedValueList(CustomerIDFilter, Nothing)
    ' An empty selection saves "", and Init skips the restore when it reads an empty string.
    Dim CustomerIDFilterSelectedValues As String = ""
    If CustomerIDFilterSelectedList IsNot Nothing Then
        
      For Each li As String In CustomerIDFilterSelectedList
            ' Every value is prefixed with a comma, which is why the readers skip an empty first
            ' piece.
            CustomerIDFilterSelectedValues &= "," & li 
      Next
         
    End If
    ' Written under the list box's own session entry, which Init reads back on first load.
    SaveToSession(CustomerIDFilter, CustomerIDFilterSelectedValues)
                
                            
            
    Dim EmployeeIDFilterSelectedList As  ArrayList  = MiscUtils.GetSelectedValueList(EmployeeIDFilter, Nothing)
    Dim EmployeeIDFilterSelectedValues As String = ""
    If EmployeeIDFilterSelectedList IsNot Nothing Then
        
      For Each li As String In EmployeeIDFilterSelectedList
            EmployeeIDFilterSelectedValues &= "," & li 
      Next
         
    End If
    ' The employee selection is stored the same way, under its own entry.
    SaveToSession(EmployeeIDFilter, EmployeeIDFilterSelectedValues)
                
                            
            ' Saved as typed. Ellipsis stripping has already happened if CreateWhereClause ran in
            ' this request.
            SaveToSession(OrdersSearch, OrdersSearch.Text)
                        
                            
            SaveToSession(ShippedDateFromFilter, ShippedDateFromFilter.Text)            
                        
                            
            SaveToSession(ShippedDateToFilter, ShippedDateToFilter.Text)            
                        
            
            ' Saved only when present, as XML that Init turns back into an OrderBy.
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If

            ' Saved as text. Init reads it back with CInt and uses "0" when it is missing.
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        
        End Sub

        ''' <summary>
        ''' Writes copies of the filter values under _Ajax names on every Load, plus the page's
        ''' virtual path. The autocomplete overload of CreateWhereClause builds its session keys
        ''' from these values.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            ' Save filter controls to values to session.
        
            Dim CustomerIDFilterSelectedList As  ArrayList  = MiscUtils.GetSelectedValueList(CustomerIDFilter, Nothing)
            Dim CustomerIDFilterSelectedValues As String = ""
            If CustomerIDFilterSelectedList IsNot Nothing Then
        
              For Each li As String In CustomerIDFilterSelectedList
                CustomerIDFilterSelectedValues &= "," & li 
              Next
         
          End If
            ' Same comma-joined, leading-comma format as SaveControlsToSession, so the overload
            ' splits it the same way.
            SaveToSession("CustomerIDFilter_Ajax", CustomerIDFilterSelectedValues)
                
                            
            Dim EmployeeIDFilterSelectedList As  ArrayList  = MiscUtils.GetSelectedValueList(EmployeeIDFilter, Nothing)
            Dim EmployeeIDFilterSelectedValues As String = ""
            If EmployeeIDFilterSelectedList IsNot Nothing Then
        
              For Each li As String In EmployeeIDFilterSelectedList
                EmployeeIDFilterSelectedValues &= "," & li
              Next
         
          End If
            ' Employee selection copy for the autocomplete query.
            SaveToSession("EmployeeIDFilter_Ajax", EmployeeIDFilterSelectedValues)
                
                            
            ' The search box text is saved as well, but the autocomplete overload takes its text
            ' from its searchText argument instead of this entry.
            SaveToSession("OrdersSearch_Ajax", OrdersSearch.Text)
                        
                            
            ' Date bound copies; the overload parses them to start and end of day.
            SaveToSession("ShippedDateFromFilter_Ajax", ShippedDateFromFilter.Text)
                        
                            
            SaveToSession("ShippedDateToFilter_Ajax", ShippedDateToFilter.Text)
                    
            ' The overload reads this path back to compose its keys, so this line must run before
            ' any autocomplete request.
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath         
        End Sub

        ''' <summary>
        ''' Removes the filter entries and Page_Index. Order_By stays, so the sort order survives
        ''' while the restored filters and page do not carry over again.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.

            RemoveFromSession(CustomerIDFilter)
                        
            RemoveFromSession(EmployeeIDFilter)
                        
            RemoveFromSession(OrdersSearch)
                        
            RemoveFromSession(ShippedDateFromFilter)
                        
            RemoveFromSession(ShippedDateToFilter)
            
            ' Page_Index is removed from the same per-control store that Init read it from a
            ' moment earlier.
            RemoveFromSession(Me, "Page_Index")
        
        End Sub

        ''' <summary>
        ''' On postback, restores IsNewRecord, PageIndex and the sort order from ViewState. This
        ''' runs after Init, so the ViewState sort order replaces the one Init took from session.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orders As String

            ' Load ViewState for the Sort Order (for this control)
            Dim sIsNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            ' SaveViewState writes "True" or "False", which Boolean.Parse reads back. A missing
            ' value leaves the field at its current value.
            If Not sIsNewRecord Is Nothing AndAlso sIsNewRecord.Trim() <> "" Then
                Me.IsNewRecord = Boolean.Parse(sIsNewRecord)
            End If

            ' SaveViewState stores the index as an Integer. CType turns the stored object into its
            ' string form, and the next line converts it back to an Integer.
            Dim pageIndexText As String = CType(Me.ViewState("Page_Index"), String)
            If Not pageIndexText Is Nothing Then
                Me.PageIndex = CType(pageIndexText, Integer)
            End If

            ' Load Order by from view state
            orders = CType(Me.ViewState("OrdersRecordControl_OrderBy"), String)
            ' With no saved order, a new default OrderBy is created, the same as on first load.
            If Not orders Is Nothing AndAlso orders.Trim() <> "" Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(orders)
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If

            
        End Sub

        ''' <summary>
        ''' Writes IsNewRecord as text, the checksum, PageIndex and the sort order as XML into
        ''' ViewState before the base class serialises it.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ' Save the state of the Current Sort Order Columns
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ' Stored for the postback, although LoadViewState in this class does not read it.
            Me.ViewState("CheckSum") = Me.CheckSum         

            ' Stored as an Integer; see LoadViewState for how it is read back.
            Me.ViewState("Page_Index") = Me.PageIndex

            If Not Me.CurrentSortOrder Is Nothing Then
                Me.ViewState("OrdersRecordControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Event Handler Delegates"

        

        ''' <summary>
        ''' Moves to the first record. PreRender does the reload because DataChanged is set.
        ''' </summary>
        Public Overridable Sub OrdersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' OrdersPagination_FirstPage_Click handles the OrdersPagination.FirstPage.Click event.
        ' Set the Page Index to 0 to navigate to the first page.

            Try
                
                Me.PageIndex = 0
                Me.DataChanged = True
        
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
            End Try
        End Sub

        Public Overridable Sub OrdersPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' OrdersPagination_LastPage_Click handles the OrdersPagination.LastPage.Click event.
        ' Display the last page; the page index is computed when the data is loaded.
        
            Try
                
                
                ' The index is not computed here. LoadData sets PageIndex to TotalPages - 1 after
                ' counting the matching records.
                Me.DisplayLastPage = True
                
                Me.DataChanged = True
        
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
            End Try
        End Sub

        Public Overridable Sub OrdersPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' OrdersPagination_NextPage_Click handles the OrdersPagination.NextPage.Click event.
        ' Increment the page index to go to the next page.
        
            Try
                
                ' No upper-bound check. LoadData clamps an index past the fetched records back to
                ' the last one.
                Me.PageIndex += 1
                

                Me.DataChanged = True
        
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
            End Try
        End Sub

        Public Overridable Sub OrdersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As  EventArgs)
        ' OrdersPagination_PageSize_Click handles the OrdersPagination.PageSizeButton.Click event.
        ' Setting DataChanged to True results in the page being refreshed with the current
        ' PageIndex.

        
            Try
                
                Me.DataChanged = True
                ' The typed page number is 1-based, so 3 becomes index 2. DataChanged is set
                ' before the parse, but non-numeric text throws, and ErrorOnPage then blocks the
                ' reload in PreRender.
                Me.PageIndex = Integer.Parse(Me.OrdersPagination.CurrentPage.Text) - 1
            

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
        
        Public Overridable Sub OrdersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' OrdersPagination_PreviousPage_Click handles the OrdersPagination.PreviousPage.Click event.
        ' Decrement the Page Index by 1 to go to the previous page.
            
            Try
                
                ' At index 0 nothing changes and no reload is requested.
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

        
        Protected Overridable Sub CustomerIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            
            ' Only requests a reload. CreateWhereClause reads the new selection directly from the
            ' list box.
            Me.DataChanged = True
        
        End Sub

        Protected Overridable Sub EmployeeIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            
            ' Same reload request for the employee list.
            Me.DataChanged = True
        
        End Sub

        
    
        ''' <summary>
        ''' Redirects to the add page, with the current record's key in place of {PK}. The URL is
        ''' built inside a transaction. A failure, such as no selected record for a URL containing
        ''' "{", stops the redirect and shows an alert.
        ''' </summary>
        Public Overridable Sub OrdersCopyButton_Click(ByVal sender As Object, ByVal args As  ImageClickEventArgs)
        ' OrdersCopyButton_Click handles the OrdersCopyButton.Click event.
        ' Modify the redirect url to navigate to a new record open page or close a popup and postback to the parent page.
            
                               
        Dim save As Boolean = True

        Dim targetKey As String = Nothing
        Dim idValue As String = Nothing
        Dim text As String = Nothing
        Dim DisplayField As String = Nothing
        
        ' ModifyRedirectUrl replaces {PK} with the selected record's key. EvaluateExpressions
        ' throws when the URL has "{" and there is no record.
        Dim redirectUrl As String = "../Orders/AddOrders.aspx?Orders={PK}"

        Try
            DbUtils.StartTransaction()

            ' Call the redirectUrl to update the redirect URL (page)
            redirectUrl = Me.ModifyRedirectUrl(redirectUrl, "", False)
            ' A second expression pass by the page follows this control's own pass.
            redirectUrl = Me.Page.ModifyRedirectUrl(redirectUrl, "", False)

            ' On success the transaction is committed before leaving; on failure it is rolled back
            ' below and the redirect is skipped.
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            save = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        ' Response.Redirect(url) ends the response by throwing ThreadAbortException. Calling it
        ' outside the Try keeps that from being caught as an error. The page is flagged to save
        ' control state to session before leaving.
        If save Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(redirectUrl)
            
        ElseIf (targetKey IsNot Nothing AndAlso Not save)
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
           
        End If
    
            
        End Sub
        
        ''' <summary>
        ''' Deletes the selected order inside a transaction and requests a reload. On failure it
        ''' rolls back and shows the message as a browser alert.
        ''' </summary>
        Public Overridable Sub OrdersDeleteButton_Click(ByVal sender As Object, ByVal args As  ImageClickEventArgs)
        ' OrdersDeleteButton_Click handles the OrdersDeleteButton.Click event.
        
            Try
                
                
                DbUtils.StartTransaction()
                ' On a browser refresh the resubmitted click is ignored, so the same record is not
                ' deleted twice, but the transaction is still committed and ended.
                If Not Me.Page.IsPageRefresh Then
    
                    ' This code tests the Javascript based delete confirmation
                    If IsNothing(GetRecord()) Then
                        ' GetRecord returns DataSource first, so the empty placeholder also passes
                        ' this check. Delete then does nothing because IsNewRecord is True.
                        Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                    End If
                    Me.Delete()
                    ' Setting the DataChanged to True results in the page being refreshed with the current data.
                    Me.DataChanged = True
                    ' Both flags trigger the reload in PreRender. Afterwards LoadData shows the
                    ' next matching record, or hides the panel.
                    Me.ResetData = True
                    
                End If
                Me.Page.CommitTransaction(sender)
            
        
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                
                DbUtils.EndTransaction()
                
                
            End Try
        End Sub
        
        ''' <summary>
        ''' Redirects to the edit page for the current record. It follows the same steps as Copy:
        ''' expression evaluation inside a transaction, and a redirect only on success.
        ''' </summary>
        Public Overridable Sub OrdersEditButton_Click(ByVal sender As Object, ByVal args As  ImageClickEventArgs)
        ' OrdersEditButton_Click handles the OrdersEditButton.Click event.
        ' Modify the redirect url to navigate to a new record open page or close a popup and postback to the parent page.
            
                               
        Dim save As Boolean = True

        Dim targetKey As String = Nothing
        Dim idValue As String = Nothing
        Dim text As String = Nothing
        Dim DisplayField As String = Nothing
        
        ' The {PK} placeholder requires a selected record; without one, EvaluateExpressions throws
        ' and the error alert is shown instead.
        Dim redirectUrl As String = "../Orders/EditOrders.aspx?Orders={PK}"

        Try
            DbUtils.StartTransaction()

            ' Call the redirectUrl to update the redirect URL (page)
            redirectUrl = Me.ModifyRedirectUrl(redirectUrl, "", False)
            redirectUrl = Me.Page.ModifyRedirectUrl(redirectUrl, "", False)

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            save = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If save Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(redirectUrl)
            
        ElseIf (targetKey IsNot Nothing AndAlso Not save)
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
           
        End If
    
            
        End Sub
        
        ''' <summary>
        ''' Redirects to the add page. The URL has no "{", so EvaluateExpressions does not require a
        ''' selected record.
        ''' </summary>
        Public Overridable Sub OrdersNewButton_Click(ByVal sender As Object, ByVal args As  ImageClickEventArgs)
        ' OrdersNewButton_Click handles the OrdersNewButton.Click event.
        ' Modify the redirect url to navigate to a new record open page or close a popup and postback to the parent page.
            
                               
        Dim save As Boolean = True

        Dim targetKey As String = Nothing
        Dim idValue As String = Nothing
        Dim text As String = Nothing
        Dim DisplayField As String = Nothing
        
        Dim redirectUrl As String = "../Orders/AddOrders.aspx"

        Try
            DbUtils.StartTransaction()

            ' Call the redirectUrl to update the redirect URL (page)
            redirectUrl = Me.ModifyRedirectUrl(redirectUrl, "", False)
            redirectUrl = Me.Page.ModifyRedirectUrl(redirectUrl, "", False)

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            save = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If save Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(redirectUrl)
            
        ElseIf (targetKey IsNot Nothing AndAlso Not save)
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
           
        End If
    
            
        End Sub
        
        ''' <summary>
        ''' Sets ResetData on all four record controls, including this one, found by ID on the page,
        ''' so each reloads in its own PreRender. If any control is missing, the exception becomes
        ''' an alert.
        ''' </summary>
        Public Overridable Sub OrdersRefreshButton_Click(ByVal sender As Object, ByVal args As  ImageClickEventArgs)
        ' OrdersRefreshButton_Click handles the OrdersRefreshButton.Click event.
        ' Setting ResetData to True results in the page being refreshed with the current data.
    
            Try
                
                
                Dim tCustomersRecordControl As CustomersRecordControl = CType(Me.Page.FindControlRecursively("CustomersRecordControl"), CustomersRecordControl)
                tCustomersRecordControl.ResetData = True
                
                Dim tEmployeesRecordControl As EmployeesRecordControl = CType(Me.Page.FindControlRecursively("EmployeesRecordControl"), EmployeesRecordControl)
                tEmployeesRecordControl.ResetData = True
                
                Dim tOrdersRecordControl As OrdersRecordControl = CType(Me.Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)
                tOrdersRecordControl.ResetData = True
                
                Dim tShippersRecordControl As ShippersRecordControl = CType(Me.Page.FindControlRecursively("ShippersRecordControl"), ShippersRecordControl)
                tShippersRecordControl.ResetData = True
                


            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Clears the filter inputs and the record key, then requests a reload. PageIndex is left
        ''' as it is, and LoadData clamps it if the new result is shorter.
        ''' </summary>
        Public Overridable Sub OrdersResetButton_Click(ByVal sender As Object, ByVal args As  ImageClickEventArgs)
            ' Resets the search/filter panel to its original state
            ' when the web page was first loaded.
        
            Try
                ' Resetting search/filter values

                CustomerIDFilter.ClearSelection()
                EmployeeIDFilter.ClearSelection()
                OrdersSearch.Text = ""
                ShippedDateFromFilter.Text = ""
                ShippedDateToFilter.Text = ""
            
                
                ' Resetting Record Selector value
                Me.RecordUniqueId = Nothing
            
                ' Setting the DataChanged to True results in the page being refreshed with the
                ' current data for all of the controls on the page.
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        
        ''' <summary>
        ''' Requests a reload. CreateWhereClause reads the filter controls during the next LoadData.
        ''' </summary>
        Public Overridable Sub OrdersFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Setting DataChanged to True results in the page being refreshed with the current data.
            
            Try
            
                ' Setting the DataChanged to True results in the page being refreshed with the current data.
                Me.DataChanged = True
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
        
        ''' <summary>
        ''' Same as the filter button; the search text is read and cleaned during the reload.
        ''' </summary>
        Public Overridable Sub OrdersSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Setting DataChanged to True results in the page being refreshed with the current data.
            
            Try
            
                ' Setting the DataChanged to True results in the page being refreshed with the current data.
                Me.DataChanged = True
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
        

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(Value As Hashtable)
                _PreviousUIData = Value
            End Set
        End Property
        ''' <summary>
        ''' Drives Delete's early exit and is persisted in ViewState across postbacks.
        ''' </summary>
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
            End Get
            Set(Value As Boolean)
                _IsNewRecord = value
            End Set
        End Property
        ''' <summary>
        ''' Read by PreRender to decide whether to reload. It is reset on every request because it
        ''' is not persisted.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(Value As Boolean)
                _DataChanged = value
            End Set
        End Property
        Public Overridable Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(Value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        ''' <summary>
        ''' Kept in ViewState, so the key of the displayed record survives postbacks. It holds the
        ''' XML form written by DataBind, and XmlToKey and GetRecord read it back.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseOrdersRecordControl_Rec"), String)
            End Get
            Set(Value As String)
                Me.ViewState("BaseOrdersRecordControl_Rec") = Value
            End Set
        End Property
        ''' <summary>
        ''' Plain field, not persisted. It is Nothing at the start of each request until LoadData
        ''' assigns it.
        ''' </summary>
        Public Property DataSource() As OrdersRecord
            Get
                Return Me._DataSource
            End Get
            Set(Value As OrdersRecord)
                Me._DataSource = Value
            End Set
        End Property
        
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(Value As String)
                Me._checkSum = Value
            End Set
        End Property
        
        ''' <summary>
        ''' LoadData fills it with the matching-record count, because each page shows one record.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(Value As Integer)
                _TotalPages = Value
            End Set
        End Property
        
        ''' <summary>
        ''' Zero-based index into the matching records. LoadViewState restores it on postback and
        ''' Init sets it from session on a new request.
        ''' </summary>
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(Value As Integer)
                _PageIndex = Value
            End Set
        End Property
        
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(Value As Integer)
                _PageSize = Value
            End Set
        End Property
        
        ''' <summary>
        ''' Not used by LoadData; it is kept in step with TotalPages for callers that set a record
        ''' count.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords

            End Get
            Set(Value As Integer)
                If (PageSize > 0)
                    ' Derives the page count when a page size is set: 23 records with PageSize 10
                    ' gives Ceiling(2.3) = 3. With PageSize 0, TotalPages is left unchanged.
                    TotalPages = CInt(Math.Ceiling(value / PageSize))
                End If

                _TotalRecords = value
            End Set
        End Property
                
        ''' <summary>
        ''' A one-request flag set by the Last button and read by LoadData.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
                Get
                    Return _DisplayLastPage
                End Get
                Set(Value As Boolean)
                    _DisplayLastPage = Value
                End Set
            End Property
            

        Public Property CurrentSortOrder() As OrderBy
            Get
                Return _CurrentSortOrder
            End Get
            Set(Value As OrderBy)
                _CurrentSortOrder = Value
            End Set
        End Property
    
        ''' <summary>
        ''' Set in Init and again in LoadViewState on postback, so CreateOrderBy returns an order on
        ''' every normal request path.
        ''' </summary>
        Private _CurrentSortOrder As OrderBy = Nothing
        
        ' This code is used to find controls in the ControlGroupSection
        
           
        Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
            
            Get
                ' Each access repeats the recursive search; no reference is cached. If the ID is
                ' missing, the property returns Nothing.
                Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property CustomerIDFilter() As System.Web.UI.WebControls.ListBox
            Get
                ' A ListBox that allows several selections. Its selected values are joined with
                ' commas for session storage.
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerIDFilter"), System.Web.UI.WebControls.ListBox)
            End Get
        End Property
            
        Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property EmployeeIDFilter() As System.Web.UI.WebControls.ListBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDFilter"), System.Web.UI.WebControls.ListBox)
            End Get
        End Property
            
        Public ReadOnly Property EmployeeIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property Freight() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property OrdersCopyButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersCopyButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
            
        Public ReadOnly Property OrdersDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
            
        Public ReadOnly Property OrdersEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
            
        ''' <summary>
        ''' Returned as IThemeButton, so the click handler attaches to its Button member.
        ''' </summary>
        Public ReadOnly Property OrdersFilterButton() As ValraNix.UI.IThemeButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersFilterButton"), ValraNix.UI.IThemeButton)
            End Get
        End Property
            
        Public ReadOnly Property OrdersNewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersNewButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
            
        ''' <summary>
        ''' The pager exposes its image buttons and its page labels, which BindPaginationControls
        ''' sets.
        ''' </summary>
        Public ReadOnly Property OrdersPagination() As ValraNix.UI.IPaginationShort
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPagination"), ValraNix.UI.IPaginationShort)
            End Get
        End Property
            
        Public ReadOnly Property OrdersRefreshButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRefreshButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
            
        Public ReadOnly Property OrdersResetButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersResetButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
            
        ''' <summary>
        ''' The text typed here is cleaned of "..." markers and searched in three columns by
        ''' CreateWhereClause.
        ''' </summary>
        Public ReadOnly Property OrdersSearch() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersSearch"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property OrdersSearchButton() As ValraNix.UI.IThemeButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersSearchButton"), ValraNix.UI.IThemeButton)
            End Get
        End Property
            
        Public ReadOnly Property OrdersTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersTitle"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShipCity() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCity"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShipCountry() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountry"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShipName() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipName"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        ''' <summary>
        ''' Free-text lower bound, parsed during CreateWhereClause. Text that cannot be parsed
        ''' surfaces as an error there.
        ''' </summary>
        Public ReadOnly Property ShippedDateFromFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateFromFilter"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShippedDateLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel1"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShippedDateToFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateToFilter"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property ShipPostalCode() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCode"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property ShipRegion() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegion"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
            
        Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.Literal
            
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.Literal)
            End Get
            
        End Property
        
            
        
        Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
    
        ' Modify/evaluate the url based on expressions in the URL
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt AS Boolean) As String
            ' Hands the URL to the page's expression evaluator, with this control as context, so
            ' placeholders resolve against this control's record.
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ' Evaluate url for expressions
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        
            ' GetRecord exceptions are swallowed and treated as no record.
            Dim rc As OrdersRecord = Nothing
                
            Try
                rc = GetRecord()
            Catch ex As Exception
            End Try
            ' A record is required only when the URL contains "{". Plain URLs, like the one the
            ' New button uses, evaluate without one.
            If (rc is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            
            ' Calls the base overload that takes the record explicitly.
            Return EvaluateExpressions(url, arg, rc, bEncrypt)
        End Function
            
       
        ''' <summary>
        ''' Returns DataSource when set, even if it is the empty placeholder. Otherwise it reads the
        ''' record by the key saved in ViewState, and returns Nothing when there is no key.
        ''' </summary>
        Public Overridable Function GetRecord() As OrdersRecord
            ' Return the data record that the user is currently Adding/Editing/Deleting...
            ' This record will also contain the new data that the user is trying to save.
            ' Returns Nothing if no record is currently selected.

            If Not (Me.DataSource) Is Nothing Then
                Return Me.DataSource
            End If

            If Me.RecordUniqueId Is Nothing Then
                Return Nothing
            End If

            ' The key is the XML form saved by DataBind, and caching is allowed for this lookup.
            Return BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)


        End Function
    
        
        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _PageSize As Integer
        Private _TotalRecords As Integer
        Private _DisplayLastPage As Boolean
        
        ' Shortcut
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' Gives typed access to the application page's members (resources, ErrorOnPage,
                ' transactions, redirects) without a cast at each use.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#End Region

    End Class
'End of Class
#End Region

End Namespace
