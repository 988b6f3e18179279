Imports BaseClasses.Web.UI.WebControls

Imports ValraNix.Business
Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace Controls.SelectCategories

#Region "Class CategoriesRecordControl"

''' <summary>
''' Adds nothing of its own to BaseCategoriesRecordControl; the page loads, saves and serves search
''' auto-completion through this type.
''' </summary>
Public Class CategoriesRecordControl
        Inherits BaseCategoriesRecordControl
End Class

#End Region

End Namespace
