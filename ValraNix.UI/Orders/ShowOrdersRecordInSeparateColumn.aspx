<%@ Page Language="C#" Inherits="ValraNix.UI.ShowOrdersRecordInSeparateColumn" MasterPageFile="../Master Pages/Default.master" Title="Orders" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowOrdersRecordInSeparateColumn" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Orders" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:OrdersTableControl ID="OrdersTableControl" runat="server">
  <div class="title"><asp:Literal ID="OrdersTitle" runat="server" Text="Orders" /></div>
  <div class="toolbar">
    <asp:TextBox ID="OrdersSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="OrdersSearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
    &nbsp; <asp:Literal ID="RequiredDateLabel" runat="server" Text="Required Date" />
    <asp:TextBox ID="RequiredDateFromFilter" runat="server" Columns="10" /> - <asp:TextBox ID="RequiredDateToFilter" runat="server" Columns="10" />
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
      <th><asp:Label ID="Date1Label" runat="server" Text="Dates" /></th>
      <th><asp:Label ID="OrderStatusLabel" runat="server" Text="Status" /></th>
      <th><asp:LinkButton ID="FreightLabel" runat="server" Text="Freight" CausesValidation="false" /></th>
      <th><asp:Label ID="ShipDetailsLabel" runat="server" Text="Ship Details" /></th>
      <th><asp:Label ID="AuditTrailLabel" runat="server" Text="Audit Trail" /></th>
      <th><asp:Literal ID="CustomersRecordControlLabel" runat="server" Text="Customer" /> /
        <asp:Literal ID="EmployeesRecordControlLabel" runat="server" Text="Employee" /> /
        <asp:Literal ID="ShippersRecordControlLabel" runat="server" Text="Shipper" /></th>
    </tr>
    <asp:Repeater ID="OrdersTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:OrdersTableControlRow ID="OrdersTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="OrdersRecordRowSelection" runat="server" /></td>
      <td style="white-space:nowrap"><asp:ImageButton ID="OrdersRowViewButton" runat="server" ImageUrl="~/Images/icon_view.gif" AlternateText="View" ToolTip="View" CausesValidation="false" /><asp:ImageButton ID="OrdersRowEditButton" runat="server" ImageUrl="~/Images/icon_edit.gif" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /><asp:ImageButton ID="OrdersRowCopyButton" runat="server" ImageUrl="~/Images/icon_copy.gif" AlternateText="Copy" ToolTip="Copy" CausesValidation="false" /><asp:ImageButton ID="OrdersRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
      <td><asp:Label ID="OrderDateLabel" runat="server" Text="Ordered" /> <asp:Literal ID="OrderDate" runat="server" /><br />
        <asp:Label ID="RequiredDateLabel1" runat="server" Text="Required" /> <asp:Literal ID="RequiredDate" runat="server" /><br />
        <asp:Label ID="ShippedDateLabel" runat="server" Text="Shipped" /> <asp:Literal ID="ShippedDate" runat="server" /></td>
      <td><asp:Literal ID="OrderStatus" runat="server" /></td>
      <td><asp:Literal ID="Freight" runat="server" /></td>
      <td><asp:Literal ID="ShipDetails" runat="server" /></td>
      <td><asp:Label ID="CreatedOnLabel" runat="server" Text="Created" /> <asp:Literal ID="CreatedOn" runat="server" /><br />
        <asp:Label ID="UpdatedOnLabel" runat="server" Text="Updated" /> <asp:Literal ID="UpdatedOn" runat="server" /></td>
      <td>
        <ValraNix:CustomersRecordControl ID="CustomersRecordControl" runat="server"><asp:Panel ID="CustomersRecordControlPanel" runat="server">
          <b><asp:Literal ID="CompanyName" runat="server" /></b> (<asp:Literal ID="CustomerID" runat="server" />)<br />
          <asp:Literal ID="ContactName" runat="server" />, <asp:Literal ID="ContactTitle" runat="server" /><br />
          <asp:Literal ID="Address" runat="server" />, <asp:Literal ID="PostalCode" runat="server" /> <asp:Literal ID="City" runat="server" />, <asp:Literal ID="Country" runat="server" /><br />
          Fax <asp:Literal ID="Fax" runat="server" />
        </asp:Panel></ValraNix:CustomersRecordControl>
        <ValraNix:EmployeesRecordControl ID="EmployeesRecordControl" runat="server"><asp:Panel ID="EmployeesRecordControlPanel" runat="server">
          <asp:Image ID="Photo" runat="server" Height="40" />
          <asp:Literal ID="TitleOfCourtesy" runat="server" /> <asp:Literal ID="FirstName" runat="server" /> <asp:Literal ID="LastName" runat="server" />, <asp:Literal ID="Title" runat="server" /><br />
          Born <asp:Literal ID="BirthDate" runat="server" />, hired <asp:Literal ID="HireDate" runat="server" /><br />
          <asp:Literal ID="Address1" runat="server" />, <asp:Literal ID="PostalCode1" runat="server" /> <asp:Literal ID="City1" runat="server" /> <asp:Literal ID="Region1" runat="server" />, <asp:Literal ID="Country1" runat="server" /><br />
          <asp:Literal ID="HomePhone" runat="server" /> ext. <asp:Literal ID="Extension" runat="server" /><br />
          <asp:Literal ID="Notes" runat="server" />
        </asp:Panel></ValraNix:EmployeesRecordControl>
        <ValraNix:ShippersRecordControl ID="ShippersRecordControl" runat="server"><asp:Panel ID="ShippersRecordControlPanel" runat="server">
          <asp:Literal ID="CompanyName1" runat="server" />, <asp:Literal ID="Phone1" runat="server" />
        </asp:Panel></ValraNix:ShippersRecordControl>
      </td>
    </tr>
    </ValraNix:OrdersTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:OrdersTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
