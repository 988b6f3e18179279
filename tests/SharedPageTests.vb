' The shared pages and page methods, run over HTTP against the started site: import, field export, page methods.
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' xUnit gives every test in this class the same Site instance through the constructor.
''' </summary>
Public Class SharedPageTests
    Implements IClassFixture(Of Site)
    Private ReadOnly site As Site

    Public Sub New(s As Site)
        site = s
    End Sub

    ' Opens the import window as ShowCustomersTable's Import button does and posts the file.
    Private Function Import(csv As String) As Browser
        Dim b = site.NewBrowser()
        b.Get("Customers/ShowCustomersTable.aspx")
        b.Get("Customers/" & Regex.Match(WebUtility.HtmlDecode(b.Html), "window\.open\('([^']*SelectFileToImport[^']*)'").Groups(1).Value)
        b.Post(submit:=b.NameOf_("ImportButton"), fileField:=b.NameOf_("ImportFile"), fileName:="customers.csv", fileText:=csv)
        Return b
    End Function

    <Fact> Public Sub ImportAddsTwoCustomersToTheList()
        ' The third line quotes its fields, so the comma inside the company name stays in one
        ' field. The header's "Company Name", with a space, must match the company column.
        Dim b = Import("CustomerID,Company Name,City" & vbLf & "IMPA1,Imported Alpha Ltd,Oslo" & vbLf & """IMPB2"",""Imported Beta, Inc"",Bergen" & vbLf)
        Assert.Contains("2 record(s) added to Customers.", b.Html)
        b.Get("Customers/ShowCustomersTable.aspx")
        ' The search must return the two imported rows and not customers that were already there.
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CustomersSearch"), "Imported"}}, eventTarget:="ctl00$PageContent$CustomersSearchButton$_Button")
        Assert.DoesNotContain("Alfreds Futterkiste", b.Html)
        Assert.Contains("Imported Alpha Ltd", b.Html)
        Assert.Contains("Imported Beta, Inc", b.Html)
    End Sub

    <Fact> Public Sub ImportRefusesAnUnknownColumn()
        ' A single unknown header column stops the whole file, so no row is imported.
        Dim b = Import("CustomerID,CompanyName,Shoe Size" & vbLf & "IMPC3,Imported Gamma,44" & vbLf)
        Assert.Contains("Nothing was imported: the table Customers has no column Shoe Size.", b.Html)
    End Sub

    ' SelectCategories' picture, its rollover (the GetImage page method) and its article link, followed as a browser does.
    <Fact> Public Sub ExportFieldValueServesTheLinkedPictureAndArticle()
        Dim b = site.NewBrowser()
        b.Get("Categories/SelectCategories.aspx")
        ' Script arguments in attributes are HTML-encoded, so the page is decoded before the URLs
        ' and the GetImage arguments are matched. The three arguments appear inside the script as
        ' quoted strings with escaped quotes.
        Dim page = WebUtility.HtmlDecode(b.Html)
        Dim article = Regex.Match(page, "window\.open\('([^']*ExportFieldValue[^']*)'").Groups(1).Value
        Dim args = Regex.Match(page, "PageMethods\.GetImage\(\\""([^\\]*)\\"", \\""([^\\]*)\\"", \\""([^\\]*)\\""").Groups
        b.PostJson("Categories/SelectCategories.aspx/GetImage", "{""tableName"":""" & args(1).Value & """,""recordID"":""" & args(2).Value & """,""columnName"":""" &
                   args(3).Value & """,""title"":""Picture"",""persist"":false,""popupWindowHeight"":200,""popupWindowWidth"":300,""popupWindowScrollBar"":true}")
        ' Two picture URLs are fetched: the img src written in the page, and the IMG src inside
        ' the GetImage answer, whose JSON escapes are undone first. Each must be served as PNG,
        ' whose signature starts with byte 0x89.
        For Each url In {Regex.Match(page, "<img [^>]*src=""([^""]*ExportFieldValue[^""]*)""").Groups(1).Value, Regex.Match(Regex.Unescape(b.Html), "<IMG src =""([^""]+)""").Groups(1).Value}
            b.Get("Categories/" & url)
            Assert.Equal("image/png", b.Response.Content.Headers.ContentType.MediaType)
            Assert.Equal(&H89, b.Body(0))
        Next
        ' The article link must be served as a text attachment named after the category, with the
        ' category name at the start of its body.
        b.Get("Categories/" & article)
        Assert.Equal("attachment; filename=""Beverages.txt""", b.Response.Content.Headers.ContentDisposition.ToString())
        Assert.StartsWith("Beverages", b.Html)
    End Sub

    ' A long note's rollover (the GetRecordFieldValue page method) with the names that the page wrote, and with plain ones.
    <Fact> Public Sub PageMethodsAnswerFieldValueAndSuggestions()
        Dim b = site.NewBrowser()
        b.Get("Employees/ShowEmployeesTable.aspx")
        ' The record and column arguments are the ones the page wrote into its GetRecordFieldValue
        ' call; rest is the JSON tail shared by both calls.
        Dim args = Regex.Match(WebUtility.HtmlDecode(b.Html), "PageMethods\.GetRecordFieldValue\(\\""([^\\]*)\\"",\\""([^\\]*)\\"", \\""([^\\]*)\\""").Groups
        Dim rest = """,""fieldName"":""Notes"",""title"":""Notes"",""persist"":false,""popupWindowHeight"":200,""popupWindowWidth"":300,""popupWindowScrollBar"":true}"
        b.PostJson("Employees/ShowEmployeesTable.aspx/GetRecordFieldValue", "{""tableName"":""" & args(1).Value & """,""recordID"":""" & args(2).Value & """,""columnName"":""" & args(3).Value & rest)
        Assert.Contains("after years as a sales representative.", b.Html)
        ' A call naming a column and a type that the page did not write must fail and return none
        ' of that column's content.
        b.PostJson("Employees/ShowEmployeesTable.aspx/GetRecordFieldValue", "{""tableName"":""ValraNix.Business.EmployeesTable, ValraNix.Business"",""recordID"":""" & args(2).Value & """,""columnName"":""Password" & rest)
        Assert.False(b.Response.IsSuccessStatusCode)
        Assert.DoesNotContain("andrew123", b.Html)
        b.PostJson("Customers/ShowCustomersTable.aspx/GetAutoCompletionList_CustomersSearch", "{""prefixText"":""ber"",""count"":10}")
        ' The answer is read from its first "[", each quoted string is taken with escapes allowed
        ' and unescaped, then trimmed of quotes, dots and spaces. Every suggestion must then start
        ' with the prefix, ignoring case.
        Dim items = Regex.Matches(b.Html.Substring(b.Html.IndexOf("[")), """((?:[^""\\]|\\.)*)""").Cast(Of Match)().Select(Function(m) Regex.Unescape(m.Groups(1).Value).Trim(""""c, "."c, " "c)).ToList()
        Assert.NotEmpty(items)
        Assert.All(items, Sub(s) Assert.StartsWith("ber", s, StringComparison.OrdinalIgnoreCase))
        ' A prefix that begins a later part of a hyphenated name still finds that name.
        b.PostJson("Customers/ShowCustomersTable.aspx/GetAutoCompletionList_CustomersSearch", "{""prefixText"":""suey"",""count"":10}")
        Assert.Contains("Chop-suey Chinese", b.Html)
    End Sub
End Class
