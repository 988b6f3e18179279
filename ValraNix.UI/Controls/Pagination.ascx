<%@ Control Language="C#" Inherits="ValraNix.UI.Pagination" %>
<span class="pagination">
  <asp:ImageButton ID="_FirstPage" runat="server" ImageUrl="~/Images/ButtonBarFirst.gif" AlternateText="First" ToolTip="First page" />
  <asp:ImageButton ID="_PreviousPage" runat="server" ImageUrl="~/Images/ButtonBarPrevious.gif" AlternateText="Previous" ToolTip="Previous page" />
  Page <asp:TextBox ID="_CurrentPage" runat="server" Columns="3" />
  of <asp:Label ID="_TotalPages" runat="server" />
  <asp:ImageButton ID="_NextPage" runat="server" ImageUrl="~/Images/ButtonBarNext.gif" AlternateText="Next" ToolTip="Next page" />
  <asp:ImageButton ID="_LastPage" runat="server" ImageUrl="~/Images/ButtonBarLast.gif" AlternateText="Last" ToolTip="Last page" />
  &nbsp; Page size <asp:TextBox ID="_PageSize" runat="server" Columns="3" />
  <asp:LinkButton ID="_PageSizeButton" runat="server" Text="Go" CssClass="button" />
  &nbsp; Items: <asp:Label ID="_TotalItems" runat="server" />
</span>
