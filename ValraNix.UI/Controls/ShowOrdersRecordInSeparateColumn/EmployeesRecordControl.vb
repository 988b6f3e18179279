' Inherits BaseEmployeesRecordControl unchanged; each orders row finds it by its ID.
Namespace Controls.ShowOrdersRecordInSeparateColumn

Public Class EmployeesRecordControl
        Inherits BaseEmployeesRecordControl
End Class

End Namespace
