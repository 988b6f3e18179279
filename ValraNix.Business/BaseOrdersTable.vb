#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic


Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports ValraNix.Data

#End Region

#Region "Styles File"

#End Region

#Region "Object Description"

' Version: 1.0

' This is a strongly typed base class for the table Orders provides access to the table data and a schema of the table.
' Create an instances of this class to make an field mapping list
' and view the schema of the table.

#End Region

''' <summary>
''' This is the typed table base for Orders. The schema is built once from the XML definition,
''' and the shared members delegate to OrdersTable.Instance.
''' </summary>
<Serializable()> _
Public Class BaseOrdersTable
	Inherits PrimaryKeyTable

	#Region "Shared Schema Property"
	Private ReadOnly TableDefinitionString As String
	Protected Sub New()
		' The definition string is set before Initialize because Initialize deserializes it.
		' Initialize is Overridable and called from this constructor, so an override runs
		' before the derived class's own constructor body.
		Me.TableDefinitionString = OrdersDefinition.GetXMLString()
		Initialize()
	End Sub
	
	Protected Overridable Sub Initialize()
		' Deserialize the Table Definition XML document.
		Dim tableDefinitionHelper As New XmlTableDefinition(TableDefinitionString)
		Me.TableDefinition = New TableDefinition()
           Me.TableDefinition.TableClassName = _
               System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.OrdersTable")
		' This must run before the CodeName assignments below, because those read ColumnList
		' positions 0 to 17 through the column properties.
		tableDefinitionHelper.InitializeTableDefinition(Me.TableDefinition)
		
		Me.ConnectionName = tableDefinitionHelper.GetConnectionName()

           Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.OrdersRecord")
		
		Me.ApplicationName = "ValraNix"
		Me.DataAdapter = New OrdersSqlTable()
		' The adapter must derive from MicrosoftDynamicSQLAdapter, or this DirectCast throws
		' InvalidCastException.
		DirectCast(Me.DataAdapter, SqlProvider.MicrosoftDynamicSQLAdapter).ConnectionName = Me.ConnectionName
		Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
		
		OrderIDColumn.CodeName = "OrderID"
	
		CustomerIDColumn.CodeName = "CustomerID"
	
		EmployeeIDColumn.CodeName = "EmployeeID"
	
		OrderDateColumn.CodeName = "OrderDate"
	
		RequiredDateColumn.CodeName = "RequiredDate"
	
		ShippedDateColumn.CodeName = "ShippedDate"
	
		ShipViaColumn.CodeName = "ShipVia"
	
		FreightColumn.CodeName = "Freight"
	
		ShipNameColumn.CodeName = "ShipName"
	
		ShipAddressColumn.CodeName = "ShipAddress"
	
		ShipCityColumn.CodeName = "ShipCity"
	
		ShipRegionColumn.CodeName = "ShipRegion"
	
		ShipPostalCodeColumn.CodeName = "ShipPostalCode"
	
		ShipCountryColumn.CodeName = "ShipCountry"
	
		CreatedByColumn.CodeName = "CreatedBy"
	
		CreatedOnColumn.CodeName = "CreatedOn"
	
		UpdatedByColumn.CodeName = "UpdatedBy"
	
		UpdatedOnColumn.CodeName = "UpdatedOn"
	
	End Sub
	
	#End Region

	#Region "Column Schema"

	
	
	Public ReadOnly Property OrderIDColumn() As NumberColumn
		Get
			' Each column property reads a fixed position in ColumnList, which follows the
			' order of the XML definition. Reordering the columns there changes which column
			' each property returns. A type mismatch makes the CType throw
			' InvalidCastException.
			Return CType(Me.TableDefinition.ColumnList(0),  NumberColumn)
		End Get
	End Property

	''' <summary>
	''' The shared column accessors all go through the single OrdersTable.Instance.
	''' </summary>
	Public Shared ReadOnly Property OrderID() As NumberColumn
		Get
			Return OrdersTable.Instance.OrderIDColumn
		End Get
	End Property

	
	Public ReadOnly Property CustomerIDColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(1),  StringColumn)
		End Get
	End Property

	Public Shared ReadOnly Property CustomerID() As StringColumn
		Get
			Return OrdersTable.Instance.CustomerIDColumn
		End Get
	End Property

	
	
	Public ReadOnly Property EmployeeIDColumn() As NumberColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(2),  NumberColumn)
		End Get
	End Property

	Public Shared ReadOnly Property EmployeeID() As NumberColumn
		Get
			Return OrdersTable.Instance.EmployeeIDColumn
		End Get
	End Property

	
	
	Public ReadOnly Property OrderDateColumn() As DateColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(3),  DateColumn)
		End Get
	End Property

	Public Shared ReadOnly Property OrderDate() As DateColumn
		Get
			Return OrdersTable.Instance.OrderDateColumn
		End Get
	End Property

	
	
	Public ReadOnly Property RequiredDateColumn() As DateColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(4),  DateColumn)
		End Get
	End Property

	Public Shared ReadOnly Property RequiredDate() As DateColumn
		Get
			Return OrdersTable.Instance.RequiredDateColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShippedDateColumn() As DateColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(5),  DateColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShippedDate() As DateColumn
		Get
			Return OrdersTable.Instance.ShippedDateColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShipViaColumn() As NumberColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(6),  NumberColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShipVia() As NumberColumn
		Get
			Return OrdersTable.Instance.ShipViaColumn
		End Get
	End Property

	
	
	Public ReadOnly Property FreightColumn() As CurrencyColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(7),  CurrencyColumn)
		End Get
	End Property

	Public Shared ReadOnly Property Freight() As CurrencyColumn
		Get
			Return OrdersTable.Instance.FreightColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShipNameColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(8),  StringColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShipName() As StringColumn
		Get
			Return OrdersTable.Instance.ShipNameColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShipAddressColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(9),  StringColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShipAddress() As StringColumn
		Get
			Return OrdersTable.Instance.ShipAddressColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShipCityColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(10),  StringColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShipCity() As StringColumn
		Get
			Return OrdersTable.Instance.ShipCityColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShipRegionColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(11),  StringColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShipRegion() As StringColumn
		Get
			Return OrdersTable.Instance.ShipRegionColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShipPostalCodeColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(12),  StringColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShipPostalCode() As StringColumn
		Get
			Return OrdersTable.Instance.ShipPostalCodeColumn
		End Get
	End Property

	
	
	Public ReadOnly Property ShipCountryColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(13),  StringColumn)
		End Get
	End Property

	Public Shared ReadOnly Property ShipCountry() As StringColumn
		Get
			Return OrdersTable.Instance.ShipCountryColumn
		End Get
	End Property

	
	
	Public ReadOnly Property CreatedByColumn() As NumberColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(14),  NumberColumn)
		End Get
	End Property

	Public Shared ReadOnly Property CreatedBy() As NumberColumn
		Get
			Return OrdersTable.Instance.CreatedByColumn
		End Get
	End Property

	Public ReadOnly Property CreatedOnColumn() As DateColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(15),  DateColumn)
		End Get
	End Property

	Public Shared ReadOnly Property CreatedOn() As DateColumn
		Get
			Return OrdersTable.Instance.CreatedOnColumn
		End Get
	End Property

	
	
	Public ReadOnly Property UpdatedByColumn() As NumberColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(16),  NumberColumn)
		End Get
	End Property

	Public Shared ReadOnly Property UpdatedBy() As NumberColumn
		Get
			Return OrdersTable.Instance.UpdatedByColumn
		End Get
	End Property

	Public ReadOnly Property UpdatedOnColumn() As DateColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(17),  DateColumn)
		End Get
	End Property

	Public Shared ReadOnly Property UpdatedOn() As DateColumn
		Get
			Return OrdersTable.Instance.UpdatedOnColumn
		End Get
	End Property


	#End Region
	
	#Region "Shared Get Methods"
	
	''' <summary>
	''' Return a strongly typed array of OrdersRecord objects for all records
	''' that satisfy the conditions specified.
	''' </summary>
	Public Shared Function GetRecords(where As String) As OrdersRecord()
		' Defaults to the first page with MAX_BATCH_SIZE rows.
		Return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
	End Function

	''' <summary>
	''' Return a strongly typed array of OrdersRecord objects for all records
	''' that satisfy the conditions specified and returns them in the order specified.
	''' </summary>
	Public Shared Function GetRecords(where As String, orderBy As OrderBy) As OrdersRecord()
		Return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
	End Function

	''' <summary>
	''' Return a strongly typed array of OrdersRecord objects for all records
	''' that satisfy the conditions specified and returns them in the order specified.
	''' </summary>
	Public Shared Function GetRecords(where As String, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As OrdersRecord()
		Dim whereFilter As SqlFilter = Nothing
		' A null, empty or whitespace-only filter leaves whereFilter as Nothing, so every row
		' is read, limited only by the page arguments.
		If where IsNot Nothing AndAlso where.Trim() <> "" Then
			whereFilter = New SqlFilter(where)
		End If
	
		Dim list As ArrayList = OrdersTable.Instance.GetRecordList((CType(whereFilter,  BaseFilter)), orderBy, pageIndex, pageSize)
		' ToArray copies the list into a typed array. If nothing matches, the result is an
		' empty array, not Nothing.
		Return CType(list.ToArray(GetType(OrdersRecord)), OrdersRecord())
	End Function

	''' <summary>
	''' Return a strongly typed array of OrdersRecord objects for all records
	''' that satisfy the conditions specified and returns them in the order specified.
	''' </summary>
	Public Shared Function GetRecords(where As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As OrdersRecord()
		' A WhereClause is required here. Only Export(WhereClause) accepts Nothing.
		Dim list As ArrayList = OrdersTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
		Return CType(list.ToArray(GetType(OrdersRecord)), OrdersRecord())
	End Function

	''' <summary>
	''' Return the count for all records that satisfy the conditions specified.
	''' </summary>
	Public Shared Function GetRecordCount(where As String) As Integer
		Dim whereFilter As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim() <> "" Then
			whereFilter = New SqlFilter(where)
		End If
		' CInt throws OverflowException if the count exceeds Integer.MaxValue.
		Return CInt(OrdersTable.Instance.GetRecordListCount((CType(whereFilter,  BaseFilter)), Nothing))
	End Function

	''' <summary>
	''' Return the count for all records that satisfy the conditions specified.
	''' </summary>
	Public Shared Function GetRecordCount(where As WhereClause) As Integer
		Return CInt(OrdersTable.Instance.GetRecordListCount(where.GetFilter(), Nothing))
	End Function

	''' <summary>
	''' Creates a strongly typed OrdersRecord object for the record identified by
	''' the primary key value provided.
	''' </summary>
	Public Shared Overloads Function GetRecord(where As String) As OrdersRecord
		' The typed Nothing selects the GetRecord(String, OrderBy) overload instead of
		' GetRecord(String, Boolean).
		Dim orderBy As OrderBy = Nothing
		Return GetRecord(where, orderBy)
	End Function

	''' <summary>
	''' Creates a strongly typed OrdersRecord object for the record identified by
	''' the primary key value provided.
	''' </summary>
	Public Shared Overloads Function GetRecord(where As String, orderBy As OrderBy) As OrdersRecord
		Dim whereFilter As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim() <> "" Then
			whereFilter = New SqlFilter(where)
		End If
		' Only the first page of MIN_BATCH_SIZE rows is fetched. The result is the first row
		' in orderBy order, or Nothing when no row matches. A blank filter returns the first
		' row of the whole table.
		Dim recList As ArrayList = OrdersTable.Instance.GetRecordList((CType(whereFilter,  BaseFilter)), orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)
		Dim rec As OrdersRecord = Nothing
		If recList.Count > 0 Then rec = CType(recList(0), OrdersRecord)

		Return rec
	End Function
	
	''' <summary>
	''' Return a strongly typed array of String objects for the records
	'''	provided for the base of the member type.
	''' </summary>
	Public Overloads Shared Function GetValues(col As BaseColumn, where As WhereClause, orderBy As OrderBy, maxItems As Integer) As String()
		Dim csc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
		csc.AddColumn(col)
		' maxItems is used as the page size of the first page, so at most maxItems values come
		' back.
		Return OrdersTable.Instance.GetColumnValues(csc, where.GetFilter(), orderBy, BaseTable.MIN_PAGE_NUMBER, maxItems)
	End Function
	
	#End Region
	
	#Region "Get List Methods"

	''' <summary>
	''' Return a strongly typed list of OrdersRecord objects for all records  
	''' that satisfy the conditions specified.
	''' </summary>
	Public Overloads Shared Function GetDataTable(where As String) As DataTable
		Dim recArray() As OrdersRecord = GetRecords(where)
		' The whole result is loaded into OrdersRecord objects before the DataTable is built.
		Return OrdersTable.Instance.CreateDataTable(DirectCast(recArray, BaseRecord()), Nothing)
	End Function

	''' <summary>
	''' Return a strongly typed list of OrdersRecord objects for all records
	''' that satisfy the conditions specified and returns them in the order specified.
	''' </summary>
	Public Overloads Shared Function GetDataTable(where As String, orderBy As OrderBy) As DataTable
		Dim recArray() As OrdersRecord = GetRecords(where, orderBy)
		Return OrdersTable.Instance.CreateDataTable(DirectCast(recArray, BaseRecord()), Nothing)
	End Function

	''' <summary>
	''' Return a strongly typed list of OrdersRecord objects for all records
	''' that satisfy the conditions specified and returns them in the order specified.
	''' </summary>
	Public Overloads Shared Function GetDataTable(where As String, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As DataTable
		Dim recArray() As OrdersRecord = GetRecords(where, orderBy, pageIndex, pageSize)
		Return OrdersTable.Instance.CreateDataTable(DirectCast(recArray, BaseRecord()), Nothing)
	End Function

	#End Region


	#Region "Delete Records"

	''' <summary>
	''' Delete records from the Orders table that satisfy the conditions specified.
	''' </summary>
	Public Overloads Shared Sub DeleteRecords(where As String)
		' Nothing compares equal to "" for a String, so this returns on both null and empty.
		' Unlike the Get, Count and Export methods, where a blank filter means every row, a
		' blank filter here deletes nothing.
		If where = Nothing Then
			Return
		End If
		' A whitespace-only filter is also ignored. Only a non-blank string ever reaches
		' DeleteRecordList.
		If where.Trim() = "" Then
			Return
		End If
		
		Dim whereFilter As New SqlFilter(where)
		OrdersTable.Instance.DeleteRecordList((CType(whereFilter,  BaseFilter)))
	End Sub

	#End Region ' Delete Records

	#Region "Export methods"

	''' <summary>
	''' Returns the data the fits the given where clause as XML.
	''' </summary>
	Public Overloads Shared Function Export([where] As String) As String
		Dim whereFilter As SqlFilter = Nothing
		' A blank filter exports every row.
		If where IsNot Nothing AndAlso where.Trim() <> String.Empty Then
			whereFilter = New SqlFilter(where)
		End If
		Return OrdersTable.Instance.ExportRecordData(whereFilter)
	End Function

	''' <summary>
	''' Returns the data the fits the given where clause as XML.
	''' </summary>
	Public Overloads Shared Function Export([where] As WhereClause) As String
		Dim whereFilter As BaseFilter = Nothing
		If where IsNot Nothing Then
			whereFilter = where.GetFilter()
		End If
		Return OrdersTable.Instance.ExportRecordData(whereFilter)
	End Function

	#End Region ' Export Methods
		
	#Region "Get Statistics Methods"
	'Methods to access column statistics

	''' <summary>
	''' Returns a SUM for of an Columnn.
	''' </summary>
	Public Overloads Shared Function GetSum(col As BaseColumn, where As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As String
		Dim csc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		csc.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
		
		' pageIndex and pageSize pass through to the statistics query. The aggregate comes
		' back as a String.
		Return OrdersTable.Instance.GetColumnStatistics(csc, where.GetFilter(), orderBy, pageIndex, pageSize)
	End Function


	''' <summary>
	''' Returns a COUNT for of an Columnn.
	''' </summary>
	Public Overloads Shared Function GetCount(col As BaseColumn, where As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As String
		Dim csc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		csc.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
		
		Return OrdersTable.Instance.GetColumnStatistics(csc, where.GetFilter(), orderBy, pageIndex, pageSize)
	End Function


	#End Region
	
	#Region "Shared Column Access methods"

	''' <summary>
	''' Returns a reference to the array of columns in this table.
	''' </summary>
	Public Shared Function GetColumns() As BaseColumn()
		Return OrdersTable.Instance.TableDefinition.Columns
	End Function

	''' <summary>
	''' Returns a reference to the ColumnList collection that contains all the columns in this table.
	''' </summary>
	Public Shared Function GetColumnList() As ColumnList
		Return OrdersTable.Instance.TableDefinition.ColumnList
	End Function

	#End Region
	
	#Region "Public Static Member to create a record"

	''' <summary>
	''' Creates a new instance of a record object. This new record object is not
	''' stored (created) in the database until the record's Create() method is called.
	''' </summary>
	Public Shared Function CreateNewRecord() As IRecord
		Return OrdersTable.Instance.CreateRecord()
	End Function
	
	''' <summary>
	''' Creates a new instance of a record object that has created by has been registered under the tempId string given.
	''' Returns the same instance as long as the record has same tempId.
	''' This new record object is not stored (created) in the database until the record's Create() method is called.
	''' </summary>
	Public Shared Function CreateNewRecord(tempId As String) As IRecord
		Return OrdersTable.Instance.CreateRecord(tempId)
	End Function

	''' <summary>
	''' Returns true if the column name given is a valid column name  
	''' and it is a ReadOnly column
	''' </summary>
	Public Shared Function isReadOnlyColumn(columnName As String) As Boolean
		Dim bCol As BaseColumn = GetColumn(columnName)
		' An unknown column name is reported as read-only, so callers never treat an
		' unrecognised name as writable.
		If IsNothing(bCol) OrElse bCol.IsValuesReadOnly Then Return True
		Return False
	End Function       
	
	''' <summary>
	''' Returns the column object when given the column name of this table.
	''' </summary>
	Public Shared Function GetColumn(uniqueColumnName As String) As BaseColumn
		Return OrdersTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
	End Function

	#End Region
	
	#Region "GetRecord methods"


	''' <summary>
	''' Retrieves a record from the Orders table by a composite primary key.
	''' The returned record is marked ReadOnly if bMutable is set to False.
	''' </summary>
	Public Shared Overloads Function GetRecord([id] As String, bMutable As Boolean) As OrdersRecord
		Return DirectCast(OrdersTable.Instance.GetRecordData([id], bMutable), OrdersRecord)
	End Function

	''' <summary>
	''' Retrieves a record from the OrdersTable table by a composite primary key
	''' The returned record is marked ReadOnly if bMutable is set to False.
	''' </summary>
	Public Shared Overloads Function GetRecord(id As KeyValue, bMutable As Boolean) As OrdersRecord
		Return DirectCast(OrdersTable.Instance.GetRecordData(id, bMutable), OrdersRecord)
	End Function
	

	#End Region

	#Region "Create Record Methods"
	
	''' <summary>
	''' Creates a new record and marks the record to be inserted into the
	''' database when the record's Update method is next called.
	''' </summary>
	Public Overloads Function NewRecord(CustomerIDValue As String, EmployeeIDValue As String, OrderDateValue As String, RequiredDateValue As String, ShippedDateValue As String, ShipViaValue As String, FreightValue As String, ShipNameValue As String, ShipAddressValue As String, ShipCityValue As String, ShipRegionValue As String, ShipPostalCodeValue As String, ShipCountryValue As String, CreatedByValue As String, CreatedOnValue As String, UpdatedByValue As String, UpdatedOnValue As String) As KeyValue
		' NewRecord is an instance method, so call it on OrdersTable.Instance. There is no
		' OrderID parameter, and every value is a string that SetString converts according to
		' its column's type.
		Dim rec As IPrimaryKeyRecord = CType(Me.CreateRecord(),  IPrimaryKeyRecord)
	
		rec.SetString(CustomerIDValue, CustomerIDColumn)
		rec.SetString(EmployeeIDValue, EmployeeIDColumn)
		rec.SetString(OrderDateValue, OrderDateColumn)
		rec.SetString(RequiredDateValue, RequiredDateColumn)
		rec.SetString(ShippedDateValue, ShippedDateColumn)
		rec.SetString(ShipViaValue, ShipViaColumn)
		rec.SetString(FreightValue, FreightColumn)
		rec.SetString(ShipNameValue, ShipNameColumn)
		rec.SetString(ShipAddressValue, ShipAddressColumn)
		rec.SetString(ShipCityValue, ShipCityColumn)
		rec.SetString(ShipRegionValue, ShipRegionColumn)
		rec.SetString(ShipPostalCodeValue, ShipPostalCodeColumn)
		rec.SetString(ShipCountryValue, ShipCountryColumn)
		rec.SetString(CreatedByValue, CreatedByColumn)
		rec.SetString(CreatedOnValue, CreatedOnColumn)
		rec.SetString(UpdatedByValue, UpdatedByColumn)
		rec.SetString(UpdatedOnValue, UpdatedOnColumn)
		rec.Create()
		' The key is read after Create, so it reflects whatever Create left on the record.
		Return rec.GetID()
	End Function

	
	#End Region
	
	#Region "Shared Record Delete"

	''' <summary>
	''' Deletes a record from the Orders table by a composite primary key.
	''' </summary>
	Public Shared Overloads Sub DeleteRecord(kv As KeyValue)
		OrdersTable.Instance.DeleteOneRecord(kv)
	End Sub
	

	#End Region

	#Region "Record Update Methods"
	
	#End Region

	#Region "Shared Key Exist Method"
	
	
	
	''' <summary>
	''' Test for the existence of a record in the Orders table by a composite primary key.
	''' </summary>
	Public Shared Overloads Function DoesRecordExist(kv As KeyValue) As Boolean
			' Existence is decided only by whether GetRecord throws. A database error from a
			' connection or SQL failure is passed on to the caller. Any other exception yields
			' False. A Nothing result without an exception yields True.
			Dim ret As Boolean = True
			Try
				GetRecord(kv, False)
			Catch ex As System.Data.Common.DbException
				Throw
			Catch ex As Exception
				ret = False
			End Try
			Return ret
	End Function
	
	#End Region

	#Region "Shared Key Get methods"
	
	''' <summary>
	''' Returns the primary key columns of the Orders table.
	''' </summary>
	Public Overloads Shared Function GetPrimaryKeyColumns() As ColumnList
		If Not IsNothing(OrdersTable.Instance.TableDefinition.PrimaryKey) Then
			Return CType(OrdersTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
		End If
		' The result is Nothing when the definition has no primary key.
		Return Nothing
	End Function
	
	
	#End Region

	#Region "Key parse method"

	''' <summary>
	''' Returns the primary key object from the key passed in (as needed).
	''' </summary>
	Public Shared Function GetKeyValue(key As Object) As KeyValue
		Dim result As KeyValue = Nothing

		If Not IsNothing(OrdersTable.Instance.TableDefinition.PrimaryKey) Then
			Dim bKeyIsComposite As Boolean = False

			' Get Primary Key Object from string.
			bKeyIsComposite = (CType(OrdersTable.Instance.TableDefinition.PrimaryKey, BaseKey)).IsCompositeKey
			' A composite key is given as an array with one element per key column, in
			' key-column order. For example, a two-column key takes a two-element array:
			' element 0 goes to the first key column and element 1 to the second. A Nothing
			' key throws here, because GetType is called on it.
			If bKeyIsComposite AndAlso key.GetType.IsArray Then
				result = New KeyValue()
				Dim keyArray As Array = CType(key, Array)

				If Not IsNothing(keyArray) Then
					Dim cols As ColumnList = CType(OrdersTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
					Dim index As Integer = 0
					For Each c As BaseColumn In cols
						' An array shorter than the key column list makes GetValue throw
						' IndexOutOfRangeException. Elements beyond the column count are
						' ignored. Each element is converted with CStr.
						Dim singleVal As String = CStr(keyArray.GetValue(index))
						' Query tables key their elements by UniqueName. All other tables use
						' InternalName.
						If OrdersTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.QueryTable Then
							result.AddElement(c.UniqueName, singleVal)
						Else
							result.AddElement(c.InternalName, singleVal)
						End If
						index += 1
					Next c
				End If
			Else
				' Single-column keys, and composite keys passed as a string, are parsed from
				' CStr(key). An array passed for a single-column key makes CStr throw
				' InvalidCastException.
				result = OrdersTable.Instance.TableDefinition.PrimaryKey.ParseValue(CStr(key))
			End If
		End If

		' The result is Nothing when the table has no primary key.
		Return result
	End Function

	#End Region

End Class
