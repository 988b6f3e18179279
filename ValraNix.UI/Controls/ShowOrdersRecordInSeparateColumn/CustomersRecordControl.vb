' Inherits BaseCustomersRecordControl unchanged; each orders row finds it by its ID.
Namespace Controls.ShowOrdersRecordInSeparateColumn

Public Class CustomersRecordControl
        Inherits BaseCustomersRecordControl
End Class

End Namespace
