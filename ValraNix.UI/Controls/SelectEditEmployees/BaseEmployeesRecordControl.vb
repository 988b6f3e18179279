' Shows one Employees record at a time from a filtered, sorted result set and lets the user edit,
' save or delete it, with a country list filter, a text search with autocompletion and a hire-date
' range. On the first request Control_Init restores filter, sort and page values from session.
' Control_Load wires the events and copies the current filter values to the _Ajax session keys.
' The button handlers only set the DataChanged or ResetData flags. Control_PreRender then runs
' LoadData and DataBind inside a transaction, and DataBind refreshes two child table controls.
' Saving goes through SaveData, which reloads the record and then lets the GetX methods parse each
' field back into it.
#Region "Imports statements"

Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
#End Region


Namespace Controls.SelectEditEmployees

#Region "Section 1: Do not modify this section."

''' <summary>
''' Holds the per-request state (DataSource, DataChanged, ResetData, paging values) in fields.
''' RecordUniqueId, IsNewRecord, PageIndex and the sort order also go into view state, so a postback
''' can find the same record again.
''' </summary>
Public Class BaseEmployeesRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Runs before view state is loaded. On a first request it rebuilds the filter controls
        ''' from session. On every request it sets the sort order and page index from session, and
        ''' LoadViewState then overrides both on a postback.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles MyBase.Init

            ' Setup the filter and events.
            AddHandler Me.CountryFilter.SelectedIndexChanged, AddressOf CountryFilter_SelectedIndexChanged

            ' Control Initializations.
            ' Initialize the table's current sort order.
            If Not Me.Page.IsPostBack Then

                ' Restoring  values from Session for CountryFilter
                Dim filterValue As String = ""
                ' Counts the parts added so far. Each new item is appended at this index, and the
                ' counter picks that item to select.
                Dim iFilterValueCount As Integer = 0
                Dim parts() As String
                If Me.InSession(Me.CountryFilter) Then
                    filterValue = Me.GetFromSession(Me.CountryFilter)
                End If

                If filterValue <> "" Then
                    parts = filterValue.Split(","c)
                    For Each part As String In parts
                        ' SaveControlsToSession writes the list as ",USA,UK", with a leading
                        ' comma. Splitting gives "", "USA", "UK", and only that first empty part
                        ' is skipped, while later empty parts are still added.
                        If iFilterValueCount = 0 AndAlso part.ToString.Equals("") Then
                            Continue For
                        End If
                        Me.CountryFilter.Items.Add(part)
                        ' The item just added sits at index iFilterValueCount, provided the list
                        ' was empty before this loop.
                        Me.CountryFilter.Items(iFilterValueCount).Selected = True
                        iFilterValueCount = iFilterValueCount + 1
                    Next
                    ' Selects every item in the list, including any that were already in the list
                    ' from markup.
                    For Each li As WebControls.ListItem In Me.CountryFilter.Items
                        li.Selected = True
                    Next
                End If
            End If
            ' Restoring  values from Session for EmployeesSearch
            If Not Me.Page.IsPostBack Then
                ' The search text is restored only when session holds a non-empty value, so an
                ' empty saved value leaves the box's markup text unchanged.
                Dim filterValue As String = ""
                If Me.InSession(Me.EmployeesSearch) Then
                    filterValue = Me.GetFromSession(Me.EmployeesSearch)
                End If
                If filterValue <> "" Then
                    Me.EmployeesSearch.Text = filterValue
                End If
            End If
            ' Restoring  values from Session for HireDateFromFilter
            If Not Me.Page.IsPostBack Then
                ' Hire-date bounds are restored as raw text. CreateWhereClause parses them later,
                ' when the query is built.
                Dim filterValue As String = ""
                If Me.InSession(Me.HireDateFromFilter) Then
                    filterValue = Me.GetFromSession(Me.HireDateFromFilter)
                End If
                If filterValue <> "" Then
                    Me.HireDateFromFilter.Text = filterValue
                End If
            End If
            ' Restoring  values from Session for HireDateToFilter
            If Not Me.Page.IsPostBack Then
                Dim filterValue As String = ""
                If Me.InSession(Me.HireDateToFilter) Then
                    filterValue = Me.GetFromSession(Me.HireDateToFilter)
                End If
                If filterValue <> "" Then
                    Me.HireDateToFilter.Text = filterValue
                End If
            End If

            ' When no sort order was saved, a new OrderBy(True, True) is used. On postbacks
            ' LoadViewState replaces it with the value kept in view state.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            ' The saved string, "0" by default, is converted to Integer on assignment, so a
            ' missing key starts on the first record.
            Me.PageIndex = GetFromSession(Me, "Page_Index", "0")

            ' Removes the restored values from session so they are not applied again on a later
            ' first request. ClearControlsFromSession does not remove Order_By, so it is restored
            ' again on the next such request.
            ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Wires the client script and the server event handlers on every request. ASP.NET raises
        ''' postback events after Load, so handlers added here still receive the current postback's
        ''' clicks and changes.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles MyBase.Load

            ' Stores the current filter values and the page path in session before any event runs.
            ' The Ajax overload of CreateWhereClause, used for autocompletion, reads them from
            ' there.
            SaveControlsToSession_Ajax()

            ' Setup javascript for the Control

            Me.EmployeesDeleteButton.Attributes.Add("onClick", "return (confirm('" & CType(Me.Page, BaseApplicationPage).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")

            ' Before each form submit, asks the rich-text Notes editor to update its linked field
            ' by client id, so GetNotes reads the current text from Notes.Value.
            Page.ClientScript.RegisterOnSubmitStatement(Notes.GetType(), "Notes", "FCKUpdateLinkedField('" + Notes.ClientID + "');")

            ' Setup the pagination events.
            AddHandler Me.EmployeesPagination.FirstPage.Click, AddressOf EmployeesPagination_FirstPage_Click

            ' All five pagination buttons only adjust PageIndex, DisplayLastPage or DataChanged.
            ' The record is actually reloaded in Control_PreRender.
            AddHandler Me.EmployeesPagination.LastPage.Click, AddressOf EmployeesPagination_LastPage_Click

            AddHandler Me.EmployeesPagination.NextPage.Click, AddressOf EmployeesPagination_NextPage_Click

            AddHandler Me.EmployeesPagination.PageSizeButton.Click, AddressOf EmployeesPagination_PageSizeButton_Click

            AddHandler Me.EmployeesPagination.PreviousPage.Click, AddressOf EmployeesPagination_PreviousPage_Click

            ' Setup the button events.
            AddHandler Me.EmployeesDeleteButton.Click, AddressOf EmployeesDeleteButton_Click

            AddHandler Me.EmployeesRefreshButton.Click, AddressOf EmployeesRefreshButton_Click

            AddHandler Me.EmployeesResetButton.Click, AddressOf EmployeesResetButton_Click

            AddHandler Me.EmployeesSaveButton.Click, AddressOf EmployeesSaveButton_Click
            ' SubmitHRefOnce receives the localized Txt:SaveRecord text along with the button. The
            ' string is built with doubled quotes, so the text must not itself contain a double
            ' quote.
            Me.EmployeesSaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & CType(Me.Page, BaseApplicationPage).GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")

            ' Filter and search buttons are IThemeButton wrappers, so the handler is attached to
            ' their inner Button rather than to the wrapper.
            AddHandler Me.EmployeesFilterButton.Button.Click, AddressOf EmployeesFilterButton_Click
            AddHandler Me.EmployeesSearchButton.Button.Click, AddressOf EmployeesSearchButton_Click

            ' Setup events for onchange of fields.
            AddHandler ReportsTo.SelectedIndexChanged, AddressOf ReportsTo_SelectedIndexChanged
            ' Both dropdown handlers re-select the posted value and append it as an item when the
            ' rebuilt list lacks it.
            AddHandler TitleOfCourtesy.SelectedIndexChanged, AddressOf TitleOfCourtesy_SelectedIndexChanged


            ' The TextChanged handlers wired below are empty overridable hooks. They exist so a
            ' subclass can react to field edits without rewiring events.
            AddHandler Address.TextChanged, AddressOf Address_TextChanged

            AddHandler BirthDate.TextChanged, AddressOf BirthDate_TextChanged

            AddHandler City.TextChanged, AddressOf City_TextChanged

            AddHandler Country.TextChanged, AddressOf Country_TextChanged

            AddHandler EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged

            AddHandler Extension.TextChanged, AddressOf Extension_TextChanged

            AddHandler FirstName.TextChanged, AddressOf FirstName_TextChanged

            AddHandler HireDate.TextChanged, AddressOf HireDate_TextChanged

            AddHandler HomePhone.TextChanged, AddressOf HomePhone_TextChanged

            AddHandler LastName.TextChanged, AddressOf LastName_TextChanged


            AddHandler Password.TextChanged, AddressOf Password_TextChanged

            AddHandler PostalCode.TextChanged, AddressOf PostalCode_TextChanged

            AddHandler Region.TextChanged, AddressOf Region_TextChanged


            AddHandler Title.TextChanged, AddressOf Title_TextChanged

        End Sub

        ''' <summary>
        ''' Picks the record to show. The where clause is counted to get TotalPages, the matching
        ''' records are fetched in one batch in CurrentSortOrder, and the one at PageIndex is
        ''' reloaded by its ID as DataSource.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Dim wc As WhereClause
            wc = CreateWhereClause()

            ' The panel is made visible first and hidden again on either empty path below, so a
            ' record that becomes available on a later request shows the panel again.
            Dim pnl As WebControls.Panel = Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordControlPanel")
            If pnl IsNot Nothing Then pnl.Visible = True

            ' When there is no clause, or the clause says it should not run, DataSource becomes an
            ' unsaved empty record rather than Nothing. DataBind therefore still runs and shows
            ' column defaults.
            If wc Is Nothing OrElse wc.RunQuery = False Then
                ' Initialize an empty instance of the Business Object Class.
                Me.DataSource = New ValraNix.Business.EmployeesRecord()

                If pnl IsNot Nothing Then pnl.Visible = False

                Return
            End If

            ' Each page shows one record, so the page count equals the number of matching records.
            Me.TotalPages = BaseEmployeesTable.GetRecordCount(wc)

            ' Set by the LastPage button. With 7 matches, PageIndex becomes 6.
            If Me.DisplayLastPage Then
                Me.PageIndex = Me.TotalPages - 1
            End If

            Dim sortOrder As OrderBy = CreateOrderBy()

            ' Fetches the first batch from MIN_PAGE_NUMBER with MAX_BATCH_SIZE records. PageIndex
            ' selects a record within this batch, not a database page.
            Dim recs() As ValraNix.Business.EmployeesRecord = ValraNix.Business.BaseEmployeesTable.GetRecords(wc, sortOrder, _
                BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)

            ' No matches: the index goes back to 0 and RecordUniqueId is cleared, so GetRecord and
            ' Delete do not act on a stale record.
            If recs.Length = 0 Then
                Me.PageIndex = 0
                Me.DataSource = New ValraNix.Business.EmployeesRecord()
                Me.RecordUniqueId = Nothing

                If pnl IsNot Nothing Then pnl.Visible = False

                Return
            End If

            ' Keeps the index inside the batch. With 3 records, an index of 7 becomes 2 and an
            ' index of -1 becomes 0. NextPage relies on this, since it increments without an upper
            ' bound.
            If Me.PageIndex >= recs.Length Then
                Me.PageIndex = recs.Length - 1
            ElseIf Me.PageIndex < 0 Then
                Me.PageIndex = 0
            End If
            ' Fetches the chosen record again by its XML key instead of using the batch copy. The
            ' True argument is passed to GetRecord unchanged.
            Me.DataSource = BaseEmployeesTable.GetRecord(recs(Me.PageIndex).GetID.ToXmlString, True)
        End Sub

        ''' <summary>
        ''' Pushes DataSource into the controls and then refreshes the two child table controls. It
        ''' is called from Control_PreRender after LoadData, and returns right after the base
        ''' DataBind when LoadData left DataSource as Nothing.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the database record.
            ' Before binding the data, you can override this function and initialize 
            ' any control that has not been data bound here. 
            ' After binding, you can override the function and reset any values that are important to you. 
            ' Calls the parent DataBind to invoke DataBinding event.
            MyBase.DataBind()
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then Return

            ' The pagination buttons and labels use PageIndex and TotalPages as LoadData left
            ' them.
            BindPaginationControls()

            ' Call the Set methods for each controls on the panel 
            SetAddress()
            SetAddressLabel()
            SetBirthDate()
            SetBirthDateLabel()
            SetCity()
            SetCityLabel()
            SetCountry()
            ' Rebuilds the country list from the database, so the items added in Control_Init are
            ' replaced here.
            SetCountryFilter()
            SetCountryLabel()
            SetCountryLabel2()
            SetEmailAddress()
            SetEmailAddressLabel()
            SetEmployeesSearch()
            SetExtension()
            SetExtensionLabel()
            SetFirstName()
            SetFirstNameLabel()
            SetHireDate()
            SetHireDateLabel()
            SetHireDateLabel2()
            SetHomePhone()
            SetHomePhoneLabel()
            SetLastName()
            SetLastNameLabel1()
            SetNotes()
            SetNotesLabel()
            SetPassword()
            SetPasswordLabel()
            SetPhotoImage()
            SetPhotoLabel()
            SetPostalCode()
            SetPostalCodeLabel()
            SetRegion()
            SetRegionLabel()
            SetReportsTo()
            SetReportsToLabel1()
            SetTitle()
            SetTitleLabel()
            SetTitleOfCourtesy()
            SetTitleOfCourtesyLabel()

            ' Set IsNewRecord property for the panel
            IsNewRecord = True
            ' IsCreated separates a stored record from the empty record LoadData creates.
            ' RecordUniqueId is refreshed only for stored records, and Delete and GetRecord rely
            ' on it.
            If DataSource.IsCreated Then
                IsNewRecord = False
                RecordUniqueId = DataSource.GetID.ToXmlString()
            End If


            Dim tableControl As EmployeesTableControl

            Dim isParentControlAnUpdatePanel As Boolean = False

            ' The child grid is found by ID anywhere on the page and is reloaded and rebound on
            ' every DataBind of this control.
            tableControl = Me.Page.FindControlRecursively("EmployeesTableControl")
            ' Because the flag is set to False just above, only a page refresh resets the child's
            ' filters and paging before it reloads.
            If isParentControlAnUpdatePanel OrElse Me.Page.IsPageRefresh Then
                tableControl.ResetControl()
            End If
            tableControl.LoadData()
            tableControl.DataBind()


            Dim ordersControl As OrdersTableControl1

            Dim isParentControlAnUpdatePanel1 As Boolean = False

            ' The orders grid is found by its ID OrdersTableControl1 and follows the same reset,
            ' load and bind order as the employees grid.
            ordersControl = Me.Page.FindControlRecursively("OrdersTableControl1")
            If isParentControlAnUpdatePanel1 OrElse Me.Page.IsPageRefresh Then
                ordersControl.ResetControl()
            End If
            ordersControl.LoadData()
            ordersControl.DataBind()

        End Sub

        ''' <summary>
        ''' Each text setter below follows the same rule: a value stored on the record is shown with
        ''' the column's formatting, otherwise the column default is formatted and shown.
        ''' </summary>
        Public Overridable Sub SetAddress()
            If DataSource IsNot Nothing AndAlso DataSource.AddressSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.Address)
                Address.Text = formattedValue
                Return
            End If
            Address.Text = EmployeesTable.Address.Format(EmployeesTable.Address.DefaultValue)
        End Sub
        Public Overridable Sub SetBirthDate()
            ' Attaches a key-up script that receives the current culture's short date pattern.
            ' Single quotes are removed so the pattern fits inside the quoted script argument, and
            ' it is lowercased, for example "M/d/yyyy" becomes "m/d/yyyy".
            BirthDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
            If DataSource IsNot Nothing AndAlso DataSource.BirthDateSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.BirthDate)
                BirthDate.Text = formattedValue
                Return
            End If
            BirthDate.Text = EmployeesTable.BirthDate.Format(EmployeesTable.BirthDate.DefaultValue)
        End Sub
        Public Overridable Sub SetCity()
            If DataSource IsNot Nothing AndAlso DataSource.CitySpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.City)
                City.Text = formattedValue
                Return
            End If
            City.Text = EmployeesTable.City.Format(EmployeesTable.City.DefaultValue)
        End Sub
        Public Overridable Sub SetCountry()
            If DataSource IsNot Nothing AndAlso DataSource.CountrySpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.Country)
                Country.Text = formattedValue
                Return
            End If
            Country.Text = EmployeesTable.Country.Format(EmployeesTable.Country.DefaultValue)
        End Sub
        Public Overridable Sub SetEmailAddress()
            If DataSource IsNot Nothing AndAlso DataSource.EmailAddressSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.EmailAddress)
                EmailAddress.Text = formattedValue
                Return
            End If
            EmailAddress.Text = EmployeesTable.EmailAddress.Format(EmployeesTable.EmailAddress.DefaultValue)
        End Sub
        Public Overridable Sub SetExtension()
            If DataSource IsNot Nothing AndAlso DataSource.ExtensionSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.Extension)
                Extension.Text = formattedValue
                Return
            End If
            Extension.Text = EmployeesTable.Extension.Format(EmployeesTable.Extension.DefaultValue)
        End Sub
        Public Overridable Sub SetFirstName()
            If DataSource IsNot Nothing AndAlso DataSource.FirstNameSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.FirstName)
                FirstName.Text = formattedValue
                Return
            End If
            FirstName.Text = EmployeesTable.FirstName.Format(EmployeesTable.FirstName.DefaultValue)
        End Sub
        Public Overridable Sub SetHireDate()
            HireDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
            If DataSource IsNot Nothing AndAlso DataSource.HireDateSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.HireDate)
                HireDate.Text = formattedValue
                Return
            End If
            HireDate.Text = EmployeesTable.HireDate.Format(EmployeesTable.HireDate.DefaultValue)
        End Sub
        Public Overridable Sub SetHomePhone()
            If DataSource IsNot Nothing AndAlso DataSource.HomePhoneSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.HomePhone)
                HomePhone.Text = formattedValue
                Return
            End If
            HomePhone.Text = EmployeesTable.HomePhone.Format(EmployeesTable.HomePhone.DefaultValue)
        End Sub
        Public Overridable Sub SetLastName()
            If DataSource IsNot Nothing AndAlso DataSource.LastNameSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.LastName)
                LastName.Text = formattedValue
                Return
            End If
            LastName.Text = EmployeesTable.LastName.Format(EmployeesTable.LastName.DefaultValue)
        End Sub
        ''' <summary>
        ''' The editor's language follows the current UI culture on both branches, so the language
        ''' is set whether or not Notes has a value.
        ''' </summary>
        Public Overridable Sub SetNotes()
            If DataSource IsNot Nothing AndAlso DataSource.NotesSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.Notes)
                Notes.Value = formattedValue
                Notes.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
                Return
            End If
            Notes.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
            Notes.Value = EmployeesTable.Notes.Format(EmployeesTable.Notes.DefaultValue)
        End Sub
        Public Overridable Sub SetPassword()
            ' A stored password is never written back to the page; the box is cleared instead.
            ' GetPassword treats an empty box as keeping the stored value.
            If DataSource IsNot Nothing AndAlso DataSource.PasswordSpecified Then
                Password.Text = ""
                Return
            End If
            Password.Text = EmployeesTable.Password.Format(EmployeesTable.Password.DefaultValue)
        End Sub
        ''' <summary>
        ''' The image is only visible when the record has a photo. Otherwise it is hidden and no
        ''' script is attached.
        ''' </summary>
        Public Overridable Sub SetPhotoImage()
            If DataSource IsNot Nothing AndAlso DataSource.PhotoSpecified Then
                PhotoImage.Attributes.Add("onclick", "gPersist=true;")
                PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                ' On hover, a popup is scheduled that calls the GetImage page method with the
                ' table name, the URL-encoded record ID and the column name, each passed through
                ' the page's Encrypt. The nested escaped quotes must stay balanced for the script
                ' to parse.
                PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & CType(Me.Page, BaseApplicationPage).Encrypt("Employees") & "\"", \""" & CType(Me.Page, BaseApplicationPage).Encrypt(HttpUtility.UrlEncode(DataSource.GetID.ToString())) & "\"", \""" & CType(Me.Page, BaseApplicationPage).Encrypt("Photo") & "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
                ' The thumbnail URL is built by the record from the same encrypted table, column
                ' and key values as the popup.
                PhotoImage.ImageUrl = DataSource.FormatImageUrl(EmployeesTable.Photo, CType(Me.Page, BaseApplicationPage).Encrypt("Employees"), CType(Me.Page, BaseApplicationPage).Encrypt("Photo"), CType(Me.Page, BaseApplicationPage).Encrypt(DataSource.GetID.ToXmlString()), 50)
                PhotoImage.Visible = True
            Else
                PhotoImage.Visible = False
            End If
        End Sub
        Public Overridable Sub SetPostalCode()
            If DataSource IsNot Nothing AndAlso DataSource.PostalCodeSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.PostalCode)
                PostalCode.Text = formattedValue
                Return
            End If
            PostalCode.Text = EmployeesTable.PostalCode.Format(EmployeesTable.PostalCode.DefaultValue)
        End Sub
        Public Overridable Sub SetRegion()
            If DataSource IsNot Nothing AndAlso DataSource.RegionSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.Region)
                Region.Text = formattedValue
                Return
            End If
            Region.Text = EmployeesTable.Region.Format(EmployeesTable.Region.DefaultValue)
        End Sub
        ''' <summary>
        ''' Three cases: a stored ReportsTo value is selected; a stored record without one gets no
        ''' selection; an unsaved record gets the column default. Each case loads at most 100
        ''' employees.
        ''' </summary>
        Public Overridable Sub SetReportsTo()
            If (DataSource IsNot Nothing) AndAlso DataSource.ReportsToSpecified Then
                PopulateReportsToDropDownList(DataSource.ReportsTo.ToString(), 100)
                Return
            ElseIf (DataSource IsNot Nothing) AndAlso DataSource.IsCreated Then
                PopulateReportsToDropDownList(Nothing, 100)
                Return
            End If
            PopulateReportsToDropDownList(EmployeesTable.ReportsTo.DefaultValue, 100)
        End Sub
        Public Overridable Sub SetTitle()
            If DataSource IsNot Nothing AndAlso DataSource.TitleSpecified Then
                Dim formattedValue As String = DataSource.Format(EmployeesTable.Title)
                Title.Text = formattedValue
                Return
            End If
            Title.Text = EmployeesTable.Title.Format(EmployeesTable.Title.DefaultValue)
        End Sub
        ''' <summary>
        ''' Follows the same three cases as SetReportsTo, but the choices come from a fixed list
        ''' rather than a query.
        ''' </summary>
        Public Overridable Sub SetTitleOfCourtesy()
            If (DataSource IsNot Nothing) AndAlso DataSource.TitleOfCourtesySpecified Then
                PopulateTitleOfCourtesyDropDownList(DataSource.TitleOfCourtesy, 100)
                Return
            ElseIf (DataSource IsNot Nothing) AndAlso DataSource.IsCreated Then
                PopulateTitleOfCourtesyDropDownList(Nothing, 100)
                Return
            End If
            PopulateTitleOfCourtesyDropDownList(EmployeesTable.TitleOfCourtesy.DefaultValue, 100)
        End Sub

        ''' <summary>
        ''' The label setters are empty overridable hooks. DataBind calls each one so a subclass can
        ''' set label text without changing the binding order.
        ''' </summary>
        Public Overridable Sub SetAddressLabel()
        End Sub
        Public Overridable Sub SetBirthDateLabel()
        End Sub
        Public Overridable Sub SetCityLabel()
        End Sub
        Public Overridable Sub SetCountryLabel()
        End Sub
        Public Overridable Sub SetCountryLabel2()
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
        Public Overridable Sub SetReportsToLabel1()
        End Sub
        Public Overridable Sub SetTitleLabel()
        End Sub
        Public Overridable Sub SetTitleOfCourtesyLabel()
        End Sub

        ''' <summary>
        ''' Clears every filter, forgets the current record and returns to the first record.
        ''' DataBind calls this on child controls when the page is refreshed.
        ''' </summary>
        Public Overridable Sub ResetControl()

            CountryFilter.ClearSelection()
            EmployeesSearch.Text = ""
            Me.HireDateFromFilter.Text = ""
            Me.HireDateToFilter.Text = ""
            Me.RecordUniqueId = Nothing
            Me.PageIndex = 0
        End Sub
        ''' <summary>
        ''' Evaluates a formula against the given record, or against DataSource when none is passed.
        ''' A format string is applied only when one is passed.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim f As New FormulaEvaluator
            If dataSourceForEvaluate Is Nothing Then
                f.DataSource = DataSource
            Else
                f.DataSource = dataSourceForEvaluate
            End If
            f.CallingControl = Me

            Dim result As Object = f.Evaluate(formula)

            ' A formula that yields Nothing renders as an empty string, not as an error.
            If result Is Nothing Then Return ""
            If format IsNot Nothing Then
                Return BaseFormulaUtils.Format(result, format)
            End If
            Return result.ToString()
        End Function
        ''' <summary>
        ''' Called on each PreRender. It registers the Save button as a full postback trigger with
        ''' the page, found by ID inside this control.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            Me.Page.RegisterPostBackTrigger(Utils.MiscUtils.FindControlRecursively(Me, "EmployeesSaveButton"))
        End Sub

        ''' <summary>
        ''' Enables buttons from PageIndex and TotalPages. For example, with 5 records and index 4,
        ''' First and Previous are on, Next and Last are off, and the labels read 5 of 5.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()

            ' Setup the pagination controls.

            ' Bind the buttons for EmployeesTableControl pagination.

            Me.EmployeesPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            Me.EmployeesPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            ' With no records TotalPages - 1 is -1, so the equality test alone would leave Last
            ' and Next enabled. They are switched off explicitly instead.
            If Me.TotalPages = 0 Then
                Me.EmployeesPagination.LastPage.Enabled = False
            End If

            Me.EmployeesPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.EmployeesPagination.NextPage.Enabled = False
            End If
            Me.EmployeesPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

            ' Bind the pagination labels.

            If Me.TotalPages > 0 Then
                ' The label is one-based, so an index of 2 shows "3". With no records it shows "0
                ' of 0" rather than "1 of 0".
                Me.EmployeesPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.EmployeesPagination.CurrentPage.Text = "0"
            End If
            Me.EmployeesPagination.TotalPages.Text = Me.TotalPages.ToString()
        End Sub

        ''' <summary>
        ''' Writes the edited fields back to the current record and then saves both child grids. It
        ''' runs inside the transaction started by EmployeesSaveButton_Click.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' You can user Me.DataSource to reference the record.
            ' This method should be called within a transaction (if required).
            LoadData()
            ' LoadData hides the panel when nothing matches, and in that case there is no record
            ' to save.
            Dim pnl As WebControls.Panel = Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordControlPanel")
            If Not IsNothing(pnl) AndAlso pnl.Visible = False Then Return
            If IsNothing(Me.DataSource) Then Return

            ' Validate is an empty hook here, so by default nothing checks the values before they
            ' are parsed.
            Validate()
            GetUIData()
            ' The database is written only when parsing changed at least one value. Saving an
            ' unchanged form costs no update.
            If DataSource.IsAnyValueChanged Then
                DataSource.Save()
            End If

            ' These flags make Control_PreRender reload and rebind the record, so the page shows
            ' the stored values after the save.
            Me.DataChanged = True
            Me.ResetData = True

            Dim tableControl As EmployeesTableControl
            tableControl = MiscUtils.FindControlRecursively(Me.Page, "EmployeesTableControl")
            ' The child grids are saved after this record, inside the same transaction, so a
            ' failure in either rolls back this record's save as well.
            tableControl.SaveData()

            Dim ordersControl As OrdersTableControl1
            ordersControl = MiscUtils.FindControlRecursively(Me.Page, "OrdersTableControl1")
            ordersControl.SaveData()

        End Sub

        ''' <summary>
        ''' Copies every editable control into DataSource in a fixed order. DataSource must already
        ''' be set, which SaveData ensures by calling LoadData first.
        ''' </summary>
        Public Overridable Sub GetUIData()
            GetAddress()
            GetBirthDate()
            GetCity()
            GetCountry()
            GetEmailAddress()
            GetExtension()
            GetFirstName()
            GetHireDate()
            GetHomePhone()
            GetLastName()
            GetNotes()
            GetPassword()
            GetPhoto()
            GetPostalCode()
            GetRegion()
            GetReportsTo()
            GetTitle()
            GetTitleOfCourtesy()
        End Sub
        ''' <summary>
        ''' Each plain getter parses the control's text into its column. The record decides whether
        ''' the value differs from the stored one.
        ''' </summary>
        Public Overridable Sub GetAddress()

            DataSource.Parse(Address.Text, EmployeesTable.Address)

        End Sub
        Public Overridable Sub GetBirthDate()

            DataSource.Parse(BirthDate.Text, EmployeesTable.BirthDate)

        End Sub
        Public Overridable Sub GetCity()

            DataSource.Parse(City.Text, EmployeesTable.City)

        End Sub
        Public Overridable Sub GetCountry()

            DataSource.Parse(Country.Text, EmployeesTable.Country)

        End Sub
        Public Overridable Sub GetEmailAddress()

            DataSource.Parse(EmailAddress.Text, EmployeesTable.EmailAddress)

        End Sub
        Public Overridable Sub GetExtension()

            DataSource.Parse(Extension.Text, EmployeesTable.Extension)

        End Sub
        Public Overridable Sub GetFirstName()

            DataSource.Parse(FirstName.Text, EmployeesTable.FirstName)

        End Sub
        Public Overridable Sub GetHireDate()

            DataSource.Parse(HireDate.Text, EmployeesTable.HireDate)

        End Sub
        Public Overridable Sub GetHomePhone()

            DataSource.Parse(HomePhone.Text, EmployeesTable.HomePhone)

        End Sub
        Public Overridable Sub GetLastName()

            DataSource.Parse(LastName.Text, EmployeesTable.LastName)

        End Sub
        Public Overridable Sub GetNotes()

            ' Reads the editor's Value, which the submit script registered in Control_Load brings
            ' up to date before posting.
            DataSource.Parse(Notes.Value, EmployeesTable.Notes)

        End Sub
        Public Overridable Sub GetPassword()
            ' An empty box keeps the old password when the box is in password mode or a password
            ' is already stored, because SetPassword always renders the box empty in that case.
            If Password.Text.Trim() = "" AndAlso (Password.TextMode = TextBoxMode.Password OrElse DataSource.PasswordSpecified) Then Return
            Dim formattedValue As String = DataSource.Format(EmployeesTable.Password)
            ' Text equal to the stored value's formatted form is not parsed again, so the record
            ' is not marked as changed.
            If Password.Text.Trim() = formattedValue Then Return
            DataSource.Parse(Password.Text, EmployeesTable.Password)
        End Sub
        Public Overridable Sub GetPhoto()
            ' With no uploaded file, or a file with no name or no bytes, the stored photo is left
            ' unchanged.
            If Me.Photo.PostedFile Is Nothing OrElse Me.Photo.PostedFile.FileName.Length = 0 OrElse Me.Photo.PostedFile.ContentLength = 0 Then Return

            DataSource.Parse(BaseClasses.Utils.MiscUtils.GetFileContent(Me.Photo.PostedFile), EmployeesTable.Photo)
        End Sub
        Public Overridable Sub GetPostalCode()

            DataSource.Parse(PostalCode.Text, EmployeesTable.PostalCode)

        End Sub
        Public Overridable Sub GetRegion()

            DataSource.Parse(Region.Text, EmployeesTable.Region)

        End Sub
        Public Overridable Sub GetReportsTo()

            ' Reads the value posted for the dropdown rather than its server-side selection.
            ' DataBind rebuilds the list, so the two can differ.
            DataSource.Parse(Utils.MiscUtils.GetValueSelectedPageRequest(ReportsTo), EmployeesTable.ReportsTo)

        End Sub
        Public Overridable Sub GetTitle()

            DataSource.Parse(Title.Text, EmployeesTable.Title)

        End Sub
        Public Overridable Sub GetTitleOfCourtesy()

            DataSource.Parse(Utils.MiscUtils.GetValueSelectedPageRequest(TitleOfCourtesy), EmployeesTable.TitleOfCourtesy)

        End Sub


        ''' <summary>
        ''' Returns the sort order restored from session or view state. Clicks on this control never
        ''' change it.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            Return CurrentSortOrder
        End Function

        ''' <summary>
        ''' Builds the filter for LoadData from the filter controls on this page. It ANDs together
        ''' the selected countries, the search text and the hire-date bounds. Only when no filter is
        ''' set anywhere does it fall back to the Employees query string key.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            ' Clears any filter left on the shared table instance, so it cannot add conditions to
            ' this query.
            EmployeesTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' CreateWhereClause() Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            ' 4. Focus on the row user selected from a grid.
            ' You can modify the logic of creating where clause.

            Dim iCountryFilter_Index As Integer = 0

            ' iCountryFilter_Index counts the items selected before the placeholders are removed.
            ' The limit check further down uses that count.
            If Utils.MiscUtils.IsValueSelected(CountryFilter) Then
                Dim iCountryFilter_Count As Integer = 0
                For Each li As WebControls.ListItem In CountryFilter.Items
                    If li.Selected Then
                        iCountryFilter_Count += 1
                        iCountryFilter_Index += 1
                    End If
                Next li
                Dim filter As WhereClause = New WhereClause()
                For Each li As WebControls.ListItem In CountryFilter.Items
                    If li.Selected Then
                        ' "All" or "Please select" is dropped only when something else is also
                        ' selected. For example, selecting All and two countries filters on the
                        ' two countries.
                        If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
                            If iCountryFilter_Count > 1 Then
                                li.Selected = False
                            End If
                        End If
                    End If
                    If li.Selected Then
                        ' Selected countries are ORed together and the group is ANDed into the
                        ' clause, so a record matches if its Country equals any of them.
                        filter.iOR(EmployeesTable.Country, BaseFilter.ComparisonOperator.EQUAL_TO, li.Value, False)
                    End If
                Next
                wc.iAND(filter)
            End If

            '   Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            ' 4. Focus on the row user selected from a grid.

            If Utils.MiscUtils.IsValueSelected(EmployeesSearch) Then
                ' Suggestions from FormatSuggestions can start or end with "...". Choosing one
                ' puts that text in the box, so the marks are removed, and the trimmed text is
                ' written back to the control.
                If EmployeesSearch.Text.StartsWith("...") Then
                    EmployeesSearch.Text = EmployeesSearch.Text.Substring(3, EmployeesSearch.Text.Length - 3)
                End If
                If EmployeesSearch.Text.EndsWith("...") Then
                    EmployeesSearch.Text = EmployeesSearch.Text.Substring(0, EmployeesSearch.Text.Length - 3)
                End If

                Dim tmpValue As String = Utils.MiscUtils.GetSelectedValue(EmployeesSearch, Me.GetFromSession(EmployeesSearch))
                If Utils.MiscUtils.IsValueSelected(EmployeesSearch) Then
                    Dim wcEmployeesSearch As WhereClause = New WhereClause()
                    ' The text is matched with CONTAINS against LastName, EmailAddress, PostalCode
                    ' and ReportsTo, ORed together. A record matching any of the four columns
                    ' passes.
                    wcEmployeesSearch.iOR(EmployeesTable.LastName, BaseFilter.ComparisonOperator.CONTAINS, Utils.MiscUtils.GetSelectedValue(EmployeesSearch, Me.GetFromSession(EmployeesSearch)), True)
                    wcEmployeesSearch.iOR(EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.CONTAINS, Utils.MiscUtils.GetSelectedValue(EmployeesSearch, Me.GetFromSession(EmployeesSearch)), True)
                    wcEmployeesSearch.iOR(EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.CONTAINS, Utils.MiscUtils.GetSelectedValue(EmployeesSearch, Me.GetFromSession(EmployeesSearch)), True)
                    wcEmployeesSearch.iOR(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.CONTAINS, Utils.MiscUtils.GetSelectedValue(EmployeesSearch, Me.GetFromSession(EmployeesSearch)), True)

                    wc.iAND(wcEmployeesSearch)
                End If
            End If

            If Utils.MiscUtils.IsValueSelected(Me.HireDateFromFilter) Then
                Dim stringBetween As String = Utils.MiscUtils.GetSelectedValue(Me.HireDateFromFilter, "")

                ' The From bound is parsed and moved to the start of its day, so a record hired at
                ' any time that day still matches.
                Dim dateBetween As Date = BaseClasses.Data.DateParser.ParseDate(stringBetween, "G")
                stringBetween = dateBetween.ToShortDateString & " 00:00:00"

                wc.iAND(EmployeesTable.HireDate, BaseFilter.ComparisonOperator.GREATER_THAN_EQUALS, stringBetween, False)
            End If

            If Utils.MiscUtils.IsValueSelected(Me.HireDateToFilter) Then
                Dim stringBetween As String = Utils.MiscUtils.GetSelectedValue(Me.HireDateToFilter, "")

                Dim dateBetween As Date = BaseClasses.Data.DateParser.ParseDate(stringBetween, "G")
                ' The To bound is moved to 23:59:59, so using the same day for both bounds covers
                ' that whole day.
                stringBetween = dateBetween.ToShortDateString & " 23:59:59"

                wc.iAND(EmployeesTable.HireDate, BaseFilter.ComparisonOperator.LESS_THAN_EQUALS, stringBetween, False)
            End If

            ' Throws once more than 50 countries are selected, with the count and limit put into
            ' the resource message. Control_PreRender catches it and shows it as an alert.
            If iCountryFilter_Index > 50 Then
                Dim SelectedValueStringFormat = Me.Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix")
                SelectedValueStringFormat = SelectedValueStringFormat.Replace("{Limit}", "50").Replace("{SelectedCount}", iCountryFilter_Index.ToString())
                Throw New Exception(SelectedValueStringFormat)
            End If
            ' A filter counts as used when its control has a value or session still holds one. Any
            ' such filter makes the query-string key below be ignored.
            Dim searchPerformed As Boolean = False
            If Utils.MiscUtils.IsValueSelected(Me.CountryFilter) OrElse Me.InSession(Me.CountryFilter) Then
                searchPerformed = True
            End If

            If Utils.MiscUtils.IsValueSelected(Me.EmployeesSearch) OrElse Me.InSession(Me.EmployeesSearch) Then
                searchPerformed = True
            End If

            If Utils.MiscUtils.IsValueSelected(Me.HireDateFromFilter) OrElse Me.InSession(Me.HireDateFromFilter) Then
                searchPerformed = True
            End If

            If Utils.MiscUtils.IsValueSelected(Me.HireDateToFilter) OrElse Me.InSession(Me.HireDateToFilter) Then
                searchPerformed = True
            End If
            If searchPerformed Then
                Return wc
            End If

            ' Add the QueryString filter.
            Dim str_EmployeeID As String = Me.Page.Request.QueryString("Employees")
            ' With no filters, the Employees query-string value limits the query to one employee.
            ' It is also stored in session, where the Ajax overload of CreateWhereClause reads it.
            If str_EmployeeID IsNot Nothing AndAlso str_EmployeeID.Trim <> "" Then
                System.Web.HttpContext.Current.Session("QueryString in SelectEditEmployees") = str_EmployeeID
                ' The key can arrive as an XML key, from which the EmployeeID column value is
                ' taken, or as a bare ID compared directly.
                If BaseClasses.Data.KeyValue.IsXmlKey(str_EmployeeID) Then
                    Dim pkVal As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(str_EmployeeID)
                    wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EQUAL_TO, pkVal.GetColumnValue(EmployeesTable.EmployeeID).ToString())
                Else
                    wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EQUAL_TO, str_EmployeeID)
                End If
                Return wc
            Else
                Return wc
            End If
        End Function

        ''' <summary>
        ''' Builds the filter for autocompletion calls, which do not come with a posted page. The
        ''' country and hire-date values are read from session keys made of the session id, the page
        ''' path stored as AppRelativeVirtualPath and the same _Ajax names that
        ''' SaveControlsToSession_Ajax passes to SaveToSession.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            EmployeesTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            ' 4. Focus on the row user selected from a grid.


            Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")

            Dim CountryFilterText As String = HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "CountryFilter_Ajax")
            ' The session value has the same ",A,B" form that SaveControlsToSession_Ajax writes,
            ' with a leading comma.
            If Utils.MiscUtils.IsValueSelected(CountryFilterText) AndAlso Not IsNothing(CountryFilterText) Then
                Dim CountryFilterValues() As String = CountryFilterText.Split(","c)
                Dim iCountryFilterValueCount As Integer = 0

                Dim filterCountry As WhereClause = New WhereClause()
                For Each CountryFilterValue As String In CountryFilterValues
                    ' Only the empty part produced by the leading comma is skipped. The countries
                    ' are then ORed together, as in the postback overload.
                    If iCountryFilterValueCount = 0 AndAlso CountryFilterValue.ToString.Equals("") Then
                        Continue For
                    End If
                    filterCountry.iOR(EmployeesTable.Country, BaseFilter.ComparisonOperator.EQUAL_TO, CountryFilterValue, False)
                    iCountryFilterValueCount = iCountryFilterValueCount + 1
                Next
                wc.iAND(filterCountry)
            End If


            '   Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            ' 4. Focus on the row user selected from a grid.


            If Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "EmployeesSearch" Then
                ' Search conditions are added only when the call names EmployeesSearch as its
                ' source. Any other source gets country, date and query-string conditions only.
                Dim tmpSearchText As String = searchText
                If searchText.StartsWith("...") Then
                    tmpSearchText = searchText.Substring(3, searchText.Length - 3)
                End If
                If tmpSearchText.EndsWith("...") Then
                    tmpSearchText = tmpSearchText.Substring(0, tmpSearchText.Length - 3)
                End If
                ' The text is trimmed after the ellipsis marks are removed, so "... smi" becomes
                ' "smi".
                tmpSearchText = tmpSearchText.Trim()
                If Utils.MiscUtils.IsValueSelected(tmpSearchText) Then
                    Dim wcEmployeesSearch As WhereClause = New WhereClause()
                    ' In word mode, each column matches when it begins with the text or contains a
                    ' separator followed by the text. For example, "smi" matches "Smith" and
                    ' "Anne-Smith", but not "Asmith".
                    If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                        wcEmployeesSearch.iOR(EmployeesTable.LastName, BaseFilter.ComparisonOperator.BEGINS_WITH, tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.LastName, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators & tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.BEGINS_WITH, tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators & tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.BEGINS_WITH, tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators & tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.BEGINS_WITH, tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators & tmpSearchText, True)
                    Else
                        ' In any other mode, a plain substring match on the four columns is used.
                        wcEmployeesSearch.iOR(EmployeesTable.LastName, BaseFilter.ComparisonOperator.CONTAINS, tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.EmailAddress, BaseFilter.ComparisonOperator.CONTAINS, tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.PostalCode, BaseFilter.ComparisonOperator.CONTAINS, tmpSearchText, True)
                        wcEmployeesSearch.iOR(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.CONTAINS, tmpSearchText, True)
                    End If
                    wc.iAND(wcEmployeesSearch)
                End If
            End If

            ' The hire-date bounds use the same start-of-day and end-of-day padding as the
            ' postback overload.
            Dim HireDateFromFilterText As String = HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "HireDateFromFilter_Ajax")
            If Utils.MiscUtils.IsValueSelected(HireDateFromFilterText) Then
                Dim stringBetween As String = HireDateFromFilterText

                Dim dateBetween As Date = BaseClasses.Data.DateParser.ParseDate(stringBetween, "G")
                stringBetween = dateBetween.ToShortDateString & " 00:00:00"

                wc.iAND(EmployeesTable.HireDate, BaseFilter.ComparisonOperator.GREATER_THAN_EQUALS, stringBetween, False)

            End If


            Dim HireDateToFilterText As String = HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "HireDateToFilter_Ajax")
            If Utils.MiscUtils.IsValueSelected(HireDateToFilterText) Then
                Dim stringBetween As String = HireDateToFilterText

                Dim dateBetween As Date = BaseClasses.Data.DateParser.ParseDate(stringBetween, "G")
                stringBetween = dateBetween.ToShortDateString & " 23:59:59"

                wc.iAND(EmployeesTable.HireDate, BaseFilter.ComparisonOperator.LESS_THAN_EQUALS, stringBetween, False)

            End If


            ' Add the QueryString filter.
            Dim str_QS_EmployeeID As String = DirectCast(HttpContext.Current.Session("QueryString in SelectEditEmployees"), String)
            ' The query-string key comes from session, stored there by the postback overload the
            ' last time the page ran without filters.
            If str_QS_EmployeeID IsNot Nothing AndAlso str_QS_EmployeeID.Trim <> "" Then
                If BaseClasses.Data.KeyValue.IsXmlKey(str_QS_EmployeeID) Then
                    Dim pkVal As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(str_QS_EmployeeID)
                    wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EQUAL_TO, pkVal.GetColumnValue(EmployeesTable.EmployeeID).ToString())
                Else
                    wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EQUAL_TO, str_QS_EmployeeID)
                End If
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Returns up to count suggestion strings for the search box, taken from matching records.
        ''' Each record adds at most one suggestion, from the first of LastName, EmailAddress,
        ''' PostalCode and ReportsTo that produces a new entry.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_EmployeesSearch(ByVal prefixText As String, ByVal count As Integer) As String()

            Dim filteredValues As ArrayList = New ArrayList()

            Dim values As ArrayList = New ArrayList()
            Dim curCount As Integer = 0
            Dim wc As WhereClause
            ' The SQL side uses the word-start mode with the separator pattern "[!a-zA-Z0-9]".
            ' FormatSuggestions then uses the regex class "[^a-zA-Z0-9]" for the same role.
            wc = CreateWhereClause(prefixText, "EmployeesSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
            Dim filter As String
            Dim match As Boolean

            ' Reads at most 5 batches of 100 records, so no more than 500 records are scanned
            ' however many match.
            While filteredValues.Count < count AndAlso curCount < 5
                Dim recs As Business.EmployeesRecord()
                recs = BaseEmployeesTable.GetRecords(wc, Nothing, curCount, 100)
                Dim record As Business.EmployeesRecord = Nothing

                filter = ""

                For Each record In recs
                    ' Stops inside the batch as soon as the requested number of suggestions is
                    ' reached.
                    If filteredValues.Count >= count Then Exit For

                    filter = record.Format(EmployeesTable.LastName)
                    ' Case is ignored using the current culture's upper-case form. Only a field
                    ' that contains the prefix is passed to FormatSuggestions.
                    If filter IsNot Nothing AndAlso filter.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                        ' A suggestion is capped at 50 characters and trimmed around the match. A
                        ' false result, for example a duplicate, lets the next column of the same
                        ' record try.
                        match = FormatSuggestions(prefixText, filter, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", filteredValues)

                        If match Then
                            Continue For
                        End If
                    End If


                    filter = record.Format(EmployeesTable.EmailAddress)
                    If filter IsNot Nothing AndAlso filter.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                        match = FormatSuggestions(prefixText, filter, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", filteredValues)

                        If match Then
                            Continue For
                        End If
                    End If


                    filter = record.Format(EmployeesTable.PostalCode)
                    If filter IsNot Nothing AndAlso filter.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                        match = FormatSuggestions(prefixText, filter, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", filteredValues)

                        If match Then
                            Continue For
                        End If
                    End If


                    filter = record.Format(EmployeesTable.ReportsTo)
                    If filter IsNot Nothing AndAlso filter.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                        match = FormatSuggestions(prefixText, filter, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", filteredValues)

                        If match Then
                            Continue For
                        End If
                    End If

                Next record
                ' A batch with fewer than 100 records means there are no more to read.
                If recs.Length < 100 Then
                    Exit While
                End If
                curCount = curCount + 1
            End While
            ' Sort values based on their relevance.
            filteredValues.Sort()

            ' Copy the filtered values into a resultset array.
            Dim results(filteredValues.Count - 1) As String

            ' The sorted list is copied into a string array. When nothing matched, results has
            ' length zero rather than being Nothing.
            Array.Copy(filteredValues.ToArray(), results, filteredValues.Count)

            Return results
        End Function


        ''' <summary>
        ''' Trims resultItem to a display snippet around prefixText, at most columnLength
        ''' characters, with "..." marking cut ends. The snippet is added to resultList if not
        ''' already present, and the return value says whether it was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' i is the position of the prefix, ignoring case, and -1 when absent. For "smi" in
            ' "John Smith", i is 5.
            Dim i As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            Dim result As String = ""
            Dim startFound As Boolean = False
            Dim wordSearchMatch As Boolean = False
            ' When the prefix is not at the start, word mode moves i to the separator before a
            ' word that begins with the prefix. In "John Smith", the space at index 4 matches, so
            ' i becomes 4.
            If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not i = 0 Then
                Dim wordRegex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordRegex.IsMatch(resultItem) Then
                    i = wordRegex.Match(resultItem).Index
                    startFound = True
                End If
                ' When the character at i is not a space, i is moved back to the start of the
                ' non-space run before the separator and prefix, so the whole token is kept.
                If Not (resultItem(i).ToString() = " ") Then
                    Dim regexWords As Regex = New Regex("\S*" + AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regexWords.IsMatch(resultItem) Then
                        i = regexWords.Match(resultItem).Index
                        startFound = True
                    End If
                End If
            End If
            ' Only matches at the start of the item, at a word start, or in anywhere mode are
            ' turned into a suggestion. Other items return False without being added.
            If ((i = 0 Or startFound) Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim startRegex As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If startRegex.IsMatch(resultItem) Then
                            i = startRegex.Match(resultItem).Index
                            startFound = True
                        End If
                    End If
                    ' When the rest from i fits, it is shown whole: "John Smith" from i = 4
                    ' becomes "... Smith". With an 80-character item and i = 0 the result is the
                    ' first 47 characters plus "...", 50 in total.
                    If (Len(resultItem) - i <= columnLength) Then
                        If (i = 0) Then
                            result = resultItem
                        Else
                            result = "..." & resultItem.Substring(i, Len(resultItem) - i)
                        End If
                    Else
                        If (i = 0) Then
                            result = resultItem.Substring(i, (columnLength - 3)) & "..."
                        Else
                            result = "..." & resultItem.Substring(i, (columnLength - 6)) & "..."
                        End If
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Middle mode centres the match. Half of 50 is 25, so a match at 40 in a long
                    ' item shows characters 15 through 64 between two ellipses.
                    Dim colLengthByTwo As Integer = columnLength / 2
                    If (Len(resultItem) <= columnLength) Then
                        result = resultItem
                    Else
                        If (i + Len(prefixText)) = columnLength Then
                            result = resultItem.Substring(0, columnLength) & "..."
                        Else
                            If Len(resultItem) - i < (colLengthByTwo) Then
                                result = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                            Else
                                If (i <= colLengthByTwo) Then
                                    result = resultItem.Substring(0, columnLength) & "..."
                                Else
                                    result = "..." & resultItem.Substring(i - colLengthByTwo, columnLength) & "..."
                                End If
                            End If
                        End If
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' End mode ends the snippet at the first whitespace after the match start, or
                    ' at the item's end. Long snippets keep their tail and get a leading "...".
                    Dim regexSpace As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    If (regexSpace.IsMatch(resultItem, i + 1)) Then
                        i = regexSpace.Match(resultItem, i + 1).Index
                    Else
                        i = resultItem.Length
                    End If

                    If (i > Len(resultItem)) Then
                        i = Len(resultItem)
                    End If

                    If (i <= columnLength) Then
                        If (i = Len(resultItem)) Then
                            result = resultItem.Substring(0, i)
                        Else
                            result = resultItem.Substring(0, i) & "..."
                        End If
                    Else
                        If (i = Len(resultItem)) Then
                            result = "..." & resultItem.Substring(i - (columnLength - 3), (columnLength - 3))
                        Else
                            result = "..." & resultItem.Substring(i - (columnLength - 6), (columnLength - 6)) & "..."
                        End If
                    End If
                End If
                ' Multi-line values are cut down to the line holding the match. The first line
                ' break after the match ends the snippet, and "..." is kept when the snippet
                ' already ended with it.
                Dim j As Integer = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                Dim lineBreakRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim br1len As Integer = -1
                If j > -1 AndAlso lineBreakRegex.IsMatch(result, j) Then
                    br1len = lineBreakRegex.Match(result, j).Index
                End If
                If Not br1len = -1 Then
                    If result.EndsWith("...") Then
                        result = result.Substring(0, br1len) & "..."
                    Else
                        result = result.Substring(0, br1len)
                    End If
                End If
                ' Searching right to left from the match finds the last line break before it, and
                ' the text up to and including that break is dropped.
                Dim lineBreakBackRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim br2len As Integer = -1
                If j > -1 AndAlso lineBreakBackRegex.IsMatch(result, j) Then
                    br2len = lineBreakBackRegex.Match(result, j).Index
                End If
                If Not br2len = -1 Then
                    If result.StartsWith("...") Then
                        result = "..." & result.Substring(br2len + lineBreakBackRegex.Match(result, j).Length)
                    Else
                        result = result.Substring(br2len + lineBreakBackRegex.Match(result, j).Length)
                    End If
                End If
                ' Exact duplicates are not added twice, and the False return lets the caller try
                ' the record's next column.
                If Not result Is Nothing AndAlso Not resultList.Contains(result) Then
                    ' Ensure uniqueness (i.e., only add if the value is not there already).
                    resultList.Add(result)
                    wordSearchMatch = True
                End If
            End If
            Return wordSearchMatch
        End Function


        ''' <summary>
        ''' Builds the list of country values to pre-select from the session string, when session
        ''' holds one, and hands it with the control to GetSelectedValueList before the list is
        ''' repopulated.
        ''' </summary>
        Public Overridable Sub SetCountryFilter()
            Dim selectedList As ArrayList = New ArrayList()
            Dim selectedValue As String = Nothing
            If Me.InSession(Me.CountryFilter) Then
                selectedValue = Me.GetFromSession(Me.CountryFilter)
            End If
            If selectedValue IsNot Nothing Then
                Dim parts() As String = selectedValue.Split(","c)
                For Each part As String In parts
                    selectedList.Add(part)
                Next part
            End If
            PopulateCountryFilter(MiscUtils.GetSelectedValueList(CountryFilter, selectedList), 500)
        End Sub
        Public Overridable Sub SetEmployeesSearch()
            ' Nothing specified at design time. Use default values to setup the search text field
        End Sub


        ''' <summary>
        ''' Rebuilds the country list with "All" first and then the distinct Country values, in
        ''' ascending order and at most maxItems of them, and then reapplies the selection.
        ''' </summary>
        Protected Overridable Sub PopulateCountryFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

            Me.CountryFilter.Items.Clear()
            Dim value As String
            Dim countryWc As WhereClause = CreateWhereClause_CountryFilter()
            Dim sortOrder As OrderBy = New OrderBy(False, True)
            sortOrder.Add(EmployeesTable.Country, OrderByItem.OrderDir.Asc)

            ' The "All" entry carries the value "--ANY--", which CreateWhereClause drops when
            ' other countries are also selected.
            Me.CountryFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
            Dim values() As String = ValraNix.Business.BaseEmployeesTable.GetValues(EmployeesTable.Country, countryWc, sortOrder, maxItems)
            For Each value In values
                Dim itemName As String
                ' Boolean column values are shown raw; other values go through the column's
                ' formatter for display, while the item value stays raw.
                If EmployeesTable.Country.IsColumnValueTypeBoolean() Then
                    itemName = value
                Else
                    itemName = EmployeesTable.Country.Format(value)
                End If
                Dim item As New ListItem(itemName, value)
                Me.CountryFilter.Items.Add(item)
            Next
            MiscUtils.SetSelectedValue(Me.CountryFilter, selectedValue)
            ' Falls back to selecting "All" when there is nothing to select or the list ends up
            ' with no selection.
            If Me.CountryFilter.SelectedValue Is Nothing OrElse IsNothing(selectedValue) OrElse selectedValue.Count = 0 Then
                Me.CountryFilter.SelectedValue = "--ANY--"
            End If
        End Sub

        ''' <summary>
        ''' Empty by default, so the country list draws on every employee. A subclass can narrow it.
        ''' </summary>
        Public Overridable Function CreateWhereClause_CountryFilter() As WhereClause
            Dim wc As WhereClause
            wc = New WhereClause()

            Return wc
        End Function

        ''' <summary>
        ''' Empty hook called by SaveData before GetUIData. A subclass can throw here to stop the
        ''' save, and the Save button's handler rolls the transaction back.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub
        ''' <summary>
        ''' Deletes the record identified by RecordUniqueId. An unsaved record has nothing to delete
        ''' and returns without error.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Only Supported for Single-Table Recordcontrols based on a view 
            ' This table is subordinate and deleted by a trigger or a cascade-delete foreign key defined 
            ' on the parent table that is deleted.
            If IsNewRecord Then Return

            Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
            BaseEmployeesTable.DeleteRecord(pkValue)
        End Sub

        ''' <summary>
        ''' Does the reload for the whole request. Click handlers only set flags, so this is where
        ''' LoadData and DataBind run, after all events have been handled.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) _
                        Handles MyBase.PreRender
            ' Call DataBind() only when:
            ' 1) The current page is a postback and
            '       - The DataChanged property is set on the page (something changed)
            '       - There is no error on the page and
            '       - ResetData is True (when someone clicks on Reset button) 
            ' 2) If there is no error on the page and someone clicks refresh button
            '    and IsNewRecord is False.
            Try
                ' The transaction wraps the reload and binding, and the Finally block ends it even
                ' when the method returns early.
                Utils.DbUtils.StartTransaction()
                RegisterPostback()

                ' Skip DataBind() call if there is an error on this page.
                If Me.Page.ErrorOnPage Then Return

                ' A reload happens on a page refresh or after any handler set DataChanged or
                ' ResetData. Otherwise the controls keep their posted state.
                If Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData Then
                    LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Any error from the reload, such as the country-count limit, is shown as an alert
                ' instead of failing the page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                Utils.DbUtils.EndTransaction()
            End Try
        End Sub


        ' To customize, override this method in EmployeesRecordControl.
        Protected Overrides Sub SaveControlsToSession()
            ' Stores filter, sort and page state for the next visit. Control_Init reads it back on
            ' a first request and then clears it.
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.

            Dim sCountryFilterValues As ArrayList = Utils.MiscUtils.GetSelectedValueList(CountryFilter, Nothing)
            Dim sSaveCountryFilterValue As String = ""
            If sCountryFilterValues IsNot Nothing Then
                For Each part As String In sCountryFilterValues
                    ' Each selected value is written with a leading comma, so selecting USA and UK
                    ' stores ",USA,UK". The readers skip the first empty part for this reason.
                    sSaveCountryFilterValue += "," & part
                Next
            End If
            Me.SaveToSession(Me.CountryFilter, sSaveCountryFilterValue)
            Me.SaveToSession(Me.EmployeesSearch, Me.EmployeesSearch.Text)
            Me.SaveToSession(Me.HireDateFromFilter, Me.HireDateFromFilter.Text)
            Me.SaveToSession(Me.HireDateToFilter, Me.HireDateToFilter.Text)
            ' Sort order is stored as XML and page index as text. Both are read back in
            ' Control_Init.
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        End Sub

        ''' <summary>
        ''' Called at the start of every Load. It writes the current filter values under _Ajax names
        ''' and stores the page's AppRelativeVirtualPath in session, which the Ajax overload of
        ''' CreateWhereClause uses to build its keys.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()

            ' Save filter controls to values to session.

            Dim sCountryFilterValues As ArrayList = Utils.MiscUtils.GetSelectedValueList(CountryFilter, Nothing)
            Dim sSaveCountryFilterValue As String = ""
            If sCountryFilterValues IsNot Nothing Then
                For Each part As String In sCountryFilterValues
                    sSaveCountryFilterValue += "," & part
                Next
            End If
            Me.SaveToSession("CountryFilter_Ajax", sSaveCountryFilterValue)
            Me.SaveToSession("EmployeesSearch_Ajax", Me.EmployeesSearch.Text)
            Me.SaveToSession("HireDateFromFilter_Ajax", Me.HireDateFromFilter.Text)
            Me.SaveToSession("HireDateToFilter_Ajax", Me.HireDateToFilter.Text)
            ' Setup session variables

            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ' To customize, override this method in EmployeesRecordControl.
        Protected Overrides Sub ClearControlsFromSession()
            ' Removes the filter and page-index values after Control_Init has restored them, so
            ' they apply only once.
            MyBase.ClearControlsFromSession()
            ' Clear filter controls values from the session.

            Me.RemoveFromSession(CountryFilter)
            Me.RemoveFromSession(EmployeesSearch)
            Me.RemoveFromSession(HireDateFromFilter)
            Me.RemoveFromSession(HireDateToFilter)
            Me.RemoveFromSession(Me, "Page_Index")
        End Sub

        ''' <summary>
        ''' On postbacks this runs after Control_Init, so its page index and sort order replace the
        ''' values Init took from session.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String


            Dim isNewRecordStr As String = ViewState("IsNewRecord")
            If isNewRecordStr IsNot Nothing AndAlso isNewRecordStr.Trim <> "" Then
                ' SaveViewState stores IsNewRecord as "True" or "False", which Boolean.Parse reads
                ' back. A blank or missing value keeps the current setting.
                Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
            End If


            Dim pageIndexStr As String
            pageIndexStr = ViewState("Page_Index")
            If pageIndexStr IsNot Nothing Then
                ' The stored index is an Integer that passes through a String variable and is
                ' converted back on assignment.
                Me.PageIndex = pageIndexStr
            End If

            orderByStr = ViewState("EmployeesRecordControl_OrderBy")

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                ' A missing or blank stored order falls back to the same default OrderBy(True,
                ' True) used in Control_Init.
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If

        End Sub

        ''' <summary>
        ''' The values are put into ViewState before the base call so they are part of the state it
        ''' serializes.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()


            ViewState("CheckSum") = Me.CheckSum

            ViewState("Page_Index") = Me.PageIndex

            If Me.CurrentSortOrder IsNot Nothing Then
                ViewState("EmployeesRecordControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If


            ' The base call must come last, after this control's entries have been added to
            ' ViewState.
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.


        Public Overridable Sub EmployeesPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for FirstPage of EmployeesPagination.

            Try
                ' Goes to the first record. DataChanged makes Control_PreRender reload at the new
                ' index.
                Me.PageIndex = 0
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub

        Public Overridable Sub EmployeesPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for LastPage of EmployeesPagination.

            Try
                ' LoadData turns this flag into the last index once it knows the record count.
                Me.DisplayLastPage = True
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub

        Public Overridable Sub EmployeesPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for NextPage of EmployeesPagination.

            Try
                ' No upper bound here. LoadData clamps an index past the end to the last fetched
                ' record.
                Me.PageIndex += 1
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub

        Public Overridable Sub EmployeesPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Click handler for PageSizeButton of EmployeesPagination.

            Try
                Me.DataChanged = True

                ' Reads the one-based page number from the pagination box, so "3" becomes index 2.
                ' Text that is not a number throws and is shown as an alert.
                Me.PageIndex = Integer.Parse(Me.EmployeesPagination.CurrentPage.Text) - 1

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub

        Public Overridable Sub EmployeesPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for PreviousPage of EmployeesPagination.

            Try
                ' At the first record the click does nothing, and no reload is requested.
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True
                End If

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub


        ''' <summary>
        ''' A change in the country list only requests a reload. The new selection is read when
        ''' CreateWhereClause runs.
        ''' </summary>
        Protected Overridable Sub CountryFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub

        ' Create the where clause for the ReportsTo dropdownlist
        Public Overridable Function CreateWhereClause_ReportsToDropDownList() As WhereClause
            ' Empty by default, so the ReportsTo list may draw on every employee. A subclass can
            ' return a narrower clause here.
            Dim wc As WhereClause
            wc = New WhereClause()

            Return wc
        End Function
        ' Create the where clause for the TitleOfCourtesy dropdownlist
        Public Overridable Function CreateWhereClause_TitleOfCourtesyDropDownList() As WhereClause
            ' Returns an empty clause. PopulateTitleOfCourtesyDropDownList fills its list from
            ' fixed values and does not call this.
            Dim wc As WhereClause
            wc = New WhereClause()

            Return wc
        End Function

        ''' <summary>
        ''' Fills ReportsTo with employees ordered by LastName. Each item's value is the EmployeeID
        ''' and its text is the last name, or the ID when the name is blank. After filling, the
        ''' selected value is made sure to be present.
        ''' </summary>
        Protected Overridable Sub PopulateReportsToDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

            Me.ReportsTo.Items.Clear()
            Me.ReportsTo.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            ' setup the where and order by clause

            Dim wc As WhereClause
            wc = CreateWhereClause_ReportsToDropDownList()

            Dim sortOrder As OrderBy
            sortOrder = New OrderBy(False, True)
            sortOrder.Add(EmployeesTable.LastName, OrderByItem.OrderDir.Asc)

            ' Execute the query

            Dim records() As ValraNix.Business.EmployeesRecord = Nothing

            ' Reads pages of maxItems records until a page comes back short or maxItems items have
            ' been added. With 250 employees and 100 items, only the first page is read.
            If (wc.RunQuery) Then
                Dim itemCount As Integer = 0
                Dim recordPageIndex As Integer = 0

                Do
                    records = ValraNix.Business.BaseEmployeesTable.GetRecords(wc, sortOrder, recordPageIndex, maxItems)
                    For Each record As Business.EmployeesRecord In records
                        Dim selectedValueInDropDown As String = Nothing
                        Dim displayValueInDropDown As String = Nothing

                        If record.EmployeeIDSpecified Then
                            selectedValueInDropDown = record.EmployeeID.ToString()

                            displayValueInDropDown = record.Format(EmployeesTable.LastName)
                            If displayValueInDropDown Is Nothing OrElse displayValueInDropDown.Trim = "" Then
                                displayValueInDropDown = selectedValueInDropDown
                            End If

                            Dim lItem As ListItem
                            lItem = New ListItem(displayValueInDropDown, selectedValueInDropDown)
                            ' Items.Contains compares text and value, so two employees with the
                            ' same ID and last name appear once.
                            If itemCount < maxItems AndAlso Not Me.ReportsTo.Items.Contains(lItem) Then
                                ReportsTo.Items.Add(lItem)
                                itemCount += 1
                            End If
                        End If
                    Next
                    ' The next page index moves the query forward by one page of maxItems records.
                    recordPageIndex += 1
                    ' keep executing the query until we reach the end of table or
                    ' the max records for dropdowns 
                Loop While records.Length = maxItems AndAlso itemCount < maxItems
            End If

            ' Set the selected value, even if we did not find a match in the dropdown values.
            If selectedValue IsNot Nothing AndAlso selectedValue.Trim() <> "" AndAlso
                Not MiscUtils.SetSelectedValue(ReportsTo, selectedValue) AndAlso
                Not MiscUtils.SetSelectedDisplayText(ReportsTo, selectedValue) Then
                ' force the selected value to appear in the dropdown list
                Dim newFilter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)

                ' The value is in the list neither as a value nor as text, so the employee is
                ' looked up by ID and, if found, appended as a selected item. With a 100-item cap,
                ' a selected employee past the first page is added this way.
                Dim selWc As WhereClause = New WhereClause()
                newFilter.AddFilter(New ColumnValueFilter(EmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EQUAL_TO, False))
                selWc.AddFilter(newFilter, CompoundFilter.CompoundingOperators.And_Operator)
                Try
                    ' Only one record is requested. Any lookup error leaves the list without the
                    ' extra item.
                    Dim recs() As ValraNix.Business.EmployeesRecord = ValraNix.Business.BaseEmployeesTable.GetRecords(selWc, New OrderBy(False, False), 0, 1)
                    If recs IsNot Nothing AndAlso recs.Length = 1 Then
                        ' The item text comes from the ReportsTo column formatter applied to the
                        ' ID, falling back to the ID itself.
                        Dim displayText As String = EmployeesTable.ReportsTo.Format(selectedValue)
                        If displayText Is Nothing OrElse displayText.Trim() = "" Then
                            displayText = selectedValue
                        End If
                        Dim lItemSelVal As ListItem
                        lItemSelVal = New ListItem(displayText, selectedValue)
                        lItemSelVal.Selected = True
                        ReportsTo.Items.Add(lItemSelVal)
                    End If
                Catch
                    ' Swallow the error.
                End Try
            End If
        End Sub
        ' Fill the TitleOfCourtesy list.
        Protected Overridable Sub PopulateTitleOfCourtesyDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' The list holds the "Please select" placeholder and then the permitted values passed
            ' as a quoted, comma-separated string.
            Me.TitleOfCourtesy.Items.Clear()
            Me.TitleOfCourtesy.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            Utils.MiscUtils.PopulatePermittedValues(TitleOfCourtesy, "'Dr.','Mr.','Miss','Mrs.','Ms.'")

            ' Set the selected value, even if we did not find a match in the dropdown values.
            If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso
                Not MiscUtils.SetSelectedValue(TitleOfCourtesy, selectedValue) AndAlso
                Not MiscUtils.SetSelectedDisplayText(TitleOfCourtesy, selectedValue) Then
                ' A stored value outside the permitted list is still appended and selected, so
                ' editing the record does not silently change it.
                Dim displayText As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
                If displayText Is Nothing OrElse displayText.Trim = "" Then
                    displayText = selectedValue
                End If
                Dim lItemSelVal As ListItem = New ListItem(displayText, selectedValue)
                lItemSelVal.Selected = True
                Me.TitleOfCourtesy.Items.Add(lItemSelVal)
            End If
        End Sub

        ''' <summary>
        ''' Deletes the shown record in its own transaction. A page refresh skips the delete but
        ''' still commits. Any error rolls back, marks the page as failed and shows an alert.
        ''' </summary>
        Public Overridable Sub EmployeesDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for EmployeesDeleteButton of EmployeesRecordControl.

            Try
                Utils.DbUtils.StartTransaction()

                If Not Me.Page.IsPageRefresh Then
                    ' GetRecord falls back to RecordUniqueId. When neither a record nor an ID
                    ' exists, the delete is refused with the NoRecSelected message.
                    If IsNothing(Me.GetRecord()) Then
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                    End If
                    Me.Delete()
                    Me.DataChanged = True
                    ' ResetData makes Control_PreRender reload, and LoadData then moves to a
                    ' remaining record or hides the panel.
                    Me.ResetData = True
                End If
                ' Commit and rollback go through the page and receive the clicked button as
                ' sender.
                Page.CommitTransaction(sender)
            Catch ex As Exception
                ' Enter code for Transaction rollback
                Page.RollBackTransaction(sender)

                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                Utils.DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Marks this control and both child grids for reload. It also discards the grids' pending
        ''' deleted-record IDs in session and in memory, so deletions not yet saved are dropped.
        ''' </summary>
        Public Overridable Sub EmployeesRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for EmployeesRefreshButton of EmployeesRecordControl.

            Try
                Dim EmployeesRecordControlObj As Controls.SelectEditEmployees.EmployeesRecordControl = Me.Page.FindControlRecursively("EmployeesRecordControl")
                EmployeesRecordControlObj.ResetData = True
                Dim EmployeesTableControlObj As Controls.SelectEditEmployees.EmployeesTableControl = Me.Page.FindControlRecursively("EmployeesTableControl")
                EmployeesTableControlObj.ResetData = True

                ' Pending deletions are cleared in both places, because the grid could otherwise
                ' restore them from session on a later request.
                EmployeesTableControlObj.RemoveFromSession(EmployeesTableControlObj, "DeletedRecordIds")
                EmployeesTableControlObj.DeletedRecordIds = Nothing
                Dim OrdersTableControlObj As OrdersTableControl1 = Me.Page.FindControlRecursively("OrdersTableControl1")
                OrdersTableControlObj.ResetData = True

                OrdersTableControlObj.RemoveFromSession(OrdersTableControlObj, "DeletedRecordIds")
                OrdersTableControlObj.DeletedRecordIds = Nothing

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Clears all filters and the current record and requests a reload. Unlike ResetControl, it
        ''' leaves PageIndex unchanged.
        ''' </summary>
        Public Overridable Sub EmployeesResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for EmployeesResetButton of EmployeesRecordControl.

            Try
                CountryFilter.ClearSelection()

                Me.EmployeesSearch.Text = ""

                Me.HireDateFromFilter.Text = ""
                Me.HireDateToFilter.Text = ""

                Me.RecordUniqueId = Nothing
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Saves the record and both child grids in one transaction. A page refresh skips the save
        ''' but still commits. Any error rolls back everything and shows an alert.
        ''' </summary>
        Public Overridable Sub EmployeesSaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for EmployeesSaveButton of EmployeesRecordControl.

            Try
                Utils.DbUtils.StartTransaction()

                If Not Me.Page.IsPageRefresh Then
                    Me.SaveData()
                End If
                Page.CommitTransaction(sender)
            Catch ex As Exception
                ' Enter code for Transaction rollback
                Page.RollBackTransaction(sender)

                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                Utils.DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Filter values are already in the posted controls, so the handler only requests a reload.
        ''' </summary>
        Public Overridable Sub EmployeesFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Click handler for EmployeesFilterButton of EmployeesRecordControl.

            Try
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub

        ''' <summary>
        ''' The search text is read from the box when CreateWhereClause runs during the reload.
        ''' </summary>
        Public Overridable Sub EmployeesSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Click handler for EmployeesSearchButton of EmployeesRecordControl.

            Try
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try
        End Sub


        ' Event Handler for onchange event of ReportsTo control
        Protected Overridable Sub ReportsTo_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Do nothing if the dropdown list contains just one item
            If Me.ReportsTo.Items.Count <= 1 Then
                ' A list holding only the placeholder has nothing to select.
                Return
            End If

            ' Get the value to set, but return if the value is empty or does not exist.
            Dim selectedValue As String = Utils.MiscUtils.GetValueSelectedPageRequest(ReportsTo)
            If selectedValue Is Nothing OrElse selectedValue.Trim() = "" Then
                Return
            End If

            ' Returns once the posted value matches an item by value or by text.
            If Utils.MiscUtils.SetSelectedValue(ReportsTo, selectedValue) OrElse
                    Utils.MiscUtils.SetSelectedDisplayText(ReportsTo, selectedValue) Then
                Return
            End If

            ' Force the selected value to appear in the dropdown list.
            Dim newFilter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim wc As WhereClause = New WhereClause()
            newFilter.AddFilter(New ColumnValueFilter(EmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EQUAL_TO, False))
            wc.AddFilter(newFilter, CompoundFilter.CompoundingOperators.And_Operator)
            Try
                ' Only an ID that exists in the Employees table is added as an item. Lookup errors
                ' are ignored, leaving the list unchanged.
                Dim recs() As ValraNix.Business.EmployeesRecord = ValraNix.Business.BaseEmployeesTable.GetRecords(wc, New OrderBy(False, False), 0, 1)
                If recs IsNot Nothing AndAlso recs.Length = 1 Then
                    Dim displayText As String = EmployeesTable.ReportsTo.Format(selectedValue)
                    If displayText Is Nothing OrElse displayText.Trim() = "" Then
                        displayText = selectedValue
                    End If

                    Dim lItemSelVal As ListItem = New ListItem(displayText, selectedValue)
                    lItemSelVal.Selected = True
                    Me.ReportsTo.Items.Add(lItemSelVal)
                End If
            Catch
                ' Swallow the error.
            End Try
        End Sub
        ' Event Handler for onchange event of TitleOfCourtesy control
        Protected Overridable Sub TitleOfCourtesy_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Do nothing if the dropdown list contains just one item
            If Me.TitleOfCourtesy.Items.Count <= 1 Then
                Return
            End If

            ' Get the value to set, but return if the value is empty or does not exist.
            Dim selectedValue As String = Utils.MiscUtils.GetValueSelectedPageRequest(TitleOfCourtesy)
            If selectedValue Is Nothing OrElse selectedValue.Trim() = "" Then
                Return
            End If

            ' Set the selected value, even if we did not find a match in the dropdown values.
            If Utils.MiscUtils.SetSelectedValue(TitleOfCourtesy, selectedValue) OrElse
                    Utils.MiscUtils.SetSelectedDisplayText(TitleOfCourtesy, selectedValue) Then
                ' Returns once the posted value matches an item by value or by text; otherwise the
                ' value is added below.
                Return
            End If

            ' So the selected value to appear in the dropdown list.
            Dim displayText As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
            If displayText Is Nothing OrElse displayText.Trim() = "" Then
                displayText = selectedValue
            End If

            ' Unlike ReportsTo, no lookup is done, so any posted value that is not empty is
            ' appended and selected.
            Dim lItemSelVal As ListItem = New ListItem(displayText, selectedValue)
            lItemSelVal.Selected = True
            Me.TitleOfCourtesy.Items.Add(lItemSelVal)
        End Sub

        ''' <summary>
        ''' The TextChanged handlers are empty overridable hooks. All but Notes_TextChanged are
        ''' wired in Control_Load.
        ''' </summary>
        Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub BirthDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Country_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Extension_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub FirstName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub HireDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub HomePhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub LastName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Notes_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Password_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub PostalCode_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Region_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Title_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub

        ''' <summary>
        ''' Starts as an empty Hashtable on each request and is not saved to view state here.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable()

        ''' <summary>
        ''' Defaults to True until DataBind finds a stored record. It survives postbacks through
        ''' view state, and Delete checks it.
        ''' </summary>
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                _IsNewRecord = value
            End Set
        End Property
        Private _IsNewRecord As Boolean = True

        ''' <summary>
        ''' Set by event handlers and read by Control_PreRender to decide whether to reload. It is
        ''' not persisted, so each request starts False.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(ByVal value As Boolean)
                _DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False

        ''' <summary>
        ''' Requests a reload like DataChanged. Refresh sets it on this control and the child grids.
        ''' It also starts False each request.
        ''' </summary>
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
        ''' The current record's XML key, kept directly in ViewState so it survives postbacks.
        ''' Delete and GetRecord rely on it when DataSource is not set.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return ViewState("BaseEmployeesRecordControl_Rec")
            End Get
            Set(ByVal value As String)
                ViewState("BaseEmployeesRecordControl_Rec") = value
            End Set
        End Property
        ''' <summary>
        ''' The record being shown or edited. It is set by LoadData and is not persisted, so it is
        ''' Nothing until LoadData runs in a request.
        ''' </summary>
        Public Property DataSource() As Business.EmployeesRecord
            Get
                Return _DataSource
            End Get
            Set(ByVal value As Business.EmployeesRecord)
                _DataSource = value
            End Set
        End Property
        Private _DataSource As Business.EmployeesRecord

        ''' <summary>
        ''' Written to view state by SaveViewState under the key CheckSum.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property
        Private _checkSum As String


        ''' <summary>
        ''' Set by LoadData to the matching record count and used by BindPaginationControls.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        ''' <summary>
        ''' Zero-based position of the shown record within the fetched batch. It is restored from
        ''' session in Init and from view state on postbacks.
        ''' </summary>
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        ''' <summary>
        ''' TotalRecords divides by this value. While it is 0 or less, setting TotalRecords leaves
        ''' TotalPages unchanged.
        ''' </summary>
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property
        Private _PageSize As Integer

        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    ' Rounds up, so 23 records with a page size of 10 gives 3 pages.
                    Me.TotalPages = System.Math.Ceiling(value / Me.PageSize)
                End If
                _TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer

        ''' <summary>
        ''' Set by the LastPage click. LoadData then jumps to the last index.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

        ''' <summary>
        ''' The order used by LoadData through CreateOrderBy. It is persisted as XML in session and
        ''' view state.
        ''' </summary>
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return _CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                _CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing
        ''' <summary>
        ''' Each control property searches this control's tree by ID on every access and converts
        ''' the result to the declared type. Repeated reads in one method search again each time.
        ''' </summary>
        Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address")
            End Get
        End Property
        Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel")
            End Get
        End Property
        Public ReadOnly Property BirthDate() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDate")
            End Get
        End Property
        Public ReadOnly Property BirthDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDateLabel")
            End Get
        End Property
        Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City")
            End Get
        End Property
        Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel")
            End Get
        End Property
        Public ReadOnly Property Country() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country")
            End Get
        End Property
        ''' <summary>
        ''' A ListBox, so several countries can be selected. CreateWhereClause and the session code
        ''' treat its selection as a list.
        ''' </summary>
        Public ReadOnly Property CountryFilter() As System.Web.UI.WebControls.ListBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryFilter")
            End Get
        End Property
        Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel")
            End Get
        End Property
        Public ReadOnly Property CountryLabel2() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel2")
            End Get
        End Property
        Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress")
            End Get
        End Property
        Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel")
            End Get
        End Property
        Public ReadOnly Property EmployeesDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesDeleteButton")
            End Get
        End Property
        ''' <summary>
        ''' Exposes its inner Button, which is where Control_Load attaches the click handler.
        ''' </summary>
        Public ReadOnly Property EmployeesFilterButton() As IThemeButton
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesFilterButton")
            End Get
        End Property
        ''' <summary>
        ''' Provides the First, Previous, Next and Last buttons, the page-size button and the
        ''' CurrentPage and TotalPages labels that this control binds.
        ''' </summary>
        Public ReadOnly Property EmployeesPagination() As IPaginationShort
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesPagination")
            End Get
        End Property
        Public ReadOnly Property EmployeesRefreshButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRefreshButton")
            End Get
        End Property
        Public ReadOnly Property EmployeesResetButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesResetButton")
            End Get
        End Property
        Public ReadOnly Property EmployeesSaveButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesSaveButton")
            End Get
        End Property
        Public ReadOnly Property EmployeesSearch() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesSearch")
            End Get
        End Property
        Public ReadOnly Property EmployeesSearchButton() As IThemeButton
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesSearchButton")
            End Get
        End Property
        Public ReadOnly Property EmployeesTitle() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesTitle")
            End Get
        End Property
        Public ReadOnly Property Extension() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Extension")
            End Get
        End Property
        Public ReadOnly Property ExtensionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtensionLabel")
            End Get
        End Property
        Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName")
            End Get
        End Property
        Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel")
            End Get
        End Property
        Public ReadOnly Property HireDate() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDate")
            End Get
        End Property
        Public ReadOnly Property HireDateFromFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateFromFilter")
            End Get
        End Property
        Public ReadOnly Property HireDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateLabel")
            End Get
        End Property
        Public ReadOnly Property HireDateLabel2() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateLabel2")
            End Get
        End Property
        Public ReadOnly Property HireDateToFilter() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateToFilter")
            End Get
        End Property
        Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone")
            End Get
        End Property
        Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel")
            End Get
        End Property
        Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName")
            End Get
        End Property
        Public ReadOnly Property LastNameLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel1")
            End Get
        End Property
        ''' <summary>
        ''' A rich-text editor read and written through Value rather than Text.
        ''' </summary>
        Public ReadOnly Property Notes() As FredCK.FCKeditorV2.FCKeditor
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Notes")
            End Get
        End Property
        Public ReadOnly Property NotesLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NotesLabel")
            End Get
        End Property
        Public ReadOnly Property Password() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Password")
            End Get
        End Property
        Public ReadOnly Property PasswordLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PasswordLabel")
            End Get
        End Property
        ''' <summary>
        ''' Upload box for a new photo. GetPhoto reads its posted file only when one was sent with
        ''' content.
        ''' </summary>
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo")
            End Get
        End Property
        Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage")
            End Get
        End Property
        Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel")
            End Get
        End Property
        Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode")
            End Get
        End Property
        Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel")
            End Get
        End Property
        Public ReadOnly Property Region() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region")
            End Get
        End Property
        Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel")
            End Get
        End Property
        ''' <summary>
        ''' Value is an EmployeeID and text is a last name. It is rebuilt on each DataBind by
        ''' PopulateReportsToDropDownList.
        ''' </summary>
        Public ReadOnly Property ReportsTo() As System.Web.UI.WebControls.DropDownList
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsTo")
            End Get
        End Property
        Public ReadOnly Property ReportsToLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsToLabel1")
            End Get
        End Property
        Public ReadOnly Property Title() As System.Web.UI.WebControls.TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title")
            End Get
        End Property
        Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel")
            End Get
        End Property
        Public ReadOnly Property TitleOfCourtesy() As System.Web.UI.WebControls.DropDownList
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy")
            End Get
        End Property
        Public ReadOnly Property TitleOfCourtesyLabel() As System.Web.UI.WebControls.Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesyLabel")
            End Get
        End Property
        ''' <summary>
        ''' Lets the page expand placeholders in a redirect URL using this control as the source of
        ''' record values.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Placeholders in braces need a record. When GetRecord fails or finds nothing, a URL
        ''' containing "{" raises NoRecSelected, while a URL without placeholders passes through.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As Business.EmployeesRecord = Nothing

            Try
                ' Lookup errors are ignored here, and the missing-record case is handled by the
                ' check below.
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
        ''' Prefers the already-loaded DataSource and then a fresh read by RecordUniqueId. It
        ''' returns Nothing when neither is available.
        ''' </summary>
        Public Overridable Function GetRecord() As Business.EmployeesRecord

            ' Return the datasource if it is already set.
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            ' Retrieve the record from the database.
            If Me.RecordUniqueId IsNot Nothing Then
                Return BaseEmployeesTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' The record has been deleted or is not available.
            Return Nothing
        End Function

        ''' <summary>
        ''' Hides the base Page with a typed cast, so resource, transaction and refresh helpers can
        ''' be called without casting at each use.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

    End Class

#End Region

End Namespace
