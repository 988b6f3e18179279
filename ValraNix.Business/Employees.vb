#Region "EmployeesRecord Class"

<Serializable()> _
Public Class EmployeesRecord
    Inherits BaseEmployeesRecord

End Class   ' End of the EmployeesRecord class definition
#End Region  ' End of the EmployeesRecord class definitions


#Region "EmployeesTable Class"

<Serializable()> _
Public Class EmployeesTable
    Inherits BaseEmployeesTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    ''' <summary>
    ''' The one EmployeesTable object, created when the type is first initialized.
    ''' </summary>
    Public Shared ReadOnly Instance As EmployeesTable = New EmployeesTable()

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Serialization writes the helper type only, none of the table's state.
        info.SetType(GetType(EmployeesTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class EmployeesTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            ' On deserialization the helper resolves to the existing Instance, so no copy is
            ' made.
            Return EmployeesTable.Instance
        End Function
    End Class

    ''' <summary>
    ''' Private, so no second EmployeesTable can be created outside the class.
    ''' </summary>
    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class  ' End of the EmployeesTable class definition
#End Region
