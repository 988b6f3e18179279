Imports System.Web.UI.WebControls

''' <summary>
''' Callers set the Literal's text; the Literal reference itself is read-only.
''' </summary>
Public Interface IFooter
  ReadOnly Property Copyright() As Literal
  Property Visible() As Boolean
End Interface
