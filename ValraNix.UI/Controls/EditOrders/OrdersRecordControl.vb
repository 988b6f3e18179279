#Region "Imports statements"

Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Data.NumberFieldFormat

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

Namespace Controls.EditOrders

''' <summary>
''' Record control for a single order. The page loads it in LoadData_Base and saves it through
''' SaveData_Base; all of its behaviour is inherited from the base class.
''' </summary>
Public Class OrdersRecordControl
    Inherits BaseOrdersRecordControl
        
        
#Region "Event Handlers"

#End Region

End Class

End Namespace
