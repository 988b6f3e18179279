' The shared pages and page methods, run over HTTP against the started site: import, field export, page methods.
Imports System.Net
Imports System.Text.RegularExpressions
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports Xunit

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
        Dim b = Import("CustomerID,Company Name,City" & vbLf & "IMPA1,Imported Alpha Ltd,Oslo" & vbLf & """IMPB2"",""Imported Beta, Inc"",Bergen" & vbLf)
        Assert.Contains("2 record(s) added to Customers.", b.Html)
        b.Get("Customers/ShowCustomersTable.aspx")
        b.Post(New Dictionary(Of String, String) From {{b.NameOf_("CustomersSearch"), "Imported"}}, eventTarget:="ctl00$PageContent$CustomersSearchButton$_Button")
        Assert.DoesNotContain("Alfreds Futterkiste", b.Html)
        Assert.Contains("Imported Alpha Ltd", b.Html)
        Assert.Contains("Imported Beta, Inc", b.Html)
    End Sub

    <Fact> Public Sub ImportRefusesAnUnknownColumn()
        Dim b = Import("CustomerID,CompanyName,Shoe Size" & vbLf & "IMPC3,Imported Gamma,44" & vbLf)
        Assert.Contains("Nothing was imported: the table Customers has no column Shoe Size.", b.Html)
    End Sub

    <Fact> Public Sub ExportFieldValueServesPhotoAndPicture()
        Dim b = site.NewBrowser()
        For Each t In {New With {.Table = CType(EmployeesTable.Instance, PrimaryKeyTable), .Name = "Employees", .Field = "Photo", .Key = "EmployeeID"},
                       New With {.Table = CType(CategoriesTable.Instance, PrimaryKeyTable), .Name = "Categories", .Field = "Picture", .Key = "CategoryID"}}
            Dim id As New KeyValue()
            id.AddElement(t.Key, "2")
            Dim rec = CType(t.Table.CreateRecord(), PrimaryKeyRecord)
            b.Get(rec.FormatImageUrl(Nothing, CryptoUtils.Encrypt(t.Name), CryptoUtils.Encrypt(t.Field), CryptoUtils.Encrypt(id.ToXmlString()), 50))
            Assert.Equal("image/png", b.Response.Content.Headers.ContentType.MediaType)
            Assert.Equal(&H89, b.Body(0))
        Next
    End Sub

    <Fact> Public Sub ExportFieldValueDownloadsACategoryArticle()
        Dim b = site.NewBrowser()
        b.Get("Shared/ExportFieldValue.aspx?Table=" & CryptoUtils.Encrypt("Categories") & "&Field=" & CryptoUtils.Encrypt("Article") & "&Record=" & CryptoUtils.Encrypt(WebUtility.UrlEncode("2")) & "&Filename=Condiments.txt")
        Assert.Equal("attachment; filename=""Condiments.txt""", b.Response.Content.Headers.ContentDisposition.ToString())
        Assert.StartsWith("Condiments", b.Html)
    End Sub

    <Fact> Public Sub PageMethodsAnswerFieldValueAndSuggestions()
        Dim b = site.NewBrowser()
        b.PostJson("Customers/ShowCustomersTable.aspx/GetRecordFieldValue", "{""tableName"":""ValraNix.Business.CustomersTable, ValraNix.Business"",""recordID"":""ALFKI"",""columnName"":""City""," &
                   """fieldName"":""City"",""title"":""City"",""persist"":false,""popupWindowHeight"":200,""popupWindowWidth"":300,""popupWindowScrollBar"":true}")
        Assert.Contains("""Berlin""", b.Html)
        b.PostJson("Customers/ShowCustomersTable.aspx/GetImage", "{""tableName"":""" & CryptoUtils.Encrypt("Employees") & """,""recordID"":""" & CryptoUtils.Encrypt("3") & """,""columnName"":""" &
                   CryptoUtils.Encrypt("Photo") & """,""title"":""Photo"",""persist"":false,""popupWindowHeight"":200,""popupWindowWidth"":300,""popupWindowScrollBar"":true}")
        b.Get("Customers/" & Regex.Match(Regex.Unescape(b.Html), "<IMG src =""([^""]+)""").Groups(1).Value)
        Assert.Equal("image/png", b.Response.Content.Headers.ContentType.MediaType)
        b.PostJson("Customers/ShowCustomersTable.aspx/GetAutoCompletionList_CustomersSearch", "{""prefixText"":""ber"",""count"":10}")
        Dim items = Regex.Matches(b.Html.Substring(b.Html.IndexOf("[")), """((?:[^""\\]|\\.)*)""").Cast(Of Match)().Select(Function(m) Regex.Unescape(m.Groups(1).Value).Trim(""""c, "."c, " "c)).ToList()
        Assert.NotEmpty(items)
        Assert.All(items, Sub(s) Assert.StartsWith("ber", s, StringComparison.OrdinalIgnoreCase))
    End Sub
End Class
