' ValraNix.Data for the Categories table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Categories table definition: CategoryID is the identity primary key, so the
    ''' database supplies its value, and CategoryName is required with at most 15 characters.
    ''' </summary>
    Public Class CategoriesDefinition
        ''' <summary>
        ''' The VB XML literal is an XElement, and ToString returns it as indented markup text.
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Categories" ConnectionName="DatabaseValraNix">
    <Column Name="CategoryID" Type="Number" PrimaryKey="true" Identity="true" Nullable="false" DisplayName="Category ID"/>
    <Column Name="CategoryName" Type="String" Nullable="false" Size="15" DisplayName="Category Name"/>
    <Column Name="Description" Type="Clob"/>
    <Column Name="Picture" Type="Image"/>
    <Column Name="Article" Type="Image"/>
    <Column Name="ArticlePath" Type="String" Size="255" DisplayName="Article Path"/>
</TableDefinition>.ToString()
        End Function
    End Class

    Public Class CategoriesSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
