''' <summary>
''' Pairs a categories record type with a singleton table type. Instance is the only table object
''' this code creates, because the constructor is private. Serialization is redirected so that
''' deserializing a table yields that same Instance.
''' </summary>
<Serializable()> _
Public Class CategoriesRecord
    Inherits BaseCategoriesRecord
End Class

<Serializable()> _
Public Class CategoriesTable
    Inherits BaseCategoriesTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    Public Shared ReadOnly Instance As CategoriesTable = New CategoriesTable()

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' No fields are written. The stream records only the helper type, and the helper's
        ' GetRealObject replaces the deserialized object with Instance.
        info.SetType(GetType(CategoriesTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class CategoriesTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            Return CategoriesTable.Instance
        End Function
    End Class

    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class
