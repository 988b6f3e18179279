Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Namespace Controls.SelectOrders

''' <summary>
''' Row class used for each order line; it inherits all behaviour from
''' BaseOrder_DetailsTableControlRow and is where overrides belong.
''' </summary>
Public Class Order_DetailsTableControlRow
        Inherits BaseOrder_DetailsTableControlRow

' The Order_DetailsTableControlRow control is used to display fields from a single record in the Order_Details table in a database.
' The record to display is specified by setting the RecordUniqueId property. This value should be set
' or returned from a call to the GetRecordUniqueId method of the Order_DetailsRecord class.

' No code is needed here.

End Class
End Namespace


Namespace Controls.SelectOrders

''' <summary>
''' SaveData looks up the control with ID "OrdersRecordControl" and casts it to this type to read
''' the parent OrderID.
''' </summary>
Public Class OrdersRecordControl
        Inherits BaseOrdersRecordControl

End Class

End Namespace


Namespace Controls.SelectOrders

''' <summary>
''' Save and delete on a row cast its parent to this type and set DataChanged and ResetData so the
''' grid reloads.
''' </summary>
Public Class Order_DetailsTableControl
        Inherits BaseOrder_DetailsTableControl

' The BaseOrder_DetailsTableControl implements the LoadData, DataBind and other
' methods to load and display the data in a table control.

' This is the Order_DetailsTableControl class.  It is empty at this time but
' you can add new properties, events and methods to it.

' No code is needed here.
End Class
End Namespace
