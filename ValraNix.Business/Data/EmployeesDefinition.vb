' ValraNix.Data for the Employees table: its XML table definition and its SQL adapter.
Namespace Global.ValraNix.Data

    ''' <summary>
    ''' Holds the Employees table definition, with EmployeeID as the identity primary key and
    ''' LastName and FirstName both required.
    ''' </summary>
    Public Class EmployeesDefinition
        ''' <summary>
        ''' ReportsTo refers back to EmployeeID in this same table and is displayed by LastName, so
        ''' an employee's manager is another Employees row. BirthDate and HireDate carry Format "d",
        ''' a short date with no time. Password has its own Password type with a 50-character Size.
        ''' </summary>
        Public Shared Function GetXMLString() As String
            Return _
<TableDefinition Name="Employees" ConnectionName="DatabaseValraNix">
    <Column Name="EmployeeID" Type="Number" PrimaryKey="true" Identity="true" Nullable="false" DisplayName="Employee ID"/>
    <Column Name="LastName" Type="String" Nullable="false" Size="20" DisplayName="Last Name"/>
    <Column Name="FirstName" Type="String" Nullable="false" Size="10" DisplayName="First Name"/>
    <Column Name="Title" Type="String" Size="30"/>
    <Column Name="TitleOfCourtesy" Type="String" Size="25" DisplayName="Title Of Courtesy"/>
    <Column Name="EmailAddress" Type="Email" Size="50" DisplayName="Email Address"/>
    <Column Name="BirthDate" Type="Date" Format="d" DisplayName="Birth Date"/>
    <Column Name="HireDate" Type="Date" Format="d" DisplayName="Hire Date"/>
    <Column Name="Address" Type="String" Size="60"/>
    <Column Name="City" Type="String" Size="15"/>
    <Column Name="Region" Type="String" Size="15"/>
    <Column Name="PostalCode" Type="String" Size="10" DisplayName="Postal Code"/>
    <Column Name="Country" Type="String" Size="15"/>
    <Column Name="HomePhone" Type="String" Size="24" DisplayName="Home Phone"/>
    <Column Name="Extension" Type="String" Size="4"/>
    <Column Name="ReportsTo" Type="Number" FKTable="Employees" FKColumn="EmployeeID" FKDisplay="LastName" DisplayName="Reports To"/>
    <Column Name="Password" Type="Password" Size="50"/>
    <Column Name="Photo" Type="Image"/>
    <Column Name="Notes" Type="Clob"/>
</TableDefinition>.ToString()
        End Function
    End Class

    ''' <summary>
    ''' An adapter subclass with no members of its own; the constructor only runs the base
    ''' constructor.
    ''' </summary>
    Public Class EmployeesSqlTable
        Inherits BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter
        Public Sub New()
        End Sub
    End Class

End Namespace
