<%@ Control Language="C#" Inherits="ValraNix.UI.ThemeButton" %>
<asp:LinkButton ID="_Button" runat="server" CssClass="button" />
