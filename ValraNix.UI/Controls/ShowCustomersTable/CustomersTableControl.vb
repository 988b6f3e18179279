Imports BaseClasses

Imports ValraNix.Business
Imports ValraNix.Data

Namespace Controls.ShowCustomersTable

    ''' <summary>
    ''' Declares no members of its own, so all of its behaviour is inherited from
    ''' BaseCustomersTableControl.
    ''' </summary>
    Public Class CustomersTableControl
        Inherits BaseCustomersTableControl
    End Class
End Namespace
