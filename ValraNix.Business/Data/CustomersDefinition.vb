' ValraNix.Data for the Customers table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Customers table definition. CustomerID is a five-character string key without
    ''' Identity, so each new customer needs its key supplied, and CompanyName is the only other
    ''' required column.
    ''' </summary>
    Public Class CustomersDefinition
        ''' <summary>
        ''' EmailAddress is declared with the Email type rather than String, and every other text
        ''' column carries its own Size limit.
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Customers" ConnectionName="DatabaseValraNix">
    <Column Name="CustomerID" Type="String" PrimaryKey="true" Nullable="false" Size="5" DisplayName="Customer ID"/>
    <Column Name="CompanyName" Type="String" Nullable="false" Size="40" DisplayName="Company Name"/>
    <Column Name="ContactName" Type="String" Size="30" DisplayName="Contact Name"/>
    <Column Name="EmailAddress" Type="Email" Size="50" DisplayName="Email Address"/>
    <Column Name="ContactTitle" Type="String" Size="30" DisplayName="Contact Title"/>
    <Column Name="Address" Type="String" Size="60"/>
    <Column Name="City" Type="String" Size="15"/>
    <Column Name="Region" Type="String" Size="15"/>
    <Column Name="PostalCode" Type="String" Size="10" DisplayName="Postal Code"/>
    <Column Name="Country" Type="String" Size="15"/>
    <Column Name="Phone" Type="String" Size="24"/>
    <Column Name="Fax" Type="String" Size="24"/>
</TableDefinition>.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Adds nothing beyond the base MicrosoftDynamicSQLAdapter; its empty constructor only runs the
    ''' base constructor.
    ''' </summary>
    Public Class CustomersSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
