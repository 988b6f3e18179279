<%@ Control Language="C#" Inherits="ValraNix.UI.MenuControl" %>
<div class="menu">
  <asp:SiteMapDataSource ID="MenuSiteMap" runat="server" ShowStartingNode="false" />
  <asp:Menu ID="_MultiLevelMenu" runat="server" DataSourceID="MenuSiteMap" Orientation="Horizontal"
    StaticDisplayLevels="1" MaximumDynamicDisplayLevels="1" DynamicMenuStyle-BackColor="#dde4f0"
    DynamicMenuItemStyle-HorizontalPadding="6" StaticMenuItemStyle-HorizontalPadding="8" />
</div>
