<%@ Page Language="C#" Inherits="ValraNix.UI.ShowProductsTable" MasterPageFile="../Master Pages/Default.master" Title="Products" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowProductsTable" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Products" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:ProductsTableControl ID="ProductsTableControl" runat="server">
  <div class="title"><asp:Literal ID="ProductsTitle" runat="server" Text="Products" /></div>
  <div class="toolbar">
    <asp:Literal ID="ProductNameLabel1" runat="server" Text="Product Name" />
    <asp:TextBox ID="ProductsSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="ProductsSearchButton" runat="server" Button-Text="Search" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="ProductsNewButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="New" ToolTip="Add a new product" />
    <asp:ImageButton ID="ProductsEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit the selected product" />
    <asp:ImageButton ID="ProductsCopyButton" runat="server" ImageUrl="~/Images/ButtonBarCopy.gif" AlternateText="Copy" ToolTip="Copy the selected product" />
    <asp:ImageButton ID="ProductsExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export to CSV" />
    <asp:ImageButton ID="ProductsExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export to Excel" />
    <asp:ImageButton ID="ProductsPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" />
    <asp:ImageButton ID="ProductsWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" />
    <asp:ImageButton ID="ProductsImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" />
    <asp:ImageButton ID="ProductsDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" />
    <asp:ImageButton ID="ProductsResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset search and sort" />
    <asp:ImageButton ID="ProductsRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" />
    &nbsp; <ValraNix:Pagination ID="ProductsPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="ProductsToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="ProductNameLabel" runat="server" Text="Product Name" /></th>
      <th><asp:LinkButton ID="CategoryIDLabel1" runat="server" Text="Category" /><asp:Literal ID="CategoryIDLabel" runat="server" /></th>
      <th><asp:LinkButton ID="SupplierIDLabel1" runat="server" Text="Supplier" /></th>
      <th><asp:LinkButton ID="QuantityPerUnitLabel" runat="server" Text="Quantity Per Unit" /></th>
      <th><asp:LinkButton ID="UnitPriceLabel" runat="server" Text="Unit Price" /></th>
      <th><asp:LinkButton ID="UnitsInStockLabel" runat="server" Text="Units In Stock" /></th>
      <th><asp:LinkButton ID="UnitsOnOrderLabel" runat="server" Text="Units On Order" /></th>
      <th><asp:LinkButton ID="ReorderLevelLabel" runat="server" Text="Reorder Level" /></th>
      <th><asp:LinkButton ID="DiscontinuedLabel" runat="server" Text="Discontinued" /></th>
    </tr>
    <asp:Repeater ID="ProductsTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:ProductsTableControlRow ID="ProductsTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="ProductsRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="ProductsRowEditButton" runat="server" ImageUrl="~/Images/icon_edit.gif" AlternateText="Edit" ToolTip="Edit record" CausesValidation="false" />
        <asp:ImageButton ID="ProductsRowCopyButton" runat="server" ImageUrl="~/Images/icon_copy.gif" AlternateText="Copy" ToolTip="Copy record" CausesValidation="false" />
        <asp:ImageButton ID="ProductsRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete record" CausesValidation="false" /></td>
      <td><asp:Literal ID="ProductName" runat="server" /></td>
      <td><asp:Literal ID="CategoryID" runat="server" /></td>
      <td><asp:Literal ID="SupplierID" runat="server" /></td>
      <td><asp:Literal ID="QuantityPerUnit" runat="server" /></td>
      <td class="number"><asp:Literal ID="UnitPrice" runat="server" /></td>
      <td class="number"><asp:Literal ID="UnitsInStock" runat="server" /></td>
      <td class="number"><asp:Literal ID="UnitsOnOrder" runat="server" /></td>
      <td class="number"><asp:Literal ID="ReorderLevel" runat="server" /></td>
      <td><asp:Literal ID="Discontinued" runat="server" /></td>
    </tr>
    </ValraNix:ProductsTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:ProductsTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
