<%@ Page Language="C#" Inherits="ValraNix.UI.EditProducts" MasterPageFile="../Master Pages/Default.master" Title="Edit Product" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.EditProducts" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Edit Product" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<ValraNix:ProductsRecordControl ID="ProductsRecordControl" runat="server">
<asp:Panel ID="ProductsRecordControlPanel" runat="server">
  <div class="title"><asp:Literal ID="ProductsTitle" runat="server" Text="Product" /></div>
  <table class="record">
    <tr><td class="label"><asp:Literal ID="ProductNameLabel" runat="server" Text="Product Name" /></td>
      <td><asp:TextBox ID="ProductName" runat="server" Columns="40" MaxLength="40" />
      <asp:RequiredFieldValidator ID="ProductNameRequiredFieldValidator" runat="server" ControlToValidate="ProductName" ErrorMessage="Product Name is required." Text="*" /></td></tr>
    <tr><td class="label"><asp:Literal ID="CategoryIDLabel" runat="server" Text="Category" /></td>
      <td><asp:DropDownList ID="CategoryID" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="SupplierIDLabel" runat="server" Text="Supplier" /></td>
      <td><asp:DropDownList ID="SupplierID" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="QuantityPerUnitLabel" runat="server" Text="Quantity Per Unit" /></td>
      <td><asp:TextBox ID="QuantityPerUnit" runat="server" Columns="20" MaxLength="20" /></td></tr>
    <tr><td class="label"><asp:Literal ID="UnitPriceLabel" runat="server" Text="Unit Price" /></td>
      <td><asp:TextBox ID="UnitPrice" runat="server" Columns="10" /></td></tr>
    <tr><td class="label"><asp:Literal ID="UnitsInStockLabel" runat="server" Text="Units In Stock" /></td>
      <td><asp:TextBox ID="UnitsInStock" runat="server" Columns="6" /></td></tr>
    <tr><td class="label"><asp:Literal ID="UnitsOnOrderLabel" runat="server" Text="Units On Order" /></td>
      <td><asp:TextBox ID="UnitsOnOrder" runat="server" Columns="6" /></td></tr>
    <tr><td class="label"><asp:Literal ID="ReorderLevelLabel" runat="server" Text="Reorder Level" /></td>
      <td><asp:TextBox ID="ReorderLevel" runat="server" Columns="6" /></td></tr>
    <tr><td class="label"><asp:Literal ID="DiscontinuedLabel" runat="server" Text="Discontinued" /></td>
      <td><asp:CheckBox ID="Discontinued" runat="server" /></td></tr>
  </table>
</asp:Panel>
</ValraNix:ProductsRecordControl>
<div class="toolbar">
  <ValraNix:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
  <ValraNix:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
</div>
</asp:Content>
