' The Customers pages, run over HTTP against the started site as a user runs them.
Imports System.Text.RegularExpressions
Imports Xunit


''' <summary>
''' Drives the Customers pages through browsers from the shared Site fixture. Each test starts a new
''' browser, loads a page and posts forms the way the page's controls would, naming the control that
''' raised the postback either as eventTarget or as a clicked image button. It then checks the
''' returned HTML or the URL where the browser ended. Control names carry ASP.NET naming-container
''' prefixes, so P holds the content-placeholder prefix, while Names and Row pull the longer per-row
''' names out of the page itself.
''' </summary>
Public Class CustomersPageTests
    Implements IClassFixture(Of Site)
    Private ReadOnly site As Site
    ''' <summary>
    ''' ASP.NET's unique-name prefix for controls inside the master page's PageContent placeholder.
    ''' </summary>
    Private Const P As String = "ctl00$PageContent$"

    Public Sub New(s As Site)
        site = s
    End Sub

    ''' <summary>
    ''' Arguments alternate name, value. A later duplicate name overwrites the earlier one, and an
    ''' odd count throws on the missing value.
    ''' </summary>
    Private Shared Function Form(ParamArray kv As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To kv.Length - 1 Step 2
            d(kv(i)) = kv(i + 1)
        Next
        Return d
    End Function

    ' The names of the inputs whose name ends with suffix, in page order.
    Private Shared Function Names(b As Browser, suffix As String) As List(Of String)
        ' The $ required before suffix keeps out a name that is the suffix alone; e.g.
        ' OrdersRowViewButton gives each order row's view button, first row first.
        Return Regex.Matches(b.Html, "name=""([^""]*\$" & Regex.Escape(suffix) & ")""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ' The name prefix of the edit table's row whose Customer ID box holds id ("" for a new row).
    Private Shared Function Row(b As Browser, id As String) As String
        ' For "" the new row is the one whose box has no value attribute at all; otherwise it is
        ' the box whose value is exactly id. First throws when nothing matches. The prefix ends in
        ' $, so appending CompanyName or ContactName names that row's other boxes.
        Dim m = Regex.Matches(b.Html, "<input[^>]*name=""([^""]*\$)CustomerID""[^>]*>").Cast(Of Match)().First(
            Function(x) If(id = "", Not x.Value.Contains(" value="), x.Value.Contains(" value=""" & id & """")))
        Return m.Groups(1).Value
    End Function

    <Fact> Public Sub SearchAndShowCustomersTable_FiltersByCountryThenCity()
        Dim b = site.NewBrowser()
        b.Get("Customers/SearchAndShowCustomersTable.aspx")
        ' Posting with the dropdown as event target stands in for its automatic postback, which
        ' must refill the city list for Germany before the filter button is used.
        b.Post(Form(P & "CountryDropDown", "Germany"), eventTarget:=P & "CountryDropDown")
        Assert.Contains("<option value=""Berlin"">", b.Html)
        b.Post(Form(P & "CityFilter", "Berlin"), eventTarget:=P & "CustomersFilterButton$_Button")
        Assert.Contains("Alfreds Futterkiste", b.Html)
        Assert.DoesNotContain("Frankenversand", b.Html)
    End Sub

    <Fact> Public Sub EditCustomersTable_AddsChangesAndDeletesInPlace()
        Dim b = site.NewBrowser()
        b.Get("Customers/EditCustomersTable.aspx")
        ' The Add button adds an empty row, found next by its CustomerID box having no value.
        b.Post(imageButton:=P & "CustomersAddButton")
        Dim n = Row(b, "")
        ' A single save carries both the new row's fields and an edit to the existing ANATR row.
        b.Post(Form(n & "CustomerID", "NEWCO", n & "CompanyName", "New Company", Row(b, "ANATR") & "ContactName", "Ana Changed",
                    Row(b, "ANATR") & "EmailAddress", "ana.trujillo.sales-department@anatr.example"), P & "CustomersSaveButton")
        Assert.Contains("value=""New Company""", b.Html)
        ' NEWCO's row is found by the value now in its box; Save follows the delete, so the fresh
        ' GET below shows whether the removal was stored.
        b.Post(imageButton:=Row(b, "NEWCO") & "CustomersRowDeleteButton")
        b.Post(imageButton:=P & "CustomersSaveButton")
        ' A fresh GET shows what was stored rather than what the postback echoed back.
        b.Get("Customers/EditCustomersTable.aspx")
        Assert.Contains("value=""Ana Changed""", b.Html)
        Assert.DoesNotContain("NEWCO", b.Html)
        b.Get("Customers/ShowCustomersTable.aspx")
        ' The changed email must appear on the read-only page as a mailto link.
        Assert.Contains("<a href='mailto:ana.trujillo.sales-department@anatr.example'", b.Html)
    End Sub

    <Fact> Public Sub EditCustomersTable_RefusesAnEmptyRequiredField()
        Dim b = site.NewBrowser()
        b.Get("Customers/EditCustomersTable.aspx")
        ' Blanking the required Company Name must refuse the save: the message names the field and
        ' a reload still shows the old name.
        b.Post(Form(Row(b, "AROUT") & "CompanyName", ""), P & "CustomersSaveButton")
        Assert.Contains("Please correct the following:<ul><li>Company Name is required.", b.Html)
        b.Get("Customers/EditCustomersTable.aspx")
        Assert.Contains("value=""Around the Horn""", b.Html)
    End Sub

    <Fact> Public Sub SearchCustomers_ShowsTheCustomersOrdersAndTheirButtons()
        ' Each step starts from its own fresh search for FOLKO, so one step's navigation or
        ' deletion does not carry into the next.
        Dim search = Function()
                         Dim b = site.NewBrowser()
                         b.Get("Customers/SearchCustomers.aspx")
                         b.Post(Form(P & "CustomersSearch", "FOLKO"), eventTarget:=P & "CustomersSearchButton$_Button")
                         Return b
                     End Function
        Dim v = search()
        Assert.Contains("Folk och f", v.Html)
        ' The first row's view button leads to order 10253; below, the second row's checkbox with
        ' Edit leads to 10286.
        v.Post(imageButton:=Names(v, "OrdersRowViewButton")(0))
        Assert.Contains("Orders/ShowOrders.aspx?Orders=10253", v.Url)
        Dim e = search()
        e.Post(Form(Names(e, "OrdersRecordRowSelection")(1), "on"), P & "OrdersEditButton")
        Assert.Contains("Orders/EditOrders.aspx?Orders=10286", e.Url)
        Dim d = search()
        ' The delete runs last so the earlier steps still see both orders; FOLKO's two orders drop
        ' to one in TotalItems.
        d.Post(imageButton:=Names(d, "OrdersRowDeleteButton")(0))
        Assert.Matches("TotalItems"">1<", d.Html)
    End Sub

    <Fact> Public Sub ShowCustomers_ShowsTheCustomersOrdersWithNewEditCopyDeleteAndExports()
        ' Each step reloads FRANK's page in a new browser, so the delete at the end does not
        ' affect the New, Copy or export checks.
        Dim go = Function()
                     Dim b = site.NewBrowser()
                     b.Get("Customers/ShowCustomers.aspx?Customers=FRANK")
                     Return b
                 End Function
        Dim n = go()
        Assert.Contains("$28.87", n.Html)
        n.Post(imageButton:=P & "OrdersNewButton")
        ' New opens the add page with no key, while Copy below passes the selected order, 10275,
        ' as the Orders parameter.
        Assert.EndsWith("Orders/AddOrders.aspx", n.Url)
        Dim c = go()
        c.Post(Form(Names(c, "OrdersRecordRowSelection")(0), "on"), P & "OrdersCopyButton")
        Assert.Contains("Orders/AddOrders.aspx?Orders=10275", c.Url)
        Dim x = go()
        ' The CSV export must send the file alone: the quoted values, with no page markup before
        ' or after them.
        x.Post(imageButton:=P & "OrdersExportCSVButton")
        Assert.Contains("""$128.91"",""Frankenversand""", x.Html)
        Assert.DoesNotContain("<html", x.Html)
        Dim d = go()
        ' The second row is the order showing $28.87; deleting it must leave the $128.91 order on
        ' the page.
        d.Post(Form(Names(d, "OrdersRecordRowSelection")(1), "on"), P & "OrdersDeleteButton")
        Assert.DoesNotContain("$28.87", d.Html)
        Assert.Contains("$128.91", d.Html)
    End Sub

    <Fact> Public Sub PrintCustomers_LaysOutTheCustomerAndOrdersForPrint()
        Dim b = site.NewBrowser()
        b.Get("Customers/PrintCustomers.aspx?Customers=ALFKI")
        ' The print layout carries the window.print() call together with the customer and one of
        ' its order amounts.
        Assert.Contains("window.print()", b.Html)
        Assert.Contains("Alfreds Futterkiste", b.Html)
        Assert.Contains("$35.84", b.Html)
    End Sub

    <Fact> Public Sub CustomersWebReport_ShowsTheCustomersAsAReport()
        Dim b = site.NewBrowser()
        b.Get("Customers/CustomersWebReport.aspx")
        ' The report joins the address lines with <br> in the form Street<br>City, Country -
        ' Postal Code.
        Assert.Contains("Obere Str. 57<br>Berlin, Germany - 12209", b.Html)
    End Sub
End Class
