' Inherits all row loading, binding, saving and button handling from BaseOrdersTableControlRow
' without overriding anything.
Namespace Controls.ShowOrdersRecordInSeparateColumn

Public Class OrdersTableControlRow
        Inherits BaseOrdersTableControlRow
End Class

End Namespace
