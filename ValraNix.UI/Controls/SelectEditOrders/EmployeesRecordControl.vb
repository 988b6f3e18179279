' Declares EmployeesRecordControl, which adds no members and takes all behavior from
' BaseEmployeesRecordControl.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls.SelectEditOrders

  Public Class EmployeesRecordControl
    Inherits BaseEmployeesRecordControl

  End Class

End Namespace
