' Defines the customer record control as a subclass of BaseCustomersRecordControl that adds no
' members in this file.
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

    Public Class CustomersRecordControl
        Inherits BaseCustomersRecordControl

    End Class

End Namespace
