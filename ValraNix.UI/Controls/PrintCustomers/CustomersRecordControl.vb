#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.PrintCustomers
  
''' <summary>
''' Adds no members to BaseCustomersRecordControl; the print page calls its LoadData and SaveData
''' through this type.
''' </summary>
Public Class CustomersRecordControl
        Inherits BaseCustomersRecordControl

    
End Class

End Namespace
