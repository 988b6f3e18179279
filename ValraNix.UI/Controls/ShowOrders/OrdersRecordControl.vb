Namespace Controls.ShowOrders

  ''' <summary>
  ''' Rows find this control by the ID OrdersRecordControl and copy its OrderID into each line item
  ''' before saving.
  ''' </summary>
  Public Class OrdersRecordControl
    Inherits BaseOrdersRecordControl
' The BaseOrdersRecordControl implements code that is common
' for all OrdersRecordControl controls.
' The BaseOrdersRecordControl class is defined in OrdersRecordControl.generated.vb 
' The OrdersRecordControl class may be used to override the behavior of the BaseOrdersRecordControl
' class. The OrdersRecordControl class is the place to put all 
' custom code that is specific to this single control
' used on the web site.

  End Class

End Namespace
