<%@ Control Language="C#" Inherits="ValraNix.UI.EmailHeader" %>
<div class="emailheader">
  <asp:Image ID="_Logo" runat="server" ImageUrl="~/Images/logo.gif" AlternateText="ValraNix" />
</div>
