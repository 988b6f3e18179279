' ValraNix.Data for the Order_Details table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Order_Details table definition. OrderID and ProductID are both marked PrimaryKey,
    ''' so a line item is identified by the pair, and each also refers to its parent table.
    ''' </summary>
    Public Class Order_DetailsDefinition
        ''' <summary>
        ''' Discount is a Number with Format "P0", so a stored 0.15 shows as 15 with a percent sign
        ''' and no decimals; UnitPrice uses "C".
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Order_Details" ConnectionName="DatabaseValraNix">
    <Column Name="OrderID" Type="Number" PrimaryKey="true" Nullable="false" FKTable="Orders" FKColumn="OrderID" DisplayName="Order ID"/>
    <Column Name="ProductID" Type="Number" PrimaryKey="true" Nullable="false" FKTable="Products" FKColumn="ProductID" FKDisplay="ProductName" DisplayName="Product"/>
    <Column Name="UnitPrice" Type="Currency" Nullable="false" Default="0" Format="C" DisplayName="Unit Price"/>
    <Column Name="Quantity" Type="Number" Nullable="false" Default="1"/>
    <Column Name="Discount" Type="Number" Nullable="false" Default="0" Format="P0"/>
</TableDefinition>.ToString()
        End Function
    End Class

    Public Class Order_DetailsSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
