Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI

Imports ValraNix.Business
Imports ValraNix.Data

Namespace Controls.EmailProductsTable

  ''' <summary>
  ''' Declares no members of its own, so the LoadData and SaveData calls the EmailProductsTable page
  ''' makes on this control are handled entirely by BaseProductsTableControl.
  ''' </summary>
  Public Class ProductsTableControl
    Inherits BaseProductsTableControl

  End Class

End Namespace
