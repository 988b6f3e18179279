' ValraNix.Data for the Shippers table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Shippers table definition: ShipperID is the identity primary key that
    ''' Orders.ShipVia refers to, and CompanyName is required.
    ''' </summary>
    Public Class ShippersDefinition
        ''' <summary>
        ''' The three columns come back as indented XML text through XElement.ToString.
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Shippers" ConnectionName="DatabaseValraNix">
    <Column Name="ShipperID" Type="Number" PrimaryKey="true" Identity="true" Nullable="false" DisplayName="Shipper ID"/>
    <Column Name="CompanyName" Type="String" Nullable="false" Size="40" DisplayName="Company Name"/>
    <Column Name="Phone" Type="String" Size="24"/>
</TableDefinition>.ToString()
        End Function
    End Class

    Public Class ShippersSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
