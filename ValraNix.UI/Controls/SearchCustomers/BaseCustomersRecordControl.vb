' Shows one customer record at a time from a filtered, searchable result set, treating each
' matching record as a page, and drives a child orders table for the shown record. City and
' country list filters plus a free-text search box build a WhereClause in CreateWhereClause.
' LoadData then counts the matches, clamps PageIndex and loads the chosen record, and DataBind
' writes each field and rebinds the orders table. Filter, search, sort and page state carry over
' between requests through the session, restored in Control_Init on the first request and then
' removed, and through view state on postbacks. Button and pager handlers only set flags such as
' DataChanged, ResetData or DisplayLastPage, and Control_PreRender reloads and rebinds when one is
' set, while a second CreateWhereClause overload and GetAutoCompletionList_CustomersSearch serve
' type-ahead suggestions from the Ajax copies of the filters saved on every Load.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business

Namespace Controls.SearchCustomers

''' <summary>
''' Most members are Overridable and many of them have empty bodies (the label setters, the Get
''' readers, Validate, RegisterPostback, SetCustomersSearch), so a derived class changes behavior by
''' overriding them.
''' </summary>
Public Class BaseCustomersRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

  ''' <summary>
  ''' Runs during Init, before view state is loaded. On the first request it rebuilds the filter
  ''' lists and the search text from the session values that SaveControlsToSession wrote, so
  ''' CreateWhereClause sees the old selection. Sort order and page index are read from session on
  ''' every request, and then the per-control session entries are removed. On postbacks,
  ''' LoadViewState runs after this method and replaces PageIndex and CurrentSortOrder.
  ''' </summary>
  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    ' Setup the filter and search events.
    AddHandler CityFilter.SelectedIndexChanged, AddressOf CityFilter_SelectedIndexChanged
    AddHandler CountryFilter.SelectedIndexChanged, AddressOf CountryFilter_SelectedIndexChanged
    If Not Me.Page.IsPostBack Then
      ' The stored value is the selected values joined with a leading comma, as
      ' SaveControlsToSession writes it. For example, ",London,Paris" splits into "", "London" and
      ' "Paris"; the leading empty entry is skipped and two items are added.
      Dim selectedValue_CityFilter As String = ""
      If Me.InSession(Me.CityFilter) Then
        selectedValue_CityFilter = Me.GetFromSession(Me.CityFilter)
      End If
      If selectedValue_CityFilter <> "" Then
        Dim val() as String = selectedValue_CityFilter.Split(","c)
        Dim i As Integer = 0
        For Each item as String in val
          ' i counts the items added so far and is 0 only before the first add, so every empty
          ' entry ahead of the first real value is skipped, but later empty entries are added. i
          ' also serves as the index of the item just added, which holds only while the list
          ' starts with no items from markup.
          If i = 0 AndAlso item.ToString.Equals("") Then
            Continue For
          End If
          Me.CityFilter.Items.Add(item)
          Me.CityFilter.Items(i).Selected = True
          i = i + 1
        Next
        ' Marks every item selected again, so all restored values end up selected whatever the
        ' per-item flag did above.
        For Each li As ListItem In Me.CityFilter.Items
          li.Selected = True
        Next
        
      End If
    End If
    ' Same restoration as for CityFilter, applied to the country list and its session entry.
    If Not Me.Page.IsPostBack Then
      Dim selectedValue_CountryFilter As String = ""
      If Me.InSession(Me.CountryFilter) Then
        selectedValue_CountryFilter = Me.GetFromSession(Me.CountryFilter)
      End If
      If selectedValue_CountryFilter <> "" Then
        Dim val() as String = selectedValue_CountryFilter.Split(","c)
        Dim i As Integer = 0
        For Each item as String in val
          If i = 0 AndAlso item.ToString.Equals("") Then
            Continue For
          End If
          Me.CountryFilter.Items.Add(item)
          Me.CountryFilter.Items(i).Selected = True
          i = i + 1
        Next
        For Each li As ListItem In Me.CountryFilter.Items
          li.Selected = True
        Next
        
      End If
    End If
    ' Restores the search text only when the stored value is non-empty; an empty string leaves the
    ' box as rendered.
    If Not Me.Page.IsPostBack Then
      Dim searchValue As String = ""
      If Me.InSession(Me.CustomersSearch) Then
        searchValue = Me.GetFromSession(Me.CustomersSearch)
      End If
      If searchValue <> "" Then
        Me.CustomersSearch.Text = searchValue
      End If
    End If
    ' The sort order is kept in session as XML; without it, a fresh OrderBy(True, True) is used.
    ' ClearControlsFromSession does not remove Order_By, so this value persists for the session.
    If Me.InSession(Me, "Order_By") Then
      Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
    Else
      Me.CurrentSortOrder = New OrderBy(True, True)
    End If
    ' Page_Index defaults to "0"; CType throws if the stored string is not an integer.
    Me.PageIndex = CType(Me.GetFromSession(Me, "Page_Index", "0"), Integer)
    ' Removes the filter, search and Page_Index entries once they have been read, so a later first
    ' request starts from the control defaults unless they are saved again.
    Me.ClearControlsFromSession()
  End Sub

  ''' <summary>
  ''' Runs on every request. The Ajax copies of the filters are saved first, so type-ahead calls
  ''' that go through the CreateWhereClause overload see the current selection. Event handlers are
  ''' attached here; ASP.NET raises postback click events after Load, so they are still attached in
  ''' time.
  ''' </summary>
  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    SaveControlsToSession_Ajax()

    ' Adds a client-side confirm with the localized DeleteConfirm text. When the user declines,
    ' returning false from onClick cancels the postback, so CustomersDeleteButton_Click does not
    ' run.
    Me.CustomersDeleteButton.Attributes.Add("onClick", "return (confirm('" + Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") + "'));")

    ' Setup the pagination events.
    AddHandler Me.CustomersPagination.FirstPage.Click, AddressOf CustomersPagination_FirstPage_Click
    AddHandler Me.CustomersPagination.LastPage.Click, AddressOf CustomersPagination_LastPage_Click
    AddHandler Me.CustomersPagination.NextPage.Click, AddressOf CustomersPagination_NextPage_Click
    AddHandler Me.CustomersPagination.PageSizeButton.Click, AddressOf CustomersPagination_PageSizeButton_Click
    AddHandler Me.CustomersPagination.PreviousPage.Click, AddressOf CustomersPagination_PreviousPage_Click

    ' Setup the button events.
    AddHandler Me.CustomersDeleteButton.Click, AddressOf CustomersDeleteButton_Click
    AddHandler Me.CustomersRefreshButton.Click, AddressOf CustomersRefreshButton_Click
    AddHandler Me.CustomersResetButton.Click, AddressOf CustomersResetButton_Click
    ' The filter and search buttons are theme buttons, and the click comes from the Button each
    ' one wraps.
    AddHandler Me.CustomersFilterButton.Button.Click, AddressOf CustomersFilterButton_Click
    AddHandler Me.CustomersSearchButton.Button.Click, AddressOf CustomersSearchButton_Click
  End Sub

  ''' <summary>
  ''' Each matching record counts as one page: TotalPages holds the record count, and PageIndex
  ''' picks which record of the fetched batch is shown. The chosen record is then read again by its
  ''' key through GetRecord with True, and the result becomes DataSource. Control_PreRender calls
  ''' this when a reload flag is set, and SaveData calls it before saving.
  ''' </summary>
  Public Overridable Sub LoadData()
    ' Read data from database. Returns an array of records that can be assigned
    ' to a UI control.
    Dim wc As WhereClause = Me.CreateWhereClause()

    ' Parameter to specify if record control should be rendered invisible if there is no data to display.
    Dim CustomersRecordControlPanel As WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), WebControls.Panel)
    ' The panel is made visible up front and hidden again only on the no-data paths below. A
    ' missing panel is tolerated on every path.
    If Not (CustomersRecordControlPanel Is Nothing) Then
      CustomersRecordControlPanel.Visible = True
    End If
    ' CreateWhereClause sets RunQuery to False when no filter, search or session value is present;
    ' that case falls to the Else branch and shows a blank record with the panel hidden.
    If Not wc Is Nothing AndAlso wc.RunQuery Then

      ' When using pagination, find out the total number of records matching the query and
      ' adjust the pagination control.
      Me.TotalPages = BaseCustomersTable.GetRecordCount(wc)

      ' This logic is to display the last page of the table after a delete operation.
      If Me.DisplayLastPage Then
        ' Set by the LastPage handler. With 12 matches, PageIndex becomes 11. With zero matches it
        ' becomes -1, which the empty-result branch below resets to 0.
        Me.PageIndex = Me.TotalPages - 1
      End If

      ' Calculate sort order
      Dim sortOrder As OrderBy = Me.CreateOrderBy()

      ' Now get the list of matching records
      Dim recordList() As CustomersRecord = BaseCustomersTable.GetRecords(wc, sortOrder, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)

      ' Only one batch is fetched (MIN_PAGE_NUMBER with MAX_BATCH_SIZE), so PageIndex is clamped
      ' to the length of that batch rather than to TotalPages.
      If recordList.Length = 0 Then
        ' handle the case where there are no records.
        Me.PageIndex = 0
        ' A new, uncreated record keeps DataBind working. Its IsCreated is False, so DataBind
        ' marks the control as showing a new record.
        Me.DataSource = New CustomersRecord()
        Me.RecordUniqueId = Nothing
        If Not (CustomersRecordControlPanel Is Nothing) Then
          CustomersRecordControlPanel.Visible = False
        End If
        Return
      End If

      ' Adjust pagination control based on the total number of records and the selected page from the pagination control.
      If Me.PageIndex >= recordList.Length Then
        ' Clamp example: with 7 records and PageIndex 9 (for example after several NextPage
        ' clicks), PageIndex becomes 6. A negative index becomes 0.
        Me.PageIndex = recordList.Length - 1
      ElseIf (Me.PageIndex < 0) Then
        Me.PageIndex = 0
      End If

      ' populate the UI controls from the data.
      Me.DataSource = BaseCustomersTable.GetRecord(recordList(Me.PageIndex).GetID.ToXmlString(), True)
    Else
      ' If for some reason the where clause is set to not run the query, just show
      ' a blank record and hide the panel.
      Me.DataSource = New CustomersRecord()
      If Not (CustomersRecordControlPanel Is Nothing) Then
        CustomersRecordControlPanel.Visible = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Must run after LoadData has set DataSource. If DataSource is Nothing, only the base binding
  ''' happens; no field, pagination or child binding is done. The field setters run before
  ''' IsNewRecord and RecordUniqueId are updated, and the orders table is loaded and bound last.
  ''' </summary>
  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to the
    ' values from the underlying database record. This
    ' data binding must occur after the data source record 
    ' is populated in the LoadData method.
    MyBase.DataBind()
    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      Exit Sub
    End If

    ' Call the Set methods for each controls on the panel
    Me.BindPaginationControls()
    Me.SetAddress()
    Me.SetAddressLabel()
    Me.SetCity()
    Me.SetCityFilter()
    Me.SetCityLabel()
    Me.SetCityLabel1()
    Me.SetCompanyName()
    Me.SetCompanyNameLabel1()
    Me.SetContactName()
    Me.SetContactNameLabel()
    Me.SetContactTitle()
    Me.SetContactTitleLabel()
    Me.SetCountry()
    Me.SetCountryFilter()
    Me.SetCountryLabel()
    Me.SetCountryLabel1()
    Me.SetCustomerID()
    Me.SetCustomerIDLabel()
    Me.SetCustomersSearch()
    Me.SetEmailAddress()
    Me.SetEmailAddressLabel()
    Me.SetFax()
    Me.SetFaxLabel()
    Me.SetPhone()
    Me.SetPhoneLabel()
    Me.SetPostalCode()
    Me.SetPostalCodeLabel()
    Me.SetRegion()
    Me.SetRegionLabel()
    ' setup session variables for the selected record
    Me.IsNewRecord = True
    ' Only a record that exists in the database sets RecordUniqueId. A blank record leaves the
    ' previous value in view state, except on the empty-result path, where LoadData cleared it.
    If DataSource.IsCreated Then
      Me.IsNewRecord = False
      RecordUniqueId = DataSource.GetID.ToXmlString()
    End If

    ' We also need to DataBind child record controls.
    Dim orderTableControl As OrdersTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "OrdersTableControl"), OrdersTableControl)
    Dim resetNavigation As Boolean = False
    ' On a page refresh, the child's navigation state is reset before it reloads.
    If resetNavigation OrElse Page.IsPageRefresh Then
      orderTableControl.ResetControl()
    End If
    orderTableControl.LoadData()
    orderTableControl.DataBind()
  End Sub

  ''' <summary>
  ''' A stored value is HTML-encoded before it goes into the Literal; the default-value branch is
  ''' formatted but not encoded. When DataSource is Nothing or the column is not specified, the
  ''' column's formatted default is shown instead.
  ''' </summary>
  Public Overridable Sub SetAddress()

    If Not DataSource Is Nothing AndAlso DataSource.AddressSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.Address)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.Address.Text = formattedValue
    Else
      Me.Address.Text = CustomersTable.Address.Format(CustomersTable.Address.DefaultValue)
    End If
    ' A Literal with blank text renders nothing, so "&nbsp;" keeps the table cell from collapsing.
    ' The other field setters follow the same rule.
    If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then
      Me.Address.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same encode, default and non-breaking-space rules as SetAddress, applied to the City column.
  ''' </summary>
  Public Overridable Sub SetCity()

    If Not DataSource Is Nothing AndAlso DataSource.CitySpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.City)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.City.Text = formattedValue
    Else
      Me.City.Text = CustomersTable.City.Format(CustomersTable.City.DefaultValue)
    End If
    If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then
      Me.City.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for CompanyName: the stored value is encoded, otherwise the unencoded column
  ''' default is used, and blank text becomes "&amp;nbsp;".
  ''' </summary>
  Public Overridable Sub SetCompanyName()

    If Not DataSource Is Nothing AndAlso DataSource.CompanyNameSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.CompanyName)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.CompanyName.Text = formattedValue
    Else
      Me.CompanyName.Text = CustomersTable.CompanyName.Format(CustomersTable.CompanyName.DefaultValue)
    End If
    If Me.CompanyName.Text Is Nothing OrElse Me.CompanyName.Text.Trim = "" Then
      Me.CompanyName.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for ContactName.
  ''' </summary>
  Public Overridable Sub SetContactName()

    If Not DataSource Is Nothing AndAlso DataSource.ContactNameSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.ContactName)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.ContactName.Text = formattedValue
    Else
      Me.ContactName.Text = CustomersTable.ContactName.Format(CustomersTable.ContactName.DefaultValue)
    End If
    If Me.ContactName.Text Is Nothing OrElse Me.ContactName.Text.Trim = "" Then
      Me.ContactName.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for ContactTitle.
  ''' </summary>
  Public Overridable Sub SetContactTitle()

    If Not DataSource Is Nothing AndAlso DataSource.ContactTitleSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.ContactTitle)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.ContactTitle.Text = formattedValue
    Else
      Me.ContactTitle.Text = CustomersTable.ContactTitle.Format(CustomersTable.ContactTitle.DefaultValue)
    End If
    If Me.ContactTitle.Text Is Nothing OrElse Me.ContactTitle.Text.Trim = "" Then
      Me.ContactTitle.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for Country.
  ''' </summary>
  Public Overridable Sub SetCountry()

    If Not DataSource Is Nothing AndAlso DataSource.CountrySpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.Country)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.Country.Text = formattedValue
    Else
      Me.Country.Text = CustomersTable.Country.Format(CustomersTable.Country.DefaultValue)
    End If
    If Me.Country.Text Is Nothing OrElse Me.Country.Text.Trim = "" Then
      Me.Country.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for CustomerID, the column that CreateWhereClause matches against a key passed in
  ''' the query string.
  ''' </summary>
  Public Overridable Sub SetCustomerID()

    If Not DataSource Is Nothing AndAlso DataSource.CustomerIDSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.CustomerID)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.CustomerID.Text = formattedValue
    Else
      Me.CustomerID.Text = CustomersTable.CustomerID.Format(CustomersTable.CustomerID.DefaultValue)
    End If
    If Me.CustomerID.Text Is Nothing OrElse Me.CustomerID.Text.Trim = "" Then
      Me.CustomerID.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Unlike the other setters, this one tests IsCreated rather than a Specified flag, so every
  ''' saved record takes the link path. The address is HTML-encoded for the mailto link, while the
  ''' long-address form uses the raw value through EncodeStringForHtmlDisplay.
  ''' </summary>
  Public Overridable Sub SetEmailAddress()

    If Not DataSource Is Nothing AndAlso DataSource.IsCreated Then
      Dim emailValue As String = DataSource.Format(CustomersTable.EmailAddress)
      Dim encodedEmail As String = System.Web.HttpUtility.HtmlEncode(emailValue)
      Dim formattedValue As String = "<a href='mailto:" & encodedEmail & "'>" & encodedEmail & "</a>"
      If Not formattedValue Is Nothing Then
        Dim tableWidth As Integer = 100
        ' The length is measured on the bare address. Example: a 40-character address is
        ' wrapped in a table as a mailto link.
        Dim length As Integer = Len(emailValue)
        ' length is the number of characters to show, capped at 100; tableWidth is the threshold
        ' that switches to the popup form.
        If length > 100 Then
          length = 100
        End If
        ' For addresses of 100 characters or more, length is always 100 here. This branch shows
        ' the first 100 characters plus "..." inside an anchor whose mouseover calls
        ' delayRolloverPopup with a PageMethods.GetRecordFieldValue call. The table and field
        ' names are passed through Page.Encrypt, and the record ID is URL-encoded with its
        ' backslashes escaped. Example: a 130-character address shows 100 characters and an
        ' ellipsis.
        If Len(emailValue) >= tableWidth Then
          formattedValue = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.CustomersTable, ValraNix.Business") & "\"",\""" & System.Web.HttpUtility.UrlEncode(DataSource.GetID.ToString()).Replace("\", "\\\\") & "\"", \""" & Page.Encrypt("EmailAddress") & "\"", \""EmailAddress\"", \""Email Address\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(emailValue.Substring(0, length))
          If length = 100 Then
            formattedValue = formattedValue & "...</a>"
          Else
            formattedValue = formattedValue & "</a>"
            formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" + formattedValue + "</td></tr></table>"
          End If
        Else
          ' Addresses shorter than 100 characters reach this branch, so length is below 100 and
          ' the mailto link is always wrapped in a one-cell table.
          If length = 100 Then
            formattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, length))
            formattedValue = formattedValue & "..."
          Else
            formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" + formattedValue + "</td></tr></table>"
          End If
        End If
      End If
      Me.EmailAddress.Text = formattedValue
    Else
      Me.EmailAddress.Text = CustomersTable.EmailAddress.Format(CustomersTable.EmailAddress.DefaultValue)
    End If
    If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
      Me.EmailAddress.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern as SetAddress, for Fax.
  ''' </summary>
  Public Overridable Sub SetFax()

    If Not DataSource Is Nothing AndAlso DataSource.FaxSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.Fax)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.Fax.Text = formattedValue
    Else
      Me.Fax.Text = CustomersTable.Fax.Format(CustomersTable.Fax.DefaultValue)
    End If
    If Me.Fax.Text Is Nothing OrElse Me.Fax.Text.Trim = "" Then
      Me.Fax.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for Phone.
  ''' </summary>
  Public Overridable Sub SetPhone()

    If Not DataSource Is Nothing AndAlso DataSource.PhoneSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.Phone)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.Phone.Text = formattedValue
    Else
      Me.Phone.Text = CustomersTable.Phone.Format(CustomersTable.Phone.DefaultValue)
    End If
    If Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim = "" Then
      Me.Phone.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for PostalCode, one of the five columns that the search box matches.
  ''' </summary>
  Public Overridable Sub SetPostalCode()

    If Not DataSource Is Nothing AndAlso DataSource.PostalCodeSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.PostalCode)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.PostalCode.Text = formattedValue
    Else
      Me.PostalCode.Text = CustomersTable.PostalCode.Format(CustomersTable.PostalCode.DefaultValue)
    End If
    If Me.PostalCode.Text Is Nothing OrElse Me.PostalCode.Text.Trim = "" Then
      Me.PostalCode.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' Same pattern for Region.
  ''' </summary>
  Public Overridable Sub SetRegion()

    If Not DataSource Is Nothing AndAlso DataSource.RegionSpecified Then
      Dim formattedValue As String = DataSource.Format(CustomersTable.Region)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.Region.Text = formattedValue
    Else
      Me.Region.Text = CustomersTable.Region.Format(CustomersTable.Region.DefaultValue)
    End If
    If Me.Region.Text Is Nothing OrElse Me.Region.Text.Trim = "" Then
      Me.Region.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' The label setters are empty hooks called from DataBind, so the labels keep their markup text
  ''' unless a derived class overrides them.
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
  ''' Returns the filters, search text, current record and page to their initial state without
  ''' touching the session. CreateWhereClause still treats values held in session as criteria.
  ''' </summary>
  Public Overridable Sub ResetControl()
    Me.CityFilter.ClearSelection()
    Me.CountryFilter.ClearSelection()
    Me.CustomersSearch.Text = ""
    Me.RecordUniqueId = Nothing
    Me.PageIndex = 0
  End Sub

  ''' <summary>
  ''' Evaluates the formula against the given record, or against DataSource when none is passed,
  ''' with this control as the calling context. A Nothing result becomes an empty string. Any other
  ''' result is formatted with the format string when one is given, and otherwise converted with
  ''' ToString.
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
    Dim evaluator As New FormulaEvaluator()
    If dataSourceForEvaluate Is Nothing Then
      evaluator.DataSource = Me.DataSource
    Else
      evaluator.DataSource = dataSourceForEvaluate
    End If
    evaluator.CallingControl = Me 
    Dim result As Object = evaluator.Evaluate(formula)
    If result Is Nothing Then
      Return ""
    ElseIf Not format Is Nothing Then
      Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
    Else
      Return result.ToString()
    End If
  End Function

  ''' <summary>
  ''' Empty hook called from Control_PreRender before any reload.
  ''' </summary>
  Public Overridable Sub RegisterPostback()
  End Sub

  ''' <summary>
  ''' Example: with TotalPages 5 and PageIndex 4, Next and Last are disabled, First and Previous
  ''' stay enabled, and the pager shows page 5 of 5. With TotalPages 0 and PageIndex 0, the test
  ''' PageIndex = TotalPages - 1 compares 0 with -1 and is false, so Next and Last need the explicit
  ''' overrides below.
  ''' </summary>
  Protected Overridable Sub BindPaginationControls()

    ' Setup the pagination controls.

    ' Bind the buttons for CustomersPagination.
    Me.CustomersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
    Me.CustomersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
    If Me.TotalPages = 0 Then
      Me.CustomersPagination.LastPage.Enabled = False
    End If
    Me.CustomersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
    If Me.TotalPages = 0 Then
      Me.CustomersPagination.NextPage.Enabled = False
    End If
    Me.CustomersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
    If TotalPages > 0 Then
      ' CurrentPage is shown 1-based; CustomersPagination_PageSizeButton_Click subtracts 1 when it
      ' reads the value back.
      Me.CustomersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString
    Else
      Me.CustomersPagination.CurrentPage.Text = "0"
    End If
    Me.CustomersPagination.TotalPages.Text = Me.TotalPages.ToString
  End Sub

  ''' <summary>
  ''' Reloads the record first so it reflects the database, then applies UI values and saves only
  ''' when something changed. Each Get reader here is empty, so without an override GetUIData leaves
  ''' the record as loaded. DataChanged and ResetData make Control_PreRender reload and rebind
  ''' afterwards. The orders table is saved after this record, and, as in DataBind, it must exist on
  ''' the page.
  ''' </summary>
  Public Overridable Sub SaveData()
    ' Load current values from the database into data source before
    ' updating it with new values from the UI controls.
    Me.LoadData()

    ' If there is no DB record associated with the UI Control, do not try to 
    ' save any values. 
    Dim CustomersRecordControlPanel As WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), WebControls.Panel)
    ' A hidden panel means LoadData found nothing to show (no criteria or no matches). In that
    ' case the method returns, and the child table is not saved either.
    If Not IsNothing(CustomersRecordControlPanel) AndAlso Not CustomersRecordControlPanel.Visible Then
      Exit Sub
    End If
    If IsNothing(Me.DataSource) Then
      Exit Sub
    End If

    ' Perform Validation
    Me.Validate()
    ' The GetUIData method populates the DataSource with the values
    ' from the user interface. 
    Me.GetUIData()
    If Me.DataSource.IsAnyValueChanged Then
      ' Save the DataSource with new values to the database.
      Me.DataSource.Save()
    End If
    ' Set DataChanged flag to request a DataBind for any subsequent handlers
    Me.DataChanged = True
    Me.ResetData = True
    ' We also need to SaveData for child record controls.
    Dim orderTableControl As OrdersTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "OrdersTableControl"), OrdersTableControl)
    orderTableControl.SaveData()
  End Sub

  ''' <summary>
  ''' Calls one reader per displayed column. Each reader is an empty overridable hook here, since
  ''' the fields are Literals.
  ''' </summary>
  Public Overridable Sub GetUIData() 
    Me.GetAddress()
    Me.GetCity()
    Me.GetCompanyName()
    Me.GetContactName()
    Me.GetContactTitle()
    Me.GetCountry()
    Me.GetCustomerID()
    Me.GetEmailAddress()
    Me.GetFax()
    Me.GetPhone()
    Me.GetPostalCode()
    Me.GetRegion()
  End Sub

  Public Overridable Sub GetAddress()  
  End Sub

  Public Overridable Sub GetCity()  
  End Sub

  Public Overridable Sub GetCompanyName()  
  End Sub

  Public Overridable Sub GetContactName()  
  End Sub

  Public Overridable Sub GetContactTitle()  
  End Sub

  Public Overridable Sub GetCountry()  
  End Sub

  Public Overridable Sub GetCustomerID()  
  End Sub

  Public Overridable Sub GetEmailAddress()  
  End Sub

  Public Overridable Sub GetFax()  
  End Sub

  Public Overridable Sub GetPhone()  
  End Sub

  Public Overridable Sub GetPostalCode()  
  End Sub

  Public Overridable Sub GetRegion()  
  End Sub

  ''' <summary>
  ''' Returns the sort order restored from session or view state; LoadData passes it to GetRecords.
  ''' </summary>
  Public Overridable Function CreateOrderBy() As OrderBy
    Return CurrentSortOrder
  End Function

  ''' <summary>
  ''' Builds the query from the posted controls: the selected cities ORed together, ANDed with the
  ''' selected countries ORed together, ANDed with the search text matched against five columns. If
  ''' any control has a value, whether posted or still in session, the clause is returned as built.
  ''' Otherwise RunQuery is set to False and only a Customers key from the query string is added.
  ''' The InnerFilter of the shared CustomersTable instance is cleared first.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
    CustomersTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
    ' Counts the items selected across both lists for the 50-item limit below. Placeholders are
    ' included, because counting happens before they are deselected.
    Dim toSelectedCountVar As Integer
    toSelectedCountVar = 0
    ' CreateWhereClause for CityFilter MultiSelectGroup
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CityFilter) Then
      Dim toSelectedIndexVar_CityFilter As Integer
      toSelectedIndexVar_CityFilter = 0
      For Each li As ListItem In Me.CityFilter.Items
        If li.Selected Then 
          toSelectedIndexVar_CityFilter += 1
          toSelectedCountVar += 1
        End If
      Next

      Dim tos_CityFilterSearchClause As WhereClause = New WhereClause()
      For Each li As ListItem In Me.CityFilter.Items
        If li.Selected Then 
          ' A placeholder selected together with real values is deselected and left out of the
          ' clause. Example: with "--PLEASE_SELECT--", "London" and "Paris" selected, the count is
          ' 3, the placeholder is unselected, and the clause is City = London OR City = Paris.
          ' When the placeholder is the only selected item, the count is 1 and it stays selected.
          If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
            If toSelectedIndexVar_CityFilter > 1 Then
              li.Selected = False
            End If
          End If
        End If

        If li.Selected Then
          tos_CityFilterSearchClause.iOR(CustomersTable.City, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
        End If

      Next

      ' The OR group is ANDed into the main clause as one unit, so the conditions combine as
      ' (cities) AND (countries) AND (search).
      wc.iAND(tos_CityFilterSearchClause)
    End If
    ' Create Where Clause for CountryFilter MultiSelectGroup
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CountryFilter) Then
      Dim toSelectedIndexVar_CountryFilter As Integer
      toSelectedIndexVar_CountryFilter = 0
      For Each li As ListItem In Me.CountryFilter.Items
        If li.Selected Then 
          toSelectedIndexVar_CountryFilter += 1
          toSelectedCountVar += 1
        End If
      Next

      Dim tos_CountryFilterSearchClause As WhereClause = New WhereClause()
      For Each li As ListItem In Me.CountryFilter.Items
        If li.Selected Then 
          If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
            If toSelectedIndexVar_CountryFilter > 1 Then
              li.Selected = False
            End If
          End If
        End If

        If li.Selected Then
          tos_CountryFilterSearchClause.iOR(CustomersTable.Country, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
        End If

      Next

      wc.iAND(tos_CountryFilterSearchClause)
    End If
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CustomersSearch) Then
      ' Strips the ellipses that FormatSuggestions adds to suggestion text and writes the result
      ' back to the box, so "...main st..." becomes "main st". Only one leading and one trailing
      ' "..." are removed.
      If Me.CustomersSearch.Text.StartsWith("...") Then
        Me.CustomersSearch.Text = Me.CustomersSearch.Text.Substring(3, Me.CustomersSearch.Text.Length - 3)
      End If
      If Me.CustomersSearch.Text.EndsWith("...") Then
        Me.CustomersSearch.Text = Me.CustomersSearch.Text.Substring(0, Me.CustomersSearch.Text.Length - 3)
      End If
      Dim searchText As String = BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch))
      If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CustomersSearch) Then
        Dim whereClauseCustomersSearch As WhereClause = New WhereClause()
        ' Each of the five columns gets a Contains test on the same search value, ORed together,
        ' so a record passes when any one of those columns contains the text. The group is ANDed
        ' with the filters.
        whereClauseCustomersSearch.iOR(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
        whereClauseCustomersSearch.iOR(CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
        whereClauseCustomersSearch.iOR(CustomersTable.City, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
        whereClauseCustomersSearch.iOR(CustomersTable.Region, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
        whereClauseCustomersSearch.iOR(CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.CustomersSearch, Me.GetFromSession(Me.CustomersSearch)), True, False)
        wc.iAND(whereClauseCustomersSearch)
      End If
    End If
    ' The limit check runs after the clause is built. With 30 cities and 25 countries selected,
    ' the count is 55, and the localized error is thrown with {Limit} set to 50 and
    ' {SelectedCount} set to 55. When this happens inside Control_PreRender's LoadData call, the
    ' catch there shows it as an alert.
    If toSelectedCountVar > 50 Then
      Throw New System.Exception(Me.Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix").Replace("{Limit}", "50").Replace("{SelectedCount}", toSelectedCountVar.ToString()))
    End If

    Dim controlHasSelectedValue As Boolean = False

    ' Values held in session count as criteria even when the control itself has nothing selected.
    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CityFilter) OrElse Me.InSession(Me.CityFilter) Then
      controlHasSelectedValue = True
    End If

    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CountryFilter) OrElse Me.InSession(Me.CountryFilter) Then
      controlHasSelectedValue = True
    End If

    If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.CustomersSearch) OrElse Me.InSession(Me.CustomersSearch) Then
      controlHasSelectedValue = True
    End If

    If controlHasSelectedValue Then
      Return wc
    End If

    ' No criteria at all: the clause is marked not to run.
    wc.RunQuery = False

    ' check if a primary key value is specified as a query parameter
    Dim customersPK As String = Me.Page.Request.QueryString("Customers")
    ' The key is also stored in session under "QueryString in SearchCustomers", where the Ajax
    ' overload picks it up. An XML key has its CustomerID column value extracted; any other string
    ' is compared as the ID itself.
    If Not customersPK Is Nothing AndAlso customersPK.Trim <> "" Then
      HttpContext.Current.Session("QueryString in SearchCustomers") = customersPK
      If KeyValue.IsXmlKey(customersPK) Then
        Dim pkValue As KeyValue = KeyValue.XmlToKey(customersPK)
        wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(CustomersTable.CustomerID).ToString)
      Else
        wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, customersPK)
      End If
      Return wc
    End If

    Return wc
  End Function

  ''' <summary>
  ''' Builds the clause from session values and arguments instead of from the controls. Filter
  ''' values come from entries looked up with the session ID, the path that
  ''' SaveControlsToSession_Ajax stores under "AppRelativeVirtualPath", and the "_Ajax" suffixes.
  ''' Search text applies only when fromSearchControl is "CustomersSearch". Unlike the other
  ''' overload, this one never sets RunQuery to False, never drops placeholder values, and takes the
  ''' key from session rather than from the query string.
  ''' </summary>
  Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    CustomersTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()

    Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
    Dim CityFilter_HiddenValueString As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "CityFilter_Ajax"), String)
    If BaseClasses.Utils.MiscUtils.IsValueSelected(CityFilter_HiddenValueString) AndAlso Not IsNothing(CityFilter_HiddenValueString) Then
      ' The values are joined with a leading comma; as in Control_Init, empty entries are skipped
      ' until the first value is added.
      Dim val() as String = CityFilter_HiddenValueString.Split(","c)
      Dim i As Integer = 0
      Dim tos_CityFilterSearchClause As WhereClause = New WhereClause()
      For Each item as String In val
        If i = 0 AndAlso item.ToString.Equals("") Then
          Continue For
        End If
        tos_CityFilterSearchClause.iOR(CustomersTable.City, BaseFilter.ComparisonOperator.EqualsTo, item, False, False)
        i += 1
      Next
      wc.iAND(tos_CityFilterSearchClause)
    End If
    Dim CountryFilter_HiddenValueString As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "CountryFilter_Ajax"), String)
    If BaseClasses.Utils.MiscUtils.IsValueSelected(CountryFilter_HiddenValueString) AndAlso Not IsNothing(CountryFilter_HiddenValueString) Then
      Dim val() as String = CountryFilter_HiddenValueString.Split(","c)
      Dim i As Integer = 0
      Dim tos_CountryFilterSearchClause As WhereClause = New WhereClause()
      For Each item as String In val
        If i = 0 AndAlso item.ToString.Equals("") Then
          Continue For
        End If
        tos_CountryFilterSearchClause.iOR(CustomersTable.Country, BaseFilter.ComparisonOperator.EqualsTo, item, False, False)
        i += 1
      Next
      wc.iAND(tos_CountryFilterSearchClause)
    End If
    If BaseClasses.Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "CustomersSearch" Then
      Dim tokenVar_CustomersSearch As String = searchText
      ' Ellipses from earlier suggestions are removed and the token is trimmed. A token that is
      ' empty after this adds no search condition.
      If searchText.StartsWith("...") Then
        tokenVar_CustomersSearch = searchText.Substring(3, searchText.Length - 3)
      End If
      If tokenVar_CustomersSearch.EndsWith("...") Then
        tokenVar_CustomersSearch = tokenVar_CustomersSearch.Substring(0, tokenVar_CustomersSearch.Length - 3)
      End If
      tokenVar_CustomersSearch = tokenVar_CustomersSearch.Trim
      If BaseClasses.Utils.MiscUtils.IsValueSelected(tokenVar_CustomersSearch) Then
        Dim whereClauseCustomersSearch As WhereClause = New WhereClause()
        ' In word-start mode, each column gets a Starts_With test on the token, ORed with a
        ' Contains test on the caller's separator pattern followed by the token. A match can
        ' therefore begin the value or follow whatever the pattern matches. Any other mode uses a
        ' plain Contains on each column.
        If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
          whereClauseCustomersSearch.iOR(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Starts_With, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Starts_With, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.City, BaseFilter.ComparisonOperator.Starts_With, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.City, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.Region, BaseFilter.ComparisonOperator.Starts_With, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.Region, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Starts_With, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & tokenVar_CustomersSearch, True, False)
        Else
          whereClauseCustomersSearch.iOR(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.Contains, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.CompanyName, BaseFilter.ComparisonOperator.Contains, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.City, BaseFilter.ComparisonOperator.Contains, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.Region, BaseFilter.ComparisonOperator.Contains, tokenVar_CustomersSearch, True, False)
          whereClauseCustomersSearch.iOR(CustomersTable.PostalCode, BaseFilter.ComparisonOperator.Contains, tokenVar_CustomersSearch, True, False)
        End If
        wc.iAND(whereClauseCustomersSearch)
      End If
    End If

    ' check if a primary key value is specified as a query parameter
    Dim customersPK As String = CType(HttpContext.Current.Session("QueryString in SearchCustomers"), String)
    ' This key is stored by the parameterless overload when the page was opened with a Customers
    ' query parameter, and it is ANDed in whenever present.
    If Not customersPK Is Nothing AndAlso customersPK.Trim <> "" Then
      If KeyValue.IsXmlKey(customersPK) Then
        Dim pkValue As KeyValue = KeyValue.XmlToKey(customersPK)
        wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(CustomersTable.CustomerID).ToString)
      Else
        wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, customersPK)
      End If
    End If


    Return wc
  End Function

  ''' <summary>
  ''' Returns at most count suggestions for the typed prefix, sorted. Records are read in batches of
  ''' 100 (page number iTotalCount), at most maxRepeat, which is 5 batches or 500 records. The loop
  ''' stops early when a batch comes back short or enough suggestions are collected. Example: with
  ''' count 10, a first full batch that yields 6 suggestions leads to page 1 being fetched next, and
  ''' a batch of 40 records ends the loop.
  ''' </summary>
  Public Overridable Function GetAutoCompletionList_CustomersSearch(ByVal prefixText As String, ByVal count As Integer) As String()
    Dim resultList As New ArrayList()
    Dim iTotalCount As Integer = 0
    Dim maxRepeat As Integer = 5
    Dim wc as WhereClause = Me.CreateWhereClause(prefixText, "CustomersSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
    Dim recordList As ArrayList = New ArrayList()
    While resultList.Count < count AndAlso iTotalCount < maxRepeat
      Dim records() As CustomersRecord = BaseCustomersTable.GetRecords(wc, Nothing, iTotalCount, 100)
      Dim record As CustomersRecord = Nothing
      Dim toReturn As Boolean = False
      Dim textItem As String = ""

      ' Columns are tried in the order CustomerID, CompanyName, City, Region, PostalCode. The
      ' first column whose text contains the prefix (both upper-cased with the current culture)
      ' and yields a new suggestion ends work on that record, so each record adds at most one
      ' suggestion.
      For Each record In records
        If resultList.Count >= count Then
          Exit For
        End If
        textItem = record.Format(CustomersTable.CustomerID)
        If Not textItem Is Nothing AndAlso textItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          ' FormatSuggestions returns False when the text fails the word-start rule or the
          ' suggestion is already in the list; the next column is then tried.
          toReturn = FormatSuggestions(prefixText, textItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If toReturn Then
            Continue For
          End If
        End If
        textItem = record.Format(CustomersTable.CompanyName)
        If Not textItem Is Nothing AndAlso textItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          toReturn = FormatSuggestions(prefixText, textItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If toReturn Then
            Continue For
          End If
        End If
        textItem = record.Format(CustomersTable.City)
        If Not textItem Is Nothing AndAlso textItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          toReturn = FormatSuggestions(prefixText, textItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If toReturn Then
            Continue For
          End If
        End If
        textItem = record.Format(CustomersTable.Region)
        If Not textItem Is Nothing AndAlso textItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          toReturn = FormatSuggestions(prefixText, textItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If toReturn Then
            Continue For
          End If
        End If
        textItem = record.Format(CustomersTable.PostalCode)
        If Not textItem Is Nothing AndAlso textItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          toReturn = FormatSuggestions(prefixText, textItem, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList)
          If toReturn Then
            Continue For
          End If
        End If
      Next
      If records.Length < 100 Then
        Exit While
      End If
      iTotalCount += 1
    End While
    ' ArrayList.Sort uses the default comparer. The copy produces a zero-length array when nothing
    ' matched, because New String(-1) {} is empty.
    resultList.Sort()

    Dim suggestionList As String() = New String(resultList.Count - 1) {}
    System.Array.Copy(resultList.ToArray(), suggestionList, resultList.Count)
    Return suggestionList
  End Function

  ''' <summary>
  ''' Turns one matched column value into display text around the prefix, trims it to columnLength
  ''' with "..." markers, cuts it to the line that holds the match, and adds it to resultList when
  ''' not already present. It returns True only when it added an item; otherwise the function-name
  ''' variable keeps its default of False. resultItem must contain prefixText, since i is used as an
  ''' index into it.
  ''' </summary>
  Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
    Dim i As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
    Dim subResultItem As String = ""
    Dim addItem As Boolean = False
    Dim start As Integer = -1
    Dim ending As Integer = -1

    ' Word-start mode with a match that is not at position 0: i moves to the separator before a
    ' word-start match. Example: prefix "roy" in "Rue Royale" gives i = 4, and the pattern
    ' "[^a-zA-Z0-9]roy" matches " Roy" at 3, so i becomes 3 and the item qualifies. A match only
    ' inside a word, such as "roy" in "Troy", finds no separator, and nothing is added.
    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not i = 0 Then
      Dim regExpPattern As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
      If regExpPattern.IsMatch(resultItem) Then
        i = regExpPattern.Match(resultItem).Index
        addItem = True
      End If
      ' When the separator is not a space, i moves back to the start of the non-space run that
      ' contains it. Example: "mar" in "Ann-Marie" matches "-Mar" at 3; the hyphen is not a space,
      ' so "\S*[^a-zA-Z0-9]mar" matches from 0, i becomes 0, and the whole value is shown.
      If Not resultItem(i).ToString = " " Then
        Dim regExpPattern2 As Regex = New Regex("\S*" + AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If regExpPattern2.IsMatch(resultItem) Then
          i = regExpPattern2.Match(resultItem).Index
          addItem = True
        End If
      End If
    End If

    ' Continues when the match is at the start, when a word-start match was found, or when
    ' anywhere-in-string mode is used.
    If i = 0 Or addItem = True Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
      ' At-beginning display starts the text at i and prefixes "..." when i is above 0. Example
      ' with columnLength 50: "Rue Royale" from i = 3 leaves 7 characters, giving "... Royale". An
      ' 80-character value with i = 20 becomes "..." plus 44 characters plus "...", 50 characters
      ' in all.
      If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
        Dim regExpPattern As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        ' In anywhere mode, i moves to the start of the non-space run that contains the prefix.
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
          If regExpPattern.IsMatch(resultItem) Then
            i = regExpPattern.Match(resultItem).Index
            addItem = True
          End If
        End If
        If Len(resultItem) - i <= columnLength Then
          If i = 0 Then
            subResultItem = resultItem
          Else
            subResultItem = "..." & resultItem.Substring(i, Len(resultItem) - i) 
          End If
        Else
          If i = 0 Then
            subResultItem = resultItem.Substring(i, columnLength - 3) & "..."
          Else
            subResultItem = "..." & resultItem.Substring(i, columnLength - 6) & "..."
          End If
        End If
      ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
        ' Middle display centres on the match, with sublen as half the column (25 for 50).
        ' Example: a 120-character value with i = 60 shows "..." plus the 50 characters starting
        ' at 35, plus "...". Values no longer than columnLength are shown whole.
        Dim sublen As Integer = columnLength / 2
        If Len(resultItem) <= columnLength Then
          subResultItem = resultItem
        ElseIf i + Len(prefixText) = columnLength Then
          subResultItem = resultItem.Substring(0, columnLength) & "..." 
        ElseIf Len(resultItem) - i < sublen Then
          subResultItem = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength) 
        ElseIf i <= sublen Then
          subResultItem = resultItem.Substring(0, columnLength) & "..." 
        Else
          subResultItem = "..." & resultItem.Substring(i - sublen, columnLength) & "..." 
        End If
      ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
        ' End display shows the text up to the end of the word that holds the match: i moves to
        ' the next whitespace after i + 1, or to the end of the value. Example: "North Road Depot"
        ' with "roa" at 6 finds the space at 10, which is within 50, so the result is "North
        ' Road...".
        Dim regExpPattern3 As Regex = New Regex("\s", RegexOptions.IgnoreCase)
        If regExpPattern3.IsMatch(resultItem, i + 1) Then
          i = regExpPattern3.Match(resultItem, i + 1).Index
        Else
          i = resultItem.Length
        End If
        If i > Len(resultItem) Then
          i = Len(resultItem)
        End If
        If i <= columnLength Then
          If i = Len(resultItem) Then
            subResultItem = resultItem.Substring(0, i)
          Else
            subResultItem = resultItem.Substring(0, i) & "..."
          End If
        Else
          If i = Len(resultItem) Then
            subResultItem = "..." & resultItem.Substring(i - (columnLength - 3), columnLength - 3)
          Else
            subResultItem = "..." & resultItem.Substring(i - (columnLength - 6), columnLength - 6) & "..." 
          End If
        End If
      End If

      ' Limits the suggestion to the line that holds the prefix. Text from the first line break
      ' after the match is cut, keeping a trailing "...". Then text up to and including the last
      ' line break before the match is dropped, keeping a leading "...". Example: "...4\nMain St"
      ' with prefix "main" has nothing after the match, and the break before it is removed,
      ' leaving "...Main St".
      Dim index As Integer = subResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
      Dim regExpPattern1 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
      start = -1 
      If index >= 0 AndAlso regExpPattern1.IsMatch(subResultItem, index) Then
        start = regExpPattern1.Match(subResultItem, index).Index
      End If 
      If start > -1 Then 
        If subResultItem.EndsWith("...") Then
          subResultItem = subResultItem.Substring(0, start) & "..."
        Else
          subResultItem = subResultItem.Substring(0, start)
        End If
      End If 
      Dim regExpPattern2 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", CType (RegexOptions.RightToLeft , RegexOptions) Or CType (RegexOptions.IgnoreCase , RegexOptions))
      ending = -1 
      If index >= 0 AndAlso regExpPattern2.IsMatch(subResultItem, index) Then
        ending = regExpPattern2.Match(subResultItem, index).Index
      End If 
      If ending > -1 Then 
        If subResultItem.StartsWith("...") Then
          subResultItem = "..." & subResultItem.Substring(ending + regExpPattern2.Match(subResultItem, index).Length)
        Else
          subResultItem = subResultItem.Substring(ending + regExpPattern2.Match(subResultItem, index).Length)
        End If
      End If 

      ' A duplicate is not added and does not count as success, so the caller goes on to the
      ' record's next column.
      If Not subResultItem Is Nothing AndAlso Not resultList.Contains(subResultItem)  Then
        resultList.Add(subResultItem)
        FormatSuggestions = True
      End If

    End If
    Return FormatSuggestions
  End Function

  ''' <summary>
  ''' Rebuilds the list from the database on each DataBind and then reselects values. The session
  ''' string is split into a list, whose leading comma yields an empty first entry, and handed with
  ''' the control to GetSelectedValueList; the result becomes the selection. At most 500 values are
  ''' loaded.
  ''' </summary>
  Public Overridable Sub SetCityFilter()
    ' restore City from session
    Dim sessionValue As String
    Dim values As ArrayList = New ArrayList()
    sessionValue = Nothing
    If Me.InSession(Me.CityFilter) Then
      sessionValue = Me.GetFromSession(Me.CityFilter)
    End If
    If Not sessionValue Is Nothing Then
      Dim values1() As String = sessionValue.Split(","c)
      Dim c As String
      For Each c In values1 
        values.Add(c)
      Next
    End If
    PopulateCityFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(CityFilter, values), 500)
  End Sub

  ''' <summary>
  ''' Same as SetCityFilter, applied to the country list and its session entry.
  ''' </summary>
  Public Overridable Sub SetCountryFilter()
    ' restore Country from session
    Dim sessionValue As String
    Dim values As ArrayList = New ArrayList()
    sessionValue = Nothing
    If Me.InSession(Me.CountryFilter) Then
      sessionValue = Me.GetFromSession(Me.CountryFilter)
    End If
    If Not sessionValue Is Nothing Then
      Dim values1() As String = sessionValue.Split(","c)
      Dim c As String
      For Each c In values1 
        values.Add(c)
      Next
    End If
    PopulateCountryFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(CountryFilter, values), 500)
  End Sub

  Public Overridable Sub SetCustomersSearch()
  End Sub

  ''' <summary>
  ''' Clears and refills the list: the localized placeholder first, then the city values allowed by
  ''' CreateWhereClause_CityFilter, sorted ascending and limited to maxItems. Boolean columns keep
  ''' the raw value as display text, and other types go through the column's Format. Clearing drops
  ''' the items that Control_Init restored, so any selection has to come through selectedValue.
  ''' </summary>
  Protected Overridable Sub PopulateCityFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

    ' Populate CityFilter with the distinct data from the City column in the Customers table.
    CityFilter.Items.Clear()
    Dim itemValue As String
    Dim whereClauseCityFilter As WhereClause = CreateWhereClause_CityFilter()
    Dim sortOrder As OrderBy = New OrderBy(False, True)
    sortOrder.Add(CustomersTable.City, OrderByItem.OrderDir.Asc)
    CityFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "ValraNix"), "--PLEASE_SELECT--"))
    Dim itemValues As String() = CustomersTable.GetValues(CustomersTable.City, whereClauseCityFilter, sortOrder, maxItems)

    ' Add the item values to the the list.
    For Each itemValue In itemValues
      Dim fvalue As String
      If CustomersTable.City.IsColumnValueTypeBoolean() Then
        fvalue = itemValue
      Else
        fvalue = CustomersTable.City.Format(itemValue)
      End If

      Dim newItem As ListItem = New ListItem(fvalue, itemValue)
      CityFilter.Items.Add(newItem)
    Next

    ' Set the selection.
    BaseClasses.Utils.MiscUtils.SetSelectedValue(CityFilter, selectedValue)

    ' ListControl.SelectedValue is an empty string rather than Nothing when nothing is selected,
    ' so in practice the placeholder is selected when the passed list is Nothing or empty.
    If CityFilter.SelectedValue Is Nothing OrElse selectedValue Is Nothing OrElse selectedValue.Count = 0 Then
      CityFilter.SelectedValue = "--PLEASE_SELECT--"
    End If
  End Sub

  ''' <summary>
  ''' Same refill as PopulateCityFilter, applied to the Country column, the country placeholder and
  ''' CreateWhereClause_CountryFilter.
  ''' </summary>
  Protected Overridable Sub PopulateCountryFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

    ' Populate CountryFilter with the distinct data from the Country column in the Customers table.
    CountryFilter.Items.Clear()
    Dim itemValue As String
    Dim whereClauseCountryFilter As WhereClause = CreateWhereClause_CountryFilter()
    Dim sortOrder As OrderBy = New OrderBy(False, True)
    sortOrder.Add(CustomersTable.Country, OrderByItem.OrderDir.Asc)
    CountryFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "ValraNix"), "--PLEASE_SELECT--"))
    Dim itemValues As String() = CustomersTable.GetValues(CustomersTable.Country, whereClauseCountryFilter, sortOrder, maxItems)

    ' Add the item values to the the list.
    For Each itemValue In itemValues
      Dim fvalue As String
      If CustomersTable.Country.IsColumnValueTypeBoolean() Then
        fvalue = itemValue
      Else
        fvalue = CustomersTable.Country.Format(itemValue)
      End If

      Dim newItem As ListItem = New ListItem(fvalue, itemValue)
      CountryFilter.Items.Add(newItem)
    Next

    ' Set the selection.
    BaseClasses.Utils.MiscUtils.SetSelectedValue(CountryFilter, selectedValue)

    If CountryFilter.SelectedValue Is Nothing OrElse selectedValue Is Nothing OrElse selectedValue.Count = 0 Then
      CountryFilter.SelectedValue = "--PLEASE_SELECT--"
    End If
  End Sub

  ''' <summary>
  ''' The empty clause lets the list offer every city; PopulateCityFilter calls this each time it
  ''' runs.
  ''' </summary>
  Public Overridable Function CreateWhereClause_CityFilter() As WhereClause
    ' By default an empty where clause is used to populate this control.
    ' Override this function to provide a custom where clause.
    Dim wc As WhereClause = New WhereClause()
    Return wc

  End Function

  ''' <summary>
  ''' Counterpart of CreateWhereClause_CityFilter for the country list.
  ''' </summary>
  Public Overridable Function CreateWhereClause_CountryFilter() As WhereClause
    ' By default an empty where clause is used to populate this control.
    ' Override this function to provide a custom where clause.
    Dim wc As WhereClause = New WhereClause()
    Return wc

  End Function

  Public Overridable Sub Validate()
  End Sub

  ''' <summary>
  ''' Does nothing for an unsaved record. Otherwise RecordUniqueId, which DataBind set to the
  ''' record's key as XML, is turned back into a key and that row is deleted; the caller supplies
  ''' the transaction.
  ''' </summary>
  Public Overridable Sub Delete()
    If Me.IsNewRecord Then
      Return
    End If

    ' Get the pk values from the control
    Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    ' Delete the record from the database.
    CustomersTable.DeleteRecord(pkValue)
  End Sub

  ''' <summary>
  ''' The reload is wrapped in StartTransaction and EndTransaction, with EndTransaction in Finally
  ''' so it runs even when loading throws. Nothing reloads after a handler has set ErrorOnPage.
  ''' Exceptions from LoadData or DataBind, including the selection-limit error, appear as an alert
  ''' showing their message.
  ''' </summary>
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    ' Call the Load and Bind event handlers for each control manually
    ' at this point. Setting the AutoEventWireup to TRUE always causes the event to be called twice.
    ' Continuing without the second call makes the page render much faster as there
    ' are far fewer events to process. In addition, since the second bind did   
    ' not change data values for this page, no processing functionality is lost.
    ' NOTE: The Init and Load event handlers cannot be called manually here.
    Try
      BaseClasses.Utils.DbUtils.StartTransaction
      Me.RegisterPostback()
      If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        Me.LoadData()
        Me.DataBind()
      End If
    Catch ex As Exception
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      BaseClasses.Utils.DbUtils.EndTransaction
    End Try
  End Sub

  ''' <summary>
  ''' Writes the state that Control_Init reads back. Each filter is stored as its selected values
  ''' joined with a leading comma (London and Paris give ",London,Paris"), along with the search
  ''' text, the sort order as XML, and the page index.
  ''' </summary>
  Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()

    ' Save filter controls to values to session.
    Dim selectedValueSaveToSession_CityFilter As ArrayList = MiscUtils.GetSelectedValueList(CityFilter, Nothing)
    Dim valueTemp_CityFilter As String = ""
    If Not selectedValueSaveToSession_CityFilter Is Nothing Then
      For Each t as String in selectedValueSaveToSession_CityFilter
        valueTemp_CityFilter = valueTemp_CityFilter & "," & t
      Next
    End If
    Me.SaveToSession(Me.CityFilter, valueTemp_CityFilter)
    Dim selectedValueSaveToSession_CountryFilter As ArrayList = MiscUtils.GetSelectedValueList(CountryFilter, Nothing)
    Dim valueTemp_CountryFilter As String = ""
    If Not selectedValueSaveToSession_CountryFilter Is Nothing Then
      For Each t as String In selectedValueSaveToSession_CountryFilter
        valueTemp_CountryFilter = valueTemp_CountryFilter & "," & t
      Next
    End If
    Me.SaveToSession(Me.CountryFilter, valueTemp_CountryFilter)

    Me.SaveToSession(Me.CustomersSearch, Me.CustomersSearch.Text)

    ' Save Order in session.
    
    If Not (Me.CurrentSortOrder Is Nothing) Then
      Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
    End If

    ' Save pagination states to the session.
    Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())

  End Sub

  ''' <summary>
  ''' Ajax copy of the filter state, written on every Load under string keys that
  ''' ClearControlsFromSession in this class does not touch. It also stores the page's app-relative
  ''' path, which the CreateWhereClause overload combines with the session ID when it looks these
  ''' entries up.
  ''' </summary>
  Protected Sub SaveControlsToSession_Ajax()
    ' Save filter controls to values to session.
    Dim selectedValueSaveToSession_CityFilter As ArrayList = MiscUtils.GetSelectedValueList(CityFilter, Nothing)
    Dim valueTemp_CityFilter As String = ""
    If Not selectedValueSaveToSession_CityFilter Is Nothing Then
      For Each t as String in selectedValueSaveToSession_CityFilter
        valueTemp_CityFilter = valueTemp_CityFilter & "," & t
      Next
    End If
    Me.SaveToSession("CityFilter_Ajax", valueTemp_CityFilter)
    Dim selectedValueSaveToSession_CountryFilter As ArrayList = MiscUtils.GetSelectedValueList(CountryFilter, Nothing)
    Dim valueTemp_CountryFilter As String = ""
    If Not selectedValueSaveToSession_CountryFilter Is Nothing Then
      For Each t as String In selectedValueSaveToSession_CountryFilter
        valueTemp_CountryFilter = valueTemp_CountryFilter & "," & t
      Next
    End If
    Me.SaveToSession("CountryFilter_Ajax", valueTemp_CountryFilter)
    Me.SaveToSession("CustomersSearch_Ajax", Me.CustomersSearch.Text)
    HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
  End Sub

  ''' <summary>
  ''' Removes the filters, the search text and the page index, but not Order_By, so the sort order
  ''' is kept for the rest of the session.
  ''' </summary>
  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

    ' Clear filter controls values from the session.
    Me.RemoveFromSession(Me.CityFilter)
    Me.RemoveFromSession(Me.CountryFilter)
    Me.RemoveFromSession(Me.CustomersSearch)

    ' Clear pagination state from the session.
    Me.RemoveFromSession(Me, "Page_Index")

  End Sub

  ''' <summary>
  ''' Runs on postback after Init, so the values here replace the page index and sort order that
  ''' Control_Init took from session. IsNewRecord is kept as a string. A missing or empty sort order
  ''' falls back to OrderBy(True, True).
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    Dim isNewRecordStr As String = CType(ViewState("IsNewRecord"), String)
    If (Not (isNewRecordStr) Is Nothing) AndAlso (isNewRecordStr.Trim <> "") Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
    End If

    Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
    If Not pageIndexStr Is Nothing Then
      ' SaveViewState stores Page_Index as an Integer; it is read as a string and converted back
      ' here. A missing entry leaves PageIndex unchanged.
      Me.PageIndex = CType(pageIndexStr, Integer)
    End If
    Dim orderByStr As String = CType(ViewState("CustomersRecordControl_OrderBy"), String)
    If (Not (orderByStr) Is Nothing) AndAlso (orderByStr.Trim <> "") Then
      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
    Else
      Me.CurrentSortOrder = New OrderBy(True, True)
    End If
  End Sub

  ''' <summary>
  ''' The values are written before MyBase.SaveViewState so that they are included in the saved
  ''' state.
  ''' </summary>
  Protected Overrides Function SaveViewState() As Object
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum
    ViewState("Page_Index") = Me.PageIndex

    If Not (Me.CurrentSortOrder Is Nothing) Then
      ViewState("CustomersRecordControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
    End If
    Return MyBase.SaveViewState()
  End Function

' Generate the event handling functions for pagination events.

  '' event handling function for the CustomersPagination Pagination control's FirstPage event.
Public Overridable Sub CustomersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' Only flags are set here; DataChanged makes Control_PreRender run LoadData and DataBind.
    Try 
      Me.PageIndex = 0
      Me.DataChanged = true
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' event handling function for the CustomersPagination Pagination control's LastPage event.
Public Overridable Sub CustomersPagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try 
      ' LoadData turns this flag into PageIndex = TotalPages - 1 once the record count is known.
      Me.DisplayLastPage = True
      Me.DataChanged = True
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' event handling function for the CustomersPagination Pagination control's NextPage event.
Public Overridable Sub CustomersPagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try 
      ' There is no upper bound here; LoadData clamps an index past the last record.
      Me.PageIndex += 1
      Me.DataChanged = true
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' event handling function for the CustomersPagination Pagination control's PageSizeButton event.
Public Overridable Sub CustomersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
    ' Reads the typed page number as 1-based, so "3" gives PageIndex 2. Non-numeric text throws
    ' and is shown as an alert; DataChanged is already set, but ErrorOnPage stops the reload in
    ' Control_PreRender.
    Try 
      Me.DataChanged = True
      Me.PageIndex = Integer.Parse(Me.CustomersPagination.CurrentPage.Text) - 1
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' event handling function for the CustomersPagination Pagination control's PreviousPage event.
Public Overridable Sub CustomersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try 
      ' At index 0 nothing changes and no reload is requested.
      If Me.PageIndex > 0 Then
        Me.PageIndex -= 1
        Me.DataChanged = True
      End If
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' Event Handler for the Selected Index Changed Event of the multiselect filter control
  Protected Overridable Sub CityFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    ' This data change will trigger a re-read of the data source before binding
    Me.DataChanged = True
  End Sub

  '' Event Handler for the Selected Index Changed Event of the multiselect filter control
  Protected Overridable Sub CountryFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    ' This data change will trigger a re-read of the data source before binding
    Me.DataChanged = True
  End Sub

    '' event handling function for the CustomersDeleteButton ImageButton's Click event.
Public Overridable Sub CustomersDeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' On a page refresh the delete is skipped, but the transaction is still committed. A missing
    ' record raises the localized error, which rolls back and is shown as an alert. After a
    ' delete, DataChanged and ResetData make Control_PreRender reload, and LoadData clamps
    ' PageIndex if the last record was removed.
    Try 
      BaseClasses.Utils.DbUtils.StartTransaction()
      If Not Me.Page.IsPageRefresh Then 
        If IsNothing(Me.GetRecord) Then Throw New System.Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        Me.Delete()
        Me.DataChanged = True
        Me.ResetData = True
      End If
      Me.Page.CommitTransaction(sender)
    Catch ex As Exception
      Me.Page.RollBackTransaction(sender)
      Me.Page.ErrorOnPage = True

      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      BaseClasses.Utils.DbUtils.EndTransaction()
    End Try
  End Sub

  '' event handling function for the CustomersRefreshButton ImageButton's Click event.
Public Overridable Sub CustomersRefreshButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    Try 
      ' Looks up CustomersRecordControl on the page instead of using Me. That control and the
      ' orders table are used without Nothing checks, so both must exist.
      Dim recCustomersRecordControl As CustomersRecordControl = CType(Me.Page.FindControlRecursively("CustomersRecordControl"), CustomersRecordControl)
      recCustomersRecordControl.ResetData = True

      Dim recOrdersTableControl As OrdersTableControl = CType(Me.Page.FindControlRecursively("OrdersTableControl"), OrdersTableControl)
      recOrdersTableControl.ResetData = True
      ' Clears the orders table's DeletedRecordIds both in session and on the control.
      recOrdersTableControl.RemoveFromSession(recOrdersTableControl, "DeletedRecordIds")
      recOrdersTableControl.DeletedRecordIds = Nothing
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' event handling function for the CustomersResetButton ImageButton's Click event.
Public Overridable Sub CustomersResetButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
    ' Unlike ResetControl, this keeps PageIndex; LoadData clamps it against the new result.
    Try 
      Me.CityFilter.ClearSelection()
      Me.CountryFilter.ClearSelection()
      Me.CustomersSearch.Text = ""
      ' Clearing the record unique id will make the page control get a record
      Me.RecordUniqueId = Nothing
      Me.DataChanged = True
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' event handling function for the CustomersFilterButton Button's Click event.
Public Overridable Sub CustomersFilterButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
    Try 
      ' The filter and search buttons only request a reload. CreateWhereClause reads the criteria
      ' from the controls during Control_PreRender.
      Me.DataChanged = True
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  '' event handling function for the CustomersSearchButton Button's Click event.
Public Overridable Sub CustomersSearchButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
    Try 
      Me.DataChanged = True
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try
  End Sub

  Private _PreviousUIData As New Hashtable

  Public Overridable Property PreviousUIData() As Hashtable
    Get
      Return Me._PreviousUIData
    End Get
    Set(ByVal Value As Hashtable)
      Me._PreviousUIData = value
    End Set
  End Property

  ' Record level variable, will be used in page life cycle if true
  Private _IsNewRecord As Boolean = True

  ''' <summary>
  ''' True until DataBind binds a record whose IsCreated is set. Delete does nothing while it is
  ''' True, and the value round-trips through view state as a string.
  ''' </summary>
  Public Overridable Property IsNewRecord() As Boolean
    Get
      Return Me._IsNewRecord
    End Get
    Set(Value As Boolean)
      Me._IsNewRecord = Value
    End Set
  End Property

  Private _DataChanged As Boolean = False

  ''' <summary>
  ''' Set by the handlers to ask Control_PreRender for LoadData and DataBind. It is not persisted,
  ''' so it lasts for one request.
  ''' </summary>
  Public Overridable Property DataChanged() As Boolean
    Get
      Return Me._DataChanged
    End Get
    Set(Value As Boolean)
      Me._DataChanged = Value
    End Set
  End Property

  Private _ResetData As Boolean = False

  ''' <summary>
  ''' Also triggers the reload in Control_PreRender. SaveData, the delete handler and the refresh
  ''' handler set it.
  ''' </summary>
  Public Overridable Property ResetData() As Boolean
    Get
      Return Me._ResetData
    End Get
    Set(Value As Boolean)
      Me._ResetData = Value
    End Set
  End Property

  ''' <summary>
  ''' Key of the shown record as XML. It is kept in view state so that Delete and GetRecord can find
  ''' the record on postback before LoadData runs.
  ''' </summary>
  Public Overloads Property RecordUniqueId() As String 
    Get
      Return CType(ViewState("BaseCustomersRecordControl_Rec"), String)
    End Get
    Set(Value As String)
      ViewState("BaseCustomersRecordControl_Rec") = value
    End Set
  End Property

  Private _DataSource As CustomersRecord
  ''' <summary>
  ''' Current record, set by LoadData. It is Nothing until then, in which case DataBind binds
  ''' nothing and GetRecord falls back to RecordUniqueId.
  ''' </summary>
  Public Property DataSource() As CustomersRecord 
    Get
      Return Me._DataSource
    End Get
    Set(ByVal Value As CustomersRecord)
      Me._DataSource = Value
    End Set
  End Property

  ' Store the checksum for the datasource when it is initially loaded.
  ' This is used to detect concurrency conflicts when the record would
  ' be updated.
  Private _checkSum As String
  Public Overridable Property CheckSum() As String
    Get
      Return Me._checkSum
    End Get
    Set(Value As String)
      Me._checkSum = Value
    End Set
  End Property

  ' total pages
  Private _TotalPages As Integer
  ''' <summary>
  ''' Holds the matching record count set by LoadData, since each record is one page.
  ''' </summary>
  Public Property TotalPages() As Integer 
    Get
      Return Me._TotalPages
    End Get
    Set(Value As Integer)
      Me._TotalPages = Value
    End Set
  End Property

  ' page number
  Private _PageIndex As Integer
  Public Property PageIndex() As Integer 
    Get
      Return Me._PageIndex
    End Get
    Set(Value As Integer)
      Me._PageIndex = Value
    End Set
  End Property

  ' page size
  Private _PageSize As Integer
  ''' <summary>
  ''' Not set in this class; TotalRecords uses it only when it is positive.
  ''' </summary>
  Public Property PageSize() As Integer 
    Get
      Return Me._PageSize
    End Get
    Set(Value As Integer)
      Me._PageSize = Value
    End Set
  End Property

  ' total Records
  Private _TotalRecords As Integer
  ''' <summary>
  ''' Setting this recomputes TotalPages when PageSize is above 0: 23 records with PageSize 10 give
  ''' Ceiling(2.3) = 3. LoadData sets TotalPages directly instead.
  ''' </summary>
  Public Property TotalRecords() As Integer 
    Get
      Return Me._TotalRecords
    End Get
    Set(Value As Integer)
      If Me.PageSize > 0 Then
        Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
      End If
      Me._TotalRecords = value
    End Set
  End Property

  ' Set when the last page of the records is to be displayed.
  Private _DisplayLastPage As Boolean = False
  Public Property DisplayLastPage() As Boolean 
    Get
      Return Me._DisplayLastPage
    End Get
    Set(Value As Boolean)
      Me._DisplayLastPage = value
    End Set
  End Property


  'ORDER BY and Sorting
  Private _CurrentSortOrder As OrderBy = Nothing
  ''' <summary>
  ''' Restored from session in Control_Init and from view state on postback; CreateOrderBy returns
  ''' it.
  ''' </summary>
  Public Property CurrentSortOrder() As OrderBy
    Get
      Return Me._CurrentSortOrder
    End Get
    Set(Value as OrderBy)
       Me._CurrentSortOrder = value
    End Set
  End Property

  ''' <summary>
  ''' Each control accessor below searches the control tree by ID on every call; nothing is cached.
  ''' </summary>
  Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property City() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  ''' <summary>
  ''' List filter whose items PopulateCityFilter replaces on each DataBind and Control_Init restores
  ''' from session on the first request.
  ''' </summary>
  Public ReadOnly Property CityFilter() As System.Web.UI.WebControls.ListBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityFilter"), System.Web.UI.WebControls.ListBox) 
    End Get
  End Property

  Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property CityLabel1() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel1"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property CompanyNameLabel1() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyNameLabel1"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property ContactName() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property ContactNameLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactNameLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property ContactTitleLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitleLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property Country() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  ''' <summary>
  ''' Country filter, handled the same way as CityFilter.
  ''' </summary>
  Public ReadOnly Property CountryFilter() As System.Web.UI.WebControls.ListBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryFilter"), System.Web.UI.WebControls.ListBox) 
    End Get
  End Property

  Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property CountryLabel1() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel1"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property CustomersDeleteButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersDeleteButton"), System.Web.UI.WebControls.ImageButton) 
    End Get
  End Property

  ''' <summary>
  ''' Theme button interface; the click handler attaches to the Button it wraps.
  ''' </summary>
  Public ReadOnly Property CustomersFilterButton() As ValraNix.UI.IThemeButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersFilterButton"), ValraNix.UI.IThemeButton) 
    End Get
  End Property

  ''' <summary>
  ''' Pager exposing the First, Previous, Next, Last and page-size buttons, plus the CurrentPage and
  ''' TotalPages text that BindPaginationControls sets.
  ''' </summary>
  Public ReadOnly Property CustomersPagination() As ValraNix.UI.IPaginationShort
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersPagination"), ValraNix.UI.IPaginationShort) 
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

  ''' <summary>
  ''' Search text box; CreateWhereClause may rewrite its text when it strips "...".
  ''' </summary>
  Public ReadOnly Property CustomersSearch() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersSearch"), System.Web.UI.WebControls.TextBox) 
    End Get
  End Property

  Public ReadOnly Property CustomersSearchButton() As ValraNix.UI.IThemeButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersSearchButton"), ValraNix.UI.IThemeButton) 
    End Get
  End Property

  Public ReadOnly Property CustomersTitle() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersTitle"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property Fax() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property FaxLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property Phone() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property Region() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

  Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), System.Web.UI.WebControls.Literal) 
    End Get
  End Property

''' <summary>
''' Delegates to the page's EvaluateExpressions and passes this control as the context.
''' </summary>
Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
  'This function should add enviornment specifics variables to the url
  '  such as sessionid in case of Web farm or dbid in case of disributed database.
  '  It is called in EVERY Redirect call so you have a chance to change the redirect
  '  URL. To do so you must extend this class and override this method.
  Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
End Function

''' <summary>
''' Errors while getting the record are swallowed. A URL that contains "{" with no record throws the
''' localized NoRecSelected error, while a URL without "{" is passed on with a Nothing record.
''' </summary>
Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
  ' Find the parent record object.
  Dim rec As CustomersRecord = Nothing
  Try
    rec = Me.GetRecord()
  Catch
  End Try

  If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
    ' Localization.
    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
  End If
  Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  ''' <summary>
  ''' Prefers the loaded DataSource; otherwise it reads the record again using RecordUniqueId from
  ''' view state, and it returns Nothing when neither is set. The delete handler uses the Nothing
  ''' result to reject a delete when no record is selected.
  ''' </summary>
  Public Overridable Function GetRecord() As CustomersRecord
    If Not Me.DataSource Is Nothing Then
      Return Me.DataSource
    End If
    If Me.RecordUniqueId IsNot Nothing Then
      Return ValraNix.Business.CustomersTable.GetRecord(Me.RecordUniqueId, True)
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Shadows Page with the application page type so that GetResourceValue, Encrypt, the transaction
  ''' calls and ErrorOnPage are available. The cast throws if the control sits on a page of another
  ''' type.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
    Get
      Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
    End Get
  End Property


End Class
End Namespace
