' The base of the generated table controls (a list of record controls in a repeater).
Public Class BaseApplicationTableControl
    Inherits BaseApplicationControl

    ' Called by a table's DataBind before it binds its rows; a hook for the tables that need one.
    Public Overridable Sub PreDataBind()
    End Sub
End Class
