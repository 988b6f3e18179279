<%@ Page Language="C#" Inherits="ValraNix.UI.ShowCategoriesTableInTable" MasterPageFile="../Master Pages/Default.master" Title="Categories with Products" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowCategoriesTableInTable" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Categories with Products" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:CategoriesTableControl ID="CategoriesTableControl" runat="server">
  <div class="title"><asp:Literal ID="CategoriesTitle" runat="server" Text="Categories" /></div>
  <div class="toolbar">
    <asp:TextBox ID="CategoriesSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="CategoriesSearchButton" runat="server" Button-Text="Search" />
    &nbsp; <asp:Literal ID="CategoryNameLabel" runat="server" Text="Category Name" />
    <asp:DropDownList ID="CategoryNameFilter" runat="server" AutoPostBack="true" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="CategoriesExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export to CSV" />
    <asp:ImageButton ID="CategoriesExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export to Excel" />
    <asp:ImageButton ID="CategoriesPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" />
    <asp:ImageButton ID="CategoriesWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" />
    <asp:ImageButton ID="CategoriesImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" />
    <asp:ImageButton ID="CategoriesDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" />
    <asp:ImageButton ID="CategoriesResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" />
    <asp:ImageButton ID="CategoriesRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" />
    &nbsp; <ValraNix:Pagination ID="CategoriesPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="CategoriesToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="CategoryNameLabel1" runat="server" Text="Category Name" /></th>
      <th><asp:Literal ID="DescriptionLabel" runat="server" Text="Description" /></th>
      <th><asp:Literal ID="PictureLabel" runat="server" Text="Picture" /></th>
      <th><asp:Literal ID="ArticleLabel" runat="server" Text="Article" /></th>
    </tr>
    <asp:Repeater ID="CategoriesTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:CategoriesTableControlRow ID="CategoriesTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="CategoriesRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="CategoriesRowExpandCollapseRowButton" runat="server" ImageUrl="~/Images/icon_expandcollapserow2.gif" AlternateText="Products" ToolTip="Show or hide the products" CausesValidation="false" />
        <asp:ImageButton ID="CategoriesRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete record" CausesValidation="false" /></td>
      <td><asp:Literal ID="CategoryName" runat="server" /></td>
      <td><asp:Literal ID="Description" runat="server" /></td>
      <td><asp:Image ID="Picture" runat="server" /></td>
      <td><asp:LinkButton ID="Article" runat="server" CausesValidation="false" /></td>
    </tr>
    <asp:PlaceHolder ID="CategoriesTableControlAltRow" runat="server">
    <tr><td></td><td colspan="5">
      <ValraNix:ProductsTableControl ID="ProductsTableControl" runat="server">
      <table class="grid">
        <tr><th>Product Name</th><th>Supplier</th><th>Quantity Per Unit</th><th>Unit Price</th><th>Units In Stock</th><th>Units On Order</th><th>Reorder Level</th><th>Discontinued</th></tr>
        <asp:Repeater ID="ProductsTableControlRepeater" runat="server"><ItemTemplate>
        <ValraNix:ProductsTableControlRow ID="ProductsTableControlRow" runat="server">
        <tr>
          <td><asp:Literal ID="ProductName" runat="server" /></td>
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
    </td></tr>
    </asp:PlaceHolder>
    </ValraNix:CategoriesTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:CategoriesTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
