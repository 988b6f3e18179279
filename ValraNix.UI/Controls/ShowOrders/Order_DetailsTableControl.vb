Namespace Controls.ShowOrders

  ''' <summary>
  ''' Rows cast their parent to this type and set its DataChanged and ResetData after a save or
  ''' delete, so the table reloads.
  ''' </summary>
  Public Class Order_DetailsTableControl
    Inherits BaseOrder_DetailsTableControl
' The BaseOrder_DetailsTableControl implements code that is common
' for all Order_DetailsTableControl controls.
' The BaseOrder_DetailsTableControl class is defined in Order_DetailsTableControl.generated.vb 
' The Order_DetailsTableControl class may be used to override the behavior of the BaseOrder_DetailsTableControl
' class. The Order_DetailsTableControl class is the place to put all 
' custom code that is specific to this single control
' used on the web site.

  End Class

End Namespace
