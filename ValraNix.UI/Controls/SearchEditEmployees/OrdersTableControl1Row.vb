Namespace Controls.SearchEditEmployees

  ' Skeleton subclass for representing a row from the 'Orders' table.
  Public Class OrdersTableControl1Row
    Inherits BaseOrdersTableControl1Row
	
  End Class

End Namespace
