Imports System.Data.SqlTypes
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data
Namespace Controls.EmailProductsTable
  Public Class ProductsTableControlRow
    Inherits BaseProductsTableControlRow

    ' The BaseProductsTableControlRow implements code for a ROW within
    ' the user interface, including the ability to selectively
    ' display columns, get/set values within the ROW's controls,
    ' and wire events for the ROW (such as onClick, onCheckChanged, etc).
    '
    ' This is where you put code that implements business rules specific
    ' to this ROW in the table.

  End Class

End Namespace
