' The ShowCustomersTable page, run over HTTP against the started site as a user runs it.
Imports Xunit

Public Class ShowCustomersTableTests
    Implements IClassFixture(Of Site)
    Private ReadOnly site As Site

    Public Sub New(s As Site)
        site = s
    End Sub

    <Fact> Public Sub ListsCustomersInsideTheMasterPage()
        Dim b = site.NewBrowser()
        b.Get("Customers/ShowCustomersTable.aspx")
        Assert.Equal(Net.HttpStatusCode.OK, b.Response.StatusCode)
        Assert.Contains("Alfreds Futterkiste", b.Html)
    End Sub
End Class
