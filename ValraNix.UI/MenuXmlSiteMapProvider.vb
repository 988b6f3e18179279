Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Security.Permissions

Public Class MenuXmlSiteMapProvider
    Inherits XmlSiteMapProvider

    ''' <summary>
    ''' A node with an empty Roles list is visible to all users; otherwise the decision is handed to
    ''' IsUserInRole with the node's full role list.
    ''' </summary>
    Public Overrides Function IsAccessibleToUser(ByVal context As System.Web.HttpContext, ByVal node As System.Web.SiteMapNode) As Boolean

        If node.Roles.Count = 0 Then
            Return True
        Else
            Return BaseClasses.Utils.SecurityControls.IsUserInRole(context, node.Roles)
        End If
    End Function
End Class
