<%@ Page Language="C#" Inherits="ValraNix.UI.ShowOrders" MasterPageFile="../Master Pages/Default.master" Title="Order" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowOrders" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Order" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:OrdersRecordControl ID="OrdersRecordControl" runat="server">
  <div class="title"><asp:Literal ID="OrdersTitle" runat="server" Text="Order" />
    <asp:ImageButton ID="OrdersDialogEditButton" runat="server" ImageUrl="~/Images/icon_edit.gif" AlternateText="Edit" ToolTip="Edit in a dialog" CausesValidation="false" /></div>
  <asp:Panel ID="OrdersRecordControlPanel" runat="server">
  <table class="record">
    <tr><td><asp:Literal ID="CustomerIDLabel" runat="server" Text="Customer" /></td><td><asp:LinkButton ID="CustomerID" runat="server" CausesValidation="false" /></td>
      <td><asp:Literal ID="EmployeeIDLabel" runat="server" Text="Employee" /></td><td><asp:Literal ID="EmployeeID" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="OrderDateLabel" runat="server" Text="Order Date" /></td><td><asp:Literal ID="OrderDate" runat="server" /></td>
      <td><asp:Literal ID="RequiredDateLabel" runat="server" Text="Required Date" /></td><td><asp:Literal ID="RequiredDate" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="ShippedDateLabel" runat="server" Text="Shipped Date" /></td><td><asp:Literal ID="ShippedDate" runat="server" /></td>
      <td><asp:Literal ID="ShipViaLabel" runat="server" Text="Ship Via" /></td><td><asp:Literal ID="ShipVia" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="FreightLabel" runat="server" Text="Freight" /></td><td><asp:Literal ID="Freight" runat="server" /></td>
      <td><asp:Literal ID="ShipNameLabel" runat="server" Text="Ship Name" /></td><td><asp:Literal ID="ShipName" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="ShipAddressLabel" runat="server" Text="Ship Address" /></td><td><asp:Literal ID="ShipAddress" runat="server" /></td>
      <td><asp:Literal ID="ShipCityLabel" runat="server" Text="Ship City" /></td><td><asp:Literal ID="ShipCity" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="ShipRegionLabel" runat="server" Text="Ship Region" /></td><td><asp:Literal ID="ShipRegion" runat="server" /></td>
      <td><asp:Literal ID="ShipPostalCodeLabel" runat="server" Text="Ship Postal Code" /></td><td><asp:Literal ID="ShipPostalCode" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="ShipCountryLabel" runat="server" Text="Ship Country" /></td><td><asp:Literal ID="ShipCountry" runat="server" /></td>
      <td><asp:Literal ID="CreatedOnLabel" runat="server" Text="Created On" /></td><td><asp:Literal ID="CreatedOn" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="UpdatedOnLabel" runat="server" Text="Updated On" /></td><td><asp:Literal ID="UpdatedOn" runat="server" /></td></tr>
  </table>
  </asp:Panel>
</ValraNix:OrdersRecordControl>
<ValraNix:Order_DetailsTableControl ID="Order_DetailsTableControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="Order_DetailsExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export to CSV" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export to Excel" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected rows" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="Order_DetailsPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="Order_DetailsToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="ProductIDLabel1" runat="server" Text="Product" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="UnitPriceLabel1" runat="server" Text="Unit Price" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="QuantityLabel" runat="server" Text="Quantity" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="DiscountLabel" runat="server" Text="Discount" CausesValidation="false" /></th>
      <th><asp:Label ID="ExtendedPriceLabel" runat="server" Text="Extended Price" /></th>
    </tr>
    <asp:Repeater ID="Order_DetailsTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:Order_DetailsTableControlRow ID="Order_DetailsTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="Order_DetailsRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="Order_DetailsRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete row" CausesValidation="false" /></td>
      <td><asp:Literal ID="ProductID" runat="server" /></td>
      <td><asp:Literal ID="UnitPrice" runat="server" /></td>
      <td><asp:Literal ID="Quantity" runat="server" /></td>
      <td><asp:Literal ID="Discount" runat="server" /></td>
      <td><asp:Literal ID="ExtendedPrice" runat="server" /></td>
    </tr>
    </ValraNix:Order_DetailsTableControlRow>
    </ItemTemplate></asp:Repeater>
    <tr><td colspan="4" style="text-align:right"><asp:Label ID="TotalLabel" runat="server" Text="Total" /></td>
      <td><asp:Literal ID="TotalQuantity" runat="server" /></td><td></td>
      <td><asp:Literal ID="TotalExtendedPrice" runat="server" /></td></tr>
  </table>
</ValraNix:Order_DetailsTableControl>
</ContentTemplate></asp:UpdatePanel>
<div class="buttons">
  <ValraNix:ThemeButton ID="EditButton" runat="server" Button-Text="Edit" Button-CausesValidation="false" />
  <ValraNix:ThemeButton ID="OKButton" runat="server" Button-Text="OK" Button-CausesValidation="false" />
</div>
</asp:Content>
