<%@ Control Language="C#" Inherits="ValraNix.UI.Menu_Item" %>
<asp:LinkButton ID="_Button" runat="server" CssClass="menu_item" />
