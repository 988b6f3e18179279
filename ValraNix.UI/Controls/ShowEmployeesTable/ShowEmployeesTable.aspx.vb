#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Data.SqlClient


#End Region

  
Namespace Controls.ShowEmployeesTable


#Region "Section 1: Do not change or remove this region"

''' <summary>
''' Declares the row and table classes for the employees grid; each adds nothing of its own and
''' takes all behavior from its base class.
''' </summary>
Public Class EmployeesTableControlRow
  Inherits BaseEmployeesTableControlRow

End Class

#End Region


End Namespace
  
Namespace Controls.ShowEmployeesTable


#Region "Section 1: Do not change or remove this region"

''' <summary>
''' The page's EmployeesTableControl field and its shared auto-completion method both use this table
''' type.
''' </summary>
Public Class EmployeesTableControl
  Inherits BaseEmployeesTableControl

End Class

#End Region


End Namespace
