' Stand-in for the generated code's runtime library (BaseClasses): the HttpApplication base of the site's Global class.
Namespace BaseClasses
    Public Class [Global]
        Inherits System.Web.HttpApplication
    End Class
End Namespace
