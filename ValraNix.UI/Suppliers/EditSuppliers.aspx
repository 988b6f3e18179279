<%@ Page Language="C#" Inherits="ValraNix.UI.EditSuppliers" MasterPageFile="../Master Pages/Default.master" Title="Supplier" ValidateRequest="false" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.EditSuppliers" Assembly="ValraNix.UI" %>
<%@ Register TagPrefix="FCKeditorV2" Namespace="FredCK.FCKeditorV2" Assembly="FredCK.FCKeditorV2" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Edit Supplier" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate>
<ValraNix:SuppliersRecordControl ID="SuppliersRecordControl" runat="server">
  <div class="title"><asp:Literal ID="SuppliersTitle" runat="server" Text="Supplier" /></div>
  <asp:Panel ID="SuppliersRecordControlPanel" runat="server">
  <table class="record">
    <tr><td><asp:Literal ID="CompanyNameLabel" runat="server" Text="Company Name" /></td><td><asp:TextBox ID="CompanyName" runat="server" Columns="40" /><asp:RequiredFieldValidator ID="CompanyNameRequiredFieldValidator" runat="server" ControlToValidate="CompanyName" ErrorMessage="Company Name is required." Text="*" /></td>
        <td><asp:Literal ID="ContactNameLabel" runat="server" Text="Contact Name" /></td><td><asp:TextBox ID="ContactName" runat="server" Columns="30" /></td></tr>
    <tr><td><asp:Literal ID="ContactTitleLabel" runat="server" Text="Contact Title" /></td><td><asp:TextBox ID="ContactTitle" runat="server" Columns="30" /></td>
        <td><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></td><td><asp:TextBox ID="Address" runat="server" Columns="40" /></td></tr>
    <tr><td><asp:Literal ID="CityLabel" runat="server" Text="City" /></td><td><asp:TextBox ID="City" runat="server" /></td>
        <td><asp:Literal ID="RegionLabel" runat="server" Text="Region" /></td><td><asp:TextBox ID="Region" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="PostalCodeLabel" runat="server" Text="Postal Code" /></td><td><asp:TextBox ID="PostalCode" runat="server" /></td>
        <td><asp:Literal ID="CountryLabel" runat="server" Text="Country" /></td><td><asp:TextBox ID="Country" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></td><td><asp:TextBox ID="Phone" runat="server" /></td>
        <td><asp:Literal ID="FaxLabel" runat="server" Text="Fax" /></td><td><asp:TextBox ID="Fax" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="HomePageLabel" runat="server" Text="Home Page" /></td><td colspan="3"><FCKeditorV2:FCKeditor ID="HomePage" runat="server" Height="120px" /></td></tr>
  </table>
  </asp:Panel>
</ValraNix:SuppliersRecordControl>
<ValraNix:ProductsTableControl ID="ProductsTableControl" runat="server">
  <div class="title">Products</div>
  <div class="toolbar">
    <asp:ImageButton ID="ProductsAddButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="Add" ToolTip="Add a row" CausesValidation="false" />
    <asp:ImageButton ID="ProductsEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit the selected product" CausesValidation="false" />
    <asp:ImageButton ID="ProductsDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected rows" CausesValidation="false" />
    <asp:ImageButton ID="ProductsResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="ProductsPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="ProductsToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="ProductNameLabel1" runat="server" CausesValidation="false" Text="Product Name" /></th>
      <th><asp:LinkButton ID="CategoryIDLabel1" runat="server" CausesValidation="false" Text="Category" /></th>
      <th><asp:LinkButton ID="QuantityPerUnitLabel" runat="server" CausesValidation="false" Text="Quantity Per Unit" /></th>
      <th><asp:LinkButton ID="UnitPriceLabel" runat="server" CausesValidation="false" Text="Unit Price" /></th>
      <th><asp:LinkButton ID="UnitsInStockLabel" runat="server" CausesValidation="false" Text="In Stock" /></th>
      <th><asp:LinkButton ID="UnitsOnOrderLabel" runat="server" CausesValidation="false" Text="On Order" /></th>
      <th><asp:LinkButton ID="ReorderLevelLabel" runat="server" CausesValidation="false" Text="Reorder Level" /></th>
      <th><asp:LinkButton ID="DiscontinuedLabel" runat="server" CausesValidation="false" Text="Discontinued" /></th>
    </tr>
    <asp:Repeater ID="ProductsTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:ProductsTableControlRow ID="ProductsTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="ProductsRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="ProductsRowEditButton" runat="server" ImageUrl="~/Images/icon_edit.gif" AlternateText="Edit" ToolTip="Edit product" CausesValidation="false" />
        <asp:ImageButton ID="ProductsRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete row" CausesValidation="false" /></td>
      <td><asp:TextBox ID="ProductName" runat="server" Columns="24" /><asp:RequiredFieldValidator ID="ProductNameRequiredFieldValidator" runat="server" ControlToValidate="ProductName" ErrorMessage="Product Name is required." Text="*" /></td>
      <td><asp:DropDownList ID="CategoryID" runat="server" /></td>
      <td><asp:TextBox ID="QuantityPerUnit" runat="server" Columns="16" /></td>
      <td><asp:TextBox ID="UnitPrice" runat="server" Columns="8" /></td>
      <td><asp:TextBox ID="UnitsInStock" runat="server" Columns="5" /></td>
      <td><asp:TextBox ID="UnitsOnOrder" runat="server" Columns="5" /></td>
      <td><asp:TextBox ID="ReorderLevel" runat="server" Columns="5" /></td>
      <td><asp:CheckBox ID="Discontinued" runat="server" /></td>
    </tr>
    </ValraNix:ProductsTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:ProductsTableControl>
<div class="toolbar"><ValraNix:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" /> <ValraNix:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" /></div>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
