' ValraNix.Data for the Products table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Products table definition. ProductID is the identity primary key, SupplierID and
    ''' CategoryID refer to their tables and display CompanyName and CategoryName, and the price and
    ''' the three stock counts default to 0.
    ''' </summary>
    Public Class ProductsDefinition
        ''' <summary>
        ''' Discontinued is a required Boolean with Format "Yes,No", the pair form that
        ''' BaseFormulaUtils.Format splits at the comma, giving Yes for True and No for False.
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Products" ConnectionName="DatabaseValraNix">
    <Column Name="ProductID" Type="Number" PrimaryKey="true" Identity="true" Nullable="false" DisplayName="Product ID"/>
    <Column Name="ProductName" Type="String" Nullable="false" Size="40" DisplayName="Product Name"/>
    <Column Name="SupplierID" Type="Number" FKTable="Suppliers" FKColumn="SupplierID" FKDisplay="CompanyName" DisplayName="Supplier"/>
    <Column Name="CategoryID" Type="Number" FKTable="Categories" FKColumn="CategoryID" FKDisplay="CategoryName" DisplayName="Category"/>
    <Column Name="QuantityPerUnit" Type="String" Size="20" DisplayName="Quantity Per Unit"/>
    <Column Name="UnitPrice" Type="Currency" Default="0" Format="C" DisplayName="Unit Price"/>
    <Column Name="UnitsInStock" Type="Number" Default="0" DisplayName="Units In Stock"/>
    <Column Name="UnitsOnOrder" Type="Number" Default="0" DisplayName="Units On Order"/>
    <Column Name="ReorderLevel" Type="Number" Default="0" DisplayName="Reorder Level"/>
    <Column Name="Discontinued" Type="Boolean" Nullable="false" Default="False" Format="Yes,No"/>
</TableDefinition>.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Adds only an empty constructor, which runs the base one.
    ''' </summary>
    Public Class ProductsSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
