<%@ Page Language="C#" Inherits="ValraNix.UI.ShowOrdersDetailTableBelow" MasterPageFile="../Master Pages/Default.master" Title="Orders" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowOrdersDetailTableBelow" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Orders" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:OrdersTableControl ID="OrdersTableControl" runat="server">
  <div class="title"><asp:Literal ID="OrdersTitle" runat="server" Text="Orders" /></div>
  <div class="toolbar">
    <asp:TextBox ID="OrdersSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="OrdersSearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
    &nbsp; <asp:Literal ID="OrderDateLabel1" runat="server" Text="Order Date" />
    <asp:TextBox ID="OrderDateFromFilter" runat="server" Columns="10" /> - <asp:TextBox ID="OrderDateToFilter" runat="server" Columns="10" />
    &nbsp; <asp:Literal ID="ShipCountryLabel" runat="server" Text="Ship Country" />
    <asp:DropDownList ID="ShipCountryFilter" runat="server" AutoPostBack="true" />
    <ValraNix:ThemeButton ID="OrdersFilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="OrdersNewButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="New" ToolTip="New record" CausesValidation="false" />
    <asp:ImageButton ID="OrdersEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit the selected record" CausesValidation="false" />
    <asp:ImageButton ID="OrdersCopyButton" runat="server" ImageUrl="~/Images/ButtonBarCopy.gif" AlternateText="Copy" ToolTip="Copy the selected record" CausesValidation="false" />
    <asp:ImageButton ID="OrdersDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" CausesValidation="false" />
    <asp:ImageButton ID="OrdersExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="CSV" ToolTip="Export to CSV" CausesValidation="false" />
    <asp:ImageButton ID="OrdersExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Excel" ToolTip="Export to Excel" CausesValidation="false" />
    <asp:ImageButton ID="OrdersPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" CausesValidation="false" />
    <asp:ImageButton ID="OrdersWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" CausesValidation="false" />
    <asp:ImageButton ID="OrdersImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" CausesValidation="false" />
    <asp:ImageButton ID="OrdersResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" CausesValidation="false" />
    <asp:ImageButton ID="OrdersRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="OrdersPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="OrdersToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="CustomerIDLabel1" runat="server" Text="Customer" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="EmployeeIDLabel1" runat="server" Text="Employee" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="OrderDateLabel" runat="server" Text="Order Date" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="RequiredDateLabel" runat="server" Text="Required Date" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="ShippedDateLabel" runat="server" Text="Shipped Date" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="ShipViaLabel" runat="server" Text="Ship Via" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="FreightLabel" runat="server" Text="Freight" CausesValidation="false" /></th>
      <th><asp:LinkButton ID="ShipNameLabel" runat="server" Text="Ship Name" CausesValidation="false" /></th>
      <th><asp:Label ID="ShipAddressLabel" runat="server" Text="Ship Address" /></th>
      <th><asp:Label ID="AuditTrailLabel" runat="server" Text="Audit Trail" /></th>
    </tr>
    <asp:Repeater ID="OrdersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:OrdersTableControlRow ID="OrdersTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="OrdersRecordRowSelection" runat="server" /></td>
      <td style="white-space:nowrap"><asp:ImageButton ID="OrdersRowViewButton" runat="server" ImageUrl="~/Images/icon_view.gif" AlternateText="View" ToolTip="View" CausesValidation="false" /><asp:ImageButton ID="OrdersRowEditButton" runat="server" ImageUrl="~/Images/icon_edit.gif" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /><asp:ImageButton ID="OrdersRowCopyButton" runat="server" ImageUrl="~/Images/icon_copy.gif" AlternateText="Copy" ToolTip="Copy" CausesValidation="false" /><asp:ImageButton ID="OrdersRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /><asp:ImageButton ID="OrdersRowUpdatePanelsButton" runat="server" ImageUrl="~/Images/icon_updatepanels.gif" AlternateText="UpdatePanels" ToolTip="UpdatePanels" CausesValidation="false" /></td>
      <td><asp:LinkButton ID="CustomerID" runat="server" CausesValidation="false" /></td>
      <td><asp:Literal ID="EmployeeID" runat="server" /></td>
      <td><asp:Literal ID="OrderDate" runat="server" /></td>
      <td><asp:Literal ID="RequiredDate" runat="server" /></td>
      <td><asp:Literal ID="ShippedDate" runat="server" /></td>
      <td><asp:Literal ID="ShipVia" runat="server" /></td>
      <td><asp:Literal ID="Freight" runat="server" /></td>
      <td><asp:Literal ID="ShipName" runat="server" /></td>
      <td><asp:Literal ID="ShipAddress" runat="server" /></td>
      <td><asp:Label ID="CreatedOnLabel" runat="server" Text="Created" /> <asp:Literal ID="CreatedOn" runat="server" /><br />
        <asp:Label ID="UpdatedOnLabel" runat="server" Text="Updated" /> <asp:Literal ID="UpdatedOn" runat="server" /></td>
    </tr>
    </ValraNix:OrdersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:OrdersTableControl>
<br />
<ValraNix:Order_DetailsTableControl ID="Order_DetailsTableControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="Order_DetailsExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="CSV" ToolTip="Export to CSV" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Excel" ToolTip="Export to Excel" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" CausesValidation="false" />
    <asp:ImageButton ID="Order_DetailsResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" CausesValidation="false" />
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
      <td><asp:Literal ID="TotalQuantityOrdered" runat="server" /></td><td></td>
      <td><asp:Literal ID="TotalExtendedPrice" runat="server" /></td></tr>
  </table>
</ValraNix:Order_DetailsTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
