Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Data

Imports BaseClasses.Data.SqlProvider
  
Namespace Controls.ShowCategoriesTableInTable

''' <summary>
''' Adds nothing to BaseCategoriesTableControlRow, so each category row behaves exactly as its base
''' class does.
''' </summary>
Public Class CategoriesTableControlRow
  Inherits BaseCategoriesTableControlRow
    
End Class

End Namespace
