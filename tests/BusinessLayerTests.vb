' Tests of the data layer through the business classes, called as the pages call them, on a fresh database made from
' database/ValraNix.sql.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports BaseClasses.Data
Imports ValraNix.Business
Imports Xunit

''' <summary>
''' Builds a throwaway SQLite database for the business-layer tests. It makes a uniquely named
''' temporary folder, creates ValraNix.db there through the Mono.Data.Sqlite provider, runs the
''' whole repository script database/ValraNix.sql against it as one command, and sets the
''' AppDomain's DataDirectory to that folder. xUnit makes one FreshDatabase per test class and hands
''' it to each BusinessLayerTests instance, so all of that class's tests read the same database.
''' Dispose deletes the folder once the class is done.
''' </summary>
Public Class FreshDatabase
    Implements IDisposable
    Private ReadOnly dir As String

    Public Sub New()
        ' A new GUID in the folder name keeps repeated or parallel runs from sharing one database
        ' file.
        dir = Path.Combine(Path.GetTempPath(), "valranix-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Using conn As DbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection()
            conn.ConnectionString = "Data Source=" & Path.Combine(dir, "ValraNix.db")
            conn.Open()
            Using cmd As DbCommand = conn.CreateCommand()
                cmd.CommandText = File.ReadAllText(Path.Combine(RepoDir(), "database", "ValraNix.sql"))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        AppDomain.CurrentDomain.SetData("DataDirectory", dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' CallerFilePath fills file with this source file's path, e.g.
    ''' &lt;repo&gt;/tests/BusinessLayerTests.vb. The first GetDirectoryName drops the file name and
    ''' the second drops tests, leaving the repository folder, so the script is found in the source
    ''' tree rather than in the build output.
    ''' </summary>
    Private Shared Function RepoDir(<CallerFilePath> Optional file As String = "") As String
        Return Path.GetDirectoryName(Path.GetDirectoryName(file))
    End Function
End Class

Public Class BusinessLayerTests
    Implements IClassFixture(Of FreshDatabase)

    Public Sub New(db As FreshDatabase)
        ' xUnit builds a new instance for each test, so every test runs under en-US; expected
        ' texts such as "$218.49" and "7/16/1996" depend on it.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
    End Sub

    ''' <summary>
    ''' Wraps one column comparison in the WhereClause that GetRecords, GetRecordCount and GetSum
    ''' take.
    ''' </summary>
    Private Shared Function Where(col As BaseColumn, op As BaseFilter.ComparisonOperator, value As String) As WhereClause
        Dim wc As New WhereClause()
        wc.iAND(col, op, value, False, False)
        Return wc
    End Function

    <Fact> Public Sub CustomersPageFilteredAndSorted()
        Dim wc As WhereClause = Where(CustomersTable.Country, BaseFilter.ComparisonOperator.EqualsTo, "USA")
        Dim ob As New OrderBy(True, True)
        ob.Add(CustomersTable.CompanyName, OrderByItem.OrderDir.Asc)
        ' Find returns the item just added and Reverse flips it, so the records come out in
        ' descending CompanyName order.
        ob.Find(CustomersTable.CompanyName).Reverse()
        ' Page indexes start at 0. With the 8 USA customers in pages of 3, page 1 holds the 4th to
        ' 6th, page 2 the last 2 and page 3 none, as the asserts below check.
        Dim page() As CustomersRecord = CustomersTable.GetRecords(wc, ob, 1, 3)
        Assert.Equal({"OLDWO", "LETSS", "LAZYK"}, page.Select(Function(r) r.CustomerID).ToArray())
        Assert.Equal(8, CustomersTable.GetRecordCount(wc))
        Assert.Equal(2, CustomersTable.GetRecords(wc, ob, 2, 3).Length)
        Assert.Empty(CustomersTable.GetRecords(wc, ob, 3, 3))
    End Sub

    <Fact> Public Sub RecordReadByTheIdInItsUrl()
        Dim kv As New KeyValue()
        kv.AddElement(OrdersTable.OrderID.InternalName, "10248")
        ' The key goes in as the KeyValue's XML string; the last assert reads the same row from
        ' the bare id "10248" with False.
        Dim rec As OrdersRecord = OrdersTable.GetRecord(kv.ToXmlString(), True)
        Assert.Equal("10248", rec.GetID().ToString())
        Assert.Equal("BLONP", rec.CustomerID)
        Assert.Equal("$218.49", rec.Format(OrdersTable.Freight, "$#,##0.00;($#,##0.00)"))
        Assert.Equal("7/16/1996", rec.Format(OrdersTable.OrderDate))
        Assert.Equal("Federal Shipping", rec.Format(OrdersTable.ShipVia))
        Assert.Equal(rec.Freight, OrdersTable.GetRecord("10248", False).Freight)
    End Sub

    <Fact> Public Sub OrderDetailsAndOneFoundByItsTwoColumnKey()
        Dim details() As Order_DetailsRecord = Order_DetailsTable.GetRecords(Where(Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, "10248"), Nothing, 0, 100)
        Assert.Equal({2, 23, 25}, details.Select(Function(d) d.ProductID).ToArray())
        Dim kv As New KeyValue()
        kv.AddElement(Order_DetailsTable.OrderID.InternalName, "10248")
        kv.AddElement(Order_DetailsTable.ProductID.InternalName, "23")
        ' Both key columns go into one KeyValue, and GetID below must give back identical XML,
        ' elements in the same order.
        Dim d23 As Order_DetailsRecord = Order_DetailsTable.GetRecord(kv.ToXmlString(), False)
        Assert.Equal(10, d23.Quantity)
        Assert.Equal(kv.ToXmlString(), d23.GetID().ToXmlString())
        Assert.Equal("10 %", details(0).Format(Order_DetailsTable.Discount, "P0"))
        ' GetSum returns text: the Quantity values of order 10248's three lines add up to 60,
        ' d23's 10 among them.
        Assert.Equal("60", Order_DetailsTable.GetSum(Order_DetailsTable.Quantity, Where(Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, "10248"), Nothing, 0, 100))
    End Sub
End Class
