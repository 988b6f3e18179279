<%@ Page Language="C#" Inherits="ValraNix.UI.CustomersWebReport" MasterPageFile="../Master Pages/Default.master" Title="Customers Web Report" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.CustomersWebReport" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Customers Web Report" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<ValraNix:CustomersTableControl ID="CustomersTableControl" runat="server">
  <div class="report">
  <h2><asp:Literal ID="CustomersTitle" runat="server" Text="Customers" /></h2>
  <table class="grid report">
    <tr>
      <th><asp:Literal ID="CustomerIDLabel" runat="server" Text="Customer ID" /></th>
      <th><asp:Literal ID="CompanyNameLabel1" runat="server" Text="Company Name" /></th>
      <th><asp:Literal ID="ContactNameLabel" runat="server" Text="Contact" /></th>
      <th><asp:Literal ID="ContactTitleLabel" runat="server" Text="Title" /></th>
      <th><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></th>
      <th><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></th>
      <th><asp:Literal ID="FaxLabel" runat="server" Text="Fax" /></th>
      <th><asp:LinkButton ID="EmailAddressLabel" runat="server" Text="Email Address" /></th>
    </tr>
    <asp:Repeater ID="CustomersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:CustomersTableControlRow ID="CustomersTableControlRow" runat="server">
    <tr>
      <td><asp:Literal ID="CustomerID" runat="server" /></td>
      <td><b><asp:Literal ID="CompanyName" runat="server" /></b></td>
      <td><asp:Literal ID="ContactName" runat="server" /></td>
      <td><asp:Literal ID="ContactTitle" runat="server" /></td>
      <td><asp:Literal ID="Address" runat="server" /></td>
      <td><asp:Literal ID="Phone" runat="server" /></td>
      <td><asp:Literal ID="Fax" runat="server" /></td>
      <td><asp:Literal ID="EmailAddress" runat="server" /></td>
    </tr>
    </ValraNix:CustomersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
  </div>
</ValraNix:CustomersTableControl>
</asp:Content>
