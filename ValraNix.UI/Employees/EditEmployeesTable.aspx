<%@ Page Language="C#" Inherits="ValraNix.UI.EditEmployeesTable" MasterPageFile="../Master Pages/Default.master" Title="Employees" ValidateRequest="false" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.EditEmployeesTable" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Employees" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:EmployeesTableControl ID="EmployeesTableControl" runat="server">
  <div class="title"><asp:Literal ID="EmployeesTitle" runat="server" Text="Employees" /></div>
  <div class="toolbar">
    <asp:TextBox ID="EmployeesSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="EmployeesSearchButton" runat="server" Button-Text="Search" />
    <ValraNix:ThemeButton ID="EmployeesFilterButton" runat="server" Button-Text="Filter" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="EmployeesAddButton" runat="server" ImageUrl="~/Images/ButtonBarNew.gif" AlternateText="Add" ToolTip="Add a row" CausesValidation="false" />
    <asp:ImageButton ID="EmployeesSaveButton" runat="server" ImageUrl="~/Images/ButtonBarSave.gif" AlternateText="Save" ToolTip="Save the changes" />
    <asp:ImageButton ID="EmployeesDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" CausesValidation="false" />
    <asp:ImageButton ID="EmployeesResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset search and sort" CausesValidation="false" />
    <asp:ImageButton ID="EmployeesRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
    &nbsp; <ValraNix:Pagination ID="EmployeesPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="EmployeesToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:LinkButton ID="LastNameLabel1" runat="server" CausesValidation="false" Text="Last Name" /></th>
      <th><asp:LinkButton ID="FirstNameLabel" runat="server" CausesValidation="false" Text="First Name" /></th>
      <th><asp:LinkButton ID="TitleLabel" runat="server" CausesValidation="false" Text="Title" /></th>
      <th><asp:LinkButton ID="TitleOfCourtesyLabel" runat="server" CausesValidation="false" Text="Courtesy" /></th>
      <th><asp:LinkButton ID="BirthDateLabel" runat="server" CausesValidation="false" Text="Birth Date" /></th>
      <th><asp:LinkButton ID="HireDateLabel" runat="server" CausesValidation="false" Text="Hire Date" /><asp:Literal ID="HireDateLabel1" runat="server" /></th>
      <th><asp:LinkButton ID="AddressLabel" runat="server" CausesValidation="false" Text="Address" /></th>
      <th><asp:Label ID="ContactLabel" runat="server" Text="Contact" /></th>
      <th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th>
      <th><asp:Literal ID="NotesLabel" runat="server" Text="Notes" /></th>
      <th><asp:LinkButton ID="ReportsToLabel1" runat="server" CausesValidation="false" Text="Reports To" /><asp:Literal ID="ReportsToLabel" runat="server" /></th>
    </tr>
    <asp:Repeater ID="EmployeesTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:EmployeesTableControlRow ID="EmployeesTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="EmployeesRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="EmployeesRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete record" CausesValidation="false" /></td>
      <td><asp:TextBox ID="LastName" runat="server" Columns="12" /><asp:RequiredFieldValidator ID="LastNameRequiredFieldValidator" runat="server" ControlToValidate="LastName" ErrorMessage="Last Name is required." Text="*" /></td>
      <td><asp:TextBox ID="FirstName" runat="server" Columns="10" /><asp:RequiredFieldValidator ID="FirstNameRequiredFieldValidator" runat="server" ControlToValidate="FirstName" ErrorMessage="First Name is required." Text="*" /></td>
      <td><asp:TextBox ID="Title" runat="server" Columns="16" /></td>
      <td><asp:DropDownList ID="TitleOfCourtesy" runat="server" /></td>
      <td><asp:TextBox ID="BirthDate" runat="server" Columns="10" /></td>
      <td><asp:TextBox ID="HireDate" runat="server" Columns="10" /></td>
      <td><asp:TextBox ID="Address" runat="server" Columns="16" /><br />
        <asp:TextBox ID="City" runat="server" Columns="10" /> <asp:TextBox ID="Region" runat="server" Columns="3" /><br />
        <asp:TextBox ID="PostalCode" runat="server" Columns="6" /> <asp:TextBox ID="Country" runat="server" Columns="8" /></td>
      <td><asp:Label ID="HomePhoneLabel" runat="server" Text="Phone" /> <asp:TextBox ID="HomePhone" runat="server" Columns="12" /><br />
        <asp:Label ID="ExtensionLabel" runat="server" Text="Ext." /> <asp:TextBox ID="Extension" runat="server" Columns="4" /><br />
        <asp:Label ID="EmailAddressLabel" runat="server" Text="Email" /> <asp:TextBox ID="EmailAddress" runat="server" Columns="16" /></td>
      <td><asp:Image ID="PhotoImage" runat="server" /><br /><asp:FileUpload ID="Photo" runat="server" /></td>
      <td><asp:TextBox ID="Notes" runat="server" TextMode="MultiLine" Rows="3" Columns="24" /></td>
      <td><asp:DropDownList ID="ReportsTo" runat="server" /></td>
    </tr>
    </ValraNix:EmployeesTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:EmployeesTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
