#Region "CustomersRecord Class"

<Serializable()> _
Public Class CustomersRecord
    Inherits BaseCustomersRecord

End Class   ' End of the CustomersRecord class definition
#End Region  ' End of the CustomersRecord class definitions


#Region "CustomersTable Class"

<Serializable()> _
Public Class CustomersTable
    Inherits BaseCustomersTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    ''' <summary>
    ''' The single table object, built when CustomersTable is first used.
    ''' </summary>
    Public Shared ReadOnly Instance As CustomersTable = New CustomersTable()

    ''' <summary>
    ''' Serialization writes only the helper type and none of the table's state.
    ''' </summary>
    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.SetType(GetType(CustomersTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class CustomersTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        ''' <summary>
        ''' On deserialization the helper is replaced by the existing Instance, keeping one
        ''' CustomersTable per application domain.
        ''' </summary>
        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            Return CustomersTable.Instance
        End Function
    End Class

    ''' <summary>
    ''' Private, so no code outside the class can make a second instance.
    ''' </summary>
    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class  ' End of the CustomersTable class definition
#End Region
