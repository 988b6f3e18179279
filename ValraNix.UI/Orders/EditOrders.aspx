<%@ Page Language="C#" Inherits="ValraNix.UI.EditOrders" MasterPageFile="../Master Pages/Default.master" Title="Edit Order" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.EditOrders" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Edit Order" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate>
<ValraNix:OrdersRecordControl ID="OrdersRecordControl" runat="server">
  <div class="title"><asp:Literal ID="OrdersTitle" runat="server" Text="Order" /></div>
  <asp:Panel ID="OrdersRecordControlPanel" runat="server">
  <table class="record">
    <tr><td><asp:Literal ID="CustomerIDLabel" runat="server" Text="Customer" /></td>
      <td><asp:DropDownList ID="CustomerID" runat="server" />
        <asp:RequiredFieldValidator ID="CustomerIDValidator" runat="server" ControlToValidate="CustomerID" InitialValue="--PLEASE_SELECT--" ErrorMessage="Customer is required." Text="*" /></td>
      <td><asp:Literal ID="EmployeeIDLabel" runat="server" Text="Employee" /></td>
      <td><asp:DropDownList ID="EmployeeID" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="OrderDateLabel" runat="server" Text="Order Date" /></td>
      <td><asp:TextBox ID="OrderDate" runat="server" Columns="20" /></td>
      <td><asp:Literal ID="RequiredDateLabel" runat="server" Text="Required Date" /></td>
      <td><asp:TextBox ID="RequiredDate" runat="server" Columns="20" /></td></tr>
    <tr><td><asp:Literal ID="ShippedDateLabel" runat="server" Text="Shipped Date" /></td>
      <td><asp:TextBox ID="ShippedDate" runat="server" Columns="20" /></td>
      <td><asp:Literal ID="ShipViaLabel" runat="server" Text="Ship Via" /></td>
      <td><asp:DropDownList ID="ShipVia" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="FreightLabel" runat="server" Text="Freight" /></td>
      <td><asp:TextBox ID="Freight" runat="server" Columns="10" /></td>
      <td><asp:Literal ID="ShipNameLabel" runat="server" Text="Ship Name" /></td>
      <td><asp:TextBox ID="ShipName" runat="server" Columns="40" /></td></tr>
    <tr><td><asp:Literal ID="ShipAddressLabel" runat="server" Text="Ship Address" /></td>
      <td><asp:TextBox ID="ShipAddress" runat="server" Columns="40" /></td>
      <td><asp:Literal ID="ShipCityLabel" runat="server" Text="Ship City" /></td>
      <td><asp:TextBox ID="ShipCity" runat="server" Columns="20" /></td></tr>
    <tr><td><asp:Literal ID="ShipRegionLabel" runat="server" Text="Ship Region" /></td>
      <td><asp:TextBox ID="ShipRegion" runat="server" Columns="20" /></td>
      <td><asp:Literal ID="ShipPostalCodeLabel" runat="server" Text="Ship Postal Code" /></td>
      <td><asp:TextBox ID="ShipPostalCode" runat="server" Columns="10" /></td></tr>
    <tr><td><asp:Literal ID="ShipCountryLabel" runat="server" Text="Ship Country" /></td>
      <td><asp:TextBox ID="ShipCountry" runat="server" Columns="20" /></td>
      <td><asp:Literal ID="UpdatedOnLabel" runat="server" Text="Updated On" /></td>
      <td><asp:TextBox ID="UpdatedOn" runat="server" Columns="20" /></td></tr>
  </table>
<ValraNix:Order_DetailsTableControl ID="Order_DetailsTableControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="Order_DetailsAddButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="Add" ToolTip="Add a row" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected rows" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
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
      <td><asp:DropDownList ID="ProductID" runat="server" /></td>
      <td><asp:TextBox ID="UnitPrice" runat="server" Columns="10" /></td>
      <td><asp:TextBox ID="Quantity" runat="server" Columns="5" />
        <asp:RequiredFieldValidator ID="QuantityValidator" runat="server" ControlToValidate="Quantity" ErrorMessage="Quantity is required." Text="*" /></td>
      <td><asp:TextBox ID="Discount" runat="server" Columns="5" /></td>
      <td><asp:Literal ID="ExtendedPrice" runat="server" /></td>
    </tr>
    </ValraNix:Order_DetailsTableControlRow>
    </ItemTemplate></asp:Repeater>
    <tr><td colspan="4" style="text-align:right"><asp:Label ID="TotalLabel" runat="server" Text="Total" /></td>
      <td><asp:Literal ID="TotalQuantityOrdered" runat="server" /></td><td></td>
      <td><asp:Literal ID="Total" runat="server" /></td></tr>
  </table>
</ValraNix:Order_DetailsTableControl>
  </asp:Panel>
</ValraNix:OrdersRecordControl>
</ContentTemplate></asp:UpdatePanel>
<div class="buttons">
  <ValraNix:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
  <ValraNix:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
</div>
</asp:Content>
