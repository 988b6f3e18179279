#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

Namespace Controls.EditSuppliers 

#Region "Section 1: Do not modify this section."

''' <summary>
''' Adds no members, so each products row behaves exactly as BaseProductsTableControlRow does.
''' </summary>
Public Class ProductsTableControlRow
        Inherits BaseProductsTableControlRow
	
End Class
	
''' <summary>
''' The EditSuppliers page declares its ProductsTableControl field with this type, which adds
''' nothing to its base class.
''' </summary>
Public Class ProductsTableControl
        Inherits BaseProductsTableControl
	
End Class
	
''' <summary>
''' The page's LoadData and SaveData paths call this control's LoadData and SaveData, which come
''' unchanged from BaseSuppliersRecordControl.
''' </summary>
Public Class SuppliersRecordControl
        Inherits BaseSuppliersRecordControl
	
End Class
	
#End Region
	
End Namespace
