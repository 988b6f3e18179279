Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Data

Imports BaseClasses.Data.SqlProvider
  
Namespace Controls.ShowCategoriesTableInTable

''' <summary>
''' Adds nothing to BaseProductsTableControlRow, so each product row behaves exactly as its base
''' class does.
''' </summary>
Public Class ProductsTableControlRow
  Inherits BaseProductsTableControlRow
    
End Class

End Namespace
