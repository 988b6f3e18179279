' The bases of the LargeListSelector's classes, as plain as their names imply: a record control and a table control
' with nothing of their own (no page holds the selector, so nothing more is asked of them).
Namespace Controls.LargeListSelector
    Public Class BaseItemsTableRecordControl
        Inherits BaseApplicationRecordControl
    End Class

    Public Class BaseItemsTable
        Inherits BaseApplicationTableControl
    End Class
End Namespace
