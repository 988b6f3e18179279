' The Employees and Suppliers pages, run over HTTP against the started site as a user runs them.
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' xUnit builds one Site for this class and hands the same instance to each test through the
''' constructor; each test then opens its own browser on it with NewBrowser.
''' </summary>
Public Class EmployeesSuppliersPageTests
    Implements IClassFixture(Of Site)
    Private ReadOnly site As Site

    Public Sub New(s As Site)
        site = s
    End Sub

    ' The name of the last idEnd element before text: the button of the row that shows text.
    Private Shared Function RowOf(b As Browser, text As String, idEnd As String) As String
        Dim ms = Regex.Matches(b.Html.Substring(0, b.Html.IndexOf(text)), "name=""([^""]*" & Regex.Escape(idEnd) & ")""")
        Return ms(ms.Count - 1).Groups(1).Value
    End Function

    ' The name prefix of the row whose field box holds value.
    Private Shared Function Prefix(b As Browser, field As String, value As String) As String
        Return Regex.Matches(b.Html, "<input\b[^>]*>").Cast(Of Match)().Where(Function(m) m.Value.Contains("value=""" & value & """")) _
            .Select(Function(m) Regex.Match(m.Value, "name=""([^""]*\$)" & field & """").Groups(1).Value).First(Function(n) n <> "")
    End Function

    ''' <summary>
    ''' A postback counts as clean here only if it answered OK and the returned page holds no script
    ''' alert call.
    ''' </summary>
    Private Shared Sub NoAlert(b As Browser)
        Assert.Equal(Net.HttpStatusCode.OK, b.Response.StatusCode)
        Assert.DoesNotContain("alert(", b.Html)
    End Sub

    <Fact> Public Sub EditEmployeesTableAddsChangesAndDeletesEmployeesInPlace()
        Dim b = site.NewBrowser()
        b.Get("Employees/EditEmployeesTable.aspx")
        ' The add postback puts the new empty row first in the repeater, so its fields carry the
        ' ctl00 item prefix set on the next line.
        b.Post(imageButton:=b.NameOf_("EmployeesAddButton"))
        Dim p = "ctl00$PageContent$EmployeesTableControlRepeater$ctl00$"
        b.Post(New Dictionary(Of String, String) From {{p & "LastName", "Testperson"}, {p & "FirstName", "Tess"},
            {p & "TitleOfCourtesy", "Mrs."}, {p & "ReportsTo", "2"}, {p & "HireDate", "3/4/2020"}}, b.NameOf_("EmployeesSaveButton"))
        NoAlert(b)
        ' After the save the row is looked up again by its last name rather than reusing ctl00,
        ' because its place among the rows can change once it is stored.
        p = Prefix(b, "LastName", "Testperson")
        Assert.Equal("Mrs.", b.Fields()(p & "TitleOfCourtesy"))
        Assert.Equal("2", b.Fields()(p & "ReportsTo"))
        b.Post(New Dictionary(Of String, String) From {{p & "Title", "Buyer"}}, b.NameOf_("EmployeesSaveButton"))
        Assert.Equal("Buyer", b.Fields()(p & "Title"))
        ' One save carries a valid title change on another row together with an impossible hire
        ' date (day 32 or month 13 in either order). The check after the reload shows the invalid
        ' date makes the whole save fail, so the valid change is not stored either.
        b.Post(New Dictionary(Of String, String) From {{Prefix(b, "LastName", "Davolio") & "Title", "Chief"}, {p & "HireDate", "32/13/2020"}}, b.NameOf_("EmployeesSaveButton"))
        Assert.Contains("is not a valid date", b.Html)
        ' A fresh GET drops the values posted before, so the page shows only what was stored.
        b.Get("Employees/EditEmployeesTable.aspx")
        Assert.DoesNotContain("value=""Chief""", b.Html) ' the failed save left nothing
        ' The delete button only marks the row; nothing is removed until the save on the next line
        ' commits it.
        b.Post(imageButton:=Prefix(b, "LastName", "Testperson") & "EmployeesRowDeleteButton")
        b.Post(imageButton:=b.NameOf_("EmployeesSaveButton"))
        NoAlert(b)
        Assert.DoesNotContain("value=""Testperson""", b.Html)
    End Sub

    ''' <summary>
    ''' The notes are saved, then two saves follow with nothing changed. This shows that posting the
    ''' notes box back, as each save does, leaves the markup as entered. A row that was never edited
    ''' must also keep its notes, compared with the value read before.
    ''' </summary>
    <Fact> Public Sub EditEmployeesTableKeepsTheNotesOverSaves()
        Dim b = site.NewBrowser()
        b.Get("Employees/EditEmployeesTable.aspx")
        ' Captured before any save, so that row's notes can be compared after the round trips.
        Dim fuller = b.Fields()(Prefix(b, "LastName", "Fuller") & "Notes")
        b.Post(New Dictionary(Of String, String) From {{Prefix(b, "LastName", "Davolio") & "Notes", "<p>Likes <b>tea</b>.</p>"}}, b.NameOf_("EmployeesSaveButton"))
        b.Post(imageButton:=b.NameOf_("EmployeesSaveButton"))
        b.Post(imageButton:=b.NameOf_("EmployeesSaveButton"))
        NoAlert(b)
        b.Get("Employees/EditEmployeesTable.aspx")
        Assert.Equal("<p>Likes <b>tea</b>.</p>", b.Fields()(Prefix(b, "LastName", "Davolio") & "Notes"))
        Assert.Equal(fuller, b.Fields()(Prefix(b, "LastName", "Fuller") & "Notes"))
    End Sub

    <Fact> Public Sub AnEmptyLastNameIsRequiredAndNothingIsSaved()
        Dim b = site.NewBrowser()
        b.Get("Employees/EditEmployeesTable.aspx")
        ' The added row has an empty last name, so the save on the next line must fail on that row
        ' even though the change it carries is on another row.
        b.Post(imageButton:=b.NameOf_("EmployeesAddButton"))
        b.Post(New Dictionary(Of String, String) From {{Prefix(b, "LastName", "Davolio") & "Title", "Unsaved"}}, b.NameOf_("EmployeesSaveButton"))
        Assert.Contains("<li>Last Name is required.</li>", b.Html)
        ' The same rule on the single-record page, where the last name is blanked directly.
        b.Get("Employees/SelectEditEmployees.aspx")
        b.Post(New Dictionary(Of String, String) From {{"ctl00$PageContent$LastName", ""}, {"ctl00$PageContent$Title", "Unsaved"}}, b.NameOf_("EmployeesSaveButton"))
        Assert.Contains("<li>Last Name is required.</li>", b.Html)
        ' The list page is checked so that neither failed save has stored the title.
        b.Get("Employees/ShowEmployeesTable.aspx")
        Assert.DoesNotContain("Unsaved", b.Html)
    End Sub

    <Fact> Public Sub ShowEmployeesTableListsEmployeesAndDeletesARow()
        Dim b = site.NewBrowser()
        b.Get("Employees/ShowEmployeesTable.aspx")
        Assert.Contains("Davolio", b.Html)
        ' RowOf picks the delete button nearest above the row showing the name. The first name
        ' must still be listed afterwards, so only that one row was removed.
        b.Post(imageButton:=RowOf(b, "Dodsworth", "EmployeesRowDeleteButton"))
        NoAlert(b)
        Assert.Contains("Davolio", b.Html)
        Assert.DoesNotContain("Dodsworth", b.Html)
    End Sub

    ' Finds the employee with the search box, saves the record (rich-text notes too) and an order's field.
    Private Sub EditsEmployeeAndOrders(page As String, lastName As String)
        Dim b = site.NewBrowser()
        b.Get("Employees/" & page & ".aspx")
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("EmployeesSearch"), lastName}}, eventTarget:=b.NameOf_("_EmployeesSearchButton__Button"))
        Assert.Contains("value=""" & lastName & """", b.Html)
        ' The ship-name field of the first order row of the employee's orders, found by the end of
        ' its name.
        Dim ship = b.Fields().Keys.First(Function(k) k.EndsWith("$ctl00$ShipName1"))
        b.Post(New Dictionary(Of String, String) From {{"ctl00$PageContent$Title", "Senior Rep"},
            {"ctl00$PageContent$Notes", "<p>Likes <b>tea</b>.</p>"}, {ship, "Renamed Ship"}}, b.NameOf_("EmployeesSaveButton"))
        NoAlert(b)
        ' A second browser reads the record back, so the checks see what was stored, not what the
        ' first browser last posted.
        b = site.NewBrowser()
        b.Get("Employees/" & page & ".aspx")
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("EmployeesSearch"), lastName}}, eventTarget:=b.NameOf_("_EmployeesSearchButton__Button"))
        Dim f = b.Fields()
        Assert.Equal("Senior Rep", f("ctl00$PageContent$Title"))
        ' Trimmed because the notes come back from a text area, where surrounding whitespace can
        ' differ from what was posted.
        Assert.Equal("<p>Likes <b>tea</b>.</p>", f("ctl00$PageContent$Notes").Trim())
        Assert.Equal("Renamed Ship", f(ship))
        Assert.Contains("Shared/ExportFieldValue.aspx?Table=", b.Html)
    End Sub

    <Fact> Public Sub SelectEditEmployeesSavesTheEmployeeAndItsOrders()
        EditsEmployeeAndOrders("SelectEditEmployees", "Leverling")
    End Sub

    <Fact> Public Sub SearchEditEmployeesSavesTheEmployeeAndItsOrders()
        EditsEmployeeAndOrders("SearchEditEmployees", "Peacock")
    End Sub

    <Fact> Public Sub EmployeesWebReportShowsTheReport()
        Dim b = site.NewBrowser()
        b.Get("Employees/EmployeesWebReport.aspx")
        NoAlert(b)
        Assert.Contains("Davolio", b.Html)
        Assert.Contains("Buchanan", b.Html)
    End Sub

    <Fact> Public Sub EditSuppliersSavesTheSupplierAndItsProducts()
        Dim b = site.NewBrowser()
        ' The supplier is picked by the query string; the added product row becomes the ctl00
        ' item.
        b.Get("Suppliers/EditSuppliers.aspx?Suppliers=1")
        b.Post(imageButton:=b.NameOf_("ProductsAddButton"))
        Dim p = "ctl00$PageContent$ProductsTableControlRepeater$ctl00$"
        ' One postback carries the supplier's contact, the new product's fields and another
        ' product's price. The last argument presses the delete button of the row whose input
        ' holds that product name; value= in the search text keeps RowOf from stopping at other
        ' occurrences of the name.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ContactName"), "Charlotte C."}, {p & "ProductName", "Test Tea"},
            {p & "CategoryID", "1"}, {Prefix(b, "ProductName", "Chai") & "UnitPrice", "20"}},
            RowOf(b, "value=""Aniseed Syrup""", "ProductsRowDeleteButton"))
        ' Only this save commits the changes gathered by the postbacks before it; the GET after it
        ' shows the stored state.
        b.Post(eventTarget:=b.NameOf_("_SaveButton__Button"))
        b.Get("Suppliers/EditSuppliers.aspx?Suppliers=1")
        NoAlert(b)
        Assert.Contains("Charlotte C.", b.Html)
        Assert.Contains("value=""Test Tea""", b.Html)
        Assert.DoesNotContain("Aniseed Syrup", b.Html)
        ' The price is posted as "20" and comes back formatted as currency, $20.00.
        Assert.Equal("$20.00", b.Fields()(Prefix(b, "ProductName", "Chai") & "UnitPrice"))
    End Sub

    <Fact> Public Sub ShowSuppliersTableListsFiltersExportsAndDeletes()
        Dim b = site.NewBrowser()
        b.Get("Suppliers/ShowSuppliersTable.aspx")
        Assert.Contains("Exotic Liquids", b.Html)
        Assert.Contains("SelectFileToImport.aspx?TableName=", b.Html)
        ' The country list is posted with itself as the event target, as its automatic postback on
        ' change does.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CountryFilter"), "Japan"}}, eventTarget:=b.NameOf_("CountryFilter"))
        Assert.Contains("Tokyo Traders", b.Html)
        Assert.DoesNotContain("Exotic Liquids", b.Html)
        b.Post(imageButton:=RowOf(b, "Tokyo Traders", "SuppliersRowEditButton"))
        ' The row edit button leads to the edit page for that supplier's key, here 4.
        Assert.EndsWith("Suppliers/EditSuppliers.aspx?Suppliers=4", b.Url)
        b.Get("Suppliers/ShowSuppliersTable.aspx")
        ' The reset clears the country filter before a row from another country is looked up.
        b.Post(imageButton:=b.NameOf_("SuppliersResetButton"))
        ' This row button loads that supplier's products into the product table on the same page.
        b.Post(imageButton:=RowOf(b, "New Orleans Cajun Delights", "SuppliersRowUpdatePanelsButton"))
        NoAlert(b)
        Assert.Contains("Gumbo Mix", b.Html)
        ' Each entry is "button|file name"; each export starts from a fresh GET, because the file
        ' response replaces the page. The file name is compared with its quotes trimmed.
        For Each kv In {"SuppliersExportCSVButton|Suppliers.csv", "SuppliersExportExcelButton|Suppliers.xls", "SuppliersPDFButton|Suppliers.pdf",
                        "SuppliersWordButton|Suppliers.doc", "ProductsExportCSVButton|Products.csv"}
            b.Get("Suppliers/ShowSuppliersTable.aspx")
            b.Post(imageButton:=b.NameOf_(kv.Split("|"c)(0)))
            Assert.Equal(kv.Split("|"c)(1), b.Response.Content.Headers.ContentDisposition.FileName.Trim(""""c))
        Next
        ' b.Html now holds the products CSV from the last export. These checks show it lists the
        ' products of the supplier chosen earlier and leaves out the other supplier.
        Assert.Contains("Gumbo Mix", b.Html)
        Assert.DoesNotContain("Exotic Liquids", b.Html)
        b.Get("Suppliers/ShowSuppliersTable.aspx")
        ' The selection box name is read once and reused after later GETs, so it must stay the
        ' same across reloads.
        Dim sel = RowOf(b, "Boston Crab Meat", "ProductsRecordRowSelection")
        ' "on" is the value a checked box posts; with the edit button, the selected product opens
        ' in its edit page.
        b.Post(New Dictionary(Of String, String) From {{sel, "on"}}, b.NameOf_("ProductsEditButton"))
        Assert.Contains("Products/EditProducts.aspx?Products=", b.Url)
        b.Get("Suppliers/ShowSuppliersTable.aspx")
        b.Post(New Dictionary(Of String, String) From {{sel, "on"}}, b.NameOf_("ProductsDeleteButton"))
        NoAlert(b)
        Assert.DoesNotContain("Boston Crab Meat", b.Html)
        b.Post(imageButton:=RowOf(b, "Refrescos Americanas", "SuppliersRowDeleteButton"))
        Assert.DoesNotContain("Carlos Diaz", b.Html)
        ' A whole supplier is removed two ways: by its row delete button, and by checking its
        ' selection box and using the table's delete button.
        b.Post(New Dictionary(Of String, String) From {{RowOf(b, "Lars Peterson", "SuppliersRecordRowSelection"), "on"}}, b.NameOf_("SuppliersDeleteButton"))
        NoAlert(b)
        Assert.DoesNotContain("Lars Peterson", b.Html)
    End Sub
End Class
