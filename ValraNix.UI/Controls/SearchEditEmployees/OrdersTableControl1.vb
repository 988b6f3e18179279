Namespace Controls.SearchEditEmployees

  ' Skeleton subclass for representing a controller for the 'Orders' table.
  Public Class OrdersTableControl1
    Inherits BaseOrdersTableControl1
	
  End Class

End Namespace
