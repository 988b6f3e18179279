' Stand-in for the generated code's runtime library (BaseClasses): filters and where clauses (parameterised SQL), sort orders, column selections.
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace BaseClasses.Data

    Public MustInherit Class BaseFilter
        Public Enum ComparisonOperator
            EqualsTo
            EQUAL_TO = EqualsTo
            EQUALS = EqualsTo
            Contains
            Starts_With
            Begins_With = Starts_With
            Less_Than_Or_Equal
            Less_Than_Or_Equal_To = Less_Than_Or_Equal
            LESS_THAN_EQUAL_TO = Less_Than_Or_Equal
            LESS_THAN_EQUALS = Less_Than_Or_Equal
            Greater_Than_Or_Equal
            Greater_Than_Or_Equal_To = Greater_Than_Or_Equal
            GREATER_THAN_EQUAL_TO = Greater_Than_Or_Equal
            GREATER_THAN_EQUALS = Greater_Than_Or_Equal
        End Enum

        ''' <summary>The SQL condition; its values are added to ps and named @p0, @p1 ...</summary>
        Friend MustOverride Function ToSql(ps As List(Of Object)) As String

        Friend Shared Function Param(ps As List(Of Object), v As Object) As String
            ps.Add(v)
            Return "@p" & (ps.Count - 1).ToString()
        End Function
    End Class

    ''' <summary>A WHERE condition given as SQL text, used as it is.</summary>
    Public Class SqlFilter
        Inherits BaseFilter
        Private ReadOnly _sql As String

        Public Sub New(sql As String)
            _sql = sql
        End Sub

        Friend Overrides Function ToSql(ps As List(Of Object)) As String
            Return "(" & _sql & ")"
        End Function
    End Class

    Public Class CompoundFilter
        Inherits BaseFilter

        Public Enum CompoundingOperators
            And_Operator
            Or_Operator
        End Enum

        Private ReadOnly _op As CompoundingOperators, _filters As New List(Of BaseFilter)

        Public Sub New()
            Me.New(CompoundingOperators.And_Operator, Nothing)
        End Sub

        Public Sub New(op As CompoundingOperators, first As BaseFilter)
            _op = op
            AddFilter(first)
        End Sub

        Public Sub AddFilter(f As BaseFilter)
            If f IsNot Nothing Then _filters.Add(f)
        End Sub

        Friend Overrides Function ToSql(ps As List(Of Object)) As String
            If _filters.Count = 0 Then Return "(1=1)"
            Dim parts As New List(Of String)
            For Each f As BaseFilter In _filters
                parts.Add(f.ToSql(ps))
            Next
            Return "(" & String.Join(If(_op = CompoundingOperators.And_Operator, " AND ", " OR "), parts) & ")"
        End Function
    End Class

    ''' <summary>A column compared with a value given as text.</summary>
    Public Class ColumnValueFilter
        Inherits BaseFilter
        Private ReadOnly _col As BaseColumn, _value As String, _op As ComparisonOperator

        Public Sub New(col As BaseColumn, value As String, Optional op As ComparisonOperator = ComparisonOperator.EqualsTo, Optional ignoreCase As Boolean = False)
            _col = col : _value = value : _op = op
        End Sub

        Friend Overrides Function ToSql(ps As List(Of Object)) As String
            Dim c As String = _col.SqlName
            If _op = ComparisonOperator.Contains OrElse _op = ComparisonOperator.Starts_With Then
                ' A text search over a foreign key matches the text the key shows (e.g. the supplier's name).
                If Not String.IsNullOrEmpty(_col.FKDisplay) Then c = "(SELECT fk.[" & _col.FKDisplay & "] FROM [" & _col.FKTable & "] fk WHERE fk.[" & _col.FKColumn & "] = [" & _col.Table.Name & "]." & c & ")"
                Dim v As String = If(_value, "")
                ' A leading character class such as "[!a-zA-Z0-9]" (a word separator) stays a pattern.
                Dim m As Match = Regex.Match(v, "^\[[^\]]+\]")
                If m.Success AndAlso m.Length < v.Length Then
                    Dim rest As String = Regex.Replace(v.Substring(m.Length).ToLowerInvariant(), "[\[*?]", "[$0]")
                    Return "(lower(" & c & ") GLOB " & Param(ps, If(_op = ComparisonOperator.Contains, "*", "") & m.Value.Replace("[!", "[^") & rest & "*") & ")"
                End If
                v = Regex.Replace(v, "[\\%_]", "\$0")
                Return "(" & c & " LIKE " & Param(ps, If(_op = ComparisonOperator.Contains, "%", "") & v & "%") & " ESCAPE '\')"
            End If
            Dim p As Object = _col.ToDbParam(_value)
            If IsDBNull(p) Then Return "(" & c & " IS NULL)"
            Dim o As String = If(_op = ComparisonOperator.Less_Than_Or_Equal, " <= ", If(_op = ComparisonOperator.Greater_Than_Or_Equal, " >= ", " = "))
            Return "(" & c & o & Param(ps, p) & ")"
        End Function
    End Class

    ''' <summary>Conditions joined left to right with AND / OR; RunQuery = False selects no rows.</summary>
    Public Class WhereClause
        Private _filter As BaseFilter
        Public Property RunQuery As Boolean = True

        Public Sub iAND(col As BaseColumn, op As BaseFilter.ComparisonOperator, value As String, Optional ignoreCase As Boolean = False, Optional b As Boolean = False)
            AddFilter(New ColumnValueFilter(col, value, op), CompoundFilter.CompoundingOperators.And_Operator)
        End Sub

        Public Sub iAND(other As WhereClause)
            If other IsNot Nothing Then AddFilter(other.GetFilter(), CompoundFilter.CompoundingOperators.And_Operator)
        End Sub

        Public Sub iOR(col As BaseColumn, op As BaseFilter.ComparisonOperator, value As String, Optional ignoreCase As Boolean = False, Optional b As Boolean = False)
            AddFilter(New ColumnValueFilter(col, value, op), CompoundFilter.CompoundingOperators.Or_Operator)
        End Sub

        Public Sub AddFilter(f As BaseFilter, op As CompoundFilter.CompoundingOperators)
            If f Is Nothing Then Return
            If _filter Is Nothing Then
                _filter = f
            Else
                Dim cf As New CompoundFilter(op, _filter)
                cf.AddFilter(f)
                _filter = cf
            End If
        End Sub

        Public Function GetFilter() As BaseFilter
            Return If(RunQuery, _filter, New SqlFilter("1=0"))
        End Function
    End Class

    Public Class OrderByItem
        Public Enum OrderDir
            Asc
            Desc
        End Enum

        Friend ReadOnly Column As BaseColumn
        Friend Direction As OrderDir

        Friend Sub New(col As BaseColumn, dir As OrderDir)
            Column = col : Direction = dir
        End Sub

        Public Sub Reverse()
            Direction = If(Direction = OrderDir.Asc, OrderDir.Desc, OrderDir.Asc)
        End Sub
    End Class

    Public Class OrderBy
        Friend ReadOnly Items As New List(Of OrderByItem)

        Public Sub New(b1 As Boolean, b2 As Boolean)
        End Sub

        Public Sub Add(col As BaseColumn, dir As OrderByItem.OrderDir)
            Items.Add(New OrderByItem(col, dir))
        End Sub

        Public Function Find(col As BaseColumn) As OrderByItem
            Return Items.Find(Function(i) i.Column Is col)
        End Function

        Public Sub Reset()
            Items.Clear()
        End Sub

        ''' <summary>Each item as its table class, column and direction.</summary>
        Public Function ToXmlString() As String
            Dim x As New XElement("OrderBy")
            For Each i As OrderByItem In Items
                x.Add(New XElement("Item", New XAttribute("Table", i.Column.Table.TableClassName), New XAttribute("Column", i.Column.InternalName), New XAttribute("Dir", i.Direction.ToString())))
            Next
            Return x.ToString(SaveOptions.DisableFormatting)
        End Function

        Public Shared Function FromXmlString(xml As String) As OrderBy
            Dim ob As New OrderBy(False, False)
            If String.IsNullOrEmpty(xml) Then Return ob
            For Each i As XElement In XElement.Parse(xml).Elements("Item")
                ob.Add(BaseTable.CreateInstance(i.@Table).TableDefinition.ColumnList.GetByAnyName(i.@Column), CType([Enum].Parse(GetType(OrderByItem.OrderDir), i.@Dir), OrderByItem.OrderDir))
            Next
            Return ob
        End Function
    End Class

    Public Class SqlBuilderColumnOperation
        Public Enum OperationType
            Sum
            Count
        End Enum
    End Class

    ''' <summary>The column a values or statistics query reads.</summary>
    Public Class SqlBuilderColumnSelection
        Friend Column As BaseColumn, Operation As SqlBuilderColumnOperation.OperationType?, Distinct As Boolean

        Public Sub New(b1 As Boolean, distinct As Boolean)
            Me.Distinct = distinct
        End Sub

        Public Sub AddColumn(col As BaseColumn, Optional op As SqlBuilderColumnOperation.OperationType? = Nothing)
            Column = col : Operation = op
        End Sub
    End Class

End Namespace
