<%@ Page Language="C#" Inherits="ValraNix.UI.SelectCategories" MasterPageFile="../Master Pages/Default.master" Title="Select Categories" %>
<%@ Register TagPrefix="ValraNix" Namespace="ValraNix.UI.Controls.SelectCategories" Assembly="ValraNix.UI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" Text="Select Categories" /></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ValraNix:CategoriesRecordControl ID="CategoriesRecordControl" runat="server">
  <div class="title"><asp:Literal ID="CategoriesTitle" runat="server" Text="Categories" /></div>
  <div class="toolbar">
    <asp:TextBox ID="CategoriesSearch" runat="server" Columns="30" />
    <ValraNix:ThemeButton ID="CategoriesSearchButton" runat="server" Button-Text="Search" />
    &nbsp; <asp:Literal ID="CategoryNameLabel1" runat="server" Text="Category Name" />
    <asp:ListBox ID="CategoryNameFilter" runat="server" SelectionMode="Multiple" Rows="4" />
    <ValraNix:ThemeButton ID="CategoriesFilterButton" runat="server" Button-Text="Filter" />
  </div>
  <div class="toolbar">
    <asp:ImageButton ID="CategoriesDeleteButton" runat="server" ImageUrl="~/Images/ButtonBarDelete.gif" AlternateText="Delete" ToolTip="Delete this category" />
    <asp:ImageButton ID="CategoriesResetButton" runat="server" ImageUrl="~/Images/ButtonBarReset.gif" AlternateText="Reset" ToolTip="Reset filters and search" />
    <asp:ImageButton ID="CategoriesRefreshButton" runat="server" ImageUrl="~/Images/ButtonBarRefresh.gif" AlternateText="Refresh" ToolTip="Refresh" />
    &nbsp; <ValraNix:PaginationShort ID="CategoriesPagination" runat="server" />
  </div>
  <asp:Panel ID="CategoriesRecordControlPanel" runat="server">
  <table class="record">
    <tr><td class="label"><asp:Literal ID="CategoryNameLabel" runat="server" Text="Category Name" /></td><td><asp:Literal ID="CategoryName" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="DescriptionLabel" runat="server" Text="Description" /></td><td><asp:Literal ID="Description" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="PictureLabel" runat="server" Text="Picture" /></td><td><asp:Image ID="Picture" runat="server" /></td></tr>
    <tr><td class="label"><asp:Literal ID="ArticleLabel" runat="server" Text="Article" /></td><td><asp:LinkButton ID="Article" runat="server" CausesValidation="false" /></td></tr>
  </table>
  </asp:Panel>
</ValraNix:CategoriesRecordControl>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
