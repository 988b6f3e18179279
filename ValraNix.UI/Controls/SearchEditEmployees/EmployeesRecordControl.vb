Namespace Controls.SearchEditEmployees

  ' Skeleton subclass for representing a controller for the 'Employees' table.
  Public Class EmployeesRecordControl
    Inherits BaseEmployeesRecordControl
	
  End Class

End Namespace
