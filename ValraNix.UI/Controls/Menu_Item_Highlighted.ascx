<%@ Control Language="C#" Inherits="ValraNix.UI.Menu_Item_Highlighted" %>
<asp:LinkButton ID="_Button" runat="server" CssClass="menu_item_highlighted" />
