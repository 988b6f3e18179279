Namespace Controls.LargeListSelector

#Region "ItemstableRecordControl Class"

''' <summary>
''' Row control for the items table; all behaviour comes from BaseItemsTableRecordControl, and
''' construction just forwards to it.
''' </summary>
Public Class ItemsTableRecordControl
    Inherits BaseItemsTableRecordControl

        Public Sub New()
            MyBase.New()
        End Sub
End Class

#End Region

#Region "ItemsTable Control Class"

''' <summary>
''' Items table control; like the row class, it only forwards construction to BaseItemsTable.
''' </summary>
Public Class ItemsTable
    Inherits BaseItemsTable

        Public Sub New()
            MyBase.New()
        End Sub

End Class

#End Region


#Region "Related custom code"


#End Region

End Namespace
' End of the namespace
