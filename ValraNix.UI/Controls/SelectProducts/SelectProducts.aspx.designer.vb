Option Strict On
Option Explicit On

Imports BaseClasses.Web.UI.WebControls

Namespace Controls.SelectProducts

Public Class ProductsRecordControl
	Inherits BaseProductsRecordControl

End Class
' End of class
End Namespace
