' Declares the contract a print header control offers: a read-only logo Image and a settable
' Visible flag.
Imports System.Web.UI.WebControls

Public Interface IPrintHeader
  ReadOnly Property Logo() As Image
  Property Visible() As Boolean
End Interface
