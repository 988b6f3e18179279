<%@ Page Language="C#" Inherits="ValraNix.UI.ShowSuppliersTable" MasterPageFile="../Master Pages/Default.master" Title="Suppliers" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowSuppliersTable" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Suppliers" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:SuppliersTableControl ID="SuppliersTableControl" runat="server">
  <div class="title"><asp:Literal ID="SuppliersTitle" runat="server" Text="Suppliers" /></div>
  <div class="toolbar">
    <asp:TextBox ID="SuppliersSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="SuppliersSearchButton" runat="server" Button-Text="Search" />
    &nbsp; <asp:Literal ID="CityLabel1" runat="server" Text="City" /> <asp:DropDownList ID="CityFilter" runat="server" AutoPostBack="true" />
    &nbsp; <asp:Literal ID="CountryLabel1" runat="server" Text="Country" /> <asp:DropDownList ID="CountryFilter" runat="server" AutoPostBack="true" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="SuppliersEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export CSV" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export Excel" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
    <asp:ImageButton ID="SuppliersRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="SuppliersPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="SuppliersToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="CompanyNameLabel1" runat="server" Text="Company Name" /></th>
      <th><asp:LinkButton ID="ContactNameLabel" runat="server" Text="Contact Name" /></th>
      <th><asp:LinkButton ID="ContactTitleLabel" runat="server" Text="Contact Title" /></th>
      <th><asp:LinkButton ID="AddressLabel" runat="server" Text="Address" /></th>
      <th><asp:LinkButton ID="CityLabel" runat="server" Text="City" /></th>
      <th><asp:LinkButton ID="RegionLabel" runat="server" Text="Region" /></th>
      <th><asp:LinkButton ID="PostalCodeLabel1" runat="server" Text="Postal Code" /></th>
      <th><asp:LinkButton ID="CountryLabel" runat="server" Text="Country" /></th>
      <th><asp:LinkButton ID="PhoneLabel" runat="server" Text="Phone" /></th>
      <th><asp:LinkButton ID="FaxLabel" runat="server" Text="Fax" /></th>
      <th><asp:Literal ID="HomePageLabel" runat="server" Text="Home Page" /></th>
    </tr>
    <asp:Repeater ID="SuppliersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:SuppliersTableControlRow ID="SuppliersTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="SuppliersRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="SuppliersRowUpdatePanelsButton" runat="server" ImageUrl="~/Images/icon_updatepanels.gif" AlternateText="Products" ToolTip="Show the supplier's products" CausesValidation="false" />
        <asp:ImageButton ID="SuppliersRowEditButton" runat="server" ImageUrl="~/Images/icon_edit.gif" AlternateText="Edit" ToolTip="Edit record" CausesValidation="false" />
        <asp:ImageButton ID="SuppliersRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete record" CausesValidation="false" /></td>
      <td><asp:Literal ID="CompanyName" runat="server" /></td>
      <td><asp:Literal ID="ContactName" runat="server" /></td>
      <td><asp:Literal ID="ContactTitle" runat="server" /></td>
      <td><asp:Literal ID="Address" runat="server" /></td>
      <td><asp:Literal ID="City" runat="server" /></td>
      <td><asp:Literal ID="Region" runat="server" /></td>
      <td><asp:Literal ID="PostalCode" runat="server" /></td>
      <td><asp:Literal ID="Country" runat="server" /></td>
      <td><asp:Literal ID="Phone" runat="server" /></td>
      <td><asp:Literal ID="Fax" runat="server" /></td>
      <td><asp:Literal ID="HomePage" runat="server" /></td>
    </tr>
    </ValraNix:SuppliersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:SuppliersTableControl>
<ValraNix:ProductsTableControl ID="ProductsTableControl" runat="server">
  <div class="title">Products</div>
  <div class="toolbar">
    <asp:ImageButton ID="ProductsNewButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="New" ToolTip="New" CausesValidation="false" />
    <asp:ImageButton ID="ProductsEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
    <asp:ImageButton ID="ProductsCopyButton" runat="server" ImageUrl="~/Images/ButtonBarCopy.gif" AlternateText="Copy" ToolTip="Copy" CausesValidation="false" />
    <asp:ImageButton ID="ProductsExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export CSV" CausesValidation="false" />
    <asp:ImageButton ID="ProductsExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export Excel" CausesValidation="false" />
    <asp:ImageButton ID="ProductsPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF" CausesValidation="false" />
    <asp:ImageButton ID="ProductsWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word" CausesValidation="false" />
    <asp:ImageButton ID="ProductsImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import" CausesValidation="false" />
    <asp:ImageButton ID="ProductsDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
    <asp:ImageButton ID="ProductsResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
    <asp:ImageButton ID="ProductsRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="ProductsPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="ProductsToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th><asp:LinkButton ID="ProductNameLabel1" runat="server" Text="Product Name" /></th>
      <th><asp:LinkButton ID="CategoryIDLabel1" runat="server" Text="Category" /></th>
      <th><asp:LinkButton ID="QuantityPerUnitLabel" runat="server" Text="Quantity Per Unit" /></th>
      <th><asp:LinkButton ID="UnitPriceLabel" runat="server" Text="Unit Price" /></th>
      <th><asp:LinkButton ID="UnitsInStockLabel" runat="server" Text="In Stock" /></th>
      <th><asp:LinkButton ID="UnitsOnOrderLabel" runat="server" Text="On Order" /></th>
      <th><asp:LinkButton ID="ReorderLevelLabel" runat="server" Text="Reorder Level" /></th>
      <th><asp:LinkButton ID="DiscontinuedLabel" runat="server" Text="Discontinued" /></th>
    </tr>
    <asp:Repeater ID="ProductsTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:ProductsTableControlRow ID="ProductsTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="ProductsRecordRowSelection" runat="server" /></td>
      <td><asp:Literal ID="ProductName" runat="server" /></td>
      <td><asp:Literal ID="CategoryID" runat="server" /></td>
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
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
