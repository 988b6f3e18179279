<%@ Page Language="C#" Inherits="ValraNix.UI.PrintCustomers" MasterPageFile="../Master Pages/Default.master" Title="Print Customers" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.PrintCustomers" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<style type="text/css">@media print { .header, .menu, .footer, .noprint { display: none; } }</style>
<ValraNix:PrintHeader ID="PrintHeader" runat="server" />
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Customer" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<ValraNix:CustomersRecordControl ID="CustomersRecordControl" runat="server">
<asp:Panel ID="CustomersRecordControlPanel" runat="server">
  <h2><asp:Literal ID="CustomersTitle" runat="server" Text="Customer" /></h2>
  <table class="record">
    <tr><th><asp:Literal ID="CustomerIDLabel" runat="server" Text="Customer ID" /></th><td><asp:Literal ID="CustomerID" runat="server" /></td>
      <th><asp:Literal ID="CompanyNameLabel" runat="server" Text="Company Name" /></th><td><asp:Literal ID="CompanyName" runat="server" /></td></tr>
    <tr><th><asp:Literal ID="ContactNameLabel" runat="server" Text="Contact Name" /></th><td><asp:Literal ID="ContactName" runat="server" /></td>
      <th><asp:Literal ID="ContactTitleLabel" runat="server" Text="Contact Title" /></th><td><asp:Literal ID="ContactTitle" runat="server" /></td></tr>
    <tr><th><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></th><td><asp:Literal ID="Address" runat="server" /></td>
      <th><asp:Literal ID="CityLabel" runat="server" Text="City" /></th><td><asp:Literal ID="City" runat="server" /></td></tr>
    <tr><th><asp:Literal ID="RegionLabel" runat="server" Text="Region" /></th><td><asp:Literal ID="Region" runat="server" /></td>
      <th><asp:Literal ID="PostalCodeLabel" runat="server" Text="Postal Code" /></th><td><asp:Literal ID="PostalCode" runat="server" /></td></tr>
    <tr><th><asp:Literal ID="CountryLabel" runat="server" Text="Country" /></th><td><asp:Literal ID="Country" runat="server" /></td>
      <th><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></th><td><asp:Literal ID="Phone" runat="server" /></td></tr>
    <tr><th><asp:Literal ID="FaxLabel" runat="server" Text="Fax" /></th><td><asp:Literal ID="Fax" runat="server" /></td>
      <th><asp:Literal ID="EmailAddressLabel" runat="server" Text="Email Address" /></th><td><asp:Literal ID="EmailAddress" runat="server" /></td></tr>
  </table>
</asp:Panel>
<ValraNix:OrdersTableControl ID="OrdersTableControl" runat="server">
  <h2><asp:Literal ID="OrdersTitle" runat="server" Text="Orders" /></h2>
  <table class="grid">
    <tr>
      <th><asp:Literal ID="OrderDateLabel" runat="server" Text="Order Date" /></th>
      <th><asp:Literal ID="RequiredDateLabel" runat="server" Text="Required Date" /></th>
      <th><asp:Literal ID="ShippedDateLabel" runat="server" Text="Shipped Date" /></th>
      <th><asp:Literal ID="EmployeeIDLabel" runat="server" Text="Employee" /></th>
      <th><asp:Literal ID="ShipViaLabel" runat="server" Text="Ship Via" /></th>
      <th><asp:Literal ID="FreightLabel" runat="server" Text="Freight" /></th>
      <th><asp:Literal ID="ShipNameLabel" runat="server" Text="Ship Name" /></th>
      <th><asp:Literal ID="ShipAddressLabel" runat="server" Text="Ship Address" /></th>
      <th><asp:Literal ID="ShipCityLabel" runat="server" Text="Ship City" /></th>
      <th><asp:Literal ID="ShipRegionLabel" runat="server" Text="Ship Region" /></th>
      <th><asp:Literal ID="ShipPostalCodeLabel" runat="server" Text="Ship Postal Code" /></th>
      <th><asp:Literal ID="ShipCountryLabel" runat="server" Text="Ship Country" /></th>
      <th><asp:Label ID="AuditLabel" runat="server" Text="Audit" /></th>
    </tr>
    <asp:Repeater ID="OrdersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:OrdersTableControlRow ID="OrdersTableControlRow" runat="server">
    <tr>
      <td><asp:Literal ID="OrderDate" runat="server" /></td>
      <td><asp:Literal ID="RequiredDate" runat="server" /></td>
      <td><asp:Literal ID="ShippedDate" runat="server" /></td>
      <td><asp:Literal ID="EmployeeID" runat="server" /></td>
      <td><asp:Literal ID="ShipVia" runat="server" /></td>
      <td><asp:Literal ID="Freight" runat="server" /></td>
      <td><asp:Literal ID="ShipName" runat="server" /></td>
      <td><asp:Literal ID="ShipAddress" runat="server" /></td>
      <td><asp:Literal ID="ShipCity" runat="server" /></td>
      <td><asp:Literal ID="ShipRegion" runat="server" /></td>
      <td><asp:Literal ID="ShipPostalCode" runat="server" /></td>
      <td><asp:Literal ID="ShipCountry" runat="server" /></td>
      <td><asp:Label ID="CreatedByLabel" runat="server" /> <asp:Literal ID="CreatedBy" runat="server" />
        <asp:Label ID="CreatedOnLabel" runat="server" /> <asp:Literal ID="CreatedOn" runat="server" />
        <asp:Label ID="UpdatedByLabel" runat="server" /> <asp:Literal ID="UpdatedBy" runat="server" />
        <asp:Label ID="UpdatedOnLabel" runat="server" /> <asp:Literal ID="UpdatedOn" runat="server" /></td>
    </tr>
    </ValraNix:OrdersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:OrdersTableControl>
</ValraNix:CustomersRecordControl>
</asp:Content>
