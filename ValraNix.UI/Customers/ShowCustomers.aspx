<%@ Page Language="C#" Inherits="ValraNix.UI.ShowCustomers" MasterPageFile="../Master Pages/Default.master" Title="Show Customers" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowCustomers" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Customer" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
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
  <h2>Orders</h2>
  <div class="toolbar">
    <asp:ImageButton ID="OrdersNewButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="New" ToolTip="New order" CausesValidation="false" />
    <asp:ImageButton ID="OrdersEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit the selected order" CausesValidation="false" />
    <asp:ImageButton ID="OrdersCopyButton" runat="server" ImageUrl="~/Images/ButtonBarCopy.gif" AlternateText="Copy" ToolTip="Copy the selected order" CausesValidation="false" />
    <asp:ImageButton ID="OrdersDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected orders" CausesValidation="false" />
    <asp:ImageButton ID="OrdersExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export to CSV" />
    <asp:ImageButton ID="OrdersExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export to Excel" />
    <asp:ImageButton ID="OrdersPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" />
    <asp:ImageButton ID="OrdersWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" />
    <asp:ImageButton ID="OrdersImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" />
    <asp:ImageButton ID="OrdersResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset sort and paging" />
    <asp:ImageButton ID="OrdersRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" />
    &nbsp; <ValraNix:Pagination ID="OrdersPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="OrdersToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th><asp:LinkButton ID="OrderDateLabel" runat="server" Text="Order Date" /></th>
      <th><asp:LinkButton ID="RequiredDateLabel" runat="server" Text="Required Date" /></th>
      <th><asp:LinkButton ID="ShippedDateLabel" runat="server" Text="Shipped Date" /></th>
      <th><asp:LinkButton ID="EmployeeIDLabel1" runat="server" Text="Employee" /></th>
      <th><asp:LinkButton ID="ShipViaLabel1" runat="server" Text="Ship Via" /></th>
      <th><asp:LinkButton ID="FreightLabel" runat="server" Text="Freight" /></th>
      <th><asp:LinkButton ID="ShipNameLabel" runat="server" Text="Ship Name" /></th>
      <th><asp:LinkButton ID="ShipAddressLabel" runat="server" Text="Ship Address" /></th>
      <th><asp:LinkButton ID="ShipCityLabel" runat="server" Text="Ship City" /></th>
      <th><asp:LinkButton ID="ShipRegionLabel" runat="server" Text="Ship Region" /></th>
      <th><asp:LinkButton ID="ShipPostalCodeLabel" runat="server" Text="Ship Postal Code" /></th>
      <th><asp:LinkButton ID="ShipCountryLabel" runat="server" Text="Ship Country" /></th>
      <th><asp:LinkButton ID="CreatedByLabel" runat="server" Text="Created By" /></th>
      <th><asp:LinkButton ID="CreatedOnLabel" runat="server" Text="Created On" /></th>
      <th><asp:LinkButton ID="UpdatedByLabel" runat="server" Text="Updated By" /></th>
      <th><asp:LinkButton ID="UpdatedOnLabel" runat="server" Text="Updated On" /></th>
    </tr>
    <asp:Repeater ID="OrdersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:OrdersTableControlRow ID="OrdersTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="OrdersRecordRowSelection" runat="server" /></td>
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
      <td><asp:Literal ID="CreatedBy" runat="server" /></td>
      <td><asp:Literal ID="CreatedOn" runat="server" /></td>
      <td><asp:Literal ID="UpdatedBy" runat="server" /></td>
      <td><asp:Literal ID="UpdatedOn" runat="server" /></td>
    </tr>
    </ValraNix:OrdersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:OrdersTableControl>
</ValraNix:CustomersRecordControl>
</ContentTemplate></asp:UpdatePanel>
<div class="toolbar"><ValraNix:ThemeButton ID="OKButton" runat="server" Button-Text="OK" /></div>
</asp:Content>
