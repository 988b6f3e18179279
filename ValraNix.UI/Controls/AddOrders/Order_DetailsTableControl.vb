Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data


Namespace Controls.AddOrders

	#Region "Section 1: Do not modify this section."

' Base class for the Order_DetailsTableControl control on the AddOrders page.
' Do not modify this class. Instead override any method in Order_DetailsTableControl.
Public Class Order_DetailsTableControl
	Inherits BaseOrder_DetailsTableControl
End Class

#End Region

End Namespace
