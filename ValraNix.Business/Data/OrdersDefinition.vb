' ValraNix.Data for the Orders table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Orders table definition with OrderID as the identity primary key. CustomerID is a
    ''' five-character string matching the Customers key, while EmployeeID, CreatedBy and UpdatedBy
    ''' all refer to Employees.EmployeeID and display its LastName.
    ''' </summary>
    Public Class OrdersDefinition
        ''' <summary>
        ''' ShipVia refers to Shippers by ShipperID, not by a column of the same name, and displays
        ''' the shipper's CompanyName. The three order dates use Format "d", a date only, while
        ''' CreatedOn and UpdatedOn use "g", a short date plus short time. Freight defaults to 0 and
        ''' shows as currency, so 12.5 reads $12.50 in en-US.
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Orders" ConnectionName="DatabaseValraNix">
    <Column Name="OrderID" Type="Number" PrimaryKey="true" Identity="true" Nullable="false" DisplayName="Order ID"/>
    <Column Name="CustomerID" Type="String" Size="5" FKTable="Customers" FKColumn="CustomerID" FKDisplay="CompanyName" DisplayName="Customer"/>
    <Column Name="EmployeeID" Type="Number" FKTable="Employees" FKColumn="EmployeeID" FKDisplay="LastName" DisplayName="Employee"/>
    <Column Name="OrderDate" Type="Date" Format="d" DisplayName="Order Date"/>
    <Column Name="RequiredDate" Type="Date" Format="d" DisplayName="Required Date"/>
    <Column Name="ShippedDate" Type="Date" Format="d" DisplayName="Shipped Date"/>
    <Column Name="ShipVia" Type="Number" FKTable="Shippers" FKColumn="ShipperID" FKDisplay="CompanyName" DisplayName="Ship Via"/>
    <Column Name="Freight" Type="Currency" Default="0" Format="C"/>
    <Column Name="ShipName" Type="String" Size="40" DisplayName="Ship Name"/>
    <Column Name="ShipAddress" Type="String" Size="60" DisplayName="Ship Address"/>
    <Column Name="ShipCity" Type="String" Size="15" DisplayName="Ship City"/>
    <Column Name="ShipRegion" Type="String" Size="15" DisplayName="Ship Region"/>
    <Column Name="ShipPostalCode" Type="String" Size="10" DisplayName="Ship Postal Code"/>
    <Column Name="ShipCountry" Type="String" Size="15" DisplayName="Ship Country"/>
    <Column Name="CreatedBy" Type="Number" FKTable="Employees" FKColumn="EmployeeID" FKDisplay="LastName" DisplayName="Created By"/>
    <Column Name="CreatedOn" Type="Date" Format="g" DisplayName="Created On"/>
    <Column Name="UpdatedBy" Type="Number" FKTable="Employees" FKColumn="EmployeeID" FKDisplay="LastName" DisplayName="Updated By"/>
    <Column Name="UpdatedOn" Type="Date" Format="g" DisplayName="Updated On"/>
</TableDefinition>.ToString()
        End Function
    End Class

    ''' <summary>
    ''' The constructor only runs the base adapter's constructor.
    ''' </summary>
    Public Class OrdersSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
