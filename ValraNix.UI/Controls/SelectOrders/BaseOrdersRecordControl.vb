Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business

Namespace Controls.SelectOrders

#Region "Section 1: Do not modify this section."

''' <summary>
''' Control properties further down are resolved by a recursive search under this control every time
''' they are read, so nothing is cached between accesses. The session helpers InSession,
''' GetFromSession, SaveToSession and RemoveFromSession come from the base class.
''' </summary>
Public Class BaseOrdersRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Event Handlers"

  ''' <summary>
  ''' The SelectedIndexChanged handlers are attached at Init on every request so the list boxes can
  ''' raise their change events on postback. The session restore runs only on the first request.
  ''' ClearControlsFromSession then runs on every request, so a stored filter is applied once and
  ''' then removed.
  ''' </summary>
  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    AddHandler Me.CustomerIDFilter.SelectedIndexChanged, AddressOf Me.CustomerIDFilter_SelectedIndexChanged 
    AddHandler Me.EmployeeIDFilter.SelectedIndexChanged, AddressOf Me.EmployeeIDFilter_SelectedIndexChanged 

    ' Setup the filter and search events.
    If Not Me.Page.IsPostBack Then
      Dim value As String 
      Dim selectedCount As Integer = 0
      Dim i As System.Web.UI.WebControls.ListItem 
      value = ""
      ' The stored selection is the comma-joined form written by SaveControlsToSession, which
      ' always begins with a comma; for example ",12,15" splits into "", "12" and "15".
      If Me.InSession(CustomerIDFilter) Then value = Me.GetFromSession(CustomerIDFilter)
      If value <> ""
        For Each selection As String In value.Split(","c)
          ' Only a leading empty piece is skipped, because selectedCount is still 0 at that point;
          ' the leading comma is what produces it.
          If selectedCount = 0 AndAlso selection.ToString().Equals("") Then
            Continue For
          Else
            ' The stored value is used as both text and value. This makes the selection visible to
            ' CreateWhereClause before SetCustomerIDFilter rebuilds the list from the customer
            ' table during DataBind.
            CustomerIDFilter.Items.Add(selection)
            CustomerIDFilter.Items(selectedCount).Selected = True
            selectedCount += 1
          End If
        Next selection

        ' Marks every item in the list as selected, so the list box ends with all of its entries
        ' selected whatever the loop above did.
        For Each i in CustomerIDFilter.Items
          i.Selected = True
        Next
      End If
    End If
    If Not Me.Page.IsPostBack Then
      Dim value As String 
      Dim selectedCount As Integer = 0
      Dim i As System.Web.UI.WebControls.ListItem 
      value = ""
      ' Same restore as for the customer filter, using the employee filter's stored comma-joined
      ' string.
      If Me.InSession(EmployeeIDFilter) Then value = Me.GetFromSession(EmployeeIDFilter)
      If value <> ""
        For Each selection As String In value.Split(","c)
          If selectedCount = 0 AndAlso selection.ToString().Equals("") Then
            Continue For
          Else
            EmployeeIDFilter.Items.Add(selection)
            EmployeeIDFilter.Items(selectedCount).Selected = True
            selectedCount += 1
          End If
        Next selection

        For Each i in EmployeeIDFilter.Items
          i.Selected = True
        Next
      End If
    End If
    If Not Me.Page.IsPostBack Then
      Dim value As String 
      value = ""
      ' The search text is restored only when a non-empty value was stored; otherwise the text box
      ' keeps whatever the markup gave it.
      If Me.InSession(Me.OrdersSearch) Then value = Me.GetFromSession(Me.OrdersSearch)
      If value <> ""
         OrdersSearch.Text = value
      End If
    End If

    ' The sort order is stored in session as XML. When none is stored, a fresh OrderBy(True, True)
    ' is used, the same default LoadViewState applies. ClearControlsFromSession in this class
    ' removes "Page_Index" but not "Order_By".
    If InSession(Me, "Order_By") Then
       CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
    Else
       CurrentSortOrder = New OrderBy(True, True)
       
    End If
    ' The position defaults to "0" when nothing is stored. CInt throws on a stored value that is
    ' not numeric.
    PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
    
    ' Runs after the restore steps, so they read the session values before the filter, search and
    ' page-index keys are removed.
    ClearControlsFromSession()
  End Sub
  
  ''' <summary>
  ''' Runs on every request, after Init and after view state is loaded on postbacks. Handlers
  ''' attached here still fire in the same request, because postback events are raised after Load.
  ''' </summary>
  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Copies the current filter selections and search text to the _Ajax session names first. This
    ' way the suggestion list built by GetAutoCompletionList_OrdersSearch uses the filters as they
    ' were last posted.
    SaveControlsToSession_Ajax()

    ' When the browser confirm dialog returns false, the postback is cancelled, so
    ' OrdersDeleteButton_Click runs only after the user accepts. The message text comes from the
    ' "DeleteConfirm" resource.
    Me.OrdersDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page, BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

    ' Setup the pagination events.
    AddHandler Me.OrdersPagination.FirstPage.Click, AddressOf Me.OrdersPagination_FirstPage_Click 
    ' Every pager button only adjusts PageIndex or DisplayLastPage and flags DataChanged; the
    ' actual reload waits for Control_PreRender.
    AddHandler Me.OrdersPagination.LastPage.Click, AddressOf Me.OrdersPagination_LastPage_Click 
    AddHandler Me.OrdersPagination.NextPage.Click, AddressOf Me.OrdersPagination_NextPage_Click 
    AddHandler Me.OrdersPagination.PageSizeButton.Click, AddressOf Me.OrdersPagination_PageSizeButton_Click 
    AddHandler Me.OrdersPagination.PreviousPage.Click, AddressOf Me.OrdersPagination_PreviousPage_Click 
    
    ' Setup the button events.
    AddHandler Me.OrdersCopyButton.Click, AddressOf Me.OrdersCopyButton_Click 
    AddHandler Me.OrdersDeleteButton.Click, AddressOf Me.OrdersDeleteButton_Click 
    AddHandler Me.OrdersEditButton.Click, AddressOf Me.OrdersEditButton_Click 
    AddHandler Me.OrdersNewButton.Click, AddressOf Me.OrdersNewButton_Click 
    AddHandler Me.OrdersRefreshButton.Click, AddressOf Me.OrdersRefreshButton_Click 
    AddHandler Me.OrdersResetButton.Click, AddressOf Me.OrdersResetButton_Click 

    ' Setup the filter and search events.
    AddHandler Me.CustomerID.Click, AddressOf Me.CustomerID_Click 
    ' The filter and search buttons are IThemeButton wrappers, so the click is wired to their
    ' inner Button rather than to the wrapper.
    AddHandler Me.OrdersFilterButton.Button.Click, AddressOf Me.OrdersFilterButton_Click 
    AddHandler Me.OrdersSearchButton.Button.Click, AddressOf Me.OrdersSearchButton_Click 
  
  End Sub
  
#End Region

#Region "Helper Properties"
  
  ''' <summary>
  ''' The backing Hashtable is created empty with the control, so this property returns Nothing only
  ''' if a caller assigns Nothing.
  ''' </summary>
  Public Overridable Property PreviousUIData() As Hashtable
    Get
      Return Me._PreviousUIData
    End Get
    Set(ByVal value As Hashtable)
      Me._PreviousUIData = value
    End Set
  End Property
  Private _PreviousUIData As Hashtable = New Hashtable()
  
  '<summary>
  '  If set to true, this flag indicates that the UI Record
  '  does not exist in the database. This may be
  '  used by various events to take decisions to
  '  insert/update/delete/other
  ' </summary>
  Public Overridable Property IsNewRecord() As Boolean
    Get
      Return Me._IsNewRecord
    End Get
    Set(ByVal value As Boolean)
      Me._IsNewRecord = value 
    End Set
  End Property
  ''' <summary>
  ''' Starts True. DataBind sets it False only when DataSource.IsCreated, and Delete returns without
  ''' deleting while it is True. SaveViewState and LoadViewState carry it across postbacks as a
  ''' string.
  ''' </summary>
  Private _IsNewRecord As Boolean = True
  
  ''' <summary>
  ''' Set by the pager, filter, search, reset and delete handlers and by SaveData. Control_PreRender
  ''' reloads and rebinds when it is True, unless ErrorOnPage was set.
  ''' </summary>
  Public Overridable Property DataChanged() As Boolean
    Get
      Return Me._DataChanged
    End Get
    Set(ByVal value As Boolean)
      Me._DataChanged = value
    End Set
  End Property
  Private _DataChanged As Boolean = False
  
  ''' <summary>
  ''' Like DataChanged, a True value makes Control_PreRender reload and rebind. SaveData, the delete
  ''' handler and the refresh handler set it.
  ''' </summary>
  Public Overridable Property ResetData() As Boolean
    Get
      Return Me._ResetData
    End Get
    Set(ByVal value As Boolean)
      Me._ResetData = value
    End Set
  End Property
  Private _ResetData As Boolean = False
  
  ''' <summary>
  ''' Kept in view state so it survives postbacks. It holds the record key as the XML string from
  ''' GetID.ToXmlString, which Delete and GetRecord turn back into a key.
  ''' </summary>
  Public Property RecordUniqueId() As String
    Get
      Return CStr(ViewState("BaseOrdersRecordControl_Rec"))
    End Get
    Set(ByVal value As String)
      ViewState("BaseOrdersRecordControl_Rec") = value
    End Set
  End Property

  ''' <summary>
  ''' Not kept in view state: on a postback it stays Nothing until LoadData runs. In that window
  ''' GetRecord falls back to RecordUniqueId.
  ''' </summary>
  Public Property DataSource() As OrdersRecord
    Get
      Return Me._DataSource
    End Get
    Set(ByVal value As OrdersRecord)
      Me._DataSource = value
    End Set
  End Property
  Private _DataSource As OrdersRecord
  
  

  #Region "HTML Preferences"

  ''' <summary>
  ''' SaveViewState writes this value under "CheckSum"; LoadViewState in this class does not read it
  ''' back.
  ''' </summary>
  Public Overridable Property CheckSum() As String
    Get
      Return Me._checkSum
    End Get
    Set(ByVal Value As String)
      Me._checkSum = Value
    End Set
  End Property
  Private _checkSum As String
  #End Region
  
#End Region

#Region "Helper Functions"

  ''' <summary>
  ''' Assigned directly by LoadData and also by the TotalRecords setter. BindPaginationControls uses
  ''' it to decide whether Next and Last are enabled and to fill the total label.
  ''' </summary>
  Public Property TotalPages() As Integer
    Get
       Return _TotalPages
    End Get
    Set(ByVal Value As Integer)
      _TotalPages = Value
    End Set
  End Property
  Private _TotalPages As Integer
  
  ''' <summary>
  ''' Zero-based position of the shown order among the fetched matches. It is persisted both in view
  ''' state and in session under "Page_Index".
  ''' </summary>
  Public Property PageIndex() As Integer
    Get
      Return _PageIndex
    End Get
    Set(ByVal Value As Integer)
      _PageIndex = Value
    End Set
  End Property
  Private _PageIndex As Integer

  Public Property PageSize() As Integer
    Get
       Return _PageSize
    End Get
    Set(ByVal Value As Integer)
      _PageSize = Value
    End Set
  End Property
  Private _PageSize As Integer
  
  Public Property TotalRecords() As Integer
    Get
       Return _TotalRecords
    End Get
    Set(ByVal Value As Integer)
      ' Worked example: PageSize 10 and 25 records give Ceiling(2.5) = 3 pages. With PageSize 0 or
      ' below, TotalPages is left as it was and only the count is stored.
      If Me.PageSize > 0 Then
        Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
      End If
      _TotalRecords = Value
    End Set
  End Property
  Private _TotalRecords As Integer
  
  ''' <summary>
  ''' Set by the Last pager button. LoadData turns it into PageIndex = TotalPages - 1 before
  ''' clamping the index to the fetched list.
  ''' </summary>
  Public Property DisplayLastPage() As Boolean
    Get
       Return _DisplayLastPage
    End Get
    Set(ByVal Value As Boolean)
      _DisplayLastPage = Value
    End Set
  End Property
  Private _DisplayLastPage As Boolean
  
  ''' <summary>
  ''' CreateOrderBy returns this object as-is. It is written as XML to view state by SaveViewState
  ''' and to session by SaveControlsToSession.
  ''' </summary>
  Public Property CurrentSortOrder() As OrderBy
    Get
       Return _CurrentSortOrder
    End Get
    Set(ByVal Value As OrderBy)
      _CurrentSortOrder = Value
    End Set
  End Property
  Private _CurrentSortOrder As OrderBy = Nothing
  ''' <summary>
  ''' Each matching order counts as one page here, so PageIndex counts records. LoadData fetches one
  ''' batch of matches with the current sort, clamps PageIndex into that batch and reloads the
  ''' chosen record by its key. When no query should run, or nothing matches, it hides the record
  ''' panel and sets a blank OrdersRecord, so DataBind still has a non-Nothing DataSource.
  ''' </summary>
  Public Overridable Sub LoadData()
    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
    ' try to get data from the table control based on the fitler, sort criteria
    ' Load data from each table control
    
    Dim wc as WhereClause = CreateWhereClause()
    
    ' The panel lookup returns Nothing when no control with that ID exists under this control,
    ' which is why each visibility change below is guarded.
    Dim recCtl as System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"), System.Web.UI.WebControls.Panel)
    If Not recCtl Is Nothing Then
      recCtl.Visible = True
    End If


    ' A Nothing clause or one whose RunQuery is False means no query is made. The panel is hidden
    ' and the Set methods in DataBind fall back to column defaults.
    If wc Is Nothing OrElse Not wc.RunQuery Then
      ' There was no filter specified. So don't display any results.
      DataSource = New OrdersRecord()

      If recCtl IsNot Nothing Then
        recCtl.Visible = False
      End If
      Return
    End If
    
    ' TotalPages takes the record count of the filter, so with one order per page, for example, 7
    ' matches give 7 pages and the Last button sets PageIndex to 6.
    Me.TotalPages = OrdersTable.GetRecordCount(wc)
    If Me.DisplayLastPage Then
      Me.PageIndex = Me.TotalPages - 1
    End If

    Dim sortOrder As OrderBy = CreateOrderBy()
    
    ' The whole batch from MIN_PAGE_NUMBER, up to MAX_BATCH_SIZE records, is read, and PageIndex
    ' then selects a position inside this array.
    Dim recordList as OrdersRecord() = OrdersTable.GetRecords(wc, sortOrder, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    
    ' An empty result resets the position to the first one and clears RecordUniqueId. GetRecord
    ' then returns the blank DataSource rather than an earlier key.
    If recordList.Length = 0 Then
      ' The specified page contains no records, go to the first page
      Me.PageIndex = 0
      
      DataSource = New OrdersRecord()
      Me.RecordUniqueId = Nothing

      If recCtl IsNot Nothing Then
        recCtl.Visible = False
      End If
    Else
      ' Example: with 3 fetched records and PageIndex 5 after several Next clicks, PageIndex
      ' becomes 2; a negative index becomes 0.
      If Me.PageIndex >= recordList.Length Then
        Me.PageIndex = recordList.Length - 1
      Else If PageIndex < 0 Then
        PageIndex = 0
      End If
      
      ' The chosen record is fetched again by its key, with the second argument True, instead of
      ' being taken straight from the list.
      DataSource = OrdersTable.GetRecord(recordList(Me.PageIndex).GetID().ToXmlString(), True)
    End If
    
  End Sub

  ''' <summary>
  ''' Exits early when DataSource is Nothing, leaving every control as it was. Otherwise it binds
  ''' the pager first, then every field, label and filter control, then records whether the order
  ''' exists. Last of all it loads and binds the Order_DetailsTableControl found anywhere on the
  ''' page.
  ''' </summary>
  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to the values from the
    ' database record. This makes up the "Read" part of a CRUD application.
    MyBase.DataBind()
  
  
    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      Exit Sub
    End If


    ' Setup the pagination controls.
    BindPaginationControls()

    ' Call the Set methods for each controls on the panel
    SetCreatedOn()
    SetCreatedOnLabel()
    SetCustomerID()
    ' SetCustomerIDFilter and SetEmployeeIDFilter rebuild their list boxes from the database and
    ' reselect the current values on every bind, so the items reflect the tables at bind time.
    SetCustomerIDFilter()
    SetCustomerIDLabel()
    SetCustomerIDLabel1()
    SetEmployeeID()
    SetEmployeeIDFilter()
    SetEmployeeIDLabel()
    SetEmployeeIDLabel1()
    SetFreight()
    SetFreightLabel()
    SetOrderDate()
    SetOrderDateLabel()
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
    SetShipPostalCode()
    SetShipPostalCodeLabel()
    SetShipRegion()
    SetShipRegionLabel()
    SetShipVia()
    SetShipViaLabel()
    SetUpdatedOn()
    SetUpdatedOnLabel()

    ' IsNewRecord is recomputed on each bind. RecordUniqueId is overwritten only when the record
    ' exists, so a blank record keeps whatever key was there; LoadData clears it in the no-match
    ' case.
    IsNewRecord = True
    If Me.DataSource.IsCreated
      IsNewRecord = False
      
      Me.RecordUniqueId = DataSource.GetID.ToXmlString()
    End If
    ' bind Order_DetailsTableControl
    Dim rec As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "Order_DetailsTableControl"), Order_DetailsTableControl)
    ' The detail table is reset only when Page.IsPageRefresh is true, and it is loaded and bound
    ' after every bind of this control.
    Dim DoDataBind As Boolean = False

    If DoDataBind OrElse Page.IsPageRefresh Then 
      rec.ResetControl()
    End If
 
      ' Load data for Order_DetailsTableControl
    rec.LoadData()
    rec.DataBind()

  End Sub
  
  
  ''' <summary>
  ''' Formats the value with the "d" pattern and HTML-encodes it. When the record has no value, or
  ''' there is no record, it shows the column's default value formatted the same way.
  ''' </summary>
  Public Overridable Sub SetCreatedOn()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CreatedOnSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.CreatedOn, "d")
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      CreatedOn.Text = formattedValue
    Else
      CreatedOn.Text = OrdersTable.CreatedOn.Format(OrdersTable.CreatedOn.DefaultValue, "d")
    End If
    
    ' A Literal renders its text unescaped. "&nbsp;" keeps an empty value from collapsing its
    ' cell, and the field values above are HTML-encoded before being set for the same reason.
    If CreatedOn.Text Is Nothing OrElse CreatedOn.Text.Trim() = "" Then
      CreatedOn.Text = "&nbsp;"
    End If
  End Sub
  
  
  ''' <summary>
  ''' CustomerID is a LinkButton, not a Literal, and this setter has no "&amp;nbsp;" fallback. An
  ''' empty value therefore leaves an empty link, and clicking the link runs CustomerID_Click.
  ''' </summary>
  Public Overridable Sub SetCustomerID()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CustomerIDSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.CustomerID)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                                    
      CustomerID.Text = formattedValue
    Else
      CustomerID.Text = OrdersTable.CustomerID.Format(OrdersTable.CustomerID.DefaultValue)
    End If
    
  End Sub
  
  
  Public Overridable Sub SetEmployeeID()
      ' The Specified flag separates a value present on the record from a missing one. A Nothing
      ' DataSource also takes the default-value branch, so the control is never left with the
      ' previous record's text.
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployeeIDSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.EmployeeID)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      EmployeeID.Text = formattedValue
    Else
      EmployeeID.Text = OrdersTable.EmployeeID.Format(OrdersTable.EmployeeID.DefaultValue)
    End If
    
    ' Blank text after formatting, including a default that formats to nothing, is replaced by
    ' "&nbsp;".
    If EmployeeID.Text Is Nothing OrElse EmployeeID.Text.Trim() = "" Then
      EmployeeID.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetFreight()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FreightSpecified Then
      ' The format has a positive and a negative section: 1234.5 shows as $1,234.50 and -1234.5 as
      ' ($1,234.50).
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.Freight, "$#,##0.00;($#,##0.00)")
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      Freight.Text = formattedValue
    Else
      Freight.Text = OrdersTable.Freight.Format(OrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
    End If
    
    If Freight.Text Is Nothing OrElse Freight.Text.Trim() = "" Then
      Freight.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetOrderDate()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.OrderDateSpecified Then
      ' No pattern is passed here, unlike CreatedOn and UpdatedOn, which use "d"; the column's own
      ' formatting decides how the date looks.
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.OrderDate)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      OrderDate.Text = formattedValue
    Else
      OrderDate.Text = OrdersTable.OrderDate.Format(OrdersTable.OrderDate.DefaultValue)
    End If
    
    If OrderDate.Text Is Nothing OrElse OrderDate.Text.Trim() = "" Then
      OrderDate.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetRequiredDate()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RequiredDateSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.RequiredDate)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      RequiredDate.Text = formattedValue
    Else
      RequiredDate.Text = OrdersTable.RequiredDate.Format(OrdersTable.RequiredDate.DefaultValue)
    End If
    
    If RequiredDate.Text Is Nothing OrElse RequiredDate.Text.Trim() = "" Then
      RequiredDate.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShipAddress()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipAddressSpecified Then
      ' ShipAddress and the other shipping fields below follow the same pattern: format the record
      ' value or the column default, HTML-encode the record value, then show "&nbsp;" when the
      ' result is blank.
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipAddress)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShipAddress.Text = formattedValue
    Else
      ShipAddress.Text = OrdersTable.ShipAddress.Format(OrdersTable.ShipAddress.DefaultValue)
    End If
    
    If ShipAddress.Text Is Nothing OrElse ShipAddress.Text.Trim() = "" Then
      ShipAddress.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShipCity()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipCitySpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCity)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShipCity.Text = formattedValue
    Else
      ShipCity.Text = OrdersTable.ShipCity.Format(OrdersTable.ShipCity.DefaultValue)
    End If
    
    If ShipCity.Text Is Nothing OrElse ShipCity.Text.Trim() = "" Then
      ShipCity.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShipCountry()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipCountrySpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCountry)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShipCountry.Text = formattedValue
    Else
      ShipCountry.Text = OrdersTable.ShipCountry.Format(OrdersTable.ShipCountry.DefaultValue)
    End If
    
    If ShipCountry.Text Is Nothing OrElse ShipCountry.Text.Trim() = "" Then
      ShipCountry.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShipName()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipNameSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipName)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShipName.Text = formattedValue
    Else
      ShipName.Text = OrdersTable.ShipName.Format(OrdersTable.ShipName.DefaultValue)
    End If
    
    If ShipName.Text Is Nothing OrElse ShipName.Text.Trim() = "" Then
      ShipName.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShippedDate()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShippedDateSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShippedDate)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShippedDate.Text = formattedValue
    Else
      ShippedDate.Text = OrdersTable.ShippedDate.Format(OrdersTable.ShippedDate.DefaultValue)
    End If
    
    If ShippedDate.Text Is Nothing OrElse ShippedDate.Text.Trim() = "" Then
      ShippedDate.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShipPostalCode()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipPostalCodeSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipPostalCode)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShipPostalCode.Text = formattedValue
    Else
      ShipPostalCode.Text = OrdersTable.ShipPostalCode.Format(OrdersTable.ShipPostalCode.DefaultValue)
    End If
    
    If ShipPostalCode.Text Is Nothing OrElse ShipPostalCode.Text.Trim() = "" Then
      ShipPostalCode.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShipRegion()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipRegionSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipRegion)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShipRegion.Text = formattedValue
    Else
      ShipRegion.Text = OrdersTable.ShipRegion.Format(OrdersTable.ShipRegion.DefaultValue)
    End If
    
    If ShipRegion.Text Is Nothing OrElse ShipRegion.Text.Trim() = "" Then
      ShipRegion.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetShipVia()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipViaSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipVia)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      ShipVia.Text = formattedValue
    Else
      ShipVia.Text = OrdersTable.ShipVia.Format(OrdersTable.ShipVia.DefaultValue)
    End If
    
    If ShipVia.Text Is Nothing OrElse ShipVia.Text.Trim() = "" Then
      ShipVia.Text = "&nbsp;"
    End If
  End Sub
  
  
  Public Overridable Sub SetUpdatedOn()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UpdatedOnSpecified Then
      ' Uses the same "d" pattern as CreatedOn, for both the record value and the column default.
      Dim formattedValue As String = Me.DataSource.Format(OrdersTable.UpdatedOn, "d")
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                    
      UpdatedOn.Text = formattedValue
    Else
      UpdatedOn.Text = OrdersTable.UpdatedOn.Format(OrdersTable.UpdatedOn.DefaultValue, "d")
    End If
    
    If UpdatedOn.Text Is Nothing OrElse UpdatedOn.Text.Trim() = "" Then
      UpdatedOn.Text = "&nbsp;"
    End If
  End Sub
  
  
  ''' <summary>
  ''' The label setters are empty hooks called from DataBind, in the order listed there. An override
  ''' can set label text or visibility without touching the binding code.
  ''' </summary>
  Public Overridable Sub SetCreatedOnLabel()
    'This function can set the properties for the web control: CreatedOnLabel
  End Sub
  
  Public Overridable Sub SetCustomerIDLabel()
    'This function can set the properties for the web control: CustomerIDLabel
  End Sub
  
  Public Overridable Sub SetCustomerIDLabel1()
    'This function can set the properties for the web control: CustomerIDLabel1
  End Sub
  
  Public Overridable Sub SetEmployeeIDLabel()
    'This function can set the properties for the web control: EmployeeIDLabel
  End Sub
  
  Public Overridable Sub SetEmployeeIDLabel1()
    'This function can set the properties for the web control: EmployeeIDLabel1
  End Sub
  
  Public Overridable Sub SetFreightLabel()
    'This function can set the properties for the web control: FreightLabel
  End Sub
  
  Public Overridable Sub SetOrderDateLabel()
    'This function can set the properties for the web control: OrderDateLabel
  End Sub
  
  Public Overridable Sub SetRequiredDateLabel()
    'This function can set the properties for the web control: RequiredDateLabel
  End Sub
  
  Public Overridable Sub SetShipAddressLabel()
    'This function can set the properties for the web control: ShipAddressLabel
  End Sub
  
  Public Overridable Sub SetShipCityLabel()
    'This function can set the properties for the web control: ShipCityLabel
  End Sub
  
  Public Overridable Sub SetShipCountryLabel()
    'This function can set the properties for the web control: ShipCountryLabel
  End Sub
  
  Public Overridable Sub SetShipNameLabel()
    'This function can set the properties for the web control: ShipNameLabel
  End Sub
  
  Public Overridable Sub SetShippedDateLabel()
    'This function can set the properties for the web control: ShippedDateLabel
  End Sub
  
  Public Overridable Sub SetShipPostalCodeLabel()
    'This function can set the properties for the web control: ShipPostalCodeLabel
  End Sub
  
  Public Overridable Sub SetShipRegionLabel()
    'This function can set the properties for the web control: ShipRegionLabel
  End Sub
  
  Public Overridable Sub SetShipViaLabel()
    'This function can set the properties for the web control: ShipViaLabel
  End Sub
  
  Public Overridable Sub SetUpdatedOnLabel()
    'This function can set the properties for the web control: UpdatedOnLabel
  End Sub
    
  
  ''' <summary>
  ''' Clears both filter selections and the search text, forgets the current key and returns to the
  ''' first position. The view changes only when LoadData and DataBind run afterwards.
  ''' </summary>
  Public Overridable Sub ResetControl()
    CustomerIDFilter.ClearSelection()
    EmployeeIDFilter.ClearSelection()
    OrdersSearch.Text = ""
    Me.RecordUniqueId = Nothing
    Me.PageIndex = 0
  End Sub
      
  ''' <summary>
  ''' Evaluates the formula against the given record, or against DataSource when none is given. A
  ''' Nothing result becomes an empty string. Otherwise the result goes through
  ''' BaseFormulaUtils.Format when a format is supplied, or ToString when it is not.
  ''' PopulateEmployeeIDFilter uses it to build each employee's display text.
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
    Dim evaluator As New FormulaEvaluator
    If dataSourceForEvaluate Is Nothing Then
      ' Provide the current dataSource object (if any) to the evaluator
      evaluator.DataSource = DataSource
    Else
      ' Provide the specified record to the evaluator
      evaluator.DataSource = dataSourceForEvaluate      
    End If
    ' The evaluator also gets this control as its calling control, so a formula can refer to the
    ' control as well as to the record.
    evaluator.CallingControl = Me
    Dim o As Object = evaluator.Evaluate(formula)
    If o Is Nothing Then
      Return ""
    End If
    If Not format Is Nothing Then
      Return ValraNix.Data.BaseFormulaUtils.Format(o, format)
    End If
    Return o.ToString()

  End Function

  ''' <summary>
  ''' Empty hook that Control_PreRender calls on every request, inside the transaction and before
  ''' the reload check.
  ''' </summary>
  Public Overridable Sub RegisterPostback()

  End Sub

  ''' <summary>
  ''' Example: TotalPages 5 and PageIndex 0 disable First and Previous, enable Next and Last, and
  ''' show "1" of "5". PageIndex 4 disables Next and Last instead.
  ''' </summary>
  Protected Overridable Sub BindPaginationControls()
    ' Setup the pagination controls.

    ' Bind the buttons for OrdersPagination pagination.
    OrdersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
    ' With TotalPages 0, PageIndex would have to be -1 to match, so the next line disables Last
    ' explicitly; Next is handled the same way below.
    OrdersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
    If Me.TotalPages = 0 Then OrdersPagination.LastPage.Enabled = False
    OrdersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
    If Me.TotalPages = 0 Then OrdersPagination.NextPage.Enabled = False
    OrdersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    ' Bind the pagination labels.
    If Me.TotalPages > 0 Then
      ' The label is 1-based, so PageIndex 0 shows "1". With no pages it shows "0".
      OrdersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
    Else
      OrdersPagination.CurrentPage.Text = "0"
    End If
    OrdersPagination.TotalPages.Text = Me.TotalPages.ToString()
  End Sub
    
  ''' <summary>
  ''' Reloads the current record, then returns without saving when the panel was hidden (no query
  ''' ran or nothing matched) or there is no record. Otherwise it runs Validate, copies UI values
  ''' through GetUIData and saves only if a field changed. It then flags a reload and saves the
  ''' Order_DetailsTableControl. Exceptions from Validate or Save reach the caller.
  ''' </summary>
  Public Overridable Sub SaveData() 
    LoadData() 
    
    Dim recCtl as System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"), System.Web.UI.WebControls.Panel)
    ' A hidden panel means LoadData found nothing to show, so there is no record whose controls
    ' could be saved.
    If (Not IsNothing(recCtl) AndAlso recCtl.Visible = False) Then
      ' no need to save the panel controls as it is not visible
      Exit Sub
    End If

    'Perform any pre-save logic here. 
    'call Validate so that developer-defined code in the 
    ' Validate method of the Record runs 
    If IsNothing(Me.DataSource) Then
      Exit Sub
    End If
    ' Validate runs before any value is copied or written, so throwing there leaves the database
    ' untouched.
    Me.Validate()

    Me.GetUIData()

    ' IsAnyValueChanged skips the write when GetUIData changed nothing. All Get methods in this
    ' class are empty, so by default no field is copied from the controls.
    If Me.DataSource.IsAnyValueChanged Then
      Me.DataSource.Save()
    End If

    ' Both flags are set even when nothing was written, so Control_PreRender rebinds after every
    ' SaveData call that reaches this point.
    DataChanged = True
    ResetData = True
    
    'Perform any post save logic here.

      'save Order_DetailsTableControl 
      
      Dim rec As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "Order_DetailsTableControl"), Order_DetailsTableControl)
      ' The detail rows are saved after the order itself.
      rec.SaveData()


  End Sub

  ''' <summary>
  ''' Calls each Get hook in turn to copy control values into DataSource.
  ''' </summary>
  Public Overridable Sub GetUIData()
    ' The GetUIData method reads the user interface controls and copies their
    ' values to the database record. This makes up the "Update" part of a CRUD application.
    ' The data is not written to the database; the DataSave function takes
    ' care of that.
    
    
    GetCreatedOn()
    GetCustomerID()
    GetEmployeeID()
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
    GetShipVia()
    GetUpdatedOn()
  End Sub
  
  ''' <summary>
  ''' Each Get method is an empty hook. An override can copy its control's value into the matching
  ''' DataSource field before SaveData checks IsAnyValueChanged.
  ''' </summary>
  Public Overridable Sub GetCreatedOn()
      
  End Sub
  
  Public Overridable Sub GetCustomerID()
      
  End Sub
  
  Public Overridable Sub GetEmployeeID()
      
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
  
  Public Overridable Sub GetShipVia()
      
  End Sub
  
  Public Overridable Sub GetUpdatedOn()
      
  End Sub
  

  ''' <summary>
  ''' Returns the stored CurrentSortOrder object itself, not a copy, so a caller that changes the
  ''' result also changes the saved sort.
  ''' </summary>
  Public Overridable Function CreateOrderBy() As OrderBy
    Return CurrentSortOrder
  End Function

  ''' <summary>
  ''' Clears the table's InnerFilter, then ANDs together three parts: the selected customers, ORed;
  ''' the selected employees, ORed; and the search text, matched against three columns with OR. When
  ''' no filter is selected or stored in session, an Orders query-string value instead restricts the
  ''' result to one OrderID and is remembered in session. With neither, an empty clause is returned.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
    ' This CreateWhereClause is used for loading the data.
    OrdersTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = new WhereClause()
    
    ' CustomerID MultiSelect Dropdown filter
    ' This builds the SQL where clause to perform the filtering on the table control(s)
    ' when a value or values is selected in the Dropdown.
  
    Dim selectedCustomerIDFilterCount As Integer = 0
    ' The first loop only counts selected items, which is needed both for the "--ANY--" rule below
    ' and for the 50-item limit.
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CustomerIDFilter) Then
      Dim selectedCount As Integer = 0
      For Each item As System.Web.UI.WebControls.ListItem In Me.CustomerIDFilter.Items
        If item.Selected Then
          selectedCount += 1
          selectedCustomerIDFilterCount += 1
        End If
      Next item
      Dim filterWhereClause As WhereClause = New WhereClause()
      For Each item As System.Web.UI.WebControls.ListItem In Me.CustomerIDFilter.Items
        If item.Selected Then
          ' Example: "--ANY--" plus customers 12 and 15 selected gives a count of 3. "--ANY--" is
          ' deselected and the clause becomes CustomerID = 12 OR CustomerID = 15. When "--ANY--"
          ' is the only selection it is left selected.
          If item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--" Then
            If selectedCount > 1 Then
              item.Selected = False
            End If
          End If
        End If
        If item.Selected Then
          filterWhereClause.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, item.Value, False, False)
        End If
      Next item
      ' The ORed customer terms are added as one grouped condition, so they combine with the other
      ' filters by AND.
      wc.iAND(filterWhereClause)
      

    End If
        
    ' EmployeeID MultiSelect Dropdown filter
    ' This builds the SQL where clause to perform the filtering on the table control(s)
    ' when a value or values is selected in the Dropdown.
  
    Dim selectedEmployeeIDFilterCount As Integer = 0
    ' Same rules as the customer filter, applied to EmployeeID: count first, drop "--ANY--" or
    ' "--PLEASE_SELECT--" when other items are selected, then OR the rest.
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.EmployeeIDFilter) Then
      Dim selectedCount As Integer = 0
      For Each item As System.Web.UI.WebControls.ListItem In Me.EmployeeIDFilter.Items
        If item.Selected Then
          selectedCount += 1
          selectedEmployeeIDFilterCount += 1
        End If
      Next item
      Dim filterWhereClause As WhereClause = New WhereClause()
      For Each item As System.Web.UI.WebControls.ListItem In Me.EmployeeIDFilter.Items
        If item.Selected Then
          If item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--" Then
            If selectedCount > 1 Then
              item.Selected = False
            End If
          End If
        End If
        If item.Selected Then
          filterWhereClause.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, item.Value, False, False)
        End If
      Next item
      wc.iAND(filterWhereClause)
      

    End If
        
    ' OrdersSearch TextBox Search
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.OrdersSearch) Then
      ' Strips the "..." that FormatSuggestions adds to cut suggestions, so picking "...2209"
      ' searches for "2209". The stripped text is written back into the text box.
      If OrdersSearch.Text.StartsWith("...") Then
        OrdersSearch.Text = OrdersSearch.Text.Substring(3, OrdersSearch.Text.Length - 3)
      End If
      If OrdersSearch.Text.EndsWith("...") Then
         OrdersSearch.Text = OrdersSearch.Text.Substring(0, OrdersSearch.Text.Length - 3)
      End If
      Dim val As String = BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch))
      If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.OrdersSearch) Then
        Dim mainWhereClauseForTextBoxSearch AS WhereClause = New WhereClause()
    ' The search value is read through GetSelectedValue, with the session value as fallback. It is
    ' matched with Contains against postal code, customer ID and employee ID, and a match in any
    ' one column is enough.
    mainWhereClauseForTextBoxSearch.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
    mainWhereClauseForTextBoxSearch.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
    mainWhereClauseForTextBoxSearch.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrdersSearch, Me.GetFromSession(Me.OrdersSearch)), True, False)
    wc.iAND(mainWhereClauseForTextBoxSearch)
        
      End If
    End If
      
    ' Example: 30 customers and 25 employees selected give 55, which is over 50, so the localized
    ' message is thrown with {Limit} replaced by 50 and {SelectedCount} by 55. The counts include
    ' a selected "--ANY--" item. When LoadData runs from Control_PreRender, the exception is shown
    ' as an alert.
    If (selectedCustomerIDFilterCount + selectedEmployeeIDFilterCount) > 50 Then
      Throw New Exception(Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix").Replace("{Limit}", "50").Replace("{SelectedCount}", (selectedCustomerIDFilterCount + selectedEmployeeIDFilterCount).ToString()))
    End If

    ' Examine whether any filters are active from Filter Panel.
  
    Dim recordFiltersSpecified As Boolean = False
    ' A value stored in session counts as an active filter even when the control shows nothing, so
    ' the query string is ignored while any filter is stored.
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CustomerIDFilter) OrElse Me.InSession(Me.CustomerIDFilter) Then recordFiltersSpecified = True
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.EmployeeIDFilter) OrElse Me.InSession(Me.EmployeeIDFilter) Then recordFiltersSpecified = True
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.OrdersSearch) OrElse Me.InSession(Me.OrdersSearch) Then recordFiltersSpecified = True
    
    ' Examine whether any filters are active in QueryString
    Dim queryString As String 
    If Not recordFiltersSpecified
      ' The "Orders" query-string value may be an XML key, whose OrderID column is extracted, or a
      ' plain value compared directly with OrderID.
      queryString = Page.Request.QueryString("Orders")
      If queryString Is Nothing OrElse queryString.Trim() = "" Then
        Return wc
      Else
        ' Stored under a fixed session name so that the suggestion overload of CreateWhereClause
        ' applies the same OrderID restriction.
        System.Web.HttpContext.Current.Session("QueryString in SelectOrders")= queryString
        If KeyValue.IsXmlKey(queryString) Then
          Dim pkValue As KeyValue = KeyValue.XmlToKey(queryString)
    
          wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(OrdersTable.OrderID).ToString())
          
        Else
          wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, queryString)
        End If
        Return wc
      End If
    End If  ' Record filters are not specified via Filter Panel 

    Return wc
  End Function
  
    
  ''' <summary>
  ''' Builds the suggestion filter from session rather than from the controls. It reads the _Ajax
  ''' selections under keys made of the session ID, the stored AppRelativeVirtualPath and the filter
  ''' name, plus the remembered query-string OrderID. The typed text is matched only when
  ''' fromSearchControl is "OrdersSearch".
  ''' </summary>
  Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    ' This CreateWhereClause is used for loading the list of suggestions for
    ' automatically completing the Search textbox.
    ' Unlike the LoadData CreateWhereClause, this function creates a
    ' where clause based on the partially typed search text (searchText).
    OrdersTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
    
    ' The virtual path saved by SaveControlsToSession_Ajax is part of each session key built
    ' below, so selections stored under a different page path are not read here.
    Dim virtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
    
    ' CustomerID MultiSelect Dropdown filter
    ' This builds the SQL where clause used to filter the data in this table control
    ' from the selected values in the Dropdown.
    Dim wcCustomerIDFilter as WhereClause
    Dim selectedValue As String = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & virtualPath & "CustomerIDFilter_Ajax"))
    ' Same comma-joined format as elsewhere: ",12,15" yields CustomerID = 12 OR CustomerID = 15,
    ' with the leading empty piece skipped.
    If BaseClasses.Utils.MiscUtils.IsValueSelected(selectedValue) AndAlso Not IsNothing(selectedValue) Then
    Dim itemCustomerIDFilter as String 
        Dim arrSelectedCustomerIDFilter as String() = selectedValue.Split(","c)
        Dim selectedCount As Integer = 0
          wcCustomerIDFilter = New WhereClause()
    
        For Each itemCustomerIDFilter In arrSelectedCustomerIDFilter
            If selectedCount = 0 AndAlso itemCustomerIDFilter.ToString().Equals("") Then
              Continue For
            Else
              wcCustomerIDFilter.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, itemCustomerIDFilter, False, False)
              selectedCount += 1
            End If
        Next itemCustomerIDFilter
            wc.iAND(wcCustomerIDFilter)
    End If
          
    ' EmployeeID MultiSelect Dropdown filter
    ' This builds the SQL where clause used to filter the data in this table control
    ' from the selected values in the Dropdown.
    Dim wcEmployeeIDFilter as WhereClause
    selectedValue = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & virtualPath & "EmployeeIDFilter_Ajax"))
    If BaseClasses.Utils.MiscUtils.IsValueSelected(selectedValue) AndAlso Not IsNothing(selectedValue) Then
    Dim itemEmployeeIDFilter as String 
        Dim arrSelectedEmployeeIDFilter as String() = selectedValue.Split(","c)
        Dim selectedCount As Integer = 0
          wcEmployeeIDFilter = New WhereClause()
    
        For Each itemEmployeeIDFilter In arrSelectedEmployeeIDFilter
            If selectedCount = 0 AndAlso itemEmployeeIDFilter.ToString().Equals("") Then
              Continue For
            Else
              wcEmployeeIDFilter.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, itemEmployeeIDFilter, False, False)
              selectedCount += 1
            End If
        Next itemEmployeeIDFilter
            wc.iAND(wcEmployeeIDFilter)
    End If
          
    ' OrdersSearch TextBox Search
    If BaseClasses.Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "OrdersSearch" Then
      Dim strOrdersSearchText As String = searchText
      ' A leading and a trailing "..." are removed, then the text is trimmed. A suggestion such as
      ' "...ab..." therefore searches for "ab".
      If searchText.StartsWith("...") Then
         strOrdersSearchText = searchText.Substring(3, searchText.Length - 3)
      End If
      If strOrdersSearchText.EndsWith("...") Then
         strOrdersSearchText = strOrdersSearchText.Substring(0, strOrdersSearchText.Length - 3)
      End If
      strOrdersSearchText = strOrdersSearchText.Trim()
    
      If BaseClasses.Utils.MiscUtils.IsValueSelected(strOrdersSearchText) Then
        Dim mainWhereClauseForTextBoxSearch AS WhereClause = New WhereClause()
      ' In word-start mode each column gets two terms: it starts with the text, or it contains the
      ' separator pattern followed by the text. This makes a match at the beginning of any later
      ' word count as well.
      If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Starts_With, strOrdersSearchText, True, False)
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & strOrdersSearchText, True, False)
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Starts_With, strOrdersSearchText, True, False)
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & strOrdersSearchText, True, False)
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Starts_With, strOrdersSearchText, True, False)
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & strOrdersSearchText, True, False)
      Else
        ' Any other mode matches the text anywhere in each of the three columns.
        mainWhereClauseForTextBoxSearch.iOR(OrdersTable.ShipPostalCode, BaseFilter.ComparisonOperator.Contains, strOrdersSearchText, True, False)
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, strOrdersSearchText, True, False)
          mainWhereClauseForTextBoxSearch.iOR(OrdersTable.EmployeeID, BaseFilter.ComparisonOperator.Contains, strOrdersSearchText, True, False)
      End If
      wc.iAND(mainWhereClauseForTextBoxSearch)
      End If
    End If

    ' The OrderID stored by the main CreateWhereClause is applied here too, so suggestions stay
    ' within the order named in the query string.
    Dim queryString As String = DirectCast(System.Web.HttpContext.Current.Session("QueryString in SelectOrders"), String)
    If Not queryString Is Nothing AndAlso queryString.Trim() <> "" Then
      If KeyValue.IsXmlKey(queryString) Then
        Dim pkValue As KeyValue = KeyValue.XmlToKey(queryString)
    
        wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(OrdersTable.OrderID).ToString())
        
      Else
        wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, queryString)
      End If
    End If

    Return wc
  End Function
  
  
  ''' <summary>
  ''' Reads matching records in pages of 100, requesting page iterationCount each time, for at most
  ''' 5 rounds. For each record it offers the first of postal code, customer ID and employee ID
  ''' whose formatted text contains the prefix, compared in upper case under the current culture. It
  ''' stops once count suggestions exist or a page comes back short, then returns them sorted.
  ''' </summary>
  Public Overridable Function GetAutoCompletionList_OrdersSearch(ByVal prefixText As String, ByVal count As Integer) As String()    
    Dim resultList As ArrayList = New ArrayList()
    Dim iterationCount As Integer = 0
    ' The database filter gets the word-start mode and a separator pattern. FormatSuggestions
    ' below gets the regex class "[^a-zA-Z0-9]", which matches one character that is not a letter
    ' or digit.
    Dim wc As WhereClause = Me.CreateWhereClause(prefixText,"OrdersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
    While resultList.Count < count AndAlso iterationCount < 5
            
      ' Call GetRecords method passing in the whereClause that includes the where clause generated using prefix text
      Dim recordListForSuggestions As OrdersRecord() = OrdersTable.GetRecords(wc, Nothing, iterationCount, 100)
      Dim actualRecord As OrdersRecord = Nothing
    Dim resultItem As string = ""
      Dim foundTextDisplayed As Boolean
      Dim foundTextDisplayed_CustomerID As Boolean
      Dim foundTextDisplayed_EmployeeID As Boolean


      
      ' Call Formatting on field 'ShipPostalCode' , for exact match instead of final result
      
      For Each actualRecord In recordListForSuggestions
        'Exit the loop if total number of suggestions returned is equal to the value specified in the count parameter.
        If resultList.Count >= count Then
              Exit For
            End If
        ' Continue For moves on to the next record once a column adds a suggestion, so each record
        ' contributes at most one. When FormatSuggestions returns False (no word-start match or a
        ' duplicate), the next column is tried.
        resultItem = actualRecord.Format(OrdersTable.ShipPostalCode)
       
        If resultItem IsNot Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          foundTextDisplayed = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If foundTextDisplayed Then
            Continue For
          End If 
        End If
      
        resultItem = actualRecord.Format(OrdersTable.CustomerID)
       
        If resultItem IsNot Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          foundTextDisplayed_CustomerID = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If foundTextDisplayed_CustomerID Then
            Continue For
          End If 
        End If
      
        resultItem = actualRecord.Format(OrdersTable.EmployeeID)
       
        If resultItem IsNot Nothing AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          foundTextDisplayed_EmployeeID = FormatSuggestions(prefixText, resultItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If foundTextDisplayed_EmployeeID Then
            Continue For
          End If 
        End If
      
      Next
      ' A page with fewer than 100 records means the last matching rows have been read.
      If recordListForSuggestions.Length < 100 Then
        Exit While
      End If
      iterationCount += 1
    End While
    
    ' The list is sorted with the default string comparer. With no suggestions, New String(-1) {}
    ' gives an empty array rather than Nothing.
    resultList.Sort()
    Dim result As String() = New String(resultList.Count - 1) {}
    Array.Copy(resultList.ToArray(), result, resultList.Count)
    Return result
  End Function
        
  
  ''' <summary>
  ''' Locates the prefix in resultItem and decides whether the match is acceptable. It builds
  ''' display text of about columnLength characters, with "..." marking each cut end, and trims it
  ''' to the line containing the match. The text is added to resultList unless already present.
  ''' Returns True only when something new was added.
  ''' </summary>
  Public Overridable Function FormatSuggestions(ByVal prefixText As String , ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As boolean
    ' First we need to get the index of beginning of found text
    Dim indexBegin As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
    Dim resultToDisplay As String = ""
    Dim foundSuggestion As boolean = false
    Dim foundTextDisplayed As boolean = false
    ' Check if autotypeahead search parameter is set to words starting with search string and beginning of found index is 0 then look for the prefix text starting with word separators
    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexBegin <> 0 Then
      Dim objRegExPattern = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
      If objRegExPattern.IsMatch(resultItem)
        indexBegin = objRegExPattern.Match(resultItem).Index
        foundSuggestion = true
      End If
      ' When the match does not begin with a space, indexBegin moves back to the start of the
      ' non-space run holding it. In the "NORTH-AB12" example the leftmost match starts at 0, so
      ' the whole item is shown.
      If Not resultItem.Chars(indexBegin).ToString() = " " Then
        Dim objRegExPattern2 = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If objRegExPattern2.IsMatch(resultItem)

          indexBegin = objRegExPattern2.Match(resultItem).Index
          foundSuggestion = True
        End If
      End If
    End If
    Dim indexBegin2 as Integer
    Dim indexBegin3 as Integer
    Dim indexBegin4 as Integer
      
    ' Nothing is displayed unless the prefix is at the very start, a word-start match was found,
    ' or the mode is "anywhereinstring". Example: for "XABC" with prefix "ab" in word-start mode,
    ' no separator precedes "AB", so False is returned.
    If indexBegin = 0 Or foundSuggestion Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") then
      If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
        ' In anywhere mode the start is likewise moved back to the beginning of the non-space run
        ' containing the prefix.
        Dim pattern2 = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
      If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
          If pattern2.IsMatch(resultItem) Then
            indexBegin = pattern2.Match(resultItem).Index
            foundSuggestion = True 
          End If
      End If
      ' Example with columnLength 50: a 30-character item matched at 10 shows "..." plus its last
      ' 20 characters. An 80-character item matched at 10 shows "..." plus 44 characters plus
      ' "...", 50 in all. Matched at 0, it shows the first 47 characters plus "...".
      If Len(resultItem) - indexBegin <= columnLength Then
        If indexBegin = 0 Then
          resultToDisplay = resultItem
        Else
          resultToDisplay = "..." & resultItem.Substring(indexBegin, Len(resultItem) - indexBegin)
        End If
      Else
        If indexBegin = 0 Then
          resultToDisplay = resultItem.Substring(indexBegin, columnLength - 3) & "..."
        Else
          resultToDisplay = "..." & resultItem.Substring(indexBegin, columnLength - 6) & "..."
        End If
      End If
      Else If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
        ' The match is centred in a window of columnLength characters. Example: for a
        ' 100-character item with a 2-character prefix at 60, subStringLength is 25 and the result
        ' is "..." plus characters 35 to 84 plus "...".
        Dim subStringLength As Integer = CInt(columnLength / 2)
        If Len(resultItem) <= columnLength Then
          resultToDisplay = resultItem
        Else If (indexBegin + Len(prefixText)) = columnLength  Then
          resultToDisplay = resultItem.Substring(0, columnLength) & "..."
        Else If (Len(resultItem) - indexBegin) < subStringLength Then
          resultToDisplay = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
        Else If indexBegin <= subStringLength Then
          resultToDisplay = resultItem.Substring(0, columnLength) & "..."
        Else
          resultToDisplay = "..." & resultItem.Substring(indexBegin - subStringLength, columnLength) & "..."
        End If
      Else If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
        ' The cut point is moved to the first whitespace after the match start, or to the end of
        ' the item, and the text is shown up to there. Example: for "ab cd" matched at 0 the
        ' whitespace is at 2, giving "ab...". Beyond columnLength, only the last columnLength - 3
        ' (or - 6) characters before that point are kept.
        Dim objRegExPattern3 = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If objRegExPattern3.IsMatch(resultItem, indexBegin + 1)
          indexBegin = objRegExPattern3.Match(resultItem, indexBegin + 1).Index
        Else
          indexBegin = resultItem.Length()
        End If
        If indexBegin > Len(resultItem) Then
          indexBegin = Len(resultItem)
        End If
        If indexBegin <= columnLength Then
          If indexBegin = Len(resultItem) Then
            resultToDisplay = resultItem.Substring(0, indexBegin)
          Else
            resultToDisplay = resultItem.Substring(0, indexBegin) & "..."
          End If
        Else
          If indexBegin = Len(resultItem) then
            resultToDisplay = "..." & resultItem.Substring(indexBegin - (columnLength - 3), (columnLength - 3))
          Else 
            resultToDisplay = "..." & resultItem.Substring(indexBegin - (columnLength - 6), (columnLength - 6)) & "..."
          End if
        End If
      End If

      ' Cuts the text at the first line break after the match, keeping a trailing "..." when there
      ' was one. Then the RightToLeft search below drops everything up to the last line break
      ' before the match. A multi-line value thus shows only its matching line.
      indexBegin2 = resultToDisplay.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
      Dim objRegExPattern4 = New System.Text.RegularExpressions.Regex("(" & vbNewLine  & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
      indexBegin3 = -1
      If indexBegin2 > -1 AndAlso objRegExPattern4.IsMatch(resultToDisplay, indexBegin2)
        indexBegin3 = objRegExPattern4.Match(resultToDisplay, indexBegin2).Index
      End If
      If indexBegin3 > -1 then
        if resultToDisplay.EndsWith("...") then
          resultToDisplay = resultToDisplay.Substring(0, indexBegin3) & "..."
        Else
          resultToDisplay = resultToDisplay.Substring(0, indexBegin3)
      End If

      End If

      ' RightToLeft makes the match search backwards from the match position. Example: for "x\nab
      ' y" with prefix "ab", the break at 1 is found and the result is "ab y".
      Dim objRegExPattern5 = New System.Text.RegularExpressions.Regex("(" & vbNewLine  & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
      indexBegin4 = -1
      If indexBegin2 > -1 AndAlso objRegExPattern5.IsMatch(resultToDisplay, indexBegin2)
        indexBegin4 = objRegExPattern5.Match(resultToDisplay, indexBegin2).Index
      End If
      If indexBegin4 > -1 Then
        If resultToDisplay.StartsWith("...") then

          resultToDisplay = "..." & resultToDisplay.Substring(indexBegin4 + objRegExPattern5.Match(resultToDisplay, indexBegin2).Length)

        Else
          resultToDisplay = resultToDisplay.Substring(indexBegin4 + objRegExPattern5.Match(resultToDisplay, indexBegin2).Length)

      End If
      End If
      
      ' ArrayList.Contains compares strings by value, so two records giving the same text add it
      ' once. The second call then returns False and its caller tries that record's next column.
      If resultToDisplay IsNot Nothing AndAlso resultList.Contains(resultToDisplay) = False Then
      resultList.Add(resultToDisplay)
      foundTextDisplayed = true
        End If
      
    End If
      
    Return foundTextDisplayed 
  End Function
        
    
  ''' <summary>
  ''' Takes the comma-joined selection from session when one is stored, including the leading empty
  ''' piece that the stored form produces. It passes these values, together with the list box, to
  ''' GetSelectedValueList to get the values to reselect, then rebuilds the list with at most 500
  ''' customers.
  ''' </summary>
  Public Overridable Sub SetCustomerIDFilter()
    Dim selectedValues As New ArrayList()
    Dim selectedValue As String = Nothing
    If Me.InSession(CustomerIDFilter) Then selectedValue = Me.GetFromSession(CustomerIDFilter)
    If selectedValue IsNot Nothing Then
      For Each value As String In selectedValue.Split(","c)
        selectedValues.Add(value)
      Next
    End If
        
    ' The 500 limit applies to items added from the table, so the list can hold up to 501 entries
    ' with the "All" entry.
    PopulateCustomerIDFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.CustomerIDFilter, selectedValues), 500)

  End Sub
  
  Public Overridable Sub SetEmployeeIDFilter()
    Dim selectedValues As New ArrayList()
    Dim selectedValue As String = Nothing
    If Me.InSession(EmployeeIDFilter) Then selectedValue = Me.GetFromSession(EmployeeIDFilter)
    If selectedValue IsNot Nothing Then
      For Each value As String In selectedValue.Split(","c)
        selectedValues.Add(value)
      Next
    End If
        
    PopulateEmployeeIDFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.EmployeeIDFilter, selectedValues), 500)

  End Sub
  
      
  Public Overridable Sub SetOrdersSearch()

      
  End Sub
    
  ''' <summary>
  ''' Clears the list and puts the localized "All" entry with value "--ANY--" first. It then reads
  ''' customers sorted by CompanyName in pages of maxItems and adds one item per record that has a
  ''' CustomerID, shown by company name or, when that is blank, by the ID. Finally it reselects the
  ''' given values.
  ''' </summary>
  Protected Overridable Sub PopulateCustomerIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
    Me.CustomerIDFilter.Items.Clear()

    Dim itemSource() As CustomersRecord = Nothing
    Dim itemText As String
    Dim wc As WhereClause = CreateWhereClause_CustomerIDFilter()
    Dim sortOrder As OrderBy = New OrderBy(false, true)
    sortOrder.Add(CustomersTable.CompanyName, OrderByItem.OrderDir.Asc)
  
    ' "--ANY--" is the value CreateWhereClause deselects when other customers are selected
    ' alongside it.
    Me.CustomerIDFilter.Items.Insert(0, new ListItem(Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
    itemText = Page.GetResourceValue("Txt:Other", "ValraNix")
    itemSource = Nothing
    
      
    If wc.RunQuery Then
      Dim i As Integer = 0
      Dim itemCount As Integer = 0
      Do 
          ' Example with maxItems 500: a first page of 500 records fills the list, itemCount
          ' reaches 500 and the loop ends. A page of 120 records also ends it, since 120 is less
          ' than 500.
          itemSource = CustomersTable.GetRecords(wc, sortOrder, i, maxItems)
          Dim itemValue As String = Nothing
          Dim itemDisplay As String = Nothing
          For Each element As CustomersRecord In itemSource
            itemValue = Nothing
            itemDisplay = Nothing
            If element.CustomerIDSpecified Then
              itemValue = element.CustomerID.ToString()
      
              itemDisplay = element.Format(CustomersTable.CompanyName)
              If itemDisplay Is Nothing OrElse itemDisplay.Trim() = "" Then
                itemDisplay = itemValue
              End If 
      
              Dim li As New ListItem(itemDisplay, itemValue)
              ' ListItem equality compares both text and value, so a repeated pair is skipped and
              ' does not count toward maxItems.
              If itemCount < maxItems AndAlso Not Me.CustomerIDFilter.Items.Contains(li) Then
                Me.CustomerIDFilter.Items.Add(li)
                itemCount += 1
              End If
            End If
          Next
      
          ' Increment the counter 
          i = i + 1

      ' Repeat until we have got all records that satisfy the where clause.
      Loop While (itemSource.Length = maxItems AndAlso itemCount < maxItems) 
    End If
    
    ' Set the selected value(s) for the dropdown
    BaseClasses.Utils.MiscUtils.SetSelectedValue(CustomerIDFilter, selectedValue)
    ' If we still do not have any item, then select "--ANY--"
    If CustomerIDFilter.SelectedValue Is Nothing OrElse IsNothing(selectedValue) OrElse selectedValue.Count = 0 Then
      ' When the selection list is Nothing or empty, "--ANY--" is selected so the list box always
      ' shows a choice.
      CustomerIDFilter.SelectedValue = "--ANY--"
    End If
  
  End Sub

  ''' <summary>
  ''' Same scheme as the customer list, but employees are sorted by LastName and their display text
  ''' comes from a formula.
  ''' </summary>
  Protected Overridable Sub PopulateEmployeeIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
    Me.EmployeeIDFilter.Items.Clear()

    Dim itemSource() As EmployeesRecord = Nothing
    Dim itemText As String
    Dim wc As WhereClause = CreateWhereClause_EmployeeIDFilter()
    Dim sortOrder As OrderBy = New OrderBy(false, true)
    sortOrder.Add(EmployeesTable.LastName, OrderByItem.OrderDir.Asc)
  
    Me.EmployeeIDFilter.Items.Insert(0, new ListItem(Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
    itemText = Page.GetResourceValue("Txt:Other", "ValraNix")
    itemSource = Nothing
    
      
    If wc.RunQuery Then
      Dim i As Integer = 0
      Dim itemCount As Integer = 0
      Do 
          itemSource = EmployeesTable.GetRecords(wc, sortOrder, i, maxItems)
          Dim itemValue As String = Nothing
          Dim itemDisplay As String = Nothing
          For Each element As EmployeesRecord In itemSource
            itemValue = Nothing
            itemDisplay = Nothing
            If element.EmployeeIDSpecified Then
              itemValue = element.EmployeeID.ToString()
      
              ' Example: a last name L and first name F give "L, F". When the formula yields blank
              ' text, the EmployeeID is shown instead.
              itemDisplay = EvaluateFormula("LastName +"", "" + FirstName", element)
              If itemDisplay Is Nothing OrElse itemDisplay.Trim() = "" Then
                itemDisplay = itemValue
              End If 
      
              Dim li As New ListItem(itemDisplay, itemValue)
              If itemCount < maxItems AndAlso Not Me.EmployeeIDFilter.Items.Contains(li) Then
                Me.EmployeeIDFilter.Items.Add(li)
                itemCount += 1
              End If
            End If
          Next
      
          ' Increment the counter 
          i = i + 1

      ' Repeat until we have got all records that satisfy the where clause.
      Loop While (itemSource.Length = maxItems AndAlso itemCount < maxItems) 
    End If
    
    ' Set the selected value(s) for the dropdown
    BaseClasses.Utils.MiscUtils.SetSelectedValue(EmployeeIDFilter, selectedValue)
    ' If we still do not have any item, then select "--ANY--"
    If EmployeeIDFilter.SelectedValue Is Nothing OrElse IsNothing(selectedValue) OrElse selectedValue.Count = 0 Then
      EmployeeIDFilter.SelectedValue = "--ANY--"
    End If
  
  End Sub
  
  ''' <summary>
  ''' The empty clause places no restriction on the customers offered. An override can narrow the
  ''' list, and PopulateCustomerIDFilter queries only when the clause's RunQuery is True.
  ''' </summary>
  Public Overridable Function CreateWhereClause_CustomerIDFilter() As WhereClause
    ' This CreateWhereClause is used for loading list of records from which to
    ' to choose from for CustomerID.
    ' Users can add code to filter the values listed in the dropdown.   
    Dim wc As WhereClause = New WhereClause()
    Return wc
  End Function
  
  Public Overridable Function CreateWhereClause_EmployeeIDFilter() As WhereClause
    ' This CreateWhereClause is used for loading list of records from which to
    ' to choose from for EmployeeID.
    ' Users can add code to filter the values listed in the dropdown.   
    Dim wc As WhereClause = New WhereClause()
    Return wc
  End Function
  
#End Region

#Region "Validate Method"

  ''' <summary>
  ''' SaveData calls this after reloading the record and before GetUIData.
  ''' </summary>
  Public Overridable Sub Validate()
    ' This Validate function executes with the call of DataSave function.
    ' Developers can add validation code here if they need, which will have
    ' access to the current Record through the Me.DataSource property.  
    ' To cancel the database operation, throw an exception.
   
  End Sub

#End Region

#Region "Delete Method"

  ''' <summary>
  ''' Deletes the order whose key DataBind stored in RecordUniqueId, or does nothing while
  ''' IsNewRecord is True. OrdersDeleteButton_Click calls it inside a transaction after checking
  ''' that GetRecord finds a record.
  ''' </summary>
  Public Overridable Sub Delete()
    ' The Delete function is called whenever the record is about to be deleted from 
    ' the database.  To cancel the database operation, throw an exception.

    If IsNewRecord Then Return

    ' Create a new KeyValue object using the Key stored in viewstate.
    Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

    ' Delete the record using its key.
    OrdersTable.DeleteRecord(pk)

  End Sub

#End Region

#Region "PreRender Method"
    
  ' This function will get called immediately before the 
  ' engine renders the web page.
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    ' Reload and rebind happen here, after all postback handlers have run, so each handler only
    ' needs to set a flag. The step is skipped when a handler set ErrorOnPage. Any exception
    ' becomes a script alert, and EndTransaction runs whatever happens.
    Try
      DbUtils.StartTransaction()
      Me.RegisterPostback()
      ' Page.IsPageRefresh, DataChanged and ResetData each force the reload; otherwise the
      ' controls keep the values restored from view state.
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        LoadData()
        DataBind()
      End If
    Catch ex As Exception
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction()
    End Try
  
  End Sub
#End Region

#Region "SaveControlsToSession Method"

  ''' <summary>
  ''' Writes each multi-select as a comma-joined string with a leading comma; for example, values 12
  ''' and 15 give ",12,15", which Control_Init and the Set methods split back. With nothing
  ''' selected, the empty string is stored. It also saves the search text, the sort order as XML
  ''' (only when one is set) and the page index.
  ''' </summary>
  Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()

    ' Save the multi-selection value selections to Session
    Dim valCustomerIDFilterSelection As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.CustomerIDFilter, Nothing)
    Dim sessValCustomerIDFilterSelection As String = ""

    If valCustomerIDFilterSelection IsNot Nothing Then

      Dim itemCustomerIDFilter As String
      For Each itemCustomerIDFilter In valCustomerIDFilterSelection
        sessValCustomerIDFilterSelection &= "," & itemCustomerIDFilter
      Next

    End If

    Me.SaveToSession(Me.CustomerIDFilter, sessValCustomerIDFilterSelection)
  
    ' Save the multi-selection value selections to Session
    Dim valEmployeeIDFilterSelection As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.EmployeeIDFilter, Nothing)
    Dim sessValEmployeeIDFilterSelection As String = ""

    If valEmployeeIDFilterSelection IsNot Nothing Then

      Dim itemEmployeeIDFilter As String
      For Each itemEmployeeIDFilter In valEmployeeIDFilterSelection
        sessValEmployeeIDFilterSelection &= "," & itemEmployeeIDFilter
      Next

    End If

    Me.SaveToSession(Me.EmployeeIDFilter, sessValEmployeeIDFilterSelection)
  
    Me.SaveToSession(Me.OrdersSearch, Me.OrdersSearch.Text)
      
    If Me.CurrentSortOrder IsNot Nothing Then
       Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
    End If
    SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())

  End Sub

  ''' <summary>
  ''' Uses the same encoding as SaveControlsToSession, but under the _Ajax names. It also stores the
  ''' page's AppRelativeVirtualPath under a fixed name, which the suggestion overload of
  ''' CreateWhereClause uses to build its lookup keys. Control_Load calls it on every request.
  ''' </summary>
  Protected Sub SaveControlsToSession_Ajax()

    ' Save filter controls to values to session.
  
    ' Save the multi-selection value selections to Session
    Dim valCustomerIDFilterSelection As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.CustomerIDFilter, Nothing)
    Dim sessValCustomerIDFilterSelection As String = ""

    If valCustomerIDFilterSelection IsNot Nothing Then

      Dim itemCustomerIDFilter As String
      For Each itemCustomerIDFilter In valCustomerIDFilterSelection
        sessValCustomerIDFilterSelection &= "," & itemCustomerIDFilter
      Next

    End If

    Me.SaveToSession("CustomerIDFilter_Ajax", sessValCustomerIDFilterSelection)
  
    ' Save the multi-selection value selections to Session
    Dim valEmployeeIDFilterSelection As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.EmployeeIDFilter, Nothing)
    Dim sessValEmployeeIDFilterSelection As String = ""

    If valEmployeeIDFilterSelection IsNot Nothing Then

      Dim itemEmployeeIDFilter As String
      For Each itemEmployeeIDFilter In valEmployeeIDFilterSelection
        sessValEmployeeIDFilterSelection &= "," & itemEmployeeIDFilter
      Next

    End If

    Me.SaveToSession("EmployeeIDFilter_Ajax", sessValEmployeeIDFilterSelection)
  
    ' The search text is saved as typed, including any "..." markers from a picked suggestion.
    Me.SaveToSession("OrdersSearch_Ajax", Me.OrdersSearch.Text)
      
    'Save the relative virtual path in Session.
    System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
  End Sub
   
  ''' <summary>
  ''' Removes the filter, search and page-index entries that Control_Init has just applied, so stale
  ''' values are not restored on a later first request.
  ''' </summary>
  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

    Me.RemoveFromSession(Me.CustomerIDFilter)

    Me.RemoveFromSession(Me.EmployeeIDFilter)

    Me.RemoveFromSession(Me.OrdersSearch)
    Me.RemoveFromSession(Me, "Page_Index")
  End Sub

#End Region
   

#Region "LoadViewState Method"

  ''' <summary>
  ''' Restores IsNewRecord, PageIndex and the sort order saved by SaveViewState. On a postback this
  ''' runs after Init, so view-state values replace anything Init read from session.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState as Object)
    MyBase.LoadViewState(savedState)

    Dim isNewRecordValue As String = CStr(ViewState("IsNewRecord"))
    If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
    End If
  
    Dim pageIndexValue AS String = CStr(ViewState("Page_Index"))
    If pageIndexValue IsNot Nothing Then
      ' SaveViewState stores PageIndex as an Integer; CStr and CInt turn it back, for example 3 to
      ' "3" to 3.
      Me.PageIndex = CInt(pageIndexValue)
    End If

    Dim orderByStr As String = CType(ViewState("OrdersRecordControl_OrderBy"), String)
    
    ' A missing or blank sort string falls back to a new OrderBy(true, true), the same default
    ' Control_Init uses.
    If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
       CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
    Else
       CurrentSortOrder = New OrderBy(true, true)
       
    End If

  End Sub
#End Region
   
#Region "SaveViewState Method"

  ''' <summary>
  ''' The values are placed in ViewState before MyBase.SaveViewState runs, so they are part of the
  ''' state it returns. The sort order is written only when one is set.
  ''' </summary>
  Protected Overrides Function SaveViewState() As Object
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString() 
    ViewState("CheckSum") = Me.CheckSum
    ViewState("Page_Index") = PageIndex
    
    If Not (Me.CurrentSortOrder Is Nothing) Then
      ViewState("OrdersRecordControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
    End If
    
    Return MyBase.SaveViewState()
  End Function

#End Region
   
  ' Generate the event handling functions for pagination events.
  
  ' event handler for LinkButton
  Public Overridable Sub OrdersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' The pager handlers catch their own exceptions, set ErrorOnPage, which stops the PreRender
    ' reload, and show the message as an alert.
    Try
      Me.PageIndex = 0
      Me.DataChanged = True

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub
  
  ' event handler for LinkButton
  Public Overridable Sub OrdersPagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try
      ' Does not set PageIndex itself; LoadData converts DisplayLastPage into TotalPages - 1.
      Me.DisplayLastPage = True
      Me.DataChanged = True

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub
  
  ' event handler for LinkButton
  Public Overridable Sub OrdersPagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try
      ' May move past the last match. LoadData clamps the index, so with 3 records index 3 becomes
      ' 2.
      Me.PageIndex += 1
      Me.DataChanged = True

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub
  
  ' event handler for Button with Layout
  Public Overridable Sub OrdersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
    Try
      Me.DataChanged = True
      ' Reads the 1-based number typed into the CurrentPage box, so "4" gives index 3. Non-numeric
      ' text throws and is reported through the catch.
      Me.PageIndex = Integer.Parse(OrdersPagination.CurrentPage.Text) - 1

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub
  
  ' event handler for LinkButton
  Public Overridable Sub OrdersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try
      ' At index 0 nothing changes and DataChanged stays as it was, so no reload is forced.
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
  ''' A change to either filter only flags a reload; CreateWhereClause reads the new selection
  ''' during Control_PreRender.
  ''' </summary>
  Protected Overridable Sub CustomerIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs) 
    Me.DataChanged = True
  End Sub
  
  Protected Overridable Sub EmployeeIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs) 
    Me.DataChanged = True
  End Sub
  
  
  ' event handler for Button with Layout
  Public Overridable Sub OrdersCopyButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' The {PK} token is filled by ModifyRedirectUrl from the current record. With no record,
    ' EvaluateExpressions throws "NoRecSelected", the transaction rolls back, shouldRedirect
    ' becomes False and an alert is shown instead.
    Dim url As String = "../Orders/AddOrders.aspx?Orders={PK}"
    Dim shouldRedirect As Boolean = True
    Dim location As String = Nothing
    Dim windowName As String = Nothing
    Dim windowParameters As String = Nothing
    Dim funcArgs As String = Nothing
      
    Try

      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction
    
      ' The URL is first evaluated against this control's record, then passed through the page's
      ' own ModifyRedirectUrl.
      url = ModifyRedirectUrl(url, "",False)
      url = Page.ModifyRedirectUrl(url, "",False)
      Page.CommitTransaction(sender)
    Catch ex As Exception
      ' upon error, rollback the transaction 
      Page.RollBackTransaction(sender)
      shouldRedirect = False
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try

    ' ShouldSaveControlsToSession is set before Response.Redirect, which ends the current request.
    If shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.Response.Redirect(url)
    ElseIf Not location Is Nothing AndAlso Not shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.CloseWindow(True)
          
    End If
  End Sub
        
  ' event handler for Button with Layout
  Public Overridable Sub OrdersDeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' Runs inside a transaction that is committed on success and rolled back on any exception. On
    ' a page refresh nothing is deleted, but the transaction is still committed.
    Try
      DbUtils.StartTransaction

      ' GetRecord returns Nothing when neither DataSource nor RecordUniqueId is set. The localized
      ' "NoRecSelected" error is then raised and rolled back.
      If Not Me.Page.IsPageRefresh Then
        
        If IsNothing(Me.GetRecord()) Then
         Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If
        Me.Delete()
        Me.DataChanged = True
        Me.ResetData = True
      End If
      Page.CommitTransaction(sender)
    Catch ex As Exception
      ' upon error, rollback the transaction
      Page.RollBackTransaction(sender)
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
  
  End Sub
        
  ' event handler for Button with Layout
  Public Overridable Sub OrdersEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' Same flow as the copy button, but to the edit page; it also needs a current record to fill
    ' {PK}.
    Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
    Dim shouldRedirect As Boolean = True
    Dim location As String = Nothing
    Dim windowName As String = Nothing
    Dim windowParameters As String = Nothing
    Dim funcArgs As String = Nothing
      
    Try

      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction
    
      url = ModifyRedirectUrl(url, "",False)
      url = Page.ModifyRedirectUrl(url, "",False)
      Page.CommitTransaction(sender)
    Catch ex As Exception
      ' upon error, rollback the transaction 
      Page.RollBackTransaction(sender)
      shouldRedirect = False
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try

    If shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.Response.Redirect(url)
    ElseIf Not location Is Nothing AndAlso Not shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.CloseWindow(True)
          
    End If
  End Sub
        
  ' event handler for Button with Layout
  Public Overridable Sub OrdersNewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' The URL has no braced token, so EvaluateExpressions does not require a current record and
    ' the redirect works even when nothing matched.
    Dim url As String = "../Orders/AddOrders.aspx"
    Dim shouldRedirect As Boolean = True
    Dim location As String = Nothing
    Dim windowName As String = Nothing
    Dim windowParameters As String = Nothing
    Dim funcArgs As String = Nothing
      
    Try

      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction
    
      url = ModifyRedirectUrl(url, "",False)
      url = Page.ModifyRedirectUrl(url, "",False)
      Page.CommitTransaction(sender)
    Catch ex As Exception
      ' upon error, rollback the transaction 
      Page.RollBackTransaction(sender)
      shouldRedirect = False
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try

    If shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.Response.Redirect(url)
    ElseIf Not location Is Nothing AndAlso Not shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.CloseWindow(True)
          
    End If
  End Sub
        
  ' event handler for Button with Layout
  Public Overridable Sub OrdersRefreshButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try
        ' Flags both the detail table and the page's OrdersRecordControl for reload. It clears the
        ' detail table's DeletedRecordIds both in session and on the control.
        Dim rec As Order_DetailsTableControl = CType(Page.FindControlRecursively("Order_DetailsTableControl"), Order_DetailsTableControl)
      rec.ResetData = true
      rec.RemoveFromSession(rec, "DeletedRecordIds")
      rec.DeletedRecordIds = Nothing
      Dim rec1 As OrdersRecordControl = CType(Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)
      rec1.ResetData = True

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub
        
  ' event handler for Button with Layout
  Public Overridable Sub OrdersResetButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' Clears the filters and the search text and forgets the current key. Unlike ResetControl it
    ' leaves PageIndex unchanged, and LoadData clamps it if the new result is shorter.
    Try
      CustomerIDFilter.ClearSelection()
      EmployeeIDFilter.ClearSelection()
      OrdersSearch.Text = ""
      
      Me.RecordUniqueId = Nothing

      Me.DataChanged = True

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub
  
  ' event handler for LinkButton
  Public Overridable Sub CustomerID_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
    ' The braced token in the URL is filled by EvaluateExpressions from the current record. With
    ' no record, the redirect is cancelled and an alert is shown.
    Dim url As String = "../Customers/ShowCustomers.aspx?Customers={OrdersRecordControl:FK:CustomersOrders}"
    Dim shouldRedirect As Boolean = True
    Dim location As String = Nothing
    Dim windowName As String = Nothing
    Dim windowParameters As String = Nothing
    Dim funcArgs As String = Nothing
      
    Try

      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction
    
      url = ModifyRedirectUrl(url, "",False)
      url = Page.ModifyRedirectUrl(url, "",False)
      Page.CommitTransaction(sender)
    Catch ex As Exception
      ' upon error, rollback the transaction 
      Page.RollBackTransaction(sender)
      shouldRedirect = False
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try

    If shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.Response.Redirect(url)
    ElseIf Not location Is Nothing AndAlso Not shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      Page.CloseWindow(True)
          
    End If
  End Sub
        
  ' event handler for Button with Layout
  Public Overridable Sub OrdersFilterButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
    ' Only flags a reload; the filter values are read from the controls by CreateWhereClause
    ' during Control_PreRender.
    Try
      Me.DataChanged = True

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub
        
  ' event handler for Button with Layout
  Public Overridable Sub OrdersSearchButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
    ' Same as the filter button: the search text is picked up by CreateWhereClause when
    ' Control_PreRender reloads.
    Try
      Me.DataChanged = True

      
    Catch ex As Exception
      Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  
  End Sub


#Region "Getting Control Values"
  
  ''' <summary>
  ''' Each control property below finds its control by ID on every access. The cast yields Nothing
  ''' when no control has that ID and throws when the control found is of another type.
  ''' </summary>
  Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  ''' <summary>
  ''' A LinkButton rather than a Literal, so the customer value can be clicked; the click is wired
  ''' to CustomerID_Click in Control_Load.
  ''' </summary>
  Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.LinkButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.LinkButton)
    End Get
  End Property
  
  ''' <summary>
  ''' A ListBox allowing several selected items; its selections are saved to session as a
  ''' comma-joined string.
  ''' </summary>
  Public ReadOnly Property CustomerIDFilter() As System.Web.UI.WebControls.ListBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDFilter"), System.Web.UI.WebControls.ListBox)
    End Get
  End Property
  
  Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property CustomerIDLabel1() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel1"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property EmployeeIDFilter() As System.Web.UI.WebControls.ListBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeIDFilter"), System.Web.UI.WebControls.ListBox)
    End Get
  End Property
  
  Public ReadOnly Property EmployeeIDLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property EmployeeIDLabel1() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel1"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property Freight() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Literal)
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
  
  Public ReadOnly Property OrdersFilterButton() As ValraNix.UI.IThemeButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersFilterButton"), ValraNix.UI.IThemeButton)
    End Get
  End Property
  
  Public ReadOnly Property OrdersNewButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersNewButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property
  
  ''' <summary>
  ''' Typed as the IPaginationShort interface. Its buttons are wired in Control_Load and its labels
  ''' filled in BindPaginationControls.
  ''' </summary>
  Public ReadOnly Property OrdersPagination() As ValraNix.UI.IPaginationShort
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPagination"), ValraNix.UI.IPaginationShort)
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
  
  Public ReadOnly Property OrdersSearchButton() As ValraNix.UI.IThemeButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersSearchButton"), ValraNix.UI.IThemeButton)
    End Get
  End Property
  
  Public ReadOnly Property OrdersTitle() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersTitle"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipCity() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCity"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipCountry() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountry"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipName() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipName"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipPostalCode() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipPostalCode"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipRegion() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipRegion"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipVia() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipVia"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property ShipViaLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipViaLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
#End Region

#Region "Helper functions"
    ''' <summary>
    ''' Delegates to the page's EvaluateExpressions and passes this control along, so tokens in the
    ''' URL can be resolved against it.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url AS String, arg AS String, ByVal bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    ''' <summary>
    ''' Errors while fetching the current record are swallowed and treated as no record. Only a URL
    ''' containing "{" then fails with "NoRecSelected"; a URL without tokens is evaluated even when
    ''' there is no record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url AS String, arg AS String, ByVal bEncrypt As Boolean) As String
      Dim recCurr As OrdersRecord = Nothing
      Try
        recCurr = Me.GetRecord()
      Catch ignore As Exception
      End Try
      If recCurr Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
      End If
      Return EvaluateExpressions(url, arg, recCurr, bEncrypt)
    End Function

    ''' <summary>
    ''' Prefers the DataSource in memory. On a postback before LoadData, it fetches the record again
    ''' by the key kept in view state, and it returns Nothing when neither exists.
    ''' </summary>
    Public Overridable Function GetRecord() As OrdersRecord
      If DataSource IsNot Nothing Then
        Return DataSource
      End If
      If Me.RecordUniqueId IsNot Nothing Then
        Return OrdersTable.GetRecord(Me.RecordUniqueId, True)
      End If
      Return Nothing
    End Function
      
  ''' <summary>
  ''' Shadows Control.Page with the application page type, so ErrorOnPage, the transaction helpers
  ''' and GetResourceValue can be reached directly. The cast throws if the hosting page is of
  ''' another type.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
    Get
      Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
    End Get
  End Property


#End Region



End Class

#End Region

End Namespace
