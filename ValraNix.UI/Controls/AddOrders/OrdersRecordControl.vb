Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

Namespace Controls.AddOrders

	#Region "Section 1: Do not modify this section."

' Base class for the OrdersRecordControl control on the AddOrders page.
' Do not modify this class. Instead override any method in OrdersRecordControl.
Public Class OrdersRecordControl
	Inherits BaseOrdersRecordControl
End Class

#End Region

End Namespace
