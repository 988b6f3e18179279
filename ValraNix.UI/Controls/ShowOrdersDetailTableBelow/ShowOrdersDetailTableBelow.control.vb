' Declares the concrete row and table control classes for this page, each an empty subclass of its
' Base counterpart, so all behaviour comes from those base classes.
Namespace Controls.ShowOrdersDetailTableBelow


#Region "Section 1: Do not modify this section."

Public Class Order_DetailsTableControlRow
        Inherits BaseOrder_DetailsTableControlRow

End Class

Public Class Order_DetailsTableControl
        Inherits BaseOrder_DetailsTableControl

End Class

Public Class OrdersTableControlRow
        Inherits BaseOrdersTableControlRow

End Class

Public Class OrdersTableControl
        Inherits BaseOrdersTableControl

End Class


#End Region

End Namespace
