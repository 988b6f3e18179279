' Stand-in for the generated code's runtime library (BaseClasses): role checks for the site map.
Imports System.Web

Namespace BaseClasses.Utils
    Public Class SecurityControls
        ' True when the roles include "*" or a role of the current user.
        Public Shared Function IsUserInRole(context As HttpContext, roles As IList) As Boolean
            For Each r As Object In roles
                Dim role As String = CStr(r).Trim()
                If role = "*" Then Return True
                If context?.User IsNot Nothing AndAlso context.User.IsInRole(role) Then Return True
            Next
            Return False
        End Function
    End Class
End Namespace
