' Declares the contract an email header control offers: a read-only logo Image and a settable
' Visible flag.
Imports System.Web.UI.WebControls

Public Interface IEmailHeader
  ReadOnly Property Logo() As Image
  Property Visible() As Boolean
End Interface
