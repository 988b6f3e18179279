Imports BaseClasses
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data

Namespace Controls.ShowCustomersTable

    ''' <summary>
    ''' Declares no members of its own, so every row's behaviour comes from
    ''' BaseCustomersTableControlRow.
    ''' </summary>
    Public Class CustomersTableControlRow
        Inherits BaseCustomersTableControlRow
    End Class
End Namespace
