#Region "ProductsRecord Class"

<Serializable()> _
Public Class ProductsRecord
    Inherits BaseProductsRecord

End Class   ' End of the ProductsRecord class definition
#End Region  ' End of the ProductsRecord class definitions


#Region "ProductsTable Class"

<Serializable()> _
Public Class ProductsTable
    Inherits BaseProductsTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    ''' <summary>
    ''' The one ProductsTable object, built at type initialization.
    ''' </summary>
    Public Shared ReadOnly Instance As ProductsTable = New ProductsTable()

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Serialization records only the helper type, not the table's fields.
        info.SetType(GetType(ProductsTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class ProductsTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            ' On deserialization the helper resolves to the existing Instance, so only one
            ' ProductsTable ever exists.
            Return ProductsTable.Instance
        End Function
    End Class

    ''' <summary>
    ''' Private, so Instance cannot be bypassed with New.
    ''' </summary>
    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class  ' End of the ProductsTable class definition
#End Region
