<%@ Page Language="C#" Inherits="ValraNix.UI.ShowEmployeesTable" MasterPageFile="../Master Pages/Default.master" Title="Employees" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.ShowEmployeesTable" Assembly="ValraNix.UI" %>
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
    <asp:ImageButton ID="EmployeesExportCSVButton" runat="server" ImageUrl="~/Images/ButtonBarCSV.gif" AlternateText="Export CSV" ToolTip="Export to CSV" />
    <asp:ImageButton ID="EmployeesExportExcelButton" runat="server" ImageUrl="~/Images/ButtonBarExcel.gif" AlternateText="Export Excel" ToolTip="Export to Excel" />
    <asp:ImageButton ID="EmployeesPDFButton" runat="server" ImageUrl="~/Images/ButtonBarPDF.gif" AlternateText="PDF" ToolTip="PDF report" />
    <asp:ImageButton ID="EmployeesWordButton" runat="server" ImageUrl="~/Images/ButtonBarWord.gif" AlternateText="Word" ToolTip="Word report" />
    <asp:ImageButton ID="EmployeesImportButton" runat="server" ImageUrl="~/Images/ButtonBarImport.gif" AlternateText="Import" ToolTip="Import from CSV" />
    <asp:ImageButton ID="EmployeesDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete the selected records" />
    <asp:ImageButton ID="EmployeesResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset search and sort" />
    <asp:ImageButton ID="EmployeesRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" />
    &nbsp; <ValraNix:Pagination ID="EmployeesPagination" runat="server" />
  </div>
  <table class="grid">
    <tr>
      <th><asp:CheckBox ID="EmployeesToggleAll" runat="server" onclick="toggleAll(this)" /></th>
      <th></th>
      <th><asp:Label ID="NameLabel" runat="server" Text="Name" /><br /><asp:Literal ID="LastNameLabel" runat="server" Text="" /></th>
      <th><asp:LinkButton ID="TitleOfCourtesyLabel" runat="server" Text="Courtesy" /></th>
      <th><asp:LinkButton ID="TitleLabel" runat="server" Text="Title" /></th>
      <th><asp:Label ID="Date1Label" runat="server" Text="Dates" /><asp:Literal ID="HireDateLabel" runat="server" Text="" /></th>
      <th><asp:LinkButton ID="AddressLabel" runat="server" Text="Address" /></th>
      <th><asp:LinkButton ID="HomePhoneLabel" runat="server" Text="Home Phone" /></th>
      <th><asp:LinkButton ID="ExtensionLabel" runat="server" Text="Extension" /></th>
      <th><asp:LinkButton ID="EmailAddressLabel" runat="server" Text="Email Address" /></th>
      <th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th>
      <th><asp:Literal ID="NotesLabel" runat="server" Text="Notes" /></th>
      <th><asp:LinkButton ID="ReportsToLabel1" runat="server" Text="Reports To" /><asp:Literal ID="ReportsToLabel" runat="server" Text="" /></th>
    </tr>
    <asp:Repeater ID="EmployeesTableControlRepeater" runat="server"><ItemTemplate>
    <ValraNix:EmployeesTableControlRow ID="EmployeesTableControlRow" runat="server">
    <tr>
      <td><asp:CheckBox ID="EmployeesRecordRowSelection" runat="server" /></td>
      <td><asp:ImageButton ID="EmployeesRowDeleteButton" runat="server" ImageUrl="~/Images/icon_delete.gif" AlternateText="Delete" ToolTip="Delete record" CausesValidation="false" /></td>
      <td><asp:Literal ID="Name" runat="server" /></td>
      <td><asp:Literal ID="TitleOfCourtesy" runat="server" /></td>
      <td><asp:Literal ID="Title" runat="server" /></td>
      <td><asp:Literal ID="Date1" runat="server" /></td>
      <td><asp:Literal ID="Address" runat="server" /></td>
      <td><asp:Literal ID="HomePhone" runat="server" /></td>
      <td><asp:Literal ID="Extension" runat="server" /></td>
      <td><asp:Literal ID="EmailAddress" runat="server" /></td>
      <td><asp:Image ID="Photo" runat="server" /></td>
      <td><asp:Literal ID="Notes" runat="server" /></td>
      <td><asp:Literal ID="ReportsTo" runat="server" /></td>
    </tr>
    </ValraNix:EmployeesTableControlRow>
    </ItemTemplate></asp:Repeater>
  </table>
</ValraNix:EmployeesTableControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
