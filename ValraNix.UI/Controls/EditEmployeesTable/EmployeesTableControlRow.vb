Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls


Namespace Controls.EditEmployeesTable

  Public Class EmployeesTableControlRow
    Inherits BaseEmployeesTableControlRow

    ' The BaseEmployeesTableControlRow implements code for a ROW within the
    ' the EmployeesTableControl table.  The BaseEmployeesTableControlRow implements the DataBind and SaveData methods.
    ' The loading of data is actually performed by the LoadData method in the base class of EmployeesTableControl.

    ' This is the ideal place to add your code customizations. For example, you can override the DataBind, 
    ' SaveData, GetUIData, and Validate methods.


  End Class

End Namespace
