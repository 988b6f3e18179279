#Region "ShippersRecord Class"

<Serializable()> _
Public Class ShippersRecord
    Inherits BaseShippersRecord

End Class   ' End of the ShippersRecord class definition
#End Region  ' End of the ShippersRecord class definitions


#Region "ShippersTable Class"

<Serializable()> _
Public Class ShippersTable
    Inherits BaseShippersTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    ''' <summary>
    ''' The single ShippersTable, created when the type is first initialized.
    ''' </summary>
    Public Shared ReadOnly Instance As ShippersTable = New ShippersTable()

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Only the helper type is written, so the table's state is never serialized.
        info.SetType(GetType(ShippersTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class ShippersTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            ' A deserialized reference becomes the existing Instance rather than a second
            ' table.
            Return ShippersTable.Instance
        End Function
    End Class

    ''' <summary>
    ''' Private, so callers must go through Instance.
    ''' </summary>
    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class  ' End of the ShippersTable class definition
#End Region
