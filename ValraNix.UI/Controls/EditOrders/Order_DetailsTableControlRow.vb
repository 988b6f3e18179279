Imports BaseClasses.Data

Namespace Controls.EditOrders
''' <summary>
''' Row control for one order-detail record; all of its behaviour is inherited from the base row
''' class.
''' </summary>
Public Class Order_DetailsTableControlRow
    Inherits BaseOrder_DetailsTableControlRow

End Class
End Namespace
