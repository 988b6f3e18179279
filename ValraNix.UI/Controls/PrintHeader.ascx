<%@ Control Language="C#" Inherits="ValraNix.UI.PrintHeader" %>
<div class="printheader">
  <asp:Image ID="_Logo" runat="server" ImageUrl="~/Images/logo.gif" AlternateText="ValraNix" />
  <a class="button noprint" href="javascript:window.print()">Print</a>
</div>
