<%@ Page Language="C#" Inherits="ValraNix.UI.ShowCustomersTable" MasterPageFile="../Master Pages/Default.master" Title="Customers" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowCustomersTable" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Customers" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:CustomersTableControl ID="CustomersTableControl" runat="server">
  <div class="title"><asp:Literal ID="CustomersTitle" runat="server" Text="Customers" /></div>
  <div class="toolbar">
    <asp:TextBox ID="CustomersSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="CustomersSearchButton" runat="server" Button-Text="Search" />
    &nbsp; <asp:Literal ID="CountryLabel1" runat="server" Text="Country" />
    <asp:DropDownList ID="CountryFilter" runat="server" AutoPostBack="true" />
    &nbsp; <asp:Literal ID="CityLabel" runat="server" Text="City" />
    <asp:DropDownList ID="CityFilter" runat="server" AutoPostBack="true" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="CustomersExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export to CSV" />
    <asp:ImageButton ID="CustomersExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export to Excel" />
    <asp:ImageButton ID="CustomersPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" />
    <asp:ImageButton ID="CustomersWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" />
    <asp:ImageButton ID="CustomersImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" />
    <asp:ImageButton ID="CustomersDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" />
    <asp:ImageButton ID="CustomersResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" />
    <asp:ImageButton ID="CustomersRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" />
    &nbsp; <ValraNix:Pagination ID="CustomersPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="CustomersToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="CustomerIDLabel" runat="server" Text="Customer ID" /></th>
      <th><asp:LinkButton ID="CompanyNameLabel1" runat="server" Text="Company Name" /></th>
      <th><asp:LinkButton ID="ContactNameLabel" runat="server" Text="Contact Name" /></th>
      <th><asp:LinkButton ID="EmailAddressLabel" runat="server" Text="Email Address" /></th>
      <th><asp:LinkButton ID="ContactTitleLabel" runat="server" Text="Contact Title" /></th>
      <th><asp:LinkButton ID="AddressLabel" runat="server" Text="Address" /></th>
      <th><asp:LinkButton ID="CityLabel1" runat="server" Text="City" /></th>
      <th><asp:LinkButton ID="RegionLabel" runat="server" Text="Region" /></th>
      <th><asp:LinkButton ID="PostalCodeLabel" runat="server" Text="Postal Code" /></th>
      <th><asp:LinkButton ID="CountryLabel" runat="server" Text="Country" /></th>
      <th><asp:LinkButton ID="PhoneLabel" runat="server" Text="Phone" /></th>
      <th><asp:LinkButton ID="FaxLabel" runat="server" Text="Fax" /></th>
      <th><asp:Label ID="OrdersPlacedLabel" runat="server" Text="Orders Placed" /></th>
    </tr>
    <asp:Repeater ID="CustomersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:CustomersTableControlRow ID="CustomersTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="CustomersRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="CustomersRowViewButton" runat="server" ImageUrl="~/Images/icon_view.gif" AlternateText="View" ToolTip="View record" CausesValidation="false" />
        <asp:ImageButton ID="CustomersRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete record" CausesValidation="false" /></td>
      <td><asp:Literal ID="CustomerID" runat="server" /></td>
      <td><asp:Literal ID="CompanyName" runat="server" /></td>
      <td><asp:Literal ID="ContactName" runat="server" /></td>
      <td><asp:Literal ID="EmailAddress" runat="server" /></td>
      <td><asp:Literal ID="ContactTitle" runat="server" /></td>
      <td><asp:Literal ID="Address" runat="server" /></td>
      <td><asp:Literal ID="City" runat="server" /></td>
      <td><asp:Literal ID="Region" runat="server" /></td>
      <td><asp:Literal ID="PostalCode" runat="server" /></td>
      <td><asp:Literal ID="Country" runat="server" /></td>
      <td><asp:Literal ID="Phone" runat="server" /></td>
      <td><asp:Literal ID="Fax" runat="server" /></td>
      <td><asp:Literal ID="OrdersPlaced" runat="server" /></td>
    </tr>
    </ValraNix:CustomersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:CustomersTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
