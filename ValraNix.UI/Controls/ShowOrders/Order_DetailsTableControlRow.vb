Namespace Controls.ShowOrders

  ''' <summary>
  ''' Holds one order line item. Members overridden here replace the Overridable members of the base
  ''' row, such as SetExtendedPrice or Delete.
  ''' </summary>
  Public Class Order_DetailsTableControlRow
    Inherits BaseOrder_DetailsTableControlRow
' The BaseOrder_DetailsTableControlRow implements code that is common
' for all Order_DetailsTableControlRow controls.
' The BaseOrder_DetailsTableControlRow class is defined in Order_DetailsTableControlRow.generated.vb 
' The Order_DetailsTableControlRow class may be used to override the behavior of the BaseOrder_DetailsTableControlRow
' class. The Order_DetailsTableControlRow class is the place to put all 
' custom code that is specific to this single control
' used on the web site.


  End Class

End Namespace
