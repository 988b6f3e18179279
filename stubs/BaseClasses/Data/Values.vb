' Stand-in for the generated code's runtime library (BaseClasses): field values and record keys.
Imports System.Globalization
Imports System.Xml.Linq

Namespace BaseClasses
    Public Interface IRecord
        Function GetID() As Data.KeyValue
    End Interface

    Public Interface ISingleton
    End Interface
End Namespace

Namespace BaseClasses.Data

    ''' <summary>A field value; Nothing stands for a database null.</summary>
    <Serializable()> Public Class ColumnValue
        Friend ReadOnly Value As Object

        Public Sub New(value As Object)
            If Not IsDBNull(value) Then Me.Value = value
        End Sub

        Public Function IsNull() As Boolean
            Return Value Is Nothing
        End Function

        Public Function ToInt32() As Integer
            Return If(Value Is Nothing, 0, Convert.ToInt32(Value, CultureInfo.CurrentCulture))
        End Function

        Public Function ToDecimal() As Decimal
            Return If(Value Is Nothing, 0D, Convert.ToDecimal(Value, CultureInfo.CurrentCulture))
        End Function

        Public Function ToSingle() As Single
            Return If(Value Is Nothing, 0.0F, Convert.ToSingle(Value, CultureInfo.CurrentCulture))
        End Function

        Public Function ToBoolean() As Boolean
            Return If(Value Is Nothing, False, Convert.ToBoolean(Value, CultureInfo.CurrentCulture))
        End Function

        Public Function ToDateTime() As DateTime
            Return If(Value Is Nothing, DateTime.MinValue, Convert.ToDateTime(Value, CultureInfo.CurrentCulture))
        End Function

        Public Function ToBinary() As Byte()
            Return TryCast(Value, Byte())
        End Function

        ''' <summary>The value as text; Nothing for a null value.</summary>
        Public Overrides Function ToString() As String
            If TypeOf Value Is Byte() Then Return Convert.ToBase64String(DirectCast(Value, Byte()))
            Return If(Value Is Nothing, Nothing, Convert.ToString(Value, CultureInfo.CurrentCulture))
        End Function
    End Class

    ''' <summary>A record key: column names with their values as text, in key order.</summary>
    <Serializable()> Public Class KeyValue
        Friend ReadOnly Names As New List(Of String), Values As New List(Of String)

        Public Sub AddElement(columnName As String, value As String)
            Names.Add(columnName)
            Values.Add(value)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Names.Count
            End Get
        End Property

        Private Function IndexOf(col As BaseColumn) As Integer
            Return Names.FindIndex(Function(n) String.Equals(n, col.InternalName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function ContainsColumn(col As BaseColumn) As Boolean
            Return IndexOf(col) >= 0
        End Function

        Public Function GetColumnValue(col As BaseColumn) As ColumnValue
            Dim i As Integer = IndexOf(col)
            Return New ColumnValue(If(i < 0, Nothing, Values(i)))
        End Function

        Public Function ToXmlString() As String
            Dim x As New XElement("KeyValue")
            For i As Integer = 0 To Names.Count - 1
                x.Add(New XElement("Column", New XAttribute("Name", Names(i)), New XAttribute("Value", If(Values(i), ""))))
            Next
            Return x.ToString(SaveOptions.DisableFormatting)
        End Function

        Public Shared Function IsXmlKey(text As String) As Boolean
            Return text IsNot Nothing AndAlso text.TrimStart().StartsWith("<KeyValue", StringComparison.Ordinal)
        End Function

        Public Shared Function XmlToKey(xml As String) As KeyValue
            Dim k As New KeyValue()
            For Each c As XElement In XElement.Parse(xml).Elements("Column")
                k.AddElement(c.@Name, c.@Value)
            Next
            Return k
        End Function

        ''' <summary>The bare value of a one-column key (as URLs carry it), else the XML form.</summary>
        Public Overrides Function ToString() As String
            Return If(Count = 1, Values(0), ToXmlString())
        End Function
    End Class

    ''' <summary>The key value of a record's primary key, as GetID returns it.</summary>
    <Serializable()> Public Class PrimaryKey
        Inherits KeyValue
    End Class

End Namespace
