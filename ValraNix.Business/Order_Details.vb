#Region "Order_DetailsRecord Class"

<Serializable()> _
Public Class Order_DetailsRecord
    Inherits BaseOrder_DetailsRecord

End Class   ' End of the Order_DetailsRecord class definition
#End Region  ' End of the Order_DetailsRecord class definitions


#Region "Order_DetailsTable Class"

<Serializable()> _
Public Class Order_DetailsTable
    Inherits BaseOrder_DetailsTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    ''' <summary>
    ''' The single Order_DetailsTable, created when the type is first initialized.
    ''' </summary>
    Public Shared ReadOnly Instance As Order_DetailsTable = New Order_DetailsTable()

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Swaps the serialized type for the helper, so none of the table's state is written.
        info.SetType(GetType(Order_DetailsTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class Order_DetailsTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            ' Deserialization hands back the existing Instance, so a deserialized reference
            ' and Instance are the same object.
            Return Order_DetailsTable.Instance
        End Function
    End Class

    ''' <summary>
    ''' Private, so nothing outside the class can create another table.
    ''' </summary>
    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class  ' End of the Order_DetailsTable class definition
#End Region
