<%@ Page Language="C#" Inherits="ValraNix.UI.SelectProducts" MasterPageFile="../Master Pages/Default.master" Title="Select Products" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.SelectProducts" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Select Products" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:ProductsRecordControl ID="ProductsRecordControl" runat="server">
  <div class="title"><asp:Literal ID="ProductsTitle" runat="server" Text="Products" /></div>
  <div class="toolbar">
    <asp:TextBox ID="ProductsSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="ProductsSearchButton" runat="server" Button-Text="Search" />
  </div>
  <div class="toolbar">
    <asp:Literal ID="CategoryIDLabel1" runat="server" Text="Category" />
    <asp:ListBox ID="CategoryIDFilter" runat="server" SelectionMode="Multiple" Rows="4" />
    &nbsp; <asp:Literal ID="SupplierIDLabel1" runat="server" Text="Supplier" />
    <asp:ListBox ID="SupplierIDFilter" runat="server" SelectionMode="Multiple" Rows="4" />
    <ValraNix:ThemeButton ID="ProductsFilterButton" runat="server" Button-Text="Filter" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="ProductsNewButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="New" ToolTip="Add a new product" CausesValidation="false" />
    <asp:ImageButton ID="ProductsEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit this product" CausesValidation="false" />
    <asp:ImageButton ID="ProductsCopyButton" runat="server" ImageUrl="~/Images/ButtonBarCopy.gif" AlternateText="Copy" ToolTip="Copy this product" CausesValidation="false" />
    <asp:ImageButton ID="ProductsDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete this product" CausesValidation="false" />
    <asp:ImageButton ID="ProductsResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" CausesValidation="false" />
    <asp:ImageButton ID="ProductsRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:PaginationShort ID="ProductsPagination" runat="server" />
  </div>
  <asp:Panel ID="ProductsRecordControlPanel" runat="server">
  <table class="record">
    <tr><td class="label"><asp:Literal ID="ProductNameLabel" runat="server" Text="Product Name" /></td><td><asp:Literal ID="ProductName" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="CategoryIDLabel" runat="server" Text="Category" /></td><td><asp:Literal ID="CategoryID" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="SupplierIDLabel" runat="server" Text="Supplier" /></td><td><asp:Literal ID="SupplierID" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="QuantityPerUnitLabel" runat="server" Text="Quantity Per Unit" /></td><td><asp:Literal ID="QuantityPerUnit" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="UnitPriceLabel" runat="server" Text="Unit Price" /></td><td><asp:Literal ID="UnitPrice" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="UnitsInStockLabel" runat="server" Text="Units In Stock" /></td><td><asp:Literal ID="UnitsInStock" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="UnitsOnOrderLabel" runat="server" Text="Units On Order" /></td><td><asp:Literal ID="UnitsOnOrder" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="ReorderLevelLabel" runat="server" Text="Reorder Level" /></td><td><asp:Literal ID="ReorderLevel" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="DiscontinuedLabel" runat="server" Text="Discontinued" /></td><td><asp:Literal ID="Discontinued" runat="server" /></td></tr>
  </table>
  </asp:Panel>
</ValraNix:ProductsRecordControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
