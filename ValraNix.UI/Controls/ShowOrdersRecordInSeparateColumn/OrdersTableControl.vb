' Inherits BaseOrdersTableControl unchanged; rows cast their parent to this type to flag reloads.
Namespace Controls.ShowOrdersRecordInSeparateColumn

Public Class OrdersTableControl
        Inherits BaseOrdersTableControl
End Class

End Namespace
