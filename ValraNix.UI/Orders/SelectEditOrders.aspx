<%@ Page Language="C#" Inherits="ValraNix.UI.SelectEditOrders" ValidateRequest="false" MasterPageFile="../Master Pages/Default.master" Title="Select and Edit Order" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.SelectEditOrders" Assembly="ValraNix.UI" %>
<%@ Register TagPrefix="FCKeditorV2" Namespace="FredCK.FCKeditorV2" Assembly="FredCK.FCKeditorV2" %>
<%@ Register TagPrefix="Orders" TagName="EmployeeTitle" Src="SelectEditOrdersTitle.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Select and Edit Order" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:OrdersRecordControl ID="OrdersRecordControl" runat="server">
  <div class="title"><asp:Literal ID="OrdersTitle" runat="server" Text="Orders" /></div>
  <div class="toolbar">
    <asp:TextBox ID="OrdersSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="OrdersSearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
  </div>
  <table class="filters"><tr>
    <td><asp:Literal ID="CustomerIDLabel" runat="server" Text="Customer" /><br /><asp:ListBox ID="CustomerIDFilter" runat="server" SelectionMode="Multiple" Rows="5" /></td>
    <td><asp:Literal ID="EmployeeIDLabel" runat="server" Text="Employee" /><br /><asp:ListBox ID="EmployeeIDFilter" runat="server" SelectionMode="Multiple" Rows="5" /></td>
    <td><asp:Literal ID="ShippedDateLabel1" runat="server" Text="Shipped" /><br /><asp:TextBox ID="ShippedDateFromFilter" runat="server" Columns="10" /> - <asp:TextBox ID="ShippedDateToFilter" runat="server" Columns="10" /></td>
    <td><ValraNix:ThemeButton ID="OrdersFilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" /></td>
  </tr></table>
  <div class="toolbar">
    <asp:ImageButton ID="OrdersNewButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="New" ToolTip="New order" CausesValidation="false" />
    <asp:ImageButton ID="OrdersEditButton" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit this order" CausesValidation="false" />
    <asp:ImageButton ID="OrdersCopyButton" runat="server" ImageUrl="~/Images/ButtonBarCopy.gif" AlternateText="Copy" ToolTip="Copy this order" CausesValidation="false" />
    <asp:ImageButton ID="OrdersDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete this order" CausesValidation="false" />
    <asp:ImageButton ID="OrdersResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" CausesValidation="false" />
    <asp:ImageButton ID="OrdersRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:PaginationShort ID="OrdersPagination" runat="server" />
  </div>
  <asp:Panel ID="OrdersRecordControlPanel" runat="server">
  <table class="record">
    <tr><td><asp:Literal ID="OrderDateLabel" runat="server" Text="Order Date" /></td><td><asp:Literal ID="OrderDate" runat="server" /></td>
      <td><asp:Literal ID="RequiredDateLabel" runat="server" Text="Required Date" /></td><td><asp:Literal ID="RequiredDate" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="ShippedDateLabel" runat="server" Text="Shipped Date" /></td><td><asp:Literal ID="ShippedDate" runat="server" /></td>
</tr>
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
  <ValraNix:CustomersRecordControl ID="CustomersRecordControl" runat="server">
  <div class="title">Customer</div>
  <asp:Panel ID="CustomersRecordControlPanel" runat="server"><table class="record">
    <tr><td><asp:Literal ID="CustomerIDLabel1" runat="server" Text="Customer ID" /></td><td><asp:TextBox ID="CustomerID" runat="server" /><asp:RequiredFieldValidator ID="CustomerIDRequiredFieldValidator" runat="server" ControlToValidate="CustomerID" ErrorMessage="Customer ID is required." Text="*" /></td><td><asp:Literal ID="CompanyNameLabel" runat="server" Text="Company Name" /></td><td><asp:TextBox ID="CompanyName" runat="server" /><asp:RequiredFieldValidator ID="CompanyNameRequiredFieldValidator" runat="server" ControlToValidate="CompanyName" ErrorMessage="Company Name is required." Text="*" /></td></tr>
    <tr><td><asp:Literal ID="ContactNameLabel" runat="server" Text="Contact Name" /></td><td><asp:TextBox ID="ContactName" runat="server" /></td><td><asp:Literal ID="ContactTitleLabel" runat="server" Text="Contact Title" /></td><td><asp:TextBox ID="ContactTitle" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="EmailAddressLabel" runat="server" Text="Email Address" /></td><td><asp:TextBox ID="EmailAddress" runat="server" /></td><td><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></td><td><asp:TextBox ID="Address" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="CityLabel" runat="server" Text="City" /></td><td><asp:TextBox ID="City" runat="server" /></td><td><asp:Literal ID="RegionLabel" runat="server" Text="Region" /></td><td><asp:TextBox ID="Region" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="PostalCodeLabel" runat="server" Text="Postal Code" /></td><td><asp:TextBox ID="PostalCode" runat="server" /></td><td><asp:Literal ID="CountryLabel" runat="server" Text="Country" /></td><td><asp:TextBox ID="Country" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></td><td><asp:TextBox ID="Phone" runat="server" /></td><td><asp:Literal ID="FaxLabel" runat="server" Text="Fax" /></td><td><asp:TextBox ID="Fax" runat="server" /></td></tr>
  </table></asp:Panel>
  </ValraNix:CustomersRecordControl>
  <ValraNix:EmployeesRecordControl ID="EmployeesRecordControl" runat="server">
  <div class="title">Employee</div>
  <asp:Panel ID="EmployeesRecordControlPanel" runat="server"><table class="record">
    <tr><td><asp:Literal ID="TitleOfCourtesyLabel" runat="server" Text="Title of Courtesy" /></td><td><asp:DropDownList ID="TitleOfCourtesy" runat="server" /></td>
      <td><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></td><td><asp:Image ID="PhotoImage" runat="server" /> <asp:FileUpload ID="Photo" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="LastNameLabel" runat="server" Text="Last Name" /></td><td><asp:TextBox ID="LastName" runat="server" /><asp:RequiredFieldValidator ID="LastNameRequiredFieldValidator" runat="server" ControlToValidate="LastName" ErrorMessage="Last Name is required." Text="*" /></td><td><asp:Literal ID="FirstNameLabel" runat="server" Text="First Name" /></td><td><asp:TextBox ID="FirstName" runat="server" /><asp:RequiredFieldValidator ID="FirstNameRequiredFieldValidator" runat="server" ControlToValidate="FirstName" ErrorMessage="First Name is required." Text="*" /></td></tr>
    <tr><td><asp:Literal ID="TitleLabel" runat="server" Text="Title" /></td><td><Orders:EmployeeTitle ID="TitleBox" runat="server" /></td><td><asp:Literal ID="BirthDateLabel" runat="server" Text="Birth Date" /></td><td><asp:TextBox ID="BirthDate" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="HireDateLabel" runat="server" Text="Hire Date" /></td><td><asp:TextBox ID="HireDate" runat="server" /></td><td><asp:Literal ID="AddressLabel1" runat="server" Text="Address" /></td><td><asp:TextBox ID="Address1" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="CityLabel1" runat="server" Text="City" /></td><td><asp:TextBox ID="City1" runat="server" /></td><td><asp:Literal ID="RegionLabel1" runat="server" Text="Region" /></td><td><asp:TextBox ID="Region1" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="PostalCodeLabel1" runat="server" Text="Postal Code" /></td><td><asp:TextBox ID="PostalCode1" runat="server" /></td><td><asp:Literal ID="CountryLabel1" runat="server" Text="Country" /></td><td><asp:TextBox ID="Country1" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home Phone" /></td><td><asp:TextBox ID="HomePhone" runat="server" /></td><td><asp:Literal ID="ExtensionLabel" runat="server" Text="Extension" /></td><td><asp:TextBox ID="Extension" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="EmailAddressLabel1" runat="server" Text="Email Address" /></td><td><asp:TextBox ID="EmailAddress1" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="NotesLabel" runat="server" Text="Notes" /></td><td colspan="3"><FCKeditorV2:FCKeditor ID="Notes" runat="server" Height="150px" Width="100%" /></td></tr>
  </table></asp:Panel>
  </ValraNix:EmployeesRecordControl>
  <ValraNix:ShippersRecordControl ID="ShippersRecordControl" runat="server">
  <div class="title">Shipper</div>
  <asp:Panel ID="ShippersRecordControlPanel" runat="server"><table class="record">
    <tr><td><asp:Literal ID="CompanyNameLabel1" runat="server" Text="Company Name" /></td><td><asp:TextBox ID="CompanyName1" runat="server" /><asp:RequiredFieldValidator ID="CompanyName1RequiredFieldValidator" runat="server" ControlToValidate="CompanyName1" ErrorMessage="Company Name is required." Text="*" /></td><td><asp:Literal ID="PhoneLabel1" runat="server" Text="Phone" /></td><td><asp:TextBox ID="Phone1" runat="server" /></td></tr>
  </table></asp:Panel>
  </ValraNix:ShippersRecordControl>
</ValraNix:OrdersRecordControl>
</ContentTemplate></asp:UpdatePanel>
<div class="buttons">
  <ValraNix:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
  <ValraNix:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
</div>
</asp:Content>
