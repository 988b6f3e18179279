' The site's menu: an asp:Menu (_MultiLevelMenu in MenuControl's markup) fed from the site map.
' Named MenuControl, not Menu: a ValraNix.UI.Menu would take the name Menu from System.Web.UI.WebControls.Menu in IMenu.
Public Class MenuControl
    Inherits BaseApplicationUserControl
    Implements IMenu

    Public ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu Implements IMenu.MultiLevelMenu
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_MultiLevelMenu"), System.Web.UI.WebControls.Menu)
        End Get
    End Property

    Public Overrides Property Visible() As Boolean Implements IMenu.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property
End Class
