#Region "OrdersRecord Class"

<Serializable()> _
Public Class OrdersRecord
    Inherits BaseOrdersRecord

End Class   ' End of the OrdersRecord class definition
#End Region  ' End of the OrdersRecord class definitions


#Region "OrdersTable Class"

<Serializable()> _
Public Class OrdersTable
    Inherits BaseOrdersTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    ''' <summary>
    ''' The only OrdersTable, built at type initialization.
    ''' </summary>
    Public Shared ReadOnly Instance As OrdersTable = New OrdersTable()

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Replaces the serialized type with the helper, so no table state is written.
        info.SetType(GetType(OrdersTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class OrdersTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            ' Deserialization returns the existing Instance, so references stay identical to
            ' it.
            Return OrdersTable.Instance
        End Function
    End Class

    ''' <summary>
    ''' Private, so Instance is the only way to reach the table.
    ''' </summary>
    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class  ' End of the OrdersTable class definition
#End Region
