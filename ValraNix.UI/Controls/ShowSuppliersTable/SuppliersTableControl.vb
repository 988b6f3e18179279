Namespace Controls.ShowSuppliersTable

  ''' <summary>
  ''' Declares no members of its own, so all of its behaviour comes from BaseSuppliersTableControl.
  ''' </summary>
  Public Class SuppliersTableControl
    Inherits BaseSuppliersTableControl
  End Class

  ''' <summary>
  ''' Adds nothing to BaseSuppliersTableControlRow.
  ''' </summary>
  Public Class SuppliersTableControlRow
    Inherits BaseSuppliersTableControlRow
  End Class

  ''' <summary>
  ''' Adds nothing to BaseProductsTableControl.
  ''' </summary>
  Public Class ProductsTableControl
    Inherits BaseProductsTableControl
  End Class

  ''' <summary>
  ''' Adds nothing to BaseProductsTableControlRow.
  ''' </summary>
  Public Class ProductsTableControlRow
    Inherits BaseProductsTableControlRow
  End Class

End Namespace
