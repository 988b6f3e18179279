' The ShowCustomersTable page, run over HTTP against the started site as a user runs it.
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Every test gets its own Browser, and so its own session, on the one site that the Site fixture
''' starts for this class; the database file is also shared by all of the class's tests.
''' </summary>
Public Class ShowCustomersTableTests
    Implements IClassFixture(Of Site)
    Private Const Page As String = "Customers/ShowCustomersTable.aspx"
    ''' <summary>
    ''' ASP.NET gives this prefix to the names of controls inside the master page's content region,
    ''' so every posted field and button name in these tests starts with it.
    ''' </summary>
    Private Const P As String = "ctl00$PageContent$"
    Private ReadOnly site As Site

    Public Sub New(s As Site)
        site = s
    End Sub

    ''' <summary>The customer IDs of the listed rows, in order.</summary>
    Private Shared Function Ids(b As Browser) As String()
        ' Takes the five capital letters in the cell right after each row's delete button tag; for
        ' example, "RowDeleteButton" .../></td> <td>ALFKI</td>" yields ALFKI, and rows without
        ' that button are not counted.
        Return Regex.Matches(b.Html, "RowDeleteButton""[^>]*/></td>\s*<td>([A-Z]{5})</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>The strings a PDF's pages draw, joined in drawing order, so that a value wrapped over lines reads whole.</summary>
    Private Shared Function PdfText(pdf As Byte()) As String
        ' ISO-8859-1 maps each byte to exactly one character, so the indexes of regex matches on
        ' the string are also byte offsets into pdf.
        Dim latin = Text.Encoding.GetEncoding("iso-8859-1"), drawn As New Text.StringBuilder()
        For Each m As Match In Regex.Matches(latin.GetString(pdf), "<</Length \d+/Filter/FlateDecode>>\s*stream\n")
            ' A content stream: zlib's two header bytes, then the deflated page content.
            Dim at = m.Index + m.Length + 2
            ' DeflateStream reads raw deflate data, so the two zlib header bytes must be skipped
            ' first; it stops at the end of the deflate data, so the PDF bytes after the stream
            ' are not read as text.
            Using z As New IO.StreamReader(New IO.Compression.DeflateStream(New IO.MemoryStream(pdf, at, pdf.Length - at), IO.Compression.CompressionMode.Decompress), latin)
                ' Without Singleline, . never crosses a line break, so each capture stays on one
                ' line, while the greedy .* would span two Tj operators on the same line.
                For Each t As Match In Regex.Matches(z.ReadToEnd(), "\((.*)\) Tj")
                    ' Strings are joined with no separator, so text drawn as "roland.mendel@" on
                    ' one line and "ernsh.example" on the next reads as one address.
                    drawn.Append(t.Groups(1).Value)
                Next
            End Using
        Next
        Return drawn.ToString()
    End Function

    ''' <summary>
    ''' A new Browser has an empty cookie container, so each test starts from a fresh session and a
    ''' plain GET of the page.
    ''' </summary>
    Private Function Open() As Browser
        Dim b = site.NewBrowser()
        b.Get(Page)
        Return b
    End Function

    ''' <summary>
    ''' Post overwrites the field with this name among the form's current fields; a Nothing value
    ''' would remove the field instead.
    ''' </summary>
    Private Shared Function Change(name As String, value As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{P & name, value}}
    End Function

    <Fact> Public Sub ListsCustomersInsideTheMasterPage()
        Dim b = Open()
        Assert.Equal(Net.HttpStatusCode.OK, b.Response.StatusCode)
        Assert.Contains("Alfreds Futterkiste", b.Html)
        Assert.Contains("/Orders/AddOrders.aspx", b.Html)
        Assert.DoesNotContain("alert(", b.Html)
        Assert.Equal(100, Ids(b).Length)
    End Sub

    <Fact> Public Sub PagesFirstNextLastAndPageSize()
        Dim b = Open()
        ' The new size and the size button's event target go in one post.
        b.Post(Change("CustomersPagination$_PageSize", "10"), eventTarget:=P & "CustomersPagination$_PageSizeButton")
        Dim first = Ids(b)
        Assert.Equal(10, first.Length)
        ' Ten or eleven pages at ten rows each means that between 91 and 110 customers are listed.
        Assert.Matches("_TotalPages"">1[01]<", b.Html)
        b.Post(imageButton:=P & "CustomersPagination$_NextPage")
        Assert.Equal(10, Ids(b).Length)
        Assert.Empty(Ids(b).Intersect(first))
        b.Post(imageButton:=P & "CustomersPagination$_LastPage")
        Assert.InRange(Ids(b).Length, 1, 10)
        ' On the last page, the next-page button renders as disabled.
        Assert.Contains("name=""" & P & "CustomersPagination$_NextPage"" disabled", b.Html)
        b.Post(imageButton:=P & "CustomersPagination$_FirstPage")
        Assert.Equal(first, Ids(b))
    End Sub

    <Fact> Public Sub SortsByAHeaderAndReversesOnTheSecondClick()
        Dim b = Open()
        ' Header labels post back as link buttons; a second click on the same label reverses the
        ' order.
        b.Post(eventTarget:=P & "CompanyNameLabel1")
        Dim asc = Ids(b)
        b.Post(eventTarget:=P & "CompanyNameLabel1")
        Dim desc = Ids(b)
        Assert.Equal("ALFKI", asc(0))
        Assert.NotEqual(asc(0), desc(0))
        Assert.DoesNotContain("ALFKI", desc)
    End Sub

    <Fact> Public Sub SearchesAndAnUnmatchedSearchShowsAnEmptyList()
        Dim b = Open()
        b.Post(Change("CustomersSearch", "Futterkiste"), eventTarget:=P & "CustomersSearchButton$_Button")
        Assert.Equal({"ALFKI"}, Ids(b))
        b.Post(Change("CustomersSearch", "zzzqqq"), eventTarget:=P & "CustomersSearchButton$_Button")
        Assert.Empty(Ids(b))
        Assert.DoesNotContain("alert(", b.Html)
    End Sub

    <Fact> Public Sub FiltersByCountryAndCityThenResets()
        Dim b = Open()
        ' The list is posted as its own event target, as auto-postback does; the later city post
        ' carries the country from the returned form.
        b.Post(Change("CountryFilter", "Germany"), eventTarget:=P & "CountryFilter")
        Dim germany = Ids(b)
        Assert.Contains("ALFKI", germany)
        Assert.Contains("BLAUS", germany)
        Assert.DoesNotContain("ANATR", germany)
        b.Post(Change("CityFilter", "Berlin"), eventTarget:=P & "CityFilter")
        Assert.Contains("ALFKI", Ids(b))
        Assert.DoesNotContain("BLAUS", Ids(b))
        b.Post(imageButton:=P & "CustomersResetButton")
        Assert.Equal(100, Ids(b).Length)
    End Sub

    <Fact> Public Sub RefreshKeepsTheList()
        Dim b = Open()
        Dim before = Ids(b)
        b.Post(imageButton:=P & "CustomersRefreshButton")
        Assert.Equal(before, Ids(b))
    End Sub

    <Theory>
    <InlineData("CustomersExportCSVButton", ".csv", "Alfreds Futterkiste")>
    <InlineData("CustomersExportExcelButton", ".xls", "Alfreds Futterkiste")>
    <InlineData("CustomersPDFButton", ".pdf", "roland.mendel@ernsh.example")>
    <InlineData("CustomersWordButton", ".doc", "Alfreds Futterkiste")>
    Public Sub ExportsTheListedCustomers(button As String, extension As String, content As String)
        Dim b = Open()
        b.Post(imageButton:=P & button)
        ' The file name in Content-Disposition may be quoted, so the quotes are trimmed before the
        ' extension is checked.
        Assert.EndsWith(extension, b.Response.Content.Headers.ContentDisposition.FileName.Trim(""""c))
        ' PDF page text is deflated, so only PdfText can find the address; the other formats are
        ' read as UTF-8.
        Assert.Contains(content, If(extension = ".pdf", PdfText(b.Body), Text.Encoding.UTF8.GetString(b.Body)))
    End Sub

    <Fact> Public Sub DeletesTheSelectedCustomersAndARowAfterAnExportButNotOneWithOrders()
        Dim b = Open()
        ' ALFKI has orders, so deleting it fails with an alert and the row stays first.
        b.Post(imageButton:=P & "CustomersTableControlRepeater$ctl00$CustomersRowDeleteButton")
        Assert.Matches("alert\(""[^""]*FOREIGN KEY constraint failed", b.Html)
        Assert.Equal("ALFKI", Ids(b)(0))
        b.Post(Change("CustomersSearch", "Bodega"), eventTarget:=P & "CustomersSearchButton$_Button")
        ' The page is saved here because the export response replaces Html with the file's bytes.
        Dim listed = Ids(b), form = b.Html
        Assert.True(listed.Length > 3)
        b.Post(imageButton:=P & "CustomersExportCSVButton")
        b.Html = form ' the browser keeps the page it had
        ' ctl00 and ctl01 are the check boxes of the first two rows, so those two rows are the
        ' ones deleted.
        b.Post(New Dictionary(Of String, String) From {
            {P & "CustomersTableControlRepeater$ctl00$CustomersRecordRowSelection", "on"},
            {P & "CustomersTableControlRepeater$ctl01$CustomersRecordRowSelection", "on"}}, imageButton:=P & "CustomersDeleteButton")
        Assert.Equal(listed.Skip(2), Ids(b))
        ' After that delete, ctl00 is the row that was third, so the list loses one more row.
        b.Post(imageButton:=P & "CustomersTableControlRepeater$ctl00$CustomersRowDeleteButton")
        Assert.Equal(listed.Skip(3), Ids(b))
    End Sub

    <Fact> Public Sub RowViewLeadsToShowCustomersWithTheRowsId()
        Dim b = Open()
        b.Post(imageButton:=P & "CustomersTableControlRepeater$ctl00$CustomersRowViewButton")
        ' AllowAutoRedirect is on, so Url is the address after the redirect.
        Assert.EndsWith("/Customers/ShowCustomers.aspx?Customers=ALFKI", b.Url)
    End Sub
End Class
