' Declares three empty subclasses for the customer search controls, so each one behaves exactly as
' its base class defines.
Namespace Controls.SearchCustomers

#Region "Section 3: You may modify this section to add functionality to your control."

    Public Class OrdersTableControlRow
        Inherits BaseOrdersTableControlRow

    End Class

    Public Class OrdersTableControl
        Inherits BaseOrdersTableControl

    End Class

    Public Class CustomersRecordControl
        Inherits BaseCustomersRecordControl

    End Class

#End Region

End Namespace
