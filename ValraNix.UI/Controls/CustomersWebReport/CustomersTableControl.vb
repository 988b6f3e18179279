Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Utils.NetUtils
Imports ValraNix.Business
Imports ValraNix.Data
Imports CCSC = ValraNix.UI.Controls.CustomersWebReport
Imports Controls_Shared = ValraNix.UI.Controls.Shared
Imports ListItemCollection = BaseClasses.Web.UI.WebControls.ListItemCollection

Namespace Controls.CustomersWebReport

#Region "Section 1: Do not modify this section."

''' <summary>
''' Adds nothing to BaseCustomersTableControl, so all of its behaviour comes from that base class.
''' The web report page holds one instance and calls its LoadData and SaveData. Overrides or new
''' members belong in the modifiable region inside.
''' </summary>
Public Class CustomersTableControl
        Inherits BaseCustomersTableControl

		
#Region "Section 3: You may modify the code in this section."

#End Region

End Class

#End Region

#Region "Section 2: Do not modify this section."

#End Region

End Namespace
