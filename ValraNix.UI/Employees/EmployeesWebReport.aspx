<%@ Page Language="C#" Inherits="ValraNix.UI.EmployeesWebReport" MasterPageFile="../Master Pages/Default.master" Title="Employees" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.EmployeesWebReport" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Employees" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<ValraNix:EmployeesTableControl ID="EmployeesTableControl" runat="server">
  <div class="title"><asp:Literal ID="EmployeesTitle" runat="server" Text="Employees" /></div>
  <table class="grid">
    <tr>
      <th><asp:Literal ID="LastNameLabel1" runat="server" Text="Last Name" /></th>
      <th><asp:Literal ID="FirstNameLabel" runat="server" Text="First Name" /></th>
      <th><asp:Literal ID="TitleLabel" runat="server" Text="Title" /></th>
      <th><asp:Literal ID="TitleOfCourtesyLabel" runat="server" Text="Courtesy" /></th>
      <th><asp:Literal ID="BirthDateLabel" runat="server" Text="Birth Date" /></th>
      <th><asp:Label ID="AgeLabel" runat="server" Text="Age" /></th>
      <th><asp:Literal ID="HireDateLabel" runat="server" Text="Hire Date" /></th>
      <th><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></th>
      <th><asp:Literal ID="CityLabel" runat="server" Text="City" /></th>
      <th><asp:Literal ID="RegionLabel" runat="server" Text="Region" /></th>
      <th><asp:Literal ID="PostalCodeLabel" runat="server" Text="Postal Code" /></th>
      <th><asp:Literal ID="CountryLabel" runat="server" Text="Country" /></th>
      <th><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home Phone" /></th>
      <th><asp:Literal ID="ExtensionLabel" runat="server" Text="Extension" /></th>
      <th><asp:LinkButton ID="EmailAddressLabel" runat="server" Text="Email Address" /></th>
      <th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th>
      <th><asp:Literal ID="NotesLabel" runat="server" Text="Notes" /></th>
      <th><asp:Literal ID="ReportsToLabel1" runat="server" Text="Reports To" /></th>
    </tr>
    <asp:Repeater ID="EmployeesTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:EmployeesTableControlRow ID="EmployeesTableControlRow" runat="server">
    <tr>
      <td><asp:Literal ID="LastName" runat="server" /></td>
      <td><asp:Literal ID="FirstName" runat="server" /></td>
      <td><asp:Literal ID="Title" runat="server" /></td>
      <td><asp:Literal ID="TitleOfCourtesy" runat="server" /></td>
      <td><asp:Literal ID="BirthDate" runat="server" /></td>
      <td><asp:Literal ID="Age" runat="server" /></td>
      <td><asp:Literal ID="HireDate" runat="server" /></td>
      <td><asp:Literal ID="Address" runat="server" /></td>
      <td><asp:Literal ID="City" runat="server" /></td>
      <td><asp:Literal ID="Region" runat="server" /></td>
      <td><asp:Literal ID="PostalCode" runat="server" /></td>
      <td><asp:Literal ID="Country" runat="server" /></td>
      <td><asp:Literal ID="HomePhone" runat="server" /></td>
      <td><asp:Literal ID="Extension" runat="server" /></td>
      <td><asp:Literal ID="EmailAddress" runat="server" /></td>
      <td><asp:Image ID="Photo" runat="server" /></td>
      <td><asp:Literal ID="Notes" runat="server" /></td>
      <td><asp:Literal ID="ReportsTo" runat="server" /></td>
    </tr>
    </ValraNix:EmployeesTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:EmployeesTableControl>
</asp:Content>
