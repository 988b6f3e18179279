Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

Namespace Controls.SearchAndShowCustomersTable

Public Class CustomersTableControlRow
  Inherits BaseCustomersTableControlRow
' The BaseCustomersTableControlRow implements the row level logic.
' You can override or add to this logic by making changes here in this class.

End Class

Public Class CustomersTableControl
  Inherits BaseCustomersTableControl

  Protected Overrides Sub CountryDropDown_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    Me.DataChanged = True
    Me.CityFilter.Enabled = True
    ' Add custom code here.

    Me.SetCityFilter()
  End Sub
End Class

End Namespace
