Namespace Controls.SearchEditEmployees

  ' Skeleton subclass for representing a controller for the 'Employees' table.
  Public Class EmployeesTableControl
    Inherits BaseEmployeesTableControl
	
  End Class

End Namespace
