<%@ Control Language="C#" Inherits="ValraNix.UI.Footer" %>
<div class="footer"><asp:Literal ID="_Copyright" runat="server" Text="ValraNix" /></div>
