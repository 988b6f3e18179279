Namespace Controls.ShowProductsTable
  Public Class ProductsTableControlRow
    Inherits BaseProductsTableControlRow

    ' All custom functionality for this row can be added to this class.

  End Class
End Namespace
