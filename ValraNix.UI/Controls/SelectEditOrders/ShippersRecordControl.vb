' Declares ShippersRecordControl, which adds no members and takes all behavior from
' BaseShippersRecordControl.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls.SelectEditOrders

  Public Class ShippersRecordControl
    Inherits BaseShippersRecordControl

  End Class

End Namespace
