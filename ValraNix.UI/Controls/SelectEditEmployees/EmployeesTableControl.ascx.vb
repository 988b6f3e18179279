' Declares four empty subclasses of the imported base table and row classes for employees and
' orders, so all their behavior is inherited.
Imports ValraNix.UI.Controls.SelectEditEmployees.BaseClasses


Namespace Controls.SelectEditEmployees

  Public Class EmployeesTableControlRow
    Inherits BaseEmployeesTableControlRow
  End Class


  Public Class EmployeesTableControl
    Inherits BaseEmployeesTableControl
  End Class


	
  Public Class OrdersTableControl1Row
    Inherits BaseOrdersTableControl1Row
  End Class


	
  Public Class OrdersTableControl1
    Inherits BaseOrdersTableControl1
  End Class

End Namespace
