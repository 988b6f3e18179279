#Region "Imports statements"

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Data
Imports BaseClasses.Web.UI.WebControls
Imports System.Web.Services

Imports BaseClasses

#End Region


Namespace Controls.AddProducts
''' <summary>
''' Adds no members, so its loading and saving, which the page calls, come entirely from
''' BaseProductsRecordControl.
''' </summary>
Public Class ProductsRecordControl
        Inherits BaseProductsRecordControl


End Class

End Namespace
