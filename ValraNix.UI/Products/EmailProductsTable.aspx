<%@ Page Language="C#" Inherits="ValraNix.UI.EmailProductsTable" MasterPageFile="../Master Pages/Default.master" Title="Products E-mail" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.EmailProductsTable" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<ValraNix:EmailHeader ID="EmailHeader" runat="server" />
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Products E-mail" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<ValraNix:ProductsTableControl ID="ProductsTableControl" runat="server">
  <div class="title"><asp:Literal ID="ProductsTitle" runat="server" Text="Products" /></div>
  <table class="grid" cellpadding="3" border="1" style="border-collapse:collapse">
    <tr>
      <th><asp:Literal ID="ProductNameLabel" runat="server" Text="Product Name" /></th>
      <th><asp:Literal ID="CategoryIDLabel1" runat="server" Text="Category" /></th>
      <th><asp:Literal ID="SupplierIDLabel1" runat="server" Text="Supplier" /></th>
      <th><asp:Literal ID="QuantityPerUnitLabel" runat="server" Text="Quantity Per Unit" /></th>
      <th><asp:Literal ID="UnitPriceLabel" runat="server" Text="Unit Price" /></th>
      <th><asp:Literal ID="UnitsInStockLabel" runat="server" Text="Units In Stock" /></th>
      <th><asp:Literal ID="UnitsOnOrderLabel" runat="server" Text="Units On Order" /></th>
      <th><asp:Literal ID="ReorderLevelLabel" runat="server" Text="Reorder Level" /></th>
      <th><asp:Literal ID="DiscontinuedLabel" runat="server" Text="Discontinued" /></th>
    </tr>
    <asp:Repeater ID="ProductsTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:ProductsTableControlRow ID="ProductsTableControlRow" runat="server">
    <tr>
      <td><asp:Literal ID="ProductName" runat="server" /></td>
      <td><asp:Literal ID="CategoryID" runat="server" /></td>
      <td><asp:Literal ID="SupplierID" runat="server" /></td>
      <td><asp:Literal ID="QuantityPerUnit" runat="server" /></td>
      <td><asp:Literal ID="UnitPrice" runat="server" /></td>
      <td><asp:Literal ID="UnitsInStock" runat="server" /></td>
      <td><asp:Literal ID="UnitsOnOrder" runat="server" /></td>
      <td><asp:Literal ID="ReorderLevel" runat="server" /></td>
      <td><asp:Literal ID="Discontinued" runat="server" /></td>
    </tr>
    </ValraNix:ProductsTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:ProductsTableControl>
</asp:Content>
