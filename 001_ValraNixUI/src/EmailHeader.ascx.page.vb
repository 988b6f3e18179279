Imports System.Web.UI.WebControls

Partial Public Class EmailHeader
  
End Class
