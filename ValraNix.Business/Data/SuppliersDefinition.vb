' ValraNix.Data for the Suppliers table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Suppliers table definition, the target of Products.SupplierID. SupplierID is the
    ''' identity primary key and CompanyName the only other required column.
    ''' </summary>
    Public Class SuppliersDefinition
        ''' <summary>
        ''' HomePage is a Clob, so unlike the other text columns it has no Size limit; the contact,
        ''' address and phone columns use the same sizes as in Customers.
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Suppliers" ConnectionName="DatabaseValraNix">
    <Column Name="SupplierID" Type="Number" PrimaryKey="true" Identity="true" Nullable="false" DisplayName="Supplier ID"/>
    <Column Name="CompanyName" Type="String" Nullable="false" Size="40" DisplayName="Company Name"/>
    <Column Name="ContactName" Type="String" Size="30" DisplayName="Contact Name"/>
    <Column Name="ContactTitle" Type="String" Size="30" DisplayName="Contact Title"/>
    <Column Name="Address" Type="String" Size="60"/>
    <Column Name="City" Type="String" Size="15"/>
    <Column Name="Region" Type="String" Size="15"/>
    <Column Name="PostalCode" Type="String" Size="10" DisplayName="Postal Code"/>
    <Column Name="Country" Type="String" Size="15"/>
    <Column Name="Phone" Type="String" Size="24"/>
    <Column Name="Fax" Type="String" Size="24"/>
    <Column Name="HomePage" Type="Clob" DisplayName="Home Page"/>
</TableDefinition>.ToString()
        End Function
    End Class

    ''' <summary>
    ''' The constructor only runs the base adapter's constructor.
    ''' </summary>
    Public Class SuppliersSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
