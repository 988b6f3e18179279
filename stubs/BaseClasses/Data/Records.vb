' Stand-in for the generated code's runtime library (BaseClasses): records of a table, their values, saving and formatting.
Namespace BaseClasses.Data

    Public Interface IPrimaryKeyRecord
        Sub SetString(value As String, col As BaseColumn)
        Sub Create()
        Function GetID() As KeyValue
    End Interface

    <Serializable()> Public MustInherit Class BaseRecord
        Implements IRecord

        Public MustOverride Function GetID() As KeyValue Implements IRecord.GetID
        Public MustOverride Function IsAnyValueChanged() As Boolean

        ''' <summary>A copy of a record: with keepIdentity False a new, unsaved record without its identity values.</summary>
        Public Shared Function Copy(rec As BaseRecord, keepIdentity As Boolean) As BaseRecord
            Dim src As PrimaryKeyRecord = DirectCast(rec, PrimaryKeyRecord)
            Dim c As PrimaryKeyRecord = DirectCast(src.TableAccess.CreateRecord(), PrimaryKeyRecord)
            Dim cols As ColumnList = src.TableAccess.TableDefinition.ColumnList
            For i As Integer = 0 To cols.Count - 1
                If keepIdentity OrElse Not cols(i).IsIdentity Then c.Values(i) = src.Values(i) : c.Changed(i) = Not keepIdentity OrElse src.Changed(i)
            Next
            If keepIdentity Then c.Created = src.Created : c.LoadedKey = src.LoadedKey
            Return c
        End Function
    End Class

    ''' <summary>Items of a table control's UIData list.</summary>
    Public Class ControlRowUIData
        Inherits Hashtable
    End Class

    <Serializable()> Public MustInherit Class PrimaryKeyRecord
        Inherits BaseRecord
        Implements IPrimaryKeyRecord

        Private ReadOnly _table As PrimaryKeyTable
        Friend Values() As Object, Changed() As Boolean, Created As Boolean, LoadedKey As KeyValue

        Protected Sub New(table As PrimaryKeyTable)
            _table = table
            Dim n As Integer = table.TableDefinition.ColumnList.Count
            ReDim Values(n - 1) : ReDim Changed(n - 1)
        End Sub

        Protected Sub New(record As PrimaryKeyRecord, table As PrimaryKeyTable)
            Me.New(table)
            Array.Copy(record.Values, Values, Values.Length)
            Array.Copy(record.Changed, Changed, Changed.Length)
            Created = record.Created : LoadedKey = record.LoadedKey
        End Sub

        Public ReadOnly Property TableAccess As PrimaryKeyTable
            Get
                Return _table
            End Get
        End Property

        Public ReadOnly Property IsCreated As Boolean
            Get
                Return Created
            End Get
        End Property

        Private Function IndexOf(col As BaseColumn) As Integer
            Dim cols As ColumnList = _table.TableDefinition.ColumnList
            Dim i As Integer = cols.IndexOf(col)
            If i < 0 AndAlso col IsNot Nothing Then i = cols.FindIndex(Function(c) c.InternalName = col.InternalName)
            Return i
        End Function

        Public Function GetValue(col As BaseColumn) As ColumnValue
            Dim i As Integer = IndexOf(col)
            Return New ColumnValue(If(i < 0, Nothing, Values(i)))
        End Function

        ''' <summary>Sets a value (converted to the column's type); only a different value counts as a change.</summary>
        Public Sub SetValue(value As ColumnValue, col As BaseColumn)
            Dim i As Integer = IndexOf(col)
            Dim v As Object = col.ToValue(value)
            If SameValue(Values(i), v) Then Return
            Values(i) = v
            Changed(i) = True
        End Sub

        Private Shared Function SameValue(a As Object, b As Object) As Boolean
            If TypeOf a Is Byte() AndAlso TypeOf b Is Byte() Then Return DirectCast(a, Byte()).SequenceEqual(DirectCast(b, Byte()))
            Return Object.Equals(a, b)
        End Function

        ''' <summary>Sets a value from text; text the column cannot take raises a FormatException with a message for the user.</summary>
        Public Sub SetString(value As String, col As BaseColumn) Implements IPrimaryKeyRecord.SetString
            SetValue(New ColumnValue(value), col)
        End Sub

        Public Sub Parse(value As String, col As BaseColumn)
            SetString(value, col)
        End Sub

        Public Sub Parse(value As Byte(), col As BaseColumn)
            SetValue(New ColumnValue(value), col)
        End Sub

        Public Function Format(col As BaseColumn, Optional fmt As String = Nothing) As String
            Dim i As Integer = IndexOf(col)
            Return If(i < 0, "", col.FormatStored(Values(i), fmt))
        End Function

        ''' <summary>The link that streams a binary field through the ExportFieldValue page.</summary>
        Public Function FormatImageUrl(col As BaseColumn, encTable As String, encColumn As String, encRecordId As String, size As Double) As String
            Return "../Shared/ExportFieldValue.aspx?Table=" & Uri.EscapeDataString(encTable) & "&Field=" & Uri.EscapeDataString(encColumn) & "&Record=" & Uri.EscapeDataString(encRecordId)
        End Function

        Public Overrides Function IsAnyValueChanged() As Boolean
            Return Changed.Contains(True)
        End Function

        Public Overrides Function GetID() As KeyValue Implements IPrimaryKeyRecord.GetID
            Dim k As New PrimaryKey()
            If _table.TableDefinition.PrimaryKey IsNot Nothing Then
                For Each c As BaseColumn In _table.TableDefinition.PrimaryKey.Columns
                    k.AddElement(c.InternalName, GetValue(c).ToString())
                Next
            End If
            Return k
        End Function

        ''' <summary>Inserts a new record (reading back its identity) or updates the changed fields of a stored one.</summary>
        Public Sub Save()
            If Created Then
                _table.DataAdapter.Update(Me)
            Else
                _table.DataAdapter.Insert(Me)
                Created = True
            End If
            Array.Clear(Changed, 0, Changed.Length)
            LoadedKey = GetID()
        End Sub

        Public Sub Create() Implements IPrimaryKeyRecord.Create
            Save()
        End Sub
    End Class

End Namespace
