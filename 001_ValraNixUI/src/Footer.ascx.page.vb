Imports System.Web.UI.WebControls

Partial Public Class Footer
  
End Class
