' Declares OrdersRecordControl, which adds no members and takes all behavior from
' BaseOrdersRecordControl.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls.SelectEditOrders

  Public Class OrdersRecordControl
    Inherits BaseOrdersRecordControl

  End Class

End Namespace
