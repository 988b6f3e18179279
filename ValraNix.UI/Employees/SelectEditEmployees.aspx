<%@ Page Language="C#" Inherits="ValraNix.UI.SelectEditEmployees" MasterPageFile="../Master Pages/Default.master" ValidateRequest="false" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.SelectEditEmployees" Assembly="ValraNix.UI" %>
<%@ Register TagPrefix="FCKeditorV2" Namespace="FredCK.FCKeditorV2" Assembly="FredCK.FCKeditorV2" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Employees" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate>
<ValraNix:EmployeesRecordControl ID="EmployeesRecordControl" runat="server">
  <div class="title"><asp:Literal ID="EmployeesTitle" runat="server" Text="Employee" /></div>
  <div class="toolbar">
    <asp:TextBox ID="EmployeesSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="EmployeesSearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
    &nbsp; <asp:Literal ID="CountryLabel2" runat="server" Text="Country" /> <asp:ListBox ID="CountryFilter" runat="server" SelectionMode="Multiple" Rows="3" />
    &nbsp; <asp:Literal ID="HireDateLabel2" runat="server" Text="Hired from" /> <asp:TextBox ID="HireDateFromFilter" runat="server" Columns="10" /> to <asp:TextBox ID="HireDateToFilter" runat="server" Columns="10" />
    <ValraNix:ThemeButton ID="EmployeesFilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="EmployeesSaveButton" runat="server" ImageUrl="~/Images/ButtonBarSave.gif" AlternateText="Save" ToolTip="Save" />
    <asp:ImageButton ID="EmployeesDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
    <asp:ImageButton ID="EmployeesResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
    <asp:ImageButton ID="EmployeesRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:PaginationShort ID="EmployeesPagination" runat="server" />
  </div>
  <asp:Panel ID="EmployeesRecordControlPanel" runat="server">
  <table class="record">
    <tr><td><asp:Literal ID="LastNameLabel1" runat="server" Text="Last Name" /></td><td><asp:TextBox ID="LastName" runat="server" Columns="20" /><asp:RequiredFieldValidator ID="LastNameRequiredFieldValidator" runat="server" ControlToValidate="LastName" ErrorMessage="Last Name is required." Text="*" /></td></tr>
    <tr><td><asp:Literal ID="FirstNameLabel" runat="server" Text="First Name" /></td><td><asp:TextBox ID="FirstName" runat="server" Columns="20" /><asp:RequiredFieldValidator ID="FirstNameRequiredFieldValidator" runat="server" ControlToValidate="FirstName" ErrorMessage="First Name is required." Text="*" /></td></tr>
    <tr><td><asp:Literal ID="TitleLabel" runat="server" Text="Title" /></td><td><asp:TextBox ID="Title" runat="server" Columns="30" /></td></tr>
    <tr><td><asp:Literal ID="TitleOfCourtesyLabel" runat="server" Text="Title Of Courtesy" /></td><td><asp:DropDownList ID="TitleOfCourtesy" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="BirthDateLabel" runat="server" Text="Birth Date" /></td><td><asp:TextBox ID="BirthDate" runat="server" Columns="10" /></td></tr>
    <tr><td><asp:Literal ID="HireDateLabel" runat="server" Text="Hire Date" /></td><td><asp:TextBox ID="HireDate" runat="server" Columns="10" /></td></tr>
    <tr><td><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></td><td><asp:TextBox ID="Address" runat="server" Columns="40" /></td></tr>
    <tr><td><asp:Literal ID="CityLabel" runat="server" Text="City" /></td><td><asp:TextBox ID="City" runat="server" Columns="20" /></td></tr>
    <tr><td><asp:Literal ID="RegionLabel" runat="server" Text="Region" /></td><td><asp:TextBox ID="Region" runat="server" Columns="20" /></td></tr>
    <tr><td><asp:Literal ID="PostalCodeLabel" runat="server" Text="Postal Code" /></td><td><asp:TextBox ID="PostalCode" runat="server" Columns="20" /></td></tr>
    <tr><td><asp:Literal ID="CountryLabel" runat="server" Text="Country" /></td><td><asp:TextBox ID="Country" runat="server" Columns="20" /></td></tr>
    <tr><td><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home Phone" /></td><td><asp:TextBox ID="HomePhone" runat="server" Columns="20" /></td></tr>
    <tr><td><asp:Literal ID="ExtensionLabel" runat="server" Text="Extension" /></td><td><asp:TextBox ID="Extension" runat="server" Columns="6" /></td></tr>
    <tr><td><asp:Literal ID="EmailAddressLabel" runat="server" Text="Email Address" /></td><td><asp:TextBox ID="EmailAddress" runat="server" Columns="30" /></td></tr>
    <tr><td><asp:Literal ID="PasswordLabel" runat="server" Text="Password" /></td><td><asp:TextBox ID="Password" runat="server" TextMode="Password" /></td></tr>
    <tr><td><asp:Literal ID="ReportsToLabel1" runat="server" Text="Reports To" /></td><td><asp:DropDownList ID="ReportsTo" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></td><td><asp:Image ID="PhotoImage" runat="server" /> <asp:FileUpload ID="Photo" runat="server" /></td></tr>
    <tr><td><asp:Literal ID="NotesLabel" runat="server" Text="Notes" /></td><td><FCKeditorV2:FCKeditor ID="Notes" runat="server" Height="120px" /></td></tr>
  </table>
  </asp:Panel>
</ValraNix:EmployeesRecordControl>
<ValraNix:EmployeesTableControl ID="EmployeesTableControl" runat="server">
  <div class="title">Reporting employees</div>
  <div class="toolbar">
    <asp:ImageButton ID="EmployeesAddButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="Add" ToolTip="Add" CausesValidation="false" />
    <asp:ImageButton ID="EmployeesDeleteButton1" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
    <asp:ImageButton ID="EmployeesResetButton1" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="EmployeesPagination1" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="EmployeesToggleAll1" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="LastNameLabel3" runat="server" CausesValidation="false" Text="Last Name" /></th>
      <th><asp:LinkButton ID="FirstNameLabel1" runat="server" CausesValidation="false" Text="First Name" /></th>
      <th><asp:LinkButton ID="TitleLabel1" runat="server" CausesValidation="false" Text="Title" /></th>
      <th><asp:LinkButton ID="TitleOfCourtesyLabel1" runat="server" CausesValidation="false" Text="Courtesy" /></th>
      <th><asp:LinkButton ID="BirthDateLabel1" runat="server" CausesValidation="false" Text="Birth Date" /></th>
      <th><asp:LinkButton ID="HireDateLabel1" runat="server" CausesValidation="false" Text="Hire Date" /></th>
      <th><asp:LinkButton ID="AddressLabel1" runat="server" CausesValidation="false" Text="Address" /></th>
      <th><asp:LinkButton ID="CityLabel1" runat="server" CausesValidation="false" Text="City" /></th>
      <th><asp:LinkButton ID="RegionLabel1" runat="server" CausesValidation="false" Text="Region" /></th>
      <th><asp:LinkButton ID="PostalCodeLabel1" runat="server" CausesValidation="false" Text="Postal Code" /></th>
      <th><asp:LinkButton ID="CountryLabel1" runat="server" CausesValidation="false" Text="Country" /></th>
      <th><asp:LinkButton ID="HomePhoneLabel1" runat="server" CausesValidation="false" Text="Home Phone" /></th>
      <th><asp:LinkButton ID="ExtensionLabel1" runat="server" CausesValidation="false" Text="Ext." /></th>
      <th><asp:LinkButton ID="EmailAddressLabel2" runat="server" CausesValidation="false" Text="Email" /></th>
      <th><asp:Literal ID="PasswordLabel1" runat="server" Text="Password" /></th><th><asp:Literal ID="PhotoLabel1" runat="server" Text="Photo" /></th><th><asp:Literal ID="NotesLabel1" runat="server" Text="Notes" /></th>
    </tr>
    <asp:Repeater ID="EmployeesTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:EmployeesTableControlRow ID="EmployeesTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="EmployeesRecordRowSelection1" runat="server" /></td>
      <td><asp:ImageButton ID="EmployeesRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
      <td><asp:TextBox ID="LastName1" runat="server" Columns="10" /><asp:RequiredFieldValidator ID="LastName1RequiredFieldValidator" runat="server" ControlToValidate="LastName1" ErrorMessage="Last Name is required." Text="*" /></td>
      <td><asp:TextBox ID="FirstName1" runat="server" Columns="8" /><asp:RequiredFieldValidator ID="FirstName1RequiredFieldValidator" runat="server" ControlToValidate="FirstName1" ErrorMessage="First Name is required." Text="*" /></td>
      <td><asp:TextBox ID="Title1" runat="server" Columns="14" /></td>
      <td><asp:DropDownList ID="TitleOfCourtesy1" runat="server" /></td>
      <td><asp:TextBox ID="BirthDate1" runat="server" Columns="9" /></td>
      <td><asp:TextBox ID="HireDate1" runat="server" Columns="9" /></td>
      <td><asp:TextBox ID="Address1" runat="server" Columns="14" /></td>
      <td><asp:TextBox ID="City1" runat="server" Columns="8" /></td>
      <td><asp:TextBox ID="Region1" runat="server" Columns="3" /></td>
      <td><asp:TextBox ID="PostalCode1" runat="server" Columns="6" /></td>
      <td><asp:TextBox ID="Country1" runat="server" Columns="6" /></td>
      <td><asp:TextBox ID="HomePhone1" runat="server" Columns="10" /></td>
      <td><asp:TextBox ID="Extension1" runat="server" Columns="4" /></td>
      <td><asp:TextBox ID="EmailAddress1" runat="server" Columns="14" /></td>
      <td><asp:TextBox ID="Password1" runat="server" TextMode="Password" Columns="6" /></td>
      <td><asp:Image ID="PhotoImage1" runat="server" /><asp:FileUpload ID="Photo1" runat="server" /></td>
      <td><FCKeditorV2:FCKeditor ID="Notes1" runat="server" Height="60px" /></td>
    </tr>
    </ValraNix:EmployeesTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:EmployeesTableControl>
<ValraNix:OrdersTableControl1 ID="OrdersTableControl1" runat="server">
  <div class="title">Orders</div>
  <div class="toolbar">
    <asp:ImageButton ID="OrdersAddButton1" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="Add" ToolTip="Add" CausesValidation="false" />
    <asp:ImageButton ID="OrdersEditButton1" runat="server" ImageUrl="~/Images/ButtonBarEdit.gif" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
    <asp:ImageButton ID="OrdersDeleteButton1" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
    <asp:ImageButton ID="OrdersResetButton1" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="OrdersPagination1" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="OrdersToggleAll1" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="OrderDateLabel1" runat="server" CausesValidation="false" Text="Order Date" /></th>
      <th><asp:LinkButton ID="CustomerIDLabel3" runat="server" CausesValidation="false" Text="Customer" /></th>
      <th><asp:LinkButton ID="EmployeeIDLabel1" runat="server" CausesValidation="false" Text="Employee" /></th>
      <th><asp:LinkButton ID="RequiredDateLabel1" runat="server" CausesValidation="false" Text="Required" /></th>
      <th><asp:LinkButton ID="ShippedDateLabel1" runat="server" CausesValidation="false" Text="Shipped" /></th>
      <th><asp:LinkButton ID="ShipViaLabel2" runat="server" CausesValidation="false" Text="Ship Via" /></th>
      <th><asp:LinkButton ID="FreightLabel1" runat="server" CausesValidation="false" Text="Freight" /></th>
      <th><asp:LinkButton ID="ShipNameLabel1" runat="server" CausesValidation="false" Text="Ship Name" /></th>
      <th><asp:LinkButton ID="ShipAddressLabel1" runat="server" CausesValidation="false" Text="Ship Address" /></th>
      <th><asp:LinkButton ID="ShipCityLabel1" runat="server" CausesValidation="false" Text="City" /></th>
      <th><asp:LinkButton ID="ShipRegionLabel1" runat="server" CausesValidation="false" Text="Region" /></th>
      <th><asp:LinkButton ID="ShipPostalCodeLabel1" runat="server" CausesValidation="false" Text="Postal Code" /></th>
      <th><asp:LinkButton ID="ShipCountryLabel1" runat="server" CausesValidation="false" Text="Country" /></th>
      <th><asp:LinkButton ID="CreatedOnLabel1" runat="server" CausesValidation="false" Text="Created" /></th>
      <th><asp:LinkButton ID="UpdatedByLabel1" runat="server" CausesValidation="false" Text="Updated By" /></th>
      <th><asp:LinkButton ID="UpdatedOnLabel1" runat="server" CausesValidation="false" Text="Updated" /></th>
    </tr>
    <asp:Repeater ID="OrdersTableControl1Repeater" runat="server"><ItemTemplate>
    <ValraNix:OrdersTableControl1Row ID="OrdersTableControl1Row" runat="server">
    <tr>
      <td><asp:CheckBox ID="OrdersRecordRowSelection1" runat="server" /></td>
      <td><asp:ImageButton ID="OrdersRowViewButton1" runat="server" ImageUrl="~/Images/icon_view.gif" AlternateText="View" ToolTip="View" CausesValidation="false" /> <asp:ImageButton ID="OrdersRowEditButton1" runat="server" ImageUrl="~/Images/icon_edit.gif" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /> <asp:ImageButton ID="OrdersRowDeleteButton1" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
      <td><asp:TextBox ID="OrderDate1" runat="server" Columns="9" /></td>
      <td><asp:DropDownList ID="CustomerID1" runat="server" /></td>
      <td><asp:DropDownList ID="EmployeeID" runat="server" /></td>
      <td><asp:TextBox ID="RequiredDate1" runat="server" Columns="9" /></td>
      <td><asp:TextBox ID="ShippedDate1" runat="server" Columns="9" /></td>
      <td><asp:DropDownList ID="ShipVia1" runat="server" /></td>
      <td><asp:TextBox ID="Freight1" runat="server" Columns="6" /></td>
      <td><asp:TextBox ID="ShipName1" runat="server" Columns="14" /></td>
      <td><asp:TextBox ID="ShipAddress1" runat="server" Columns="14" /></td>
      <td><asp:TextBox ID="ShipCity1" runat="server" Columns="8" /></td>
      <td><asp:TextBox ID="ShipRegion1" runat="server" Columns="3" /></td>
      <td><asp:TextBox ID="ShipPostalCode1" runat="server" Columns="6" /></td>
      <td><asp:TextBox ID="ShipCountry1" runat="server" Columns="6" /></td>
      <td><asp:TextBox ID="CreatedOn1" runat="server" Columns="9" /></td>
      <td><asp:DropDownList ID="UpdatedBy1" runat="server" /></td>
      <td><asp:TextBox ID="UpdatedOn1" runat="server" Columns="9" /></td>
    </tr>
    </ValraNix:OrdersTableControl1Row>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:OrdersTableControl1>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
