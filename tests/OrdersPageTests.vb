' The Orders pages, run over HTTP against the started site as a user runs them.
Imports Xunit

''' <summary>
''' xUnit gives every test in this class the same Site instance through the constructor.
''' </summary>
Public Class OrdersPageTests
    Implements IClassFixture(Of Site)
    Private ReadOnly site As Site

    Public Sub New(s As Site)
        site = s
    End Sub

    ' The posted name of a ThemeButton's link.
    Private Shared Function Btn(id As String) As String
        Return "ctl00$PageContent$" & id & "$_Button"
    End Function

    ' Sets one field (by the end of its id) and posts it back as its control's own event.
    Private Shared Sub Change(b As Browser, idEnd As String, value As String)
        Dim n = b.NameOf_(idEnd)
        b.Post(New Dictionary(Of String, String) From {{n, value}}, eventTarget:=n)
    End Sub

    ' AddOrders with one detail row per product (the newest row comes first), each of quantity 2.
    Private Shared Function AddOrder(b As Browser, ParamArray products() As String) As Browser
        b.Get("Orders/AddOrders.aspx")
        For Each p In products
            b.Post(imageButton:=b.NameOf_("Order_DetailsAddButton"))
            Change(b, "ctl00_ProductID", p)
            Change(b, "ctl00_Quantity", "2")
        Next
        Return b
    End Function

    ''' <summary>
    ''' The header fields every save here needs; a new dictionary is returned each time, so callers
    ''' may add keys to it.
    ''' </summary>
    Private Shared Function Header(b As Browser, customer As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {b.NameOf_("PageContent_CustomerID"), customer}, {b.NameOf_("PageContent_EmployeeID"), "5"}, {b.NameOf_("PageContent_ShipVia"), "3"}}
    End Function

    <Fact> Public Sub AddOrdersSavesAnOrderWithTwoComputedDetailRows()
        Dim b = AddOrder(site.NewBrowser(), "2", "17")
        ' The total checks the row arithmetic: 2 x $19.00 = $38.00, plus 2 x $39.00 = $78.00,
        ' gives $116.00.
        Assert.Contains("$19.00", b.Html)  ' Chang's unit price, from the product
        Assert.Contains("$78.00", b.Html)  ' Alice Mutton: 2 x $39.00
        Assert.Contains("$116.00", b.Html) ' the total
        ' A successful save leaves AddOrders, which the next line tests.
        b.Post(Header(b, "BERAL"), eventTarget:=Btn("SaveButton"))
        Assert.DoesNotContain("AddOrders", b.Url)
        b.Get("Orders/ShowOrdersTableInTable.aspx")
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("OrdersSearch"), "Alimentación Berg"}}, eventTarget:=Btn("OrdersSearchButton"))
        ' The accented name is searched as typed, but the page writes the ó as the entity &#243;.
        Assert.Contains("Alimentaci&#243;n Berg", b.Html)
        Assert.Contains("Chang", b.Html)
        Assert.Contains("Alice Mutton", b.Html)
    End Sub

    <Fact> Public Sub AddOrdersSaveAndNewLeavesAnEmptyForm()
        Dim b = AddOrder(site.NewBrowser(), "17")
        b.Post(Header(b, "BERBO"), eventTarget:=Btn("SaveAndNewButton"))
        ' Save and new stays on AddOrders with the customer list back on its placeholder and no
        ' detail row left, since no product field id remains.
        Assert.Contains("AddOrders", b.Url)
        Assert.Equal("--PLEASE_SELECT--", b.Fields()(b.NameOf_("PageContent_CustomerID")))
        Assert.DoesNotContain("ctl00_ProductID", b.Html)
    End Sub

    <Fact> Public Sub AddOrdersCancelGoesBack()
        Dim b = site.NewBrowser()
        b.Get("Orders/AddOrders.aspx")
        b.Post(eventTarget:=Btn("CancelButton"))
        Assert.Equal(Net.HttpStatusCode.OK, b.Response.StatusCode)
        Assert.DoesNotContain("AddOrders", b.Url)
    End Sub

    <Fact> Public Sub AddOrdersRefusesADetailRowWithoutQuantity()
        Dim b = AddOrder(site.NewBrowser(), "17")
        Dim f = Header(b, "BERCO")
        ' The only detail row's quantity is blanked in the same dictionary as the header, so the
        ' save must stay on the page with the required message.
        f(b.NameOf_("ctl00_Quantity")) = ""
        b.Post(f, eventTarget:=Btn("SaveButton"))
        Assert.Contains("AddOrders", b.Url)
        Assert.Contains("Quantity is required.", b.Html)
    End Sub

    <Fact> Public Sub EditOrdersChangesAnOrderAndAddsAndDeletesADetailRow()
        Dim b = site.NewBrowser()
        b.Get("Orders/EditOrders.aspx?Orders=10248")
        ' Discount and quantity are changed in two postbacks, and the checks read the row after
        ' both have been applied.
        Change(b, "ctl01_Discount", "20 %")
        Change(b, "ctl01_Quantity", "20")
        Assert.Equal("20 %", b.Fields()(b.NameOf_("ctl01_Discount")))
        Assert.Contains("$144.00", b.Html)
        ' Once the first row is deleted and a row is added, the new row takes the ctl00 id, so the
        ' names below point at the new row.
        b.Post(imageButton:=b.NameOf_("ctl00_Order_DetailsRowDeleteButton"))
        b.Post(imageButton:=b.NameOf_("Order_DetailsAddButton"))
        Change(b, "ctl00_ProductID", "3")
        ' The new row's price, quantity and the header's ship name go with the save itself. The
        ' read-back shows the new product and no longer the deleted row's product.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ctl00_UnitPrice"), "10"}, {b.NameOf_("ctl00_Quantity"), "4"},
                                                      {b.NameOf_("PageContent_ShipName"), "Edited Ship"}}, eventTarget:=Btn("SaveButton"))
        Assert.DoesNotContain("EditOrders", b.Url)
        b.Get("Orders/ShowOrders.aspx?Orders=10248")
        Assert.Contains("Edited Ship", b.Html)
        Assert.Contains("Aniseed Syrup", b.Html)
        Assert.DoesNotContain("Chang", b.Html)
    End Sub

    <Fact> Public Sub ShowOrdersShowsAnOrderWithItsDetailsAndEditLeadsToEditOrders()
        Dim b = site.NewBrowser()
        b.Get("Orders/ShowOrders.aspx?Orders=10249")
        Assert.Contains("Mishi Kobe Niku", b.Html)
        b.Post(eventTarget:=Btn("EditButton"))
        Assert.EndsWith("Orders/EditOrders.aspx?Orders=10249", b.Url)
    End Sub

    <Fact> Public Sub SelectOrdersFindsAnOrderByFilterAndSearchAndEditsIt()
        Dim b = site.NewBrowser()
        b.Get("Orders/SelectOrders.aspx")
        ' Filter, reset and search each post the page's own controls. The reset clears the
        ' customer filter so the search runs over all orders.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CustomerIDFilter"), "ERNSH"}}, eventTarget:=Btn("OrdersFilterButton"))
        Assert.Contains("Ernst Handel", b.Html)
        b.Post(imageButton:=b.NameOf_("OrdersResetButton"))
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("OrdersSearch"), "Vins et alcools"}}, eventTarget:=Btn("OrdersSearchButton"))
        Assert.Contains("Vins et alcools Chevalier", b.Html)
        ' The edit button acts on the order the search left, here 10273.
        b.Post(imageButton:=b.NameOf_("OrdersEditButton"))
        Assert.EndsWith("Orders/EditOrders.aspx?Orders=10273", b.Url)
    End Sub

    <Fact> Public Sub SelectOrdersSuggestsACustomerOnceOpenedWithBothFiltersOnAll()
        Dim b = site.NewBrowser()
        b.Get("Orders/SelectOrders.aspx")
        ' The page is opened by GET before the page method is called, the case the test's name
        ' describes. The JSON body gives the typed prefix and the most suggestions wanted.
        b.PostJson("Orders/SelectOrders.aspx/GetAutoCompletionList_OrdersSearch", "{""prefixText"":""Er"",""count"":10}")
        Assert.Contains("Ernst Handel", b.Html)
    End Sub

    <Fact> Public Sub SelectEditOrdersFindsAnOrderAndSavesItsRecords()
        Dim b = site.NewBrowser()
        b.Get("Orders/SelectEditOrders.aspx")
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("OrdersSearch"), "Vins et alcools"}}, eventTarget:=Btn("OrdersSearchButton"))
        ' The title and rich notes are saved, then the order is found again from a fresh GET.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ContactTitle"), "Head Buyer"}, {b.NameOf_("Notes"), "<b>Rich</b> notes"}},
               eventTarget:=Btn("SaveButton"))
        b.Get("Orders/SelectEditOrders.aspx")
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("OrdersSearch"), "Vins et alcools"}}, eventTarget:=Btn("OrdersSearchButton"))
        Assert.Contains("Head Buyer", b.Html)
        ' On this page the saved markup comes back encoded as text, so the tags appear as
        ' &lt;b&gt;.
        Assert.Contains("&lt;b&gt;Rich&lt;/b&gt; notes", b.Html)
    End Sub

    ' A list page's first rows: the row button leads to its page, and the CSV export sends a file.
    Private Shared Sub RowAndExport(b As Browser, page As String, rowButton As String, target As String)
        b.Get(page)
        b.Post(imageButton:=b.NameOf_("ctl01_OrdersRow" & rowButton & "Button"))
        Assert.Contains(target, b.Url)
        b.Get(page)
        b.Post(imageButton:=b.NameOf_("OrdersExportCSVButton"))
        Assert.Equal("Orders.csv", b.Response.Content.Headers.ContentDisposition.FileName.Trim(""""c))
    End Sub

    <Fact> Public Sub ShowOrdersDetailTableBelowShowsTheSelectedOrdersDetails()
        Dim b = site.NewBrowser()
        b.Get("Orders/ShowOrdersDetailTableBelow.aspx")
        ' This row button loads the order's details into the table below the list on the same
        ' page.
        b.Post(imageButton:=b.NameOf_("ctl01_OrdersRowUpdatePanelsButton"))
        Assert.Contains("Scottish Longbreads", b.Html)
        RowAndExport(b, "Orders/ShowOrdersDetailTableBelow.aspx", "View", "Orders/ShowOrders.aspx?Orders=")
    End Sub

    <Fact> Public Sub ShowOrdersRecordInSeparateColumnShowsEachOrdersRecords()
        Dim b = site.NewBrowser()
        b.Get("Orders/ShowOrdersRecordInSeparateColumn.aspx")
        Assert.Contains("Margaret", b.Html)
        Assert.Contains("United Package", b.Html)
        RowAndExport(b, "Orders/ShowOrdersRecordInSeparateColumn.aspx", "Edit", "Orders/EditOrders.aspx?Orders=")
    End Sub

    <Fact> Public Sub ShowOrdersTableInTableNestsEachOrdersDetails()
        Dim b = site.NewBrowser()
        b.Get("Orders/ShowOrdersTableInTable.aspx")
        Assert.Contains("Carnarvon Tigers", b.Html)
        ' Posting the customer cell's link as the event target opens that customer's page.
        b.Post(eventTarget:=b.NameOf_("ctl01_CustomerID"))
        Assert.Contains("Customers/ShowCustomers.aspx?Customers=", b.Url)
        RowAndExport(b, "Orders/ShowOrdersTableInTable.aspx", "Copy", "Orders/AddOrders.aspx?Orders=")
        b.Get("Orders/ShowOrdersTableInTable.aspx")
        ' The Excel export's body is spreadsheet XML whose cells are Data elements; the checks
        ' find an employee name and a shipper name among them.
        b.Post(imageButton:=b.NameOf_("OrdersExportExcelButton"))
        Assert.Contains(">Buchanan</Data>", b.Html)
        Assert.Contains(">Federal Shipping</Data>", b.Html)
    End Sub
End Class
