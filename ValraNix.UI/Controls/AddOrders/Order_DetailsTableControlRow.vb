Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data


Namespace Controls.AddOrders

	#Region "Section 1: Do not modify this section."

' Base class for the Order_DetailsTableControlRow control on the AddOrders page.
Public Class Order_DetailsTableControlRow
	Inherits BaseOrder_DetailsTableControlRow
End Class

#End Region

End Namespace
