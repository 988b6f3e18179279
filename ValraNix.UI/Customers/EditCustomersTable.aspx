<%@ Page Language="C#" Inherits="ValraNix.UI.EditCustomersTable" MasterPageFile="../Master Pages/Default.master" Title="Edit Customers Table" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.EditCustomersTable" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Edit Customers" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:CustomersTableControl ID="CustomersTableControl" runat="server">
  <div class="title"><asp:Literal ID="CustomersTitle" runat="server" Text="Customers" /></div>
  <div class="toolbar">
    <asp:TextBox ID="CustomersSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="CustomersSearchButton" runat="server" Button-Text="Search" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="CustomersAddButton" runat="server" ImageUrl="~/Images/ButtonBarAdd.gif" AlternateText="Add" ToolTip="Add a row" CausesValidation="false" />
    <asp:ImageButton ID="CustomersSaveButton" runat="server" ImageUrl="~/Images/ButtonBarSave.gif" AlternateText="Save" ToolTip="Save the changes" />
    <asp:ImageButton ID="CustomersDeleteButton" runat="server" CausesValidation="false" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" />
    <asp:ImageButton ID="CustomersResetButton" runat="server" CausesValidation="false" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" />
    <asp:ImageButton ID="CustomersRefreshButton" runat="server" CausesValidation="false" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" />
    &nbsp; <ValraNix:Pagination ID="CustomersPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="CustomersToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="CustomerIDLabel" runat="server" CausesValidation="false" Text="Customer ID" /></th>
      <th><asp:LinkButton ID="CompanyNameLabel1" runat="server" CausesValidation="false" Text="Company Name" /></th>
      <th><asp:LinkButton ID="ContactNameLabel" runat="server" CausesValidation="false" Text="Contact Name" /></th>
      <th><asp:LinkButton ID="EmailAddressLabel" runat="server" CausesValidation="false" Text="Email Address" /></th>
      <th><asp:LinkButton ID="ContactTitleLabel" runat="server" CausesValidation="false" Text="Contact Title" /></th>
      <th><asp:LinkButton ID="AddressLabel" runat="server" CausesValidation="false" Text="Address" /></th>
      <th><asp:LinkButton ID="CityLabel1" runat="server" CausesValidation="false"><asp:Literal ID="CityLabel" runat="server" Text="City" /></asp:LinkButton></th>
      <th><asp:LinkButton ID="RegionLabel" runat="server" CausesValidation="false" Text="Region" /></th>
      <th><asp:LinkButton ID="PostalCodeLabel" runat="server" CausesValidation="false" Text="Postal Code" /></th>
      <th><asp:LinkButton ID="CountryLabel" runat="server" CausesValidation="false"><asp:Literal ID="CountryLabel1" runat="server" Text="Country" /></asp:LinkButton></th>
      <th><asp:LinkButton ID="PhoneLabel" runat="server" CausesValidation="false" Text="Phone" /></th>
      <th><asp:LinkButton ID="FaxLabel" runat="server" CausesValidation="false" Text="Fax" /></th>
    </tr>
    <asp:Repeater ID="CustomersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:CustomersTableControlRow ID="CustomersTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="CustomersRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="CustomersRowViewButton" runat="server" ImageUrl="~/Images/icon_view.gif" AlternateText="View" ToolTip="View record" CausesValidation="false" />
        <asp:ImageButton ID="CustomersRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete record" CausesValidation="false" /></td>
      <td><asp:TextBox ID="CustomerID" runat="server" Columns="5" /><asp:RequiredFieldValidator ID="CustomerIDRequiredFieldValidator" runat="server" ControlToValidate="CustomerID" ErrorMessage="Customer ID is required." Text="*" /></td>
      <td><asp:TextBox ID="CompanyName" runat="server" Columns="20" /><asp:RequiredFieldValidator ID="CompanyNameRequiredFieldValidator" runat="server" ControlToValidate="CompanyName" ErrorMessage="Company Name is required." Text="*" /></td>
      <td><asp:TextBox ID="ContactName" runat="server" Columns="15" /></td>
      <td><asp:TextBox ID="EmailAddress" runat="server" Columns="20" /></td>
      <td><asp:TextBox ID="ContactTitle" runat="server" Columns="15" /></td>
      <td><asp:TextBox ID="Address" runat="server" Columns="20" /></td>
      <td><asp:TextBox ID="City" runat="server" Columns="10" /></td>
      <td><asp:TextBox ID="Region" runat="server" Columns="6" /></td>
      <td><asp:TextBox ID="PostalCode" runat="server" Columns="7" /></td>
      <td><asp:TextBox ID="Country" runat="server" Columns="10" /></td>
      <td><asp:TextBox ID="Phone" runat="server" Columns="12" /></td>
      <td><asp:TextBox ID="Fax" runat="server" Columns="12" /></td>
    </tr>
    </ValraNix:CustomersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:CustomersTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
