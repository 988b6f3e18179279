' An empty subclass, so all its behavior is inherited from BaseEmployeesRecordControl in the
' imported BaseClasses namespace.
Imports ValraNix.UI.Controls.SelectEditEmployees.BaseClasses


Namespace Controls.SelectEditEmployees

  Public Class EmployeesRecordControl
    Inherits BaseEmployeesRecordControl

  End Class

End Namespace
