' Field values of records for URL tokens and formulas, and the few table look-ups that formulas make.
Imports System.Text.RegularExpressions
Imports BaseClasses.Data

''' <summary>
''' Every lookup casts to PrimaryKeyRecord or PrimaryKeyTable and finds columns with GetByAnyName.
''' An unknown column throws ArgumentException, except in TryFieldValue, which returns False
''' instead.
''' </summary>
Friend Module RecordValues

    ''' <summary>
    ''' The cast throws InvalidCastException for a record that is not a PrimaryKeyRecord. When
    ''' ToString gives Nothing, the text is "".
    ''' </summary>
    Function FieldText(rec As BaseClasses.IRecord, field As String) As String
        Dim r As PrimaryKeyRecord = CType(rec, PrimaryKeyRecord)
        Return If(r.GetValue(Column(r.TableAccess, field)).ToString(), "")
    End Function

    ' The value of the foreign key named <Parent><Child> (e.g. CustomersOrders): the child record's column that holds
    ' the parent table's key.
    Function ForeignKeyText(rec As BaseClasses.IRecord, fkName As String) As String
        Dim r As PrimaryKeyRecord = CType(rec, PrimaryKeyRecord)
        ' The child table's name comes from the record's class name. For example, OrdersRecord
        ' gives "Orders". "CustomersOrders" ends with it, so the parent is "Customers", and the
        ' child's column named like that table's first key column is read.
        Dim child As String = Regex.Replace(r.GetType().Name, "Record$", "")
        If Not fkName.EndsWith(child, StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Unknown foreign key: " & fkName)
        Dim parent As BaseTable = BaseTable.CreateInstance(fkName.Substring(0, fkName.Length - child.Length))
        Return FieldText(rec, parent.TableDefinition.PrimaryKey.Columns(0).InternalName)
    End Function

    ' The field of that name as a typed value for a formula: text, Decimal, Date, Boolean or bytes; null as "", 0 or MinValue.
    Function TryFieldValue(rec As BaseRecord, name As String, ByRef value As Object) As Boolean
        ' TryCast instead of CType, so a record of another kind gives False rather than an
        ' exception. The formula evaluator then looks for a control of that name.
        Dim r As PrimaryKeyRecord = TryCast(rec, PrimaryKeyRecord)
        Dim col As BaseColumn = If(r Is Nothing, Nothing, r.TableAccess.TableDefinition.ColumnList.GetByAnyName(name))
        If col Is Nothing Then Return False
        value = Typed(r.GetValue(col), col)
        Return True
    End Function

    ''' <summary>
    ''' Number and Currency both become Decimal. A null image becomes an empty array, and every
    ''' other type falls through to text.
    ''' </summary>
    Private Function Typed(v As ColumnValue, col As BaseColumn) As Object
        Select Case col.ColumnType
            Case BaseColumn.ColumnTypes.Number, BaseColumn.ColumnTypes.Currency : Return v.ToDecimal()
            Case BaseColumn.ColumnTypes.Date : Return v.ToDateTime()
            Case BaseColumn.ColumnTypes.Boolean : Return v.ToBoolean()
            Case BaseColumn.ColumnTypes.Image : Return If(v.ToBinary(), New Byte() {})
            Case Else : Return If(v.ToString(), "")
        End Select
    End Function

    ''' <summary>
    ''' CreateInstance takes the table's name as written in the formula; a table without a primary
    ''' key fails the cast.
    ''' </summary>
    Private Function Table(name As String) As PrimaryKeyTable
        Return CType(BaseTable.CreateInstance(name), PrimaryKeyTable)
    End Function

    Private Function Column(t As BaseTable, name As String) As BaseColumn
        Dim col As BaseColumn = t.TableDefinition.ColumnList.GetByAnyName(name)
        If col Is Nothing Then Throw New ArgumentException("Unknown column: " & name)
        Return col
    End Function

    Function ColumnValueByKey(tableName As String, key As String, columnName As String) As Object
        Dim t As PrimaryKeyTable = Table(tableName)
        Dim col As BaseColumn = Column(t, columnName)
        ' The key arrives as invariant-culture text from GETCOLUMNVALUE, and the value is typed
        ' exactly as TryFieldValue types a field.
        Return Typed(CType(t.GetRecordData(key, False), PrimaryKeyRecord).GetValue(col), col)
    End Function

    Function ColumnValuesWhere(tableName As String, columnName As String, whereColumn As String, whereValue As String) As String()
        Dim t As PrimaryKeyTable = Table(tableName)
        Dim wc As New WhereClause()
        ' The condition is one equality, with the value passed as text; GETCOLUMNVALUES has
        ' already undoubled its quotes.
        wc.iAND(Column(t, whereColumn), BaseFilter.ComparisonOperator.EqualsTo, whereValue)
        Dim sel As New SqlBuilderColumnSelection(False, False)
        sel.AddColumn(Column(t, columnName))
        ' Only one page is requested: page MIN_PAGE_NUMBER with MAX_BATCH_SIZE rows.
        Return t.GetColumnValues(sel, wc.GetFilter(), Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    End Function

End Module
