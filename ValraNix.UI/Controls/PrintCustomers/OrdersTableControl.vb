#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.PrintCustomers
  
Public Class OrdersTableControlRow
        Inherits BaseOrdersTableControlRow

        ' The OrdersTableControlRow class represents a row within
        ' the OrdersTableControl table.

    
End Class

Public Class OrdersTableControl
        Inherits BaseOrdersTableControl

        ' The OrdersTableControl class is the "table" class.
        ' The OrdersTableControlRow represents the individual row in the table.
    
End Class

End Namespace
