Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlTypes
Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Data.SqlProvider.MsSql

Imports ValraNix.Data


#Region "BaseSuppliersTable Class"

''' <summary>
''' The generated superclass for the <see cref="SuppliersTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the <see cref="SuppliersTable.Instance"></see> property of <see cref="SuppliersTable"></see>.
''' </remarks>
''' <seealso cref="SuppliersTable"></seealso>

<Serializable()> _
Public Class BaseSuppliersTable
    Inherits PrimaryKeyTable

    ''' <summary>
    ''' The XML definition is read once per instance. VB runs field initializers after
    ''' MyBase.New and before the rest of the constructor, so the string is already set when
    ''' Initialize runs below.
    ''' </summary>
    Private ReadOnly TableDefinitionString As String = SuppliersDefinition.GetXMLString()

    '	Protected Methods 
    '-------------------------------------------------------

    ' Protected constructor for preventing direct instantiation
    Protected Sub New()
        MyBase.New()
        ' Initialize is called from the constructor, so an override in a subclass runs before
        ' that subclass's own field initializers have been assigned.
        Initialize()
    End Sub

    ' Initialize the class
    '-------------------------------------------------------
    Protected Overridable Sub Initialize()

        Dim def As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)
        Me.TableDefinition = New TableDefinition()

        ' The qualified names are built from string literals, so renaming or moving
        ' SuppliersTable or SuppliersRecord does not update them.
        Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName( _
 "ValraNix.Business", "ValraNix.Business.SuppliersTable")

        ' Initialize columns

        def.InitializeTableDefinition(Me.TableDefinition)

        Me.ConnectionName = def.GetConnectionName()

        Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName( _
 "ValraNix.Business", "ValraNix.Business.SuppliersRecord")

        Me.ApplicationName = "ValraNix"
        Me.DataAdapter = New ValraNix.Data.SuppliersSqlTable()
        ' The adapter gets the same connection name read from the definition above, and its
        ' metadata is then copied into the table definition. The cast throws
        ' InvalidCastException if the adapter is not a MicrosoftDynamicSQLAdapter.
        CType(Me.DataAdapter, SqlProvider.MicrosoftDynamicSQLAdapter).ConnectionName = Me.ConnectionName
        Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData

        ' These properties index ColumnList by position, so they work only after
        ' InitializeTableDefinition has filled the list.
        Me.SupplierIDColumn.CodeName = "SupplierID"
        Me.CompanyNameColumn.CodeName = "CompanyName"
        Me.ContactNameColumn.CodeName = "ContactName"
        Me.ContactTitleColumn.CodeName = "ContactTitle"
        Me.AddressColumn.CodeName = "Address"
        Me.CityColumn.CodeName = "City"
        Me.RegionColumn.CodeName = "Region"
        Me.PostalCodeColumn.CodeName = "PostalCode"
        Me.CountryColumn.CodeName = "Country"
        Me.PhoneColumn.CodeName = "Phone"
        Me.FaxColumn.CodeName = "Fax"
        Me.HomePageColumn.CodeName = "HomePage"

    End Sub


    '	Columns
    '-------------------------------------------------------

    ' Property for accessing the column definition object
    Public ReadOnly Property SupplierIDColumn() As NumberColumn
        Get
            ' Positions 0 to 11 must match the column order in the XML definition. A reordered
            ' definition returns the wrong column or throws InvalidCastException on the cast.
            Return CType(Me.TableDefinition.ColumnList(0), NumberColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property SupplierID() As NumberColumn
        Get
            ' Shared shortcuts read through the singleton, so the first use constructs and
            ' initializes SuppliersTable.
            Return SuppliersTable.Instance.SupplierIDColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property CompanyNameColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(1), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property CompanyName() As StringColumn
        Get
            Return SuppliersTable.Instance.CompanyNameColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property ContactNameColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(2), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property ContactName() As StringColumn
        Get
            Return SuppliersTable.Instance.ContactNameColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property ContactTitleColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(3), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property ContactTitle() As StringColumn
        Get
            Return SuppliersTable.Instance.ContactTitleColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property AddressColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(4), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property Address() As StringColumn
        Get
            Return SuppliersTable.Instance.AddressColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property CityColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(5), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property City() As StringColumn
        Get
            Return SuppliersTable.Instance.CityColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property RegionColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(6), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property Region() As StringColumn
        Get
            Return SuppliersTable.Instance.RegionColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property PostalCodeColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(7), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property PostalCode() As StringColumn
        Get
            Return SuppliersTable.Instance.PostalCodeColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property CountryColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(8), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property Country() As StringColumn
        Get
            Return SuppliersTable.Instance.CountryColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property PhoneColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(9), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property Phone() As StringColumn
        Get
            Return SuppliersTable.Instance.PhoneColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property FaxColumn() As StringColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(10), StringColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property Fax() As StringColumn
        Get
            Return SuppliersTable.Instance.FaxColumn
        End Get
    End Property
    ' Property for accessing the column definition object
    Public ReadOnly Property HomePageColumn() As ClobColumn
        Get
            ' HomePage is the one large-text column, typed as ClobColumn rather than
            ' StringColumn.
            Return CType(Me.TableDefinition.ColumnList(11), ClobColumn)
        End Get
    End Property

    ' Shortcut property (alternate name) for accessing the column definition object
    Public Shared ReadOnly Property HomePage() As ClobColumn
        Get
            Return SuppliersTable.Instance.HomePageColumn
        End Get
    End Property


    '	Shared convenience methods
    '-------------------------------------------------------

    ' Retrieves a list of records from the database based 
    ' on their WHERE clause.
    Public Shared Function GetRecords(ByVal where As String) As SuppliersRecord()
        ' Defaults to the first page and the largest batch the base table allows.
        Return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    End Function

    ' Retrieves a list of records from the database based 
    ' on their WHERE clause.
    Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As SuppliersRecord()
        Return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    End Function

    ' Retrieves a list of records from the database based on their WHERE clause, order by and limit clauses
    Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As SuppliersRecord()
        Dim recList As ArrayList
        Dim filter As SqlFilter = Nothing
        ' Nothing, empty or whitespace-only text gives no filter at all rather than an empty
        ' SqlFilter.
        If Not where Is Nothing AndAlso where.Trim() <> "" Then
            filter = New SqlFilter(where)
        End If

        recList = SuppliersTable.Instance.GetRecordList(filter, orderBy, pageIndex, pageSize)

        ' Copies the list into a typed array; an element of any other type would throw
        ' InvalidCastException.
        Return CType(recList.ToArray(GetType(SuppliersRecord)), SuppliersRecord())
    End Function

    ' Retrieves a list of records from the database based on their WHERE clause, order by and limit clauses
    Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As SuppliersRecord()

        ' Unlike the string overloads, a Nothing where raises NullReferenceException here,
        ' because GetFilter is called on it directly.
        Dim recList As ArrayList = SuppliersTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(SuppliersRecord)), SuppliersRecord())

    End Function

    ' Retrieves the record count based on the where clause
    Public Shared Function GetRecordCount(ByVal where As String) As Integer
        Dim filter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso where.Trim() <> "" Then
            filter = New SqlFilter(where)
        End If
        ' The count is narrowed to Integer before it is returned.
        Return CType(SuppliersTable.Instance.GetRecordListCount(filter, Nothing), Integer)
    End Function
    ' Retrieves the record count based on the where clause
    Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
        Return CType(SuppliersTable.Instance.GetRecordListCount(where.GetFilter(), Nothing), Integer)
    End Function

    ' Retrieves the first record that matches the where clause
    Public Shared Function GetRecord(ByVal where As String) As SuppliersRecord
        ' A typed local selects the (String, OrderBy) overload; a bare Nothing could also bind
        ' to GetRecord(String, Boolean).
        Dim orderBy As OrderBy = Nothing
        Return SuppliersTable.GetRecord(where, orderBy)
    End Function

    ' Retrieves the first record that matches the where clause in the given order
    Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As SuppliersRecord
        Dim list As ArrayList
        Dim result As SuppliersRecord
        Dim filter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso where.Trim() <> "" Then
            filter = New SqlFilter(where)
        End If

        ' Only the first page of the smallest batch is fetched. Without an orderBy, which
        ' matching row comes first is up to the database.
        list = SuppliersTable.Instance.GetRecordList(filter, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)

        result = Nothing
        ' No match returns Nothing rather than throwing.
        If list.Count > 0 Then
            result = CType(list(0), SuppliersRecord)
        End If

        Return result
    End Function

    Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
        Dim sqlBuilder As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
        sqlBuilder.AddColumn(col)
        ' maxItems caps how many values come back, always taken from the first page.
        GetValues = SuppliersTable.Instance.GetColumnValues(sqlBuilder, where.GetFilter(), orderBy, BaseTable.MIN_PAGE_NUMBER, maxItems)
    End Function

    ' Retrieves a DataTable of SuppliersRecord objects based on the specified where clause
    Public Shared Function GetDataTable(ByVal where As String) As DataTable
        ' Goes through GetRecords, so at most MAX_BATCH_SIZE records from the first page end
        ' up in the table.
        Dim recs As SuppliersRecord() = SuppliersTable.GetRecords(where)
        Return SuppliersTable.Instance.CreateDataTable(recs, Nothing)
    End Function

    ' Retrieves a DataTable of SuppliersRecord objects based on the specified where clause and  order by clause
    Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
        Dim recs As SuppliersRecord() = SuppliersTable.GetRecords(where, orderBy)
        Return SuppliersTable.Instance.CreateDataTable(recs, Nothing)

    End Function

    ' Retrieves a DataTable of SuppliersRecord objects based on the specified where clause and  order by clause
    Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
        Dim recs As SuppliersRecord() = GetRecords(where, orderBy, pageIndex, pageSize)
        Return SuppliersTable.Instance.CreateDataTable(recs, Nothing)
    End Function

    Public Shared Sub DeleteRecords(ByVal where As String)
        ' In VB, comparing a String to Nothing is also True for an empty string. A blank
        ' condition returns without deleting anything, so DeleteRecordList never receives an
        ' empty filter.
        If where = Nothing OrElse where.Trim() = "" Then
            Return

        End If
        Dim filter As SqlFilter = New SqlFilter(where)
        SuppliersTable.Instance.DeleteRecordList(filter)
    End Sub

    Public Shared Function Export(ByVal where As String) As String
        Dim filter As SqlFilter = Nothing
        ' A blank where exports with no filter, unlike DeleteRecords, which does nothing in
        ' that case.
        If Not where Is Nothing AndAlso where.Trim() <> "" Then
            filter = New SqlFilter(where)
        End If

        Export = SuppliersTable.Instance.ExportRecordData(filter)
    End Function

    Public Shared Function Export(ByVal where As WhereClause) As String
        Dim filter As BaseFilter = Nothing

        ' This overload accepts Nothing and then passes no filter.
        If Not where Is Nothing Then
            filter = where.GetFilter()
        End If

        Export = SuppliersTable.Instance.ExportRecordData(filter)
    End Function

    Public Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Dim sqlBuilder As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
        ' The sum comes back as a string from GetColumnStatistics, with pageIndex and pageSize
        ' passed through unchanged.
        sqlBuilder.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
        GetSum = SuppliersTable.Instance.GetColumnStatistics(sqlBuilder, where.GetFilter(), orderBy, pageIndex, pageSize)
    End Function

    Public Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Dim sqlBuilder As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
        sqlBuilder.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
        GetCount = SuppliersTable.Instance.GetColumnStatistics(sqlBuilder, where.GetFilter(), orderBy, pageIndex, pageSize)
    End Function


    '	Convenience methods to get/set values of fields
    '      and to navigate relationships
    '-------------------------------------------------------
    Public Shared Function GetColumns() As BaseColumn()
        Dim columns() As BaseColumn
        columns = SuppliersTable.Instance.TableDefinition.Columns
        Return columns
    End Function
    ' Retrieves the column definitions for the table.
    Public Shared Function GetColumnList() As ColumnList
        Return SuppliersTable.Instance.TableDefinition.ColumnList
    End Function
    Public Shared Function CreateNewRecord() As IRecord
        Return SuppliersTable.Instance.CreateRecord()
    End Function
    Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
        Return SuppliersTable.Instance.CreateRecord(tempId)
    End Function

    Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean

        Dim result As Boolean
        Dim column As BaseColumn = GetColumn(columnName)

        ' An unknown column name counts as read-only, so a name that cannot be found is never
        ' treated as writable.
        result = (IsNothing(column) OrElse column.IsValuesReadOnly)
        Return result

    End Function
    Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn

        Return SuppliersTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)

    End Function

    ' Retrieves a record given it's id.
    Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As SuppliersRecord
        Return CType(SuppliersTable.Instance.GetRecordData(id, bMutable), SuppliersRecord)
    End Function

    ' Retrieves a record given it's id.
    Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As SuppliersRecord
        Return CType(SuppliersTable.Instance.GetRecordData(id, bMutable), SuppliersRecord)
    End Function

    ''' <summary>
    ''' This is an instance method, unlike the shared helpers, so it is called on
    ''' SuppliersTable.Instance. SupplierID is not set here, and every value, including
    ''' HomePage, is written through SetString.
    ''' </summary>
    Public Function NewRecord(ByVal CompanyNameValue As String, ByVal ContactNameValue As String, ByVal ContactTitleValue As String, ByVal AddressValue As String, ByVal CityValue As String, ByVal RegionValue As String, ByVal PostalCodeValue As String, ByVal CountryValue As String, ByVal PhoneValue As String, ByVal FaxValue As String, ByVal HomePageValue As String) As KeyValue

        Dim rec As IPrimaryKeyRecord = CType(Me.CreateRecord(), IPrimaryKeyRecord)
        rec.SetString(CompanyNameValue, CompanyNameColumn)
        rec.SetString(ContactNameValue, ContactNameColumn)
        rec.SetString(ContactTitleValue, ContactTitleColumn)
        rec.SetString(AddressValue, AddressColumn)
        rec.SetString(CityValue, CityColumn)
        rec.SetString(RegionValue, RegionColumn)
        rec.SetString(PostalCodeValue, PostalCodeColumn)
        rec.SetString(CountryValue, CountryColumn)
        rec.SetString(PhoneValue, PhoneColumn)
        rec.SetString(FaxValue, FaxColumn)
        rec.SetString(HomePageValue, HomePageColumn)
        rec.Create()
        ' The key is taken only after Create returns. If Create throws, no key is returned.
        NewRecord = rec.GetID()
    End Function

    Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
        SuppliersTable.Instance.DeleteOneRecord(kv)
    End Sub

    Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
        ' A database error is passed on. Any other exception from GetRecord yields False.
        DoesRecordExist = True
        Try
            GetRecord(kv, False)
        Catch ex As System.Data.Common.DbException
            Throw
        Catch ex As Exception
            DoesRecordExist = False
        End Try
    End Function

    Public Shared Function GetPrimaryKeyColumns() As ColumnList

        ' Returns Nothing when the table definition has no primary key.
        If Not IsNothing(SuppliersTable.Instance.TableDefinition.PrimaryKey) Then
            Return CType(SuppliersTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Turns a key into a KeyValue. For a composite key, an array maps element i to the i-th
    ''' key column: {"10", "3"} gives the first column "10" and the second "3". Any other key is
    ''' parsed from its string form. Without a primary key the result is Nothing.
    ''' </summary>
    Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue

        Dim retValue As KeyValue = Nothing
        If Not IsNothing(SuppliersTable.Instance.TableDefinition.PrimaryKey) Then
            Dim isCompositeKey As Boolean = False
            isCompositeKey = CType(SuppliersTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey
            ' A composite key passed as a single non-array value falls through to ParseValue.
            ' A Nothing key with a composite key throws NullReferenceException on GetType.
            If (isCompositeKey AndAlso key.GetType().IsArray) Then
                retValue = New KeyValue()
                Dim rawValue As String = ""
                Dim arr As System.Array = CType(key, Array)
                If Not IsNothing(arr) Then
                    Dim len As Integer = arr.Length
                    Dim columns As ColumnList = CType(SuppliersTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
                    Dim colCount As Integer = 0
                    Dim col As BaseColumn
                    Dim tempVal As String
                    For Each col In columns
                        ' The array needs at least one element per key column, or GetValue
                        ' throws IndexOutOfRangeException. Extra elements are ignored.
                        tempVal = CStr(arr.GetValue(colCount))
                        ' Query-based tables name key elements by UniqueName, all others by
                        ' InternalName.
                        If SuppliersTable.Instance.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.SqlQuery Then
                            retValue.AddElement(col.UniqueName, tempVal)
                        Else
                            retValue.AddElement(col.InternalName, tempVal)
                        End If
                        colCount = colCount + 1
                    Next col

                End If

            Else
                retValue = SuppliersTable.Instance.TableDefinition.PrimaryKey.ParseValue(CStr(key))
            End If

        End If
        Return retValue

    End Function


End Class

#End Region
