' Inherits BaseShippersRecordControl unchanged; each orders row finds it by its ID.
Namespace Controls.ShowOrdersRecordInSeparateColumn

Public Class ShippersRecordControl
        Inherits BaseShippersRecordControl
End Class

End Namespace
