' Declares CustomersRecordControl, which adds no members and takes all behavior from
' BaseCustomersRecordControl.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls.SelectEditOrders

  Public Class CustomersRecordControl
    Inherits BaseCustomersRecordControl

  End Class

End Namespace
