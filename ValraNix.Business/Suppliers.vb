''' <summary>
''' Pairs the suppliers record type with a singleton table built on BaseSuppliersTable, whose shared
''' query, count, export and delete helpers all go through Instance. The private constructor and the
''' serialization helper keep a second table object from being created or deserialized in place of
''' Instance.
''' </summary>
<Serializable()> _
Public Class SuppliersRecord
    Inherits BaseSuppliersRecord
End Class

<Serializable()> _
Public Class SuppliersTable
    Inherits BaseSuppliersTable
    Implements Runtime.Serialization.ISerializable, BaseClasses.ISingleton

    ''' <summary>
    ''' Built when the type is initialized. The base constructor runs Initialize here, which loads
    ''' the column definitions, connection name and data adapter.
    ''' </summary>
    Public Shared ReadOnly Instance As SuppliersTable = New SuppliersTable()

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.SetType(GetType(SuppliersTable_SerializationHelper))
    End Sub

    <Serializable()> _
    Private Class SuppliersTable_SerializationHelper
        Implements Runtime.Serialization.IObjectReference

        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As System.Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            Return SuppliersTable.Instance
        End Function
    End Class

    Private Sub New()
        'must not allow explicit creation of a class that implements ISingleton
        MyBase.New()
    End Sub

End Class
