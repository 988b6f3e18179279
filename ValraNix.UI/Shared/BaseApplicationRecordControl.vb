' The base of the generated record controls (a record, or one row of a table).
Public Class BaseApplicationRecordControl
    Inherits BaseApplicationControl

    ' What the user has typed or chosen in this record's input controls, by control ID, so that a reload
    ' (adding rows to a table) can put it back.
    Public Function PreservedUIData() As BaseClasses.Data.ControlRowUIData
        Dim data As New BaseClasses.Data.ControlRowUIData()
        CollectUIData(Me, data)
        Return data
    End Function

    Private Shared Sub CollectUIData(parent As Control, data As Hashtable)
        For Each c As Control In parent.Controls
            If c.ID IsNot Nothing Then
                If TypeOf c Is ListControl Then
                    data(c.ID) = If(CType(c, ListControl).SelectedItem Is Nothing, Nothing, CType(c, ListControl).SelectedValue)
                ElseIf TypeOf c Is ICheckBoxControl Then
                    data(c.ID) = CType(c, ICheckBoxControl).Checked
                ElseIf TypeOf c Is IEditableTextControl Then
                    data(c.ID) = CType(c, ITextControl).Text
                End If
            End If
            If c.HasControls() AndAlso Not TypeOf c Is BaseApplicationControl Then CollectUIData(c, data)
        Next
    End Sub
End Class
