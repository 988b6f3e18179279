' Declares five menu contracts, all with a settable Visible flag: one exposes a multi-level Menu
' control, and the other four each expose a read-only LinkButton.
Imports System.Web.UI.WebControls

Public Interface IMenu
  ReadOnly Property MultiLevelMenu() As Menu
  Property Visible() As Boolean
End Interface

''' <summary>
''' The four LinkButton interfaces below have identical members; only their type names differ.
''' </summary>
Public Interface IMenu_Item
  ReadOnly Property Button() As LinkButton
  Property Visible() As Boolean
End Interface

Public Interface IMenu_Item_Highlighted
  ReadOnly Property Button() As LinkButton
  Property Visible() As Boolean
End Interface

Public Interface IMenu_ItemVertical
  ReadOnly Property Button() As LinkButton
  Property Visible() As Boolean
End Interface

Public Interface IMenu_Item_HighlightedVertical
  ReadOnly Property Button() As LinkButton
  Property Visible() As Boolean
End Interface
