' Stand-in for the generated code's runtime library (BaseClasses): table columns, with formatting and parsing per column type.
Imports System.Globalization
Imports System.Xml.Linq

Namespace BaseClasses.Data

    Public MustInherit Class BaseColumn
        Public Enum ColumnTypes
            [String]
            Number
            Currency
            [Date]
            [Boolean]
            Clob
            Image
            Email
            Password
            Calculated
        End Enum

        Public Property CodeName As String
        Friend Table As TableDefinition
        Friend IsPrimaryKey, IsIdentity As Boolean
        Friend DisplayName, ColumnName, DefaultText, DisplayFormat, FKTable, FKColumn, FKDisplay As String
        Private _readOnly As Boolean, _type As ColumnTypes

        ' Reads the column's attributes from its <Column> element of the XML table definition.
        Friend Sub Init(x As XElement, td As TableDefinition)
            Table = td
            ColumnName = x.@Name
            DisplayName = If(x.@DisplayName, ColumnName)
            DefaultText = If(x.@Default, "")
            DisplayFormat = x.@Format
            FKTable = x.@FKTable : FKColumn = x.@FKColumn : FKDisplay = x.@FKDisplay
            IsPrimaryKey = x.@PrimaryKey = "true"
            IsIdentity = x.@Identity = "true"
            _readOnly = IsIdentity OrElse x.@ReadOnly = "true"
            _type = CType([Enum].Parse(GetType(ColumnTypes), x.@Type, True), ColumnTypes)
        End Sub

        ''' <summary>The display name (column header).</summary>
        Public ReadOnly Property Name As String
            Get
                Return DisplayName
            End Get
        End Property

        Public ReadOnly Property InternalName As String
            Get
                Return ColumnName
            End Get
        End Property

        Public ReadOnly Property UniqueName As String
            Get
                Return ColumnName
            End Get
        End Property

        Public ReadOnly Property DefaultValue As String
            Get
                Return DefaultText
            End Get
        End Property

        Public ReadOnly Property IsValuesReadOnly As Boolean
            Get
                Return _readOnly
            End Get
        End Property

        Public ReadOnly Property ColumnType As ColumnTypes
            Get
                Return _type
            End Get
        End Property

        Friend ReadOnly Property SqlName As String
            Get
                Return "[" & ColumnName & "]"
            End Get
        End Property

        ''' <summary>Formats a value given as text; without a format, a foreign key shows its display column.</summary>
        Public Function Format(value As String, Optional fmt As String = Nothing) As String
            Dim v As Object
            Try
                v = ToValue(value)
            Catch ex As FormatException
                Return value
            End Try
            Return FormatStored(v, fmt)
        End Function

        Friend Function FormatStored(v As Object, fmt As String) As String
            If String.IsNullOrEmpty(fmt) AndAlso v IsNot Nothing AndAlso Not String.IsNullOrEmpty(FKDisplay) Then
                Dim d As Object = Table.AdapterMetaData.Scalar("SELECT [" & FKDisplay & "] FROM [" & FKTable & "] WHERE [" & FKColumn & "] = @p0", {DbValue(v)})
                If d IsNot Nothing AndAlso Not IsDBNull(d) Then Return Convert.ToString(d, CultureInfo.CurrentCulture)
            End If
            Return FormatValue(v, If(String.IsNullOrEmpty(fmt), DisplayFormat, fmt))
        End Function

        Friend Overridable Function FormatValue(v As Object, fmt As String) As String
            If v Is Nothing Then Return ""
            Dim f As IFormattable = TryCast(v, IFormattable)
            If f IsNot Nothing AndAlso Not String.IsNullOrEmpty(fmt) Then
                Try
                    Return f.ToString(fmt, CultureInfo.CurrentCulture)
                Catch ex As FormatException
                End Try
            End If
            Return Convert.ToString(v, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>A value as the record holds it: user text (blank = null) or a typed value.</summary>
        Friend Function ToValue(v As Object) As Object
            If TypeOf v Is ColumnValue Then v = DirectCast(v, ColumnValue).Value
            If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
            If TypeOf v Is String Then Return If(CStr(v).Trim() = "", Nothing, FromText(CStr(v)))
            Return FromObject(v)
        End Function

        ''' <summary>A value as read from the database.</summary>
        Friend Function FromDb(v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
            Return If(TypeOf v Is String, FromText(CStr(v)), FromObject(v))
        End Function

        Friend Overridable Function FromText(s As String) As Object
            Return s
        End Function

        Friend Overridable Function FromObject(v As Object) As Object
            Return Convert.ToString(v, CultureInfo.CurrentCulture)
        End Function

        Protected Function Bad(s As String, kind As String) As Exception
            Return New FormatException(String.Format("{0}: ""{1}"" is not a valid {2}.", Name, s, kind))
        End Function

        ''' <summary>A filter value as an SQL parameter: parsed by the column type, else the text itself.</summary>
        Friend Function ToDbParam(text As String) As Object
            Try
                Return DbValue(ToValue(text))
            Catch ex As FormatException
                Return text
            End Try
        End Function

        Friend Shared Function DbValue(v As Object) As Object
            If TypeOf v Is Decimal Then
                Dim d As Decimal = DirectCast(v, Decimal)
                If d = Decimal.Truncate(d) AndAlso Math.Abs(d) < 1.0E+18D Then Return Decimal.ToInt64(d)
                Return Decimal.ToDouble(d)
            End If
            If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), 1L, 0L)
            Return If(v, DBNull.Value)
        End Function
    End Class

    Public Class StringColumn
        Inherits BaseColumn

        Public Function IsColumnValueTypeBoolean() As Boolean
            Return False
        End Function
    End Class

    Public Class EmailColumn
        Inherits StringColumn
    End Class

    Public Class PasswordColumn
        Inherits StringColumn
    End Class

    Public Class ClobColumn
        Inherits StringColumn
    End Class

    Public Class NumberColumn
        Inherits BaseColumn

        ' Accepts the forms Format writes: thousands separators, "$", "(1.00)" for negatives, "5 %".
        Friend Overrides Function FromText(s As String) As Object
            Dim t As String = s.Replace("$", "").Trim()
            Dim pct As Boolean = t.Contains("%")
            t = t.Replace("%", "").Trim()
            Dim d As Decimal
            If Not Decimal.TryParse(t, NumberStyles.Any, CultureInfo.CurrentCulture, d) AndAlso _
               Not Decimal.TryParse(t, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Throw Bad(s, "number")
            Return If(pct, d / 100D, d)
        End Function

        Friend Overrides Function FromObject(v As Object) As Object
            Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class CurrencyColumn
        Inherits NumberColumn
    End Class

    Public Class DateColumn
        Inherits BaseColumn

        Friend Overrides Function FromText(s As String) As Object
            Try
                Return DateParser.ParseDate(s, If(DisplayFormat, "G"))
            Catch ex As FormatException
                Throw Bad(s, "date")
            End Try
        End Function

        Friend Overrides Function FromObject(v As Object) As Object
            Return Convert.ToDateTime(v, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class BooleanColumn
        Inherits BaseColumn

        Public Function ParseValue(text As String) As ColumnValue
            Return New ColumnValue(ToValue(text))
        End Function

        Friend Overrides Function FromText(s As String) As Object
            Select Case s.Trim().ToLowerInvariant()
                Case "true", "yes", "1", "on", "y" : Return True
                Case "false", "no", "0", "off", "n" : Return False
            End Select
            Throw Bad(s, "Yes/No value")
        End Function

        Friend Overrides Function FromObject(v As Object) As Object
            Return Convert.ToBoolean(v, CultureInfo.InvariantCulture)
        End Function

        ' A format "Yes,No" gives the texts for True and False.
        Friend Overrides Function FormatValue(v As Object, fmt As String) As String
            If v IsNot Nothing AndAlso fmt IsNot Nothing AndAlso fmt.Contains(",") Then Return fmt.Split(","c)(If(CBool(v), 0, 1))
            Return MyBase.FormatValue(v, fmt)
        End Function
    End Class

    ''' <summary>Binary data (pictures, files); given as text it is base64.</summary>
    Public Class ImageColumn
        Inherits BaseColumn

        Friend Overrides Function FromText(s As String) As Object
            Try
                Return Convert.FromBase64String(s.Trim())
            Catch ex As FormatException
                Throw Bad("...", "file content")
            End Try
        End Function

        Friend Overrides Function FromObject(v As Object) As Object
            Return DirectCast(v, Byte())
        End Function

        Friend Overrides Function FormatValue(v As Object, fmt As String) As String
            Return ""
        End Function
    End Class

    Public Class ColumnList
        Inherits List(Of BaseColumn)

        ''' <summary>Also takes the "Table_.Column" form.</summary>
        Public Function GetByUniqueName(name As String) As BaseColumn
            If name Is Nothing Then Return Nothing
            name = name.Substring(name.LastIndexOf("."c) + 1)
            Return Find(Function(c) String.Equals(c.UniqueName, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetByAnyName(name As String) As BaseColumn
            Return Find(Function(c) String.Equals(c.InternalName, name, StringComparison.OrdinalIgnoreCase) OrElse _
                String.Equals(c.CodeName, name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class BaseKey
        Public ReadOnly Property Columns As New ColumnList()

        Public ReadOnly Property IsCompositeKey As Boolean
            Get
                Return Columns.Count > 1
            End Get
        End Property

        ''' <summary>A key from its XML form, or from the bare value(s), comma-separated for a composite key.</summary>
        Public Function ParseValue(text As String) As KeyValue
            If KeyValue.IsXmlKey(text) Then Return KeyValue.XmlToKey(text)
            Dim parts() As String = If(IsCompositeKey, text.Split(","c), {text})
            Dim k As New KeyValue()
            For i As Integer = 0 To Columns.Count - 1
                k.AddElement(Columns(i).InternalName, If(i < parts.Length, parts(i), Nothing))
            Next
            Return k
        End Function
    End Class

    Public Class DateParser
        Public Shared Function ParseDate(text As String, fmt As String) As Date
            Dim d As Date, st As DateTimeStyles = DateTimeStyles.AllowWhiteSpaces
            If Date.TryParseExact(text, fmt, CultureInfo.CurrentCulture, st, d) OrElse Date.TryParse(text, CultureInfo.CurrentCulture, st, d) _
                OrElse Date.TryParse(text, CultureInfo.InvariantCulture, st, d) Then Return d
            Throw New FormatException("""" & text & """ is not a valid date.")
        End Function
    End Class

End Namespace
