Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data

Imports ValraNix.Business
Imports ValraNix.Data


Namespace Controls.EditEmployeesTable

  Public Class EmployeesTableControl
    Inherits BaseEmployeesTableControl

    ' The BaseEmployeesTableControl implements the LoadData, DataBind and other
    ' methods to load and display the data in a table control.

    ' This is the ideal place to add your code customizations. For example, you can override the LoadData 
    ' method to modify the data fetched or perform any other customization required for this table.


  End Class

End Namespace
