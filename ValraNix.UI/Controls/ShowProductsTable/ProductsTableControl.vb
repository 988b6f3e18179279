Namespace Controls.ShowProductsTable
  Public Class ProductsTableControl
    Inherits BaseProductsTableControl

    ' All custom functionality for this control can be added to this class.

  End Class
End Namespace
