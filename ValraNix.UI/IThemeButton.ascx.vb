' Declares the contract a theme button control offers: a read-only LinkButton and a settable
' Visible flag.
Imports System.Web.UI.WebControls

Public Interface IThemeButton
  ReadOnly Property Button() As LinkButton
  Property Visible() As Boolean
End Interface
