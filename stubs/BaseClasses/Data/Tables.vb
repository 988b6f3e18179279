' Stand-in for the generated code's runtime library (BaseClasses): tables, their definitions (read from the XML table definition) and queries.
Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq

Namespace BaseClasses.Data

    Public Class TableDefinition
        Public Enum TableTypes
            DatabaseTable
            BusinessProxyTable
            QueryTable
            Remoted
            Session
            SqlQuery
            UserDefinedFromQuery
            UserDefinedView
            XMLFile
        End Enum

        Friend Name As String
        Public Property TableClassName As String
        Public Property AdapterMetaData As SqlProvider.AdapterMetaData
        Public Property PrimaryKey As BaseKey
        Public ReadOnly Property TableType As TableTypes = TableTypes.DatabaseTable
        Public ReadOnly Property ColumnList As New ColumnList()

        Public ReadOnly Property Columns As BaseColumn()
            Get
                Return ColumnList.ToArray()
            End Get
        End Property
    End Class

    ''' <summary>Reads a table definition from its XML form (&lt;TableDefinition Name ConnectionName&gt;&lt;Column .../&gt;...).</summary>
    Public Class XmlTableDefinition
        Private ReadOnly _x As XElement

        Public Sub New(xml As String)
            _x = XElement.Parse(xml)
        End Sub

        Public Function GetConnectionName() As String
            Return _x.@ConnectionName
        End Function

        Public Sub InitializeTableDefinition(td As TableDefinition)
            td.Name = _x.@Name
            Dim key As New BaseKey()
            For Each c As XElement In _x.Elements("Column")
                Dim t As Type = GetType(BaseColumn).Assembly.GetType("BaseClasses.Data." & c.@Type & "Column", True, True)
                Dim col As BaseColumn = CType(Activator.CreateInstance(t), BaseColumn)
                col.Init(c, td)
                td.ColumnList.Add(col)
                If col.IsPrimaryKey Then key.Columns.Add(col)
            Next
            If key.Columns.Count > 0 Then td.PrimaryKey = key
        End Sub
    End Class

    <Serializable()> Public Class BaseTable
        Public Const MIN_PAGE_NUMBER As Integer = 0
        Public Const MIN_BATCH_SIZE As Integer = 1
        Public Const MAX_BATCH_SIZE As Integer = 10000

        Public Property TableDefinition As TableDefinition

        ''' <summary>The table (its singleton Instance) named by an assembly-qualified class name or by a table name.</summary>
        Public Shared Function CreateInstance(name As String) As BaseTable
            Dim t As Type = Type.GetType(name, False, True)
            If t Is Nothing Then
                For Each a In AppDomain.CurrentDomain.GetAssemblies()
                    If a.IsDynamic Then Continue For
                    Try
                        t = a.GetExportedTypes().FirstOrDefault(Function(x) GetType(BaseTable).IsAssignableFrom(x) AndAlso _
                            (String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(x.Name, name & "Table", StringComparison.OrdinalIgnoreCase)))
                    Catch ex As Exception
                    End Try
                    If t IsNot Nothing Then Exit For
                Next
                If t Is Nothing Then Throw New ArgumentException("Unknown table: " & name)
            End If
            Dim inst As Reflection.FieldInfo = t.GetField("Instance", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            If inst IsNot Nothing Then Return CType(inst.GetValue(Nothing), BaseTable)
            Return CType(Activator.CreateInstance(t, True), BaseTable)
        End Function
    End Class

    <Serializable()> Public Class PrimaryKeyTable
        Inherits BaseTable

        Public Property ConnectionName As String
        Public Property RecordClassName As String
        Public Property ApplicationName As String
        Public Property DataAdapter As SqlProvider.MicrosoftDynamicSQLAdapter
        ''' <summary>A filter added to every query of this table.</summary>
        Public Property InnerFilter As BaseFilter

        Public Function GetRecordList(filter As BaseFilter, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As ArrayList
            Return DataAdapter.SelectRecords(Me, filter, orderBy, pageIndex, pageSize)
        End Function

        Public Function GetRecordListCount(filter As BaseFilter, orderBy As OrderBy) As Integer
            Return Convert.ToInt32(DataAdapter.Scalar(Me, "COUNT(*)", filter, Nothing, False, 0, 0))
        End Function

        Public Function CreateRecord(Optional tempId As String = Nothing) As IRecord
            Return CType(Activator.CreateInstance(Type.GetType(RecordClassName, True), True), IRecord)
        End Function

        Public Function GetRecordData(id As String, bMutable As Boolean) As IRecord
            Return GetRecordData(TableDefinition.PrimaryKey.ParseValue(id), bMutable)
        End Function

        Public Function GetRecordData(id As KeyValue, bMutable As Boolean) As IRecord
            Dim list As ArrayList = GetRecordList(KeyFilter(id), Nothing, 0, 1)
            If list.Count = 0 Then Throw New Exception("The " & TableDefinition.Name & " record " & id.ToString() & " was not found.")
            Return CType(list(0), IRecord)
        End Function

        Friend Function KeyFilter(id As KeyValue) As BaseFilter
            Dim f As New CompoundFilter()
            For Each c As BaseColumn In TableDefinition.PrimaryKey.Columns
                f.AddFilter(New ColumnValueFilter(c, id.GetColumnValue(c).ToString()))
            Next
            Return f
        End Function

        Public Function CreateDataTable(recs As BaseRecord(), sel As SqlBuilderColumnSelection) As DataTable
            Dim dt As New DataTable(TableDefinition.Name)
            For Each c As BaseColumn In TableDefinition.ColumnList
                dt.Columns.Add(c.InternalName, GetType(Object))
            Next
            For Each r As PrimaryKeyRecord In recs
                dt.Rows.Add(r.Values.Select(Function(v) If(v, DBNull.Value)).ToArray())
            Next
            Return dt
        End Function

        ''' <summary>Writes the selected records to a tab-delimited file and returns its path.</summary>
        Public Function ExportRecordData(filter As BaseFilter) As String
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), TableDefinition.Name & "_" & DateTime.Now.ToString("yyyyMMddHHmmssfff") & ".txt")
            Using w As New StreamWriter(path)
                w.WriteLine(String.Join(vbTab, TableDefinition.ColumnList.Select(Function(c) c.InternalName)))
                For Each r As PrimaryKeyRecord In GetRecordList(filter, Nothing, 0, 0)
                    w.WriteLine(String.Join(vbTab, TableDefinition.ColumnList.Select(Function(c) r.GetValue(c).ToString())))
                Next
            End Using
            Return path
        End Function

        ''' <summary>Distinct non-null values of the selected column.</summary>
        Public Function GetColumnValues(sel As SqlBuilderColumnSelection, filter As BaseFilter, orderBy As OrderBy, pageIndex As Integer, maxItems As Integer) As String()
            Dim col As BaseColumn = sel.Column
            Dim f As New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, filter)
            f.AddFilter(New SqlFilter(col.SqlName & " IS NOT NULL"))
            If orderBy Is Nothing OrElse orderBy.Items.Count = 0 Then orderBy = New OrderBy(False, False) : orderBy.Add(col, OrderByItem.OrderDir.Asc)
            Dim rows = DataAdapter.Query(Me, If(sel.Distinct, "DISTINCT ", "") & col.SqlName, f, orderBy, False, pageIndex, maxItems)
            Return rows.Select(Function(r) Convert.ToString(col.FromDb(r(0)), CultureInfo.CurrentCulture)).ToArray()
        End Function

        ''' <summary>The sum or count of the selected column over one page of the selected records.</summary>
        Public Function GetColumnStatistics(sel As SqlBuilderColumnSelection, filter As BaseFilter, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As String
            Dim fn As String = If(sel.Operation = SqlBuilderColumnOperation.OperationType.Count, "COUNT", "SUM")
            Dim v As Object = DataAdapter.Scalar(Me, fn & "(" & sel.Column.SqlName & ")", filter, orderBy, True, pageIndex, pageSize)
            Return Convert.ToString(If(IsDBNull(v), 0, v), CultureInfo.CurrentCulture)
        End Function

        Public Sub DeleteOneRecord(key As KeyValue)
            DeleteRecordList(KeyFilter(key))
        End Sub

        Public Sub DeleteRecordList(filter As BaseFilter)
            DataAdapter.Delete(Me, filter)
        End Sub
    End Class

End Namespace
