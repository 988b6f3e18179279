#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.ShowOrdersTableInTable
  
Public Class OrdersTableControlRow
        Inherits BaseOrdersTableControlRow
        ' The BaseOrdersTableControlRow implements code for a ROW within the
        ' the OrdersTableControl table.  The BaseOrdersTableControlRow implements the DataBind and SaveData methods.  
        ' The loading of data is actually performed by the LoadData method in the base class of OrdersTableControl.

        ' This is the ideal place to add your code customizations.  For example, you can override the DataBind, 
        ' SaveData or LoadData methods.

  
End Class

End Namespace
