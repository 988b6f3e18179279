' The Products and Categories pages, run over HTTP against the started site as a user runs them.
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' xUnit gives every test in this class the same Site instance through the constructor.
''' </summary>
Public Class ProductsPageTests
    Implements IClassFixture(Of Site)
    Private ReadOnly site As Site
    ''' <summary>
    ''' The name prefix of the page's content controls, used to build the event targets of the
    ''' buttons' links.
    ''' </summary>
    Private Const Content As String = "ctl00$PageContent$"

    Public Sub New(s As Site)
        site = s
    End Sub

    ''' <summary>
    ''' Reads the digits right after the first tag following a TotalItems attribute end, which is
    ''' the item count of the table. Gives "" when the page shows none.
    ''' </summary>
    Private Shared Function TotalItems(b As Browser) As String
        Return Regex.Match(b.Html, "TotalItems""[^>]*>(\d+)").Groups(1).Value
    End Function

    <Fact> Public Sub AddProductsSavesAProductAndRefusesOneWithoutAName()
        Dim b = site.NewBrowser()
        b.Get("Products/AddProducts.aspx")
        ' Checking the Discontinued box is posted as "on". Category 2 and supplier 3 are posted as
        ' keys, and the search result must show their names.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ProductName"), "Test Widget"}, {b.NameOf_("CategoryID"), "2"},
            {b.NameOf_("SupplierID"), "3"}, {b.NameOf_("Discontinued"), "on"}}, eventTarget:=Content & "SaveButton$_Button")
        Assert.EndsWith("Products/SelectProducts.aspx", b.Url)
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ProductsSearch"), "Test Widget"}}, eventTarget:=Content & "ProductsSearchButton$_Button")
        ' Line breaks are removed because . does not match a newline by default, and the row's
        ' cells are spread over several lines. The apostrophe appears as the entity &#39;.
        Assert.Matches("Test Widget</td>.*Condiments</td>.*Grandma Kelly&#39;s Homestead</td>.*Yes</td>", b.Html.Replace(vbLf, "").Replace(vbCr, ""))

        b.Get("Products/AddProducts.aspx")
        ' A blank name must keep the browser on AddProducts with the required message.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ProductName"), ""}}, eventTarget:=Content & "SaveButton$_Button")
        Assert.EndsWith("Products/AddProducts.aspx", b.Url)
        Assert.Contains("Product Name is required.", b.Html)
    End Sub

    <Fact> Public Sub EditProductsChangesAProduct()
        Dim b = site.NewBrowser()
        b.Get("Products/EditProducts.aspx?Products=5")
        Assert.Contains("Chef Anton&#39;s Gumbo Mix", b.Html)
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ProductName"), "Gumbo Mix Deluxe"}}, eventTarget:=Content & "SaveButton$_Button")
        b.Get("Products/EditProducts.aspx?Products=5")
        Assert.Contains("value=""Gumbo Mix Deluxe""", b.Html)
    End Sub

    <Fact> Public Sub SelectProductsFindsAProductByItsSupplierNameAndItsButtonsWork()
        Dim b = site.NewBrowser()
        ' Each pair is a button and the page it must end on. The search is repeated before each
        ' button because each one navigates away. Delete comes last so the earlier buttons still
        ' find product 39.
        For Each kv In {({"ProductsNewButton", "AddProducts.aspx"}), ({"ProductsEditButton", "EditProducts.aspx?Products=39"}),
                        ({"ProductsCopyButton", "AddProducts.aspx?Products=39"}), ({"ProductsDeleteButton", "SelectProducts.aspx"})}
            b.Get("Products/SelectProducts.aspx")
            b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CategoryIDFilter"), "8"}, {b.NameOf_("ProductsSearch"), "Orleans Cajun"}},
                   eventTarget:=Content & "ProductsSearchButton$_Button")
            Assert.Contains("Boston Crab Meat", b.Html)
            b.Post(imageButton:=b.NameOf_(kv(0)))
            Assert.EndsWith("Products/" & kv(1), b.Url)
        Next
        ' After the last round, delete has removed the product, so the list it returned no longer
        ' shows it.
        Assert.DoesNotContain("Boston Crab Meat", b.Html)
    End Sub

    <Fact> Public Sub ShowProductsTableRowCopyEditDelete()
        Dim b = site.NewBrowser()
        b.Get("Products/ShowProductsTable.aspx")
        ' NameOf_ is given only the end of the name, so the row buttons used here are whichever
        ' ones it resolves to; the checks only need a key in the resulting URL.
        b.Post(imageButton:=b.NameOf_("ProductsRowEditButton"))
        Assert.Matches("Products/EditProducts.aspx\?Products=\d+$", b.Url)
        b.Get("Products/ShowProductsTable.aspx")
        b.Post(imageButton:=b.NameOf_("ProductsRowCopyButton"))
        Assert.Matches("Products/AddProducts.aspx\?Products=\d+$", b.Url)
        b.Get("Products/ShowProductsTable.aspx")
        ' The search narrows the table to a single item, so the row delete that follows can only
        ' hit that item, and the count falls from 1 to 0.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("ProductsSearch"), "Hokkien"}}, eventTarget:=Content & "ProductsTableControl$ProductsSearchButton$_Button")
        Assert.Equal("1", TotalItems(b))
        b.Post(imageButton:=b.NameOf_("ProductsRowDeleteButton"))
        Assert.Equal("0", TotalItems(b))
    End Sub

    <Fact> Public Sub PrintProductsTableListsTheProducts()
        Dim b = site.NewBrowser()
        b.Get("Products/PrintProductsTable.aspx")
        Assert.Contains("Chai", b.Html) : Assert.Contains("Exotic Liquids", b.Html)
        Assert.Contains("Tarte au sucre", b.Html)
    End Sub

    <Fact> Public Sub EmailProductsTableMarksOutOfStockProducts()
        Dim b = site.NewBrowser()
        b.Get("Products/EmailProductsTable.aspx")
        ' An out-of-stock product is wrapped in red; a product in stock is written plain, followed
        ' by a space.
        Assert.Contains("<font color='red'>Alice Mutton</font>", b.Html)
        Assert.Contains("Chai ", b.Html)
        Assert.DoesNotContain("<font color='red'>Chai", b.Html)
    End Sub

    <Fact> Public Sub SelectCategoriesSearchesResetsFiltersAndDeletes()
        Dim b = site.NewBrowser()
        b.Get("Categories/SelectCategories.aspx")
        Assert.Contains("Beverages", b.Html)
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CategoriesSearch"), "Sea"}}, eventTarget:=Content & "CategoriesSearchButton$_Button")
        Assert.Contains("Seaweed and fish", b.Html)
        b.Post(imageButton:=b.NameOf_("CategoriesResetButton"))
        Assert.Contains("Soft drinks, coffees", b.Html)
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CategoryNameFilter"), "Gift Baskets"}}, eventTarget:=Content & "CategoriesFilterButton$_Button")
        Assert.Contains("Hampers of our", b.Html)
        ' The refresh after the delete reloads the list, and the deleted category's description
        ' must be gone from it.
        b.Post(imageButton:=b.NameOf_("CategoriesDeleteButton"))
        b.Post(imageButton:=b.NameOf_("CategoriesRefreshButton"))
        Assert.DoesNotContain("Hampers of our", b.Html)
    End Sub

    <Fact> Public Sub ShowCategoriesTableInTableExpandsListsExportsAndDeletes()
        Dim b = site.NewBrowser()
        b.Get("Categories/ShowCategoriesTableInTable.aspx")
        ' The unfiltered count is kept so the reset can be checked against it.
        Dim all = TotalItems(b)
        Assert.Contains("Chang", b.Html) : Assert.DoesNotContain("Aniseed Syrup", b.Html)
        ' The second row's expand button, index 1 among the matches. The first category's products
        ' show without it, and the second's only once it is pressed; pressing it again hides them.
        Dim second = Regex.Matches(b.Html, "name=""([^""]*CategoriesRowExpandCollapseRowButton)""")(1).Groups(1).Value
        b.Post(imageButton:=second)
        Assert.Contains("Aniseed Syrup", b.Html)
        b.Post(imageButton:=second)
        Assert.DoesNotContain("Aniseed Syrup", b.Html)

        ' The filter list posts itself as its own event target, as its change postback does.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CategoryNameFilter"), "Seafood"}}, eventTarget:=b.NameOf_("CategoryNameFilter"))
        Assert.Equal("1", TotalItems(b))
        b.Post(imageButton:=b.NameOf_("CategoriesResetButton"))
        Assert.Equal(all, TotalItems(b))
        ' Two clicks on the column heading sort the rows so that a later name comes first. The
        ' check starts at the first row selection box, so text above the grid does not count.
        b.Post(eventTarget:=b.NameOf_("CategoryNameLabel1"))
        b.Post(eventTarget:=b.NameOf_("CategoryNameLabel1"))
        Dim grid = b.Html.Substring(b.Html.IndexOf("CategoriesRecordRowSelection"))
        Assert.True(grid.IndexOf("Seafood") < grid.IndexOf("Beverages"))
        ' Each pair is an export button and a list of allowed media types; Contains is satisfied
        ' if the response type appears in that list. Html and Url are restored after each export,
        ' because the file response replaces them, and the next button is named from the restored
        ' page.
        For Each kv In {({"CategoriesExportCSVButton", "text/csv,application/octet-stream"}), ({"CategoriesExportExcelButton", "application/vnd.ms-excel"}),
                        ({"CategoriesPDFButton", "application/pdf"}), ({"CategoriesWordButton", "application/msword"})}
            Dim page = b.Html, url = b.Url
            b.Post(imageButton:=b.NameOf_(kv(0)))
            Assert.Contains(b.Response.Content.Headers.ContentType.MediaType, kv(1))
            b.Html = page : b.Url = url
        Next

        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CategoriesSearch"), "Frozen"}}, eventTarget:=Content & "CategoriesTableControl$CategoriesSearchButton$_Button")
        Assert.Equal("1", TotalItems(b))
        ' A row delete after a one-item search drops the count to 0. The selection box and table
        ' delete button must do the same for a second category.
        b.Post(imageButton:=b.NameOf_("CategoriesRowDeleteButton"))
        Assert.Equal("0", TotalItems(b))
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CategoriesSearch"), "Baking"}}, eventTarget:=Content & "CategoriesTableControl$CategoriesSearchButton$_Button")
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CategoriesRecordRowSelection"), "on"}}, imageButton:=b.NameOf_("CategoriesDeleteButton"))
        Assert.Equal("0", TotalItems(b))
    End Sub
End Class
