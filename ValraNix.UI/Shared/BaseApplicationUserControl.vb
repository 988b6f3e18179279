' The base of the application's user controls (pager, buttons, footer, menu).
Public Class BaseApplicationUserControl
    Inherits UserControl

    ' Controls that hold data save it here; the page calls it through its own SaveData.
    Public Overridable Sub SaveData()
    End Sub

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
End Class
