''' <summary>
''' Declares an includable component with a settable Visible flag and a parameterless SaveData
''' method that returns nothing.
''' </summary>
Public Interface IIncludeComponent
  Property Visible() As Boolean
  Sub SaveData()
End Interface
