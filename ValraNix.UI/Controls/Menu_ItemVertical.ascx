<%@ Control Language="C#" Inherits="ValraNix.UI.Menu_ItemVertical" %>
<asp:LinkButton ID="_Button" runat="server" CssClass="menu_itemvertical" />
