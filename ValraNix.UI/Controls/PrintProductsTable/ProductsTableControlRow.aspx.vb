Imports System.Web
Imports BaseClasses.Web.UI.WebControls


Namespace Controls.PrintProductsTable

  Public Class ProductsTableControlRow
    Inherits BaseProductsTableControlRow

'  Developers should write all Custom Control Event Handlers within the CustomCode region.
#Region "Custom Code"
'  Place your custom code here.  
#End Region
    


  End Class

End Namespace
