' Gives typed access to a customers table with twelve columns. The constructor builds the table's
' definition, connection and SQL adapter from an XML description, then names each column. Column
' properties reach those columns by fixed position, and the shared versions go through the
' CustomersTable.Instance singleton. The shared find, count, delete, export and statistics methods
' turn a string or WhereClause filter into a filter object and pass it to the singleton's
' inherited list, count, delete, export or statistics call. Where the result is a list, they cast
' it back to CustomersRecord. The key helpers build KeyValue objects from a single key string or
' from an array holding one part per key column.
Imports System.Data
Imports System.Reflection
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports System.Collections

Imports ValraNix.Data

''' <summary>
''' The generated superclass for the <see cref="CustomersTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="CustomersTable"></see> class.
''' </remarks>
''' <seealso cref="CustomersTable"></seealso>

<Serializable()> _
Public Class BaseCustomersTable
	Inherits PrimaryKeyTable

	''' <summary>
	''' Field initializers run before the constructor body, so this string is already loaded when
	''' the constructor calls Initialize.
	''' </summary>
	Private ReadOnly TableDefinitionString As String = CustomersDefinition.GetXMLString()

#Region "Constructor"

	''' <summary>
	''' Initialize is Overridable and is called here, so an override in a subclass runs before that
	''' subclass's own field initializers and constructor body.
	''' </summary>
	Protected Sub New()
		Initialize()
	End Sub

    Protected Overridable Sub Initialize()
        
		' The parsed XML is used only inside this method: it fills the new TableDefinition and
		' supplies the connection name.
		Dim tableDef As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)

		' The TableDefinition must exist before InitializeTableDefinition fills it. The column
		' properties used further down index its ColumnList, so they only work after that call.
		Me.TableDefinition = New TableDefinition
		Me.TableDefinition.TableClassName = _
            [Assembly].CreateQualifiedName("ValraNix.Business", "ValraNix.Business.CustomersTable")

		tableDef.InitializeTableDefinition(Me.TableDefinition)

        Me.ConnectionName = tableDef.GetConnectionName()
        Me.RecordClassName = [Assembly].CreateQualifiedName("ValraNix.Business", "ValraNix.Business.CustomersRecord")
		Me.ApplicationName = "ValraNix"

		Me.DataAdapter = New CustomersSqlTable
        ' The adapter gets the connection name read from the XML definition. The cast throws
        ' InvalidCastException if CustomersSqlTable does not derive from
        ' MicrosoftDynamicSQLAdapter.
        CType(Me.DataAdapter, MicrosoftDynamicSQLAdapter).ConnectionName = Me.ConnectionName
        ' The adapter metadata is copied into the table definition only after the adapter exists.
        Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData

		' Each line goes through a positional column property, so the names stay right only while
		' the XML column order matches indexes 0 to 11.
		Me.CustomerIDColumn.CodeName = "CustomerID"
		Me.CompanyNameColumn.CodeName = "CompanyName"
		Me.ContactNameColumn.CodeName = "ContactName"
		Me.EmailAddressColumn.CodeName = "EmailAddress"
		Me.ContactTitleColumn.CodeName = "ContactTitle"
		Me.AddressColumn.CodeName = "Address"
		Me.CityColumn.CodeName = "City"
		Me.RegionColumn.CodeName = "Region"
		Me.PostalCodeColumn.CodeName = "PostalCode"
		Me.CountryColumn.CodeName = "Country"
		Me.PhoneColumn.CodeName = "Phone"
		Me.FaxColumn.CodeName = "Fax"
        
	End Sub

#End Region

#Region "Shared convenience methods for Column objects"

	''' <summary>
	''' The instance property returns the column at a fixed index in the definition's ColumnList.
	''' Reordering the columns in the XML definition would silently return the wrong column here and
	''' in every sibling property.
	''' </summary>
	Public ReadOnly Property CustomerIDColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(0)
		End Get
	End Property

	''' <summary>
	''' The shared form reads the same column from the singleton, so callers can build filters
	''' without holding a table object.
	''' </summary>
	Public Shared ReadOnly Property CustomerID() As StringColumn
		Get
			return CustomersTable.Instance.CustomerIDColumn
		End Get
    End Property

	Public ReadOnly Property CompanyNameColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(1)
		End Get
	End Property

	Public Shared ReadOnly Property CompanyName() As StringColumn
		Get
			return CustomersTable.Instance.CompanyNameColumn
		End Get
    End Property

	Public ReadOnly Property ContactNameColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(2)
		End Get
	End Property

	Public Shared ReadOnly Property ContactName() As StringColumn
		Get
			return CustomersTable.Instance.ContactNameColumn
		End Get
    End Property

	''' <summary>
	''' Index 3 is read as an EmailColumn rather than a StringColumn, so the definition must create
	''' that column type at this position.
	''' </summary>
	Public ReadOnly Property EmailAddressColumn() As EmailColumn
		Get
			Return Me.TableDefinition.ColumnList(3)
		End Get
	End Property

	Public Shared ReadOnly Property EmailAddress() As EmailColumn
		Get
			return CustomersTable.Instance.EmailAddressColumn
		End Get
    End Property

	Public ReadOnly Property ContactTitleColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(4)
		End Get
	End Property

	Public Shared ReadOnly Property ContactTitle() As StringColumn
		Get
			return CustomersTable.Instance.ContactTitleColumn
		End Get
    End Property

	Public ReadOnly Property AddressColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(5)
		End Get
	End Property

	Public Shared ReadOnly Property Address() As StringColumn
		Get
			return CustomersTable.Instance.AddressColumn
		End Get
    End Property

	Public ReadOnly Property CityColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(6)
		End Get
	End Property

	Public Shared ReadOnly Property City() As StringColumn
		Get
			return CustomersTable.Instance.CityColumn
		End Get
    End Property

	Public ReadOnly Property RegionColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(7)
		End Get
	End Property

	Public Shared ReadOnly Property Region() As StringColumn
		Get
			return CustomersTable.Instance.RegionColumn
		End Get
    End Property

	Public ReadOnly Property PostalCodeColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(8)
		End Get
	End Property

	Public Shared ReadOnly Property PostalCode() As StringColumn
		Get
			return CustomersTable.Instance.PostalCodeColumn
		End Get
    End Property

	Public ReadOnly Property CountryColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(9)
		End Get
	End Property

	Public Shared ReadOnly Property Country() As StringColumn
		Get
			return CustomersTable.Instance.CountryColumn
		End Get
    End Property

	Public ReadOnly Property PhoneColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(10)
		End Get
	End Property

	Public Shared ReadOnly Property Phone() As StringColumn
		Get
			return CustomersTable.Instance.PhoneColumn
		End Get
    End Property

	Public ReadOnly Property FaxColumn() As StringColumn
		Get
			Return Me.TableDefinition.ColumnList(11)
		End Get
	End Property

	Public Shared ReadOnly Property Fax() As StringColumn
		Get
			return CustomersTable.Instance.FaxColumn
		End Get
    End Property

#End Region

#Region "Shared Find methods"

	Public Shared Function GetRecords(ByVal where As String) As CustomersRecord()
		' A blank filter and no ordering are passed on. Paging runs from MIN_PAGE_NUMBER with
		' MAX_BATCH_SIZE rows.
		Return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
	End Function

	Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As CustomersRecord()
		Return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
	End Function

	Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As CustomersRecord()

		Dim filter As SqlFilter = Nothing
		' A null, empty or whitespace-only where leaves the filter as Nothing, so the query runs
		' unfiltered.
		If Not where Is Nothing AndAlso where.Trim <> "" Then
			filter = New SqlFilter(where)
		End If

		Dim recList As ArrayList = CustomersTable.Instance.GetRecordList(filter, orderBy, pageIndex, pageSize)
		' ToArray with an element type gives a typed array. A list element that is not a
		' CustomersRecord makes this call throw.
		Return CType(recList.ToArray(GetType(CustomersRecord)), CustomersRecord())
	End Function


	Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As CustomersRecord()

		' Unlike the string overloads, a null WhereClause is not turned into "no filter" here:
		' GetFilter is called on it directly.
		Dim recList As ArrayList = CustomersTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
		Return CType(recList.ToArray(GetType(CustomersRecord)), CustomersRecord())
	End Function

	Public Shared Function GetRecordCount(ByVal where As String) As Integer
		Dim filter As SqlFilter = Nothing
		If Not where Is Nothing AndAlso where.Trim <> "" Then
			filter = New SqlFilter(where)
		End If

		' Same blank-filter rule as GetRecords. No ordering is passed because only the count is
		' wanted.
		Return CType(CustomersTable.Instance.GetRecordListCount(filter, Nothing), Integer)
	End Function

	Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
		Return CType(CustomersTable.Instance.GetRecordListCount(where.GetFilter(), Nothing), Integer)
	End Function

	Public Shared Function GetRecord(ByVal where As String) As CustomersRecord
		Dim orderBy As OrderBy = Nothing
		' The local variable gives Nothing the OrderBy type, so the call resolves to the (String,
		' OrderBy) overload.
		Return GetRecord(where, orderBy)		
	End Function

	Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As CustomersRecord

		Dim filter As SqlFilter = Nothing
		If Not where Is Nothing AndAlso where.Trim <> "" Then
			filter = New SqlFilter(where)
		End If

		' Asks for one page of MIN_BATCH_SIZE rows at MIN_PAGE_NUMBER and keeps only the first
		' row. The orderBy argument decides which row that is when several match.
		Dim recList As ArrayList = CustomersTable.Instance.GetRecordList(filter, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)
		' The default return is Nothing, so a query with no rows yields Nothing instead of
		' throwing.
		GetRecord = Nothing
		If recList.Count > 0 Then
			Return CType(recList(0), CustomersRecord)
		End If
	End Function

	Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()

		' The selection holds only the one column passed in. The results come from the first page,
		' limited to maxItems values, and are returned as strings.
		Dim fieldList As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
		fieldList.AddColumn(col)

		Return CustomersTable.Instance.GetColumnValues(fieldList, where.GetFilter, orderBy, BaseTable.MIN_PAGE_NUMBER, maxItems)

	End Function

	Public Shared Function GetDataTable(ByVal where As String) As DataTable
		' The same where string and default paging as GetRecords are used, so the DataTable holds
		' up to MAX_BATCH_SIZE rows.
		Dim rec As CustomersRecord() = CustomersTable.GetRecords(where)
		Return CustomersTable.Instance.CreateDataTable(rec, Nothing)
	End Function

	Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
		Dim rec As CustomersRecord() = CustomersTable.GetRecords(where, orderBy)
		Return CustomersTable.Instance.CreateDataTable(rec, Nothing)
	End Function

	Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
		Dim rec As CustomersRecord() = CustomersTable.GetRecords(where, orderBy, pageIndex, pageSize)
		Return CustomersTable.Instance.CreateDataTable(rec, Nothing)
	End Function

	Public Shared Sub DeleteRecords(ByVal where As String)

		' In Visual Basic a string compared with Nothing equals the empty string, so this test
		' catches both null and "".
		If where = Nothing Then
			Exit Sub
		End If

		' A whitespace-only filter also exits. Unlike the find methods, a blank where here never
		' reaches DeleteRecordList as "no filter".
		If where.Trim = "" Then
			Exit Sub
		End If

		Dim filter As SqlFilter = New SqlFilter(where)
		CustomersTable.Instance.DeleteRecordList(filter)

	End Sub

	''' <summary>
	''' Same blank-filter rule as GetRecords: a null or blank where exports without a filter.
	''' </summary>
	Public Shared Function Export(ByVal where As String) As String

		Dim filter As SqlFilter = Nothing
		If Not where Is Nothing AndAlso where.Trim <> "" Then
			filter = New SqlFilter(where)
		End If

		Return CustomersTable.Instance.ExportRecordData(filter)
	End Function


	Public Shared Function Export(ByVal where As WhereClause) As String

		' A null WhereClause leaves the filter as Nothing, the same as a blank string in the other
		' overload.
		Dim filter As BaseFilter = Nothing
		If where IsNot Nothing Then
			filter = where.GetFilter
		End If

		Return CustomersTable.Instance.ExportRecordData(filter)
	End Function


	Public Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

		Dim fieldList As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
		' The column is wrapped in a Sum operation. The total is computed over the filtered,
		' ordered page and returned as a string.
		fieldList.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)

		Return CustomersTable.Instance.GetColumnStatistics(fieldList, where.GetFilter, orderBy, pageIndex, pageSize)

	End Function

	Public Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

		Dim fieldList As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
		' Same as GetSum, but with a Count operation on the column.
		fieldList.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)

		Return CustomersTable.Instance.GetColumnStatistics(fieldList, where.GetFilter, orderBy, pageIndex, pageSize)

	End Function

#End Region

#Region "Convenience methods to get/set the values of fields available in this table."

	Public Shared Function GetColumns() as BaseColumn()
		 Return CustomersTable.Instance.TableDefinition.Columns
	End Function

	Public Shared Function GetColumnList() As ColumnList
		 Return CustomersTable.Instance.TableDefinition.ColumnList
	End Function

	Public Shared Function CreateNewRecord() As IRecord
		 Return CustomersTable.Instance.CreateRecord()
	End Function

	Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
		Return CustomersTable.Instance.CreateRecord(tempId)
 	End Function

 	''' <summary>
 	''' An unknown column name counts as read-only, because a Nothing lookup short-circuits to True.
 	''' </summary>
 	Public Shared Function isReadOnlyColumn(byVal columnName As String) As Boolean
 		 Dim col As BaseColumn = GetColumn(columnName)
 		 Return IsNothing(col) OrElse col.IsValuesReadOnly
 	End Function

 	Public Shared Function GetColumn(byVal uniqueColumnName As String) As BaseColumn
		 ' The lookup matches the column's unique name, not its code name or internal name.
		 Return CustomersTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
 	End Function



	''' <summary>
	''' The key string and the bMutable flag go straight to GetRecordData, and its result is cast to
	''' CustomersRecord.
	''' </summary>
	Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As CustomersRecord
		Return CType(CustomersTable.Instance.GetRecordData(id, bMutable), CustomersRecord)
	End Function

	Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As CustomersRecord
		return CType(CustomersTable.Instance.GetRecordData(id, bMutable), CustomersRecord)
	End Function

	''' <summary>
	''' Each value is bound through its column object rather than by argument position, and all
	''' twelve go through SetString. After Create, the new record's key comes from GetID.
	''' </summary>
	Public Function NewRecord(ByVal CustomerIDValue As String, ByVal CompanyNameValue As String, ByVal ContactNameValue As String, ByVal EmailAddressValue As String, ByVal ContactTitleValue As String, ByVal AddressValue As String, ByVal CityValue As String, ByVal RegionValue As String, ByVal PostalCodeValue As String, ByVal CountryValue As String, ByVal PhoneValue As String, ByVal FaxValue As String) As KeyValue
		Dim rec As IPrimaryKeyRecord = CType(Me.CreateRecord, IPrimaryKeyRecord)

		rec.SetString(CustomerIDValue, CustomerIDColumn)
		rec.SetString(CompanyNameValue, CompanyNameColumn)
		rec.SetString(ContactNameValue, ContactNameColumn)
		rec.SetString(EmailAddressValue, EmailAddressColumn)
		rec.SetString(ContactTitleValue, ContactTitleColumn)
		rec.SetString(AddressValue, AddressColumn)
		rec.SetString(CityValue, CityColumn)
		rec.SetString(RegionValue, RegionColumn)
		rec.SetString(PostalCodeValue, PostalCodeColumn)
		rec.SetString(CountryValue, CountryColumn)
		rec.SetString(PhoneValue, PhoneColumn)
		rec.SetString(FaxValue, FaxColumn)
		rec.Create()
		Return rec.GetID()
	End Function

	''' <summary>
	''' The key goes straight to the singleton's DeleteOneRecord.
	''' </summary>
	Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
		CustomersTable.Instance.DeleteOneRecord(kv)
	End Sub

	''' <summary>
	''' A database error is passed on. Any other exception from the lookup gives False.
	''' </summary>
	Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
		' The result starts as True and the fetched record is never looked at. Only whether the
		' lookup throws decides the answer.
		DoesRecordExist = True
		Try
			' Passing False for bMutable asks GetRecordData for the record with that flag off.
			GetRecord(kv, false)
		Catch ex As System.Data.Common.DbException
			Throw
		Catch ex As Exception
			DoesRecordExist = False
		End Try
	End Function


    Public Shared Function GetPrimaryKeyColumns() As ColumnList
        ' Returns Nothing when the table definition has no primary key.
        If Not IsNothing(CustomersTable.Instance.TableDefinition.PrimaryKey) Then
            Return CustomersTable.Instance.TableDefinition.PrimaryKey.Columns
        End If
        Return Nothing
    End Function

    Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
        ' The result stays Nothing when the table has no primary key.
        Dim kv As KeyValue = Nothing
        If Not IsNothing(CustomersTable.Instance.TableDefinition.PrimaryKey) Then
            Dim isCompound As Boolean = False
            isCompound = CustomersTable.Instance.TableDefinition.PrimaryKey.IsCompositeKey
            ' Only a composite key given as an array takes the per-column path. Any other key,
            ' including an array for a single-column key, is converted with CStr and parsed.
            If isCompound AndAlso key.GetType.IsArray Then
                kv = New KeyValue
                Dim keyValueDelimited As String = ""
                Dim keyArray As Array = CType(key, Array)
                If Not IsNothing(keyArray) Then
                    ' This length is not used. The loop runs once per key column, so the array
                    ' needs at least that many elements, or GetValue throws, and any extra
                    ' elements are ignored.
                    Dim keyArrayLength As Integer = keyArray.Length
                    Dim cols As ColumnList = CustomersTable.Instance.TableDefinition.PrimaryKey.Columns
                    Dim i As Integer = 0
                    For Each col As BaseColumn In cols
                        Dim keyPart As String = CStr(keyArray.GetValue(i))
                        ' Session tables key their elements by the column's unique name, other
                        ' tables by its internal name. For example, key columns A and B with the
                        ' array {"1","2"} add A="1" and then B="2", under the names this test
                        ' chooses.
                        If CustomersTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.Session Then
                            kv.AddElement(col.UniqueName, keyPart)
                        Else
                            kv.AddElement(col.InternalName, keyPart)
                        End If
                        i = i + 1
                    Next
                End If
            Else
                ' The whole key is turned into a string and handed to ParseValue to split into key
                ' parts.
                kv = CustomersTable.Instance.TableDefinition.PrimaryKey.ParseValue(CStr(key))
            End If
        End If
        Return kv
    End Function

#End Region

End Class
