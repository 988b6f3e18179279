Namespace Controls.SearchEditEmployees

  ' Skeleton subclass for representing a row from the 'Employees' table.
  Public Class EmployeesTableControlRow
    Inherits BaseEmployeesTableControlRow
	
  End Class

End Namespace
