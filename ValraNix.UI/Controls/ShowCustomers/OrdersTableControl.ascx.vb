' Defines the orders table control and its row type as subclasses of their base classes, with no
' members added here.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BasePage = ValraNix.UI.BaseApplicationPage
Imports System.Web
Imports System.Web.UI
Imports ValraNix.Data
Imports ValraNix.Business
Imports ValraNix.Data.Entities
#End Region

Namespace Controls.ShowCustomers

	#Region "OrdersTableControlRow Class"
	
    ''' <summary>
    ''' Row type inheriting from BaseOrdersTableControlRow unchanged.
    ''' </summary>
    Public Class OrdersTableControlRow
        Inherits BaseOrdersTableControlRow

    End Class

	#End Region

	#Region "OrdersTableControl Class"

    ''' <summary>
    ''' Table type inheriting from BaseOrdersTableControl unchanged.
    ''' </summary>
    Public Class OrdersTableControl
        Inherits BaseOrdersTableControl

    End Class

	#End Region

End Namespace
