' Stand-in for the generated code's runtime library (BaseClasses): the SQL adapter (SQLite through the ADO.NET provider
' the configuration names, e.g. Mono.Data.Sqlite) and the per-request transaction (DbUtils).
Imports System.Configuration
Imports System.Data.Common
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

Namespace BaseClasses.Data.SqlProvider

    ''' <summary>The database a table lives in: its connection string by name from the configuration.</summary>
    <Serializable()> Public Class AdapterMetaData
        Friend ReadOnly ConnectionName As String

        Friend Sub New(connectionName As String)
            Me.ConnectionName = connectionName
        End Sub

        ''' <summary>Opens a connection that enforces the declared references; |DataDirectory| is the AppDomain's "DataDirectory", else its base directory.</summary>
        Friend Function Open() As DbConnection
            Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(ConnectionName)
            If cs Is Nothing Then Throw New InvalidOperationException("No connection string named " & ConnectionName & " in the configuration.")
            Dim dir As String = TryCast(AppDomain.CurrentDomain.GetData("DataDirectory"), String)
            If String.IsNullOrEmpty(dir) Then dir = AppDomain.CurrentDomain.BaseDirectory
            Dim conn As DbConnection = DbProviderFactories.GetFactory(If(String.IsNullOrEmpty(cs.ProviderName), "Mono.Data.Sqlite", cs.ProviderName)).CreateConnection()
            conn.ConnectionString = cs.ConnectionString.Replace("|DataDirectory|", dir.TrimEnd("/"c, "\"c) & IO.Path.DirectorySeparatorChar)
            conn.Open()
            Using cmd As DbCommand = conn.CreateCommand()
                cmd.CommandText = "PRAGMA foreign_keys = ON"
                cmd.ExecuteNonQuery()
            End Using
            Return conn
        End Function

        Private Shared Sub Prepare(cmd As DbCommand, sql As String, ps As IList(Of Object))
            cmd.CommandText = sql
            For i As Integer = 0 To ps.Count - 1
                Dim p As DbParameter = cmd.CreateParameter()
                p.ParameterName = "@p" & i.ToString()
                p.Value = If(ps(i), DBNull.Value)
                cmd.Parameters.Add(p)
            Next
        End Sub

        Friend Function Query(sql As String, ps As IList(Of Object)) As List(Of Object())
            Return DbUtils.Run(Me, Function(cmd)
                                       Prepare(cmd, sql, ps)
                                       Dim rows As New List(Of Object())
                                       Using r As DbDataReader = cmd.ExecuteReader()
                                           While r.Read()
                                               Dim a(r.FieldCount - 1) As Object
                                               r.GetValues(a)
                                               rows.Add(a)
                                           End While
                                       End Using
                                       Return rows
                                   End Function)
        End Function

        Friend Function Scalar(sql As String, ps As IList(Of Object)) As Object
            Return DbUtils.Run(Me, Function(cmd)
                                       Prepare(cmd, sql, ps)
                                       Return cmd.ExecuteScalar()
                                   End Function)
        End Function

        ''' <summary>Runs a statement; returns the new row's id (last_insert_rowid) when asked.</summary>
        Friend Function Execute(sql As String, ps As IList(Of Object), rowId As Boolean) As Object
            Return DbUtils.Run(Me, Function(cmd)
                                       Prepare(cmd, sql, ps)
                                       cmd.ExecuteNonQuery()
                                       If Not rowId Then Return Nothing
                                       cmd.Parameters.Clear()
                                       cmd.CommandText = "SELECT last_insert_rowid()"
                                       Return cmd.ExecuteScalar()
                                   End Function)
        End Function
    End Class

    ''' <summary>Builds and runs the SQL of a table's queries, inserts, updates and deletes.</summary>
    <Serializable()> Public Class MicrosoftDynamicSQLAdapter
        Private _meta As AdapterMetaData

        Public Property ConnectionName As String
            Get
                Return If(_meta Is Nothing, Nothing, _meta.ConnectionName)
            End Get
            Set(value As String)
                _meta = New AdapterMetaData(value)
            End Set
        End Property

        Public ReadOnly Property AdapterMetaData As AdapterMetaData
            Get
                Return _meta
            End Get
        End Property

        Private Shared Function Where(t As PrimaryKeyTable, filter As BaseFilter, ps As List(Of Object)) As String
            If t.InnerFilter IsNot Nothing Then
                Dim f As New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, filter)
                f.AddFilter(t.InnerFilter)
                filter = f
            End If
            Return If(filter Is Nothing, "", " WHERE " & filter.ToSql(ps))
        End Function

        ' Sorted by the order by's items, then (keyOrder) by the primary key so pages are stable; LIMIT/OFFSET for pageSize > 0.
        Private Shared Function SelectSql(t As PrimaryKeyTable, what As String, filter As BaseFilter, orderBy As OrderBy, keyOrder As Boolean, pageIndex As Integer, pageSize As Integer, ps As List(Of Object)) As String
            Dim td As TableDefinition = t.TableDefinition
            Dim sql As String = "SELECT " & what & " FROM [" & td.Name & "]" & Where(t, filter, ps)
            Dim order As New List(Of String)
            If orderBy IsNot Nothing Then order.AddRange(orderBy.Items.Select(Function(i) i.Column.SqlName & If(i.Direction = OrderByItem.OrderDir.Desc, " DESC", "")))
            If keyOrder AndAlso td.PrimaryKey IsNot Nothing Then order.AddRange(td.PrimaryKey.Columns.Select(Function(c) c.SqlName))
            If order.Count > 0 Then sql &= " ORDER BY " & String.Join(", ", order)
            If pageSize > 0 Then sql &= " LIMIT " & pageSize.ToString() & " OFFSET " & (Math.Max(pageIndex, 0) * pageSize).ToString()
            Return sql
        End Function

        Friend Function Query(t As PrimaryKeyTable, what As String, filter As BaseFilter, orderBy As OrderBy, keyOrder As Boolean, pageIndex As Integer, pageSize As Integer) As List(Of Object())
            Dim ps As New List(Of Object)
            Return _meta.Query(SelectSql(t, what, filter, orderBy, keyOrder, pageIndex, pageSize, ps), ps)
        End Function

        ''' <summary>An aggregate over the selected records, or (paged) over one page of them.</summary>
        Friend Function Scalar(t As PrimaryKeyTable, aggregate As String, filter As BaseFilter, orderBy As OrderBy, paged As Boolean, pageIndex As Integer, pageSize As Integer) As Object
            Dim ps As New List(Of Object)
            Dim sql As String = If(paged, "SELECT " & aggregate & " FROM (" & SelectSql(t, "*", filter, orderBy, True, pageIndex, pageSize, ps) & ")", SelectSql(t, aggregate, filter, Nothing, False, 0, 0, ps))
            Return _meta.Scalar(sql, ps)
        End Function

        Friend Function SelectRecords(t As PrimaryKeyTable, filter As BaseFilter, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As ArrayList
            Dim cols As ColumnList = t.TableDefinition.ColumnList
            Dim list As New ArrayList()
            For Each row As Object() In Query(t, String.Join(", ", cols.Select(Function(c) c.SqlName)), filter, orderBy, True, pageIndex, pageSize)
                Dim rec As PrimaryKeyRecord = CType(t.CreateRecord(), PrimaryKeyRecord)
                For i As Integer = 0 To cols.Count - 1
                    rec.Values(i) = cols(i).FromDb(row(i))
                Next
                rec.Created = True
                rec.LoadedKey = rec.GetID()
                list.Add(rec)
            Next
            Return list
        End Function

        Friend Sub Insert(rec As PrimaryKeyRecord)
            Dim t As PrimaryKeyTable = rec.TableAccess, cols As ColumnList = t.TableDefinition.ColumnList
            Dim names As New List(Of String), ps As New List(Of Object)
            For i As Integer = 0 To cols.Count - 1
                If rec.Changed(i) AndAlso Not cols(i).IsIdentity Then names.Add(cols(i).SqlName) : ps.Add(BaseColumn.DbValue(rec.Values(i)))
            Next
            Dim sql As String = "INSERT INTO [" & t.TableDefinition.Name & "]" & If(names.Count = 0, " DEFAULT VALUES", _
                " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", names.Select(Function(n, k) "@p" & k.ToString())) & ")")
            Dim id As Object = _meta.Execute(sql, ps, True)
            Dim idCol As Integer = cols.FindIndex(Function(c) c.IsIdentity)
            If idCol >= 0 Then rec.Values(idCol) = cols(idCol).FromDb(id)
        End Sub

        Friend Sub Update(rec As PrimaryKeyRecord)
            Dim t As PrimaryKeyTable = rec.TableAccess, cols As ColumnList = t.TableDefinition.ColumnList
            Dim sets As New List(Of String), ps As New List(Of Object)
            For i As Integer = 0 To cols.Count - 1
                If rec.Changed(i) AndAlso Not cols(i).IsIdentity Then sets.Add(cols(i).SqlName & " = " & BaseFilter.Param(ps, BaseColumn.DbValue(rec.Values(i))))
            Next
            If sets.Count = 0 Then Return
            _meta.Execute("UPDATE [" & t.TableDefinition.Name & "] SET " & String.Join(", ", sets) & " WHERE " & t.KeyFilter(rec.LoadedKey).ToSql(ps), ps, False)
        End Sub

        Friend Sub Delete(t As PrimaryKeyTable, filter As BaseFilter)
            Dim ps As New List(Of Object)
            _meta.Execute("DELETE FROM [" & t.TableDefinition.Name & "]" & If(filter Is Nothing, "", " WHERE " & filter.ToSql(ps)), ps, False)
        End Sub
    End Class

End Namespace

Namespace BaseClasses.Utils

    ''' <summary>One connection and transaction per request (per thread outside ASP.NET); Start/EndTransaction nest, the
    ''' outermost CommitTransaction commits, the last EndTransaction rolls back the rest. Outside them each statement commits.</summary>
    Public Class DbUtils
        Private Class State
            Public Depth As Integer, Conn As DbConnection, Tx As DbTransaction
        End Class

        <ThreadStatic()> Private Shared _threadState As State

        Private Shared Function Current() As State
            Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
            If ctx Is Nothing Then
                If _threadState Is Nothing Then _threadState = New State()
                Return _threadState
            End If
            Dim s As State = TryCast(ctx.Items(GetType(DbUtils)), State)
            If s Is Nothing Then s = New State() : ctx.Items(GetType(DbUtils)) = s
            Return s
        End Function

        Public Shared Sub StartTransaction()
            Current().Depth += 1
        End Sub

        Public Shared Sub CommitTransaction()
            Dim s As State = Current()
            If s.Depth <= 1 AndAlso s.Tx IsNot Nothing Then
                s.Tx.Commit()
                s.Tx = Nothing
            End If
        End Sub

        Public Shared Sub RollBackTransaction()
            Dim s As State = Current()
            If s.Tx IsNot Nothing Then
                s.Tx.Rollback()
                s.Tx = Nothing
            End If
        End Sub

        Public Shared Sub EndTransaction()
            Dim s As State = Current()
            If s.Depth > 0 Then s.Depth -= 1
            If s.Depth > 0 Then Return
            RollBackTransaction()
            If s.Conn IsNot Nothing Then s.Conn.Dispose() : s.Conn = Nothing
        End Sub

        Friend Shared Function Run(Of T)(meta As AdapterMetaData, work As Func(Of DbCommand, T)) As T
            Dim s As State = Current()
            Dim own As Boolean = s.Depth = 0
            Dim conn As DbConnection
            If own Then
                conn = meta.Open()
            Else
                If s.Conn Is Nothing Then s.Conn = meta.Open()
                If s.Tx Is Nothing Then s.Tx = s.Conn.BeginTransaction()
                conn = s.Conn
            End If
            Try
                Using cmd As DbCommand = conn.CreateCommand()
                    If Not own Then cmd.Transaction = s.Tx
                    Return work(cmd)
                End Using
            Finally
                If own Then conn.Dispose()
            End Try
        End Function
    End Class

End Namespace
