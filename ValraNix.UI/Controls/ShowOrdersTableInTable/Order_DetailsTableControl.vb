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
  
Public Class Order_DetailsTableControl
        Inherits BaseOrder_DetailsTableControl

        ' The BaseOrder_DetailsTableControl class implements the LoadData, DataBind, CreateWhereClause
        ' and other methods to load and display the data in a table control.

        ' This is the ideal place to add your code customizations. You can override the LoadData and CreateWhereClause,
        ' The Order_DetailsTableControlRow class offers another place where you can customize
        ' the loading or DataBinding for each row.

  
End Class

End Namespace
