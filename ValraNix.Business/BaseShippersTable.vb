#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Reflection

Imports BaseClasses
Imports BaseClasses.Data

#End Region

#Region "BaseShippersTable Class"

''' <summary>
''' The generated superclass for the <see cref="ShippersTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="ShippersTable"></see> class.
''' </remarks>
''' <seealso cref="ShippersTable"></seealso>
<SerializableAttribute()> _
Public Class BaseShippersTable
	Inherits PrimaryKeyTable

	Private ReadOnly TableDefinitionString As String

#Region "Constructor and Initialization"

	Protected Sub New()
		MyBase.New()
		' The definition string has to be assigned before Initialize runs, because Initialize
		' parses it. As a ReadOnly field it can only be set here in the constructor.
		Me.TableDefinitionString = ShippersDefinition.GetXMLString()
		Me.Initialize()
	End Sub

	Protected Overridable Sub Initialize()
		Dim tableDef As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)
		Me.TableDefinition = New BaseClasses.Data.TableDefinition()
		Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.ShippersTable")
		' This fills ColumnList from the parsed definition. The column CodeName assignments below
		' index into that list, so they must stay after this call.
		tableDef.InitializeTableDefinition(Me.TableDefinition)
		Me.ConnectionName = tableDef.GetConnectionName()
		Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.ShippersRecord")
		Me.ApplicationName = "ValraNix"
		Me.DataAdapter = New ValraNix.Data.ShippersSqlTable()
		' The connection name is read from the definition first and then copied onto the adapter.
		' Swapping these two steps would leave the adapter with no connection name.
		CType(Me.DataAdapter, ValraNix.Data.ShippersSqlTable).ConnectionName = Me.ConnectionName
		' This has to come after the adapter is created, because its metadata is copied into the
		' table definition.
		Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
		Me.ShipperIDColumn.CodeName = "ShipperID"
		Me.CompanyNameColumn.CodeName = "CompanyName"
		Me.PhoneColumn.CodeName = "Phone"
	End Sub

#End Region

#Region "Convenience methods to get/set values of fields"


#Region "ShipperID"

	''' <summary>
	''' This is a convenience method to get the column object corresponding to the 
	''' database column "Shippers.ShipperID".
	''' </summary>
	''' <remarks>
	''' This method does not actually fetch the record from the database.
	''' </remarks>
	Public ReadOnly Property ShipperIDColumn() As BaseClasses.Data.NumberColumn
		Get
			' The column positions 0, 1 and 2 follow the column order in the definition XML. If
			' that order changes, these casts fail or return the wrong column.
			Return CType(Me.TableDefinition.ColumnList(0), BaseClasses.Data.NumberColumn)
		End Get
	End Property

	''' <summary>
	''' This is a convenience method to get the shared column object corresponding to the 
	''' database column "Shippers.ShipperID".
	''' </summary>
	''' <remarks>
	''' This method does not actually fetch the record from the database.
	''' </remarks>
	Public Shared ReadOnly Property ShipperID() As BaseClasses.Data.NumberColumn
		Get
			' The shared accessors always read from ShippersTable.Instance, not from the instance
			' they are called on.
			Return ShippersTable.Instance.ShipperIDColumn
		End Get
	End Property

#End Region

#Region "CompanyName"

	''' <summary>
	''' This is a convenience method to get the column object corresponding to the 
	''' database column "Shippers.CompanyName".
	''' </summary>
	''' <remarks>
	''' This method does not actually fetch the record from the database.
	''' </remarks>
	Public ReadOnly Property CompanyNameColumn() As BaseClasses.Data.StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(1), BaseClasses.Data.StringColumn)
		End Get
	End Property

	''' <summary>
	''' This is a convenience method to get the shared column object corresponding to the 
	''' database column "Shippers.CompanyName".
	''' </summary>
	''' <remarks>
	''' This method does not actually fetch the record from the database.
	''' </remarks>
	Public Shared ReadOnly Property CompanyName() As BaseClasses.Data.StringColumn
		Get
			Return ShippersTable.Instance.CompanyNameColumn
		End Get
	End Property

#End Region

#Region "Phone"

	''' <summary>
	''' This is a convenience method to get the column object corresponding to the 
	''' database column "Shippers.Phone".
	''' </summary>
	''' <remarks>
	''' This method does not actually fetch the record from the database.
	''' </remarks>
	Public ReadOnly Property PhoneColumn() As BaseClasses.Data.StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(2), BaseClasses.Data.StringColumn)
		End Get
	End Property

	''' <summary>
	''' This is a convenience method to get the shared column object corresponding to the 
	''' database column "Shippers.Phone".
	''' </summary>
	''' <remarks>
	''' This method does not actually fetch the record from the database.
	''' </remarks>
	Public Shared ReadOnly Property Phone() As BaseClasses.Data.StringColumn
		Get
			Return ShippersTable.Instance.PhoneColumn
		End Get
	End Property

#End Region


#End Region

#Region " Shared Finder Methods "

	
	public Shared Function GetRecords(ByVal where as String) As ShippersRecord()
		' By default, if the page and pagesize are not provided, then return all records
		return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
	End Function


	
	public Shared Function GetRecords(ByVal where as String, ByVal orderBy as OrderBy) As ShippersRecord()
		' By default, if the page and pagesize are not provided, then return all records
		return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
	End Function


	Public Shared Function GetRecords(ByVal where as String, ByVal orderBy as OrderBy, _
		ByVal pageIndex as Integer, ByVal pageSize as Integer) As ShippersRecord()
	
		Dim list as ArrayList
		Dim filter as SqlFilter = Nothing
		' A where string that is Nothing, empty or only whitespace applies no filter at all.
		if(where IsNot Nothing AndAlso where.Trim() <> "") Then
			filter = New SqlFilter(where)
		End If
	
		list = ShippersTable.Instance.GetRecordList(filter, orderBy, pageIndex, pageSize)
		Return CType(list.ToArray(GetType(ShippersRecord)),ShippersRecord())
	End Function


	Public Shared Function GetRecords(ByVal where as WhereClause, ByVal orderBy as OrderBy, _
		ByVal pageIndex as Integer, ByVal pageSize as Integer) As ShippersRecord()
	
		' The where argument must not be Nothing, since GetFilter is called on it directly.
		Dim list as ArrayList = ShippersTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
		Return CType(list.ToArray(GetType(ShippersRecord)),ShippersRecord())
	
	End Function

	Public Shared Function GetRecordCount(ByVal where as String) As Integer
	
		Dim filter as SqlFilter = Nothing
		if(where IsNot Nothing AndAlso where.Trim() <> "") Then
			filter = New SqlFilter(where)
		End If
	
		Return CType(ShippersTable.Instance.GetRecordListCount(filter, Nothing), Int32)
	
	End Function

	public Shared Function GetRecordCount(ByVal where as WhereClause) As Integer
		Return CType(ShippersTable.Instance.GetRecordListCount(where.GetFilter(), Nothing), Int32)
	End Function

	Public Shared Function GetRecord(ByVal where as String) As ShippersRecord
	
		Dim orderBy as OrderBy = Nothing
		Return GetRecord(where, orderBy)
	
	End Function

	Public Shared Function GetRecord(ByVal where as String, ByVal orderBy as OrderBy) As ShippersRecord
	
		Dim filter as SqlFilter = Nothing
		if(where IsNot Nothing AndAlso where.Trim() <> "") Then
			filter = New SqlFilter(where)
		End If
	
		' The page size is MIN_BATCH_SIZE, so only the first matching row is fetched. When orderBy
		' is Nothing, which row comes first is up to the database. The method returns Nothing when
		' nothing matches.
		Dim list as ArrayList = ShippersTable.Instance.GetRecordList(filter, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)
		If (list.Count > 0) Then Return CType(list(0),ShippersRecord)
		Return Nothing
	
	End Function


	Public Shared Function GetValues(
		ByVal col As BaseColumn, _
		ByVal [where] As WhereClause, _
		ByVal orderBy As OrderBy, _
		ByVal maxItems As Integer _
	) As String()
		Dim sel As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, true)
		sel.AddColumn(col)
		' maxItems is used as the page size of the first page, so at most maxItems values come
		' back.
		return ShippersTable.Instance.GetColumnValues(sel, [where].GetFilter(), orderBy, BaseTable.MIN_PAGE_NUMBER, maxItems)
	End Function


	public Shared Function GetDataTable(ByVal where as String) As DataTable
		Dim recs as ShippersRecord() = ShippersTable.GetRecords(where)
		Return ShippersTable.Instance.CreateDataTable(CType(recs,BaseRecord()), Nothing)
	
	End Function

	public Shared Function GetDataTable(ByVal where as String, ByVal orderBy as OrderBy) As DataTable
		Dim recs as ShippersRecord() = ShippersTable.GetRecords(where, orderBy)
		Return ShippersTable.Instance.CreateDataTable(CType(recs,BaseRecord()), Nothing)
	
	End Function

	public Shared Function GetDataTable(ByVal where as String, ByVal orderBy as OrderBy, ByVal pageIndex as Integer, ByVal pageSize as Integer) As DataTable
		Dim recs as ShippersRecord() = ShippersTable.GetRecords(where, orderBy, pageIndex, pageSize)
		Return ShippersTable.Instance.CreateDataTable(CType(recs,BaseRecord()), Nothing)
	
	End Function


	Public Shared Sub DeleteRecords(ByVal where as String)
	
		' In VB, a String compared with Nothing is compared as "". Because of this, both Nothing
		' and "" skip the delete, as does whitespace. This differs from the finders, where an
		' empty where means every record.
		If (where <> Nothing) Then
			If (where.Trim() = "") Then
				Return
			End If
	
			Dim filter as SqlFilter = New SqlFilter(where)
			ShippersTable.Instance.DeleteRecordList(filter)
		End If
	
	End Sub

	Public Shared Function Export(ByVal where as String) As String
		Dim filter as SqlFilter = Nothing
		if(where IsNot Nothing AndAlso where.Trim() <> "") Then
			filter = New SqlFilter(where)
		End If
	
		Return ShippersTable.Instance.ExportRecordData(filter)
	End Function

	public Shared Function Export(ByVal where as WhereClause) As String
		Dim filter as BaseFilter = Nothing
		' Unlike the other WhereClause overloads, a Nothing where is accepted here and exports
		' with no filter.
		If where IsNot Nothing Then 
			filter = where.GetFilter()
		End If

		Return ShippersTable.Instance.ExportRecordData(filter)
	End Function

	public Shared Function GetSum(ByVal col as BaseColumn, ByVal where as WhereClause, ByVal orderBy as OrderBy, ByVal pageIndex as Integer, ByVal pageSize as Integer) As String
		Dim sel As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		sel.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
		return ShippersTable.Instance.GetColumnStatistics(sel, [where].GetFilter(), orderBy, pageIndex, pageSize)
	End Function
	
	public Shared Function GetCount(ByVal col as BaseColumn, ByVal where as WhereClause, ByVal orderBy as OrderBy, ByVal pageIndex as Integer, ByVal pageSize as Integer) As String
		Dim sel As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		sel.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
		return ShippersTable.Instance.GetColumnStatistics(sel, [where].GetFilter(), orderBy, pageIndex, pageSize)
	End Function

	public Shared Function GetColumns() As BaseColumn()
		Return ShippersTable.Instance.TableDefinition.Columns
	End Function
	
	Public Shared Function GetColumnList() As ColumnList
		Return ShippersTable.Instance.TableDefinition.ColumnList
	End Function
	
	public Shared Function CreateNewRecord() As IRecord
		Return ShippersTable.Instance.CreateRecord()
	End Function

	public Shared Function CreateNewRecord(ByVal tempId as String) As IRecord
		Return ShippersTable.Instance.CreateRecord(tempId)
	End Function
	
		
	public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean		
		Dim column as BaseColumn = GetColumn(columnName)
		' A name that matches no column is treated as read-only.
		Return IsNothing(column) OrElse column.IsValuesReadOnly
	End Function

	public Shared Function GetColumn(ByVal uniqueColumnName as String) As BaseColumn

		' Get the column by its unique name
		Return ShippersTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
	
	End Function

	Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As ShippersRecord
		Return CType(ShippersTable.Instance.GetRecordData(id, bMutable),ShippersRecord)
	End Function
	
	Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As ShippersRecord
		Return CType(ShippersTable.Instance.GetRecordData(id, bMutable),ShippersRecord)
	End Function
		
	''' <summary>
	''' This is an instance method, so call it through ShippersTable.Instance. ShipperID is never
	''' set here; its value comes from the database on Create.
	''' </summary>
	Public Function NewRecord( _
			ByVal CompanyNameValue As String, _
			ByVal PhoneValue As String _
		) As KeyValue
	
		Dim r as IPrimaryKeyRecord = CType(CreateRecord(),IPrimaryKeyRecord)
	
		r.SetString(CompanyNameValue, Me.CompanyNameColumn)
		r.SetString(PhoneValue, Me.PhoneColumn)

		' Finally insert the record into the database
		' Note that this function will not only write the record to the database
		' but it will also update our instance to so that it accurately
		' reflects values that are in the database (for example: auto-increment
		' columns will be set, and column values modified by triggers will
		' be reflected in our record).
		r.Create()

		' GetID is read only after Create, because the key is known only once the insert has run.
		Return r.GetID()
	End Function
	
	Public Shared Sub DeleteRecord(ByVal kv as KeyValue)
	 	ShippersTable.Instance.DeleteOneRecord(kv)
	End Sub

	Public Shared Function DoesRecordExist(ByVal kv as KeyValue) As Boolean
		Dim bExists As Boolean = True
		Try
	 		' The record is loaded read-only (bMutable is false) only to test whether it exists.
	 		GetRecord(kv, false)	  	
	 	Catch e as System.Data.Common.DbException
	 		Throw
	 	Catch e as Exception
	 		' Any other exception counts as a missing record.
	 		bExists = False
	 	End Try
	 	return bExists
	End Function
		
	Public Shared Function GetPrimaryKeyColumns() As ColumnList
		' The method returns Nothing when the table definition has no primary key.
		If Not IsNothing(ShippersTable.Instance.TableDefinition.PrimaryKey) Then
			Return (CType(ShippersTable.Instance.TableDefinition.PrimaryKey,BaseKey)).Columns
		End If

		return nothing
	
	End Function

	
	Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
		Dim retValue As KeyValue = Nothing

		If Not IsNothing(ShippersTable.Instance.TableDefinition.PrimaryKey) Then
			Dim IsCompositeKey As Boolean = False
			IsCompositeKey = (CType(ShippersTable.Instance.TableDefinition.PrimaryKey,BaseKey)).IsCompositeKey
			' The array path is taken only for a composite key. A composite key passed as a
			' non-array falls through to ParseValue as a single string. A Nothing key fails here
			' on GetType.
			if (IsCompositeKey) AndAlso key.GetType().IsArray() Then ' if this primary key is a composite key and an array is 
				' passed in for the keys, then parse each entry of the array.
				retValue = new KeyValue()
				Dim valuesInOrder As String = ""
				Dim o As Array = CType(key, Array)
				If Not IsNothing(o) Then
					Dim len As Integer = o.Length
					Dim cols As ColumnList = CType(ShippersTable.Instance.TableDefinition.PrimaryKey,BaseKey).Columns
					Dim i As Integer = 0
					Dim col As BaseColumn
					For Each col In cols
						' Array elements are matched to key columns by position. An array shorter
						' than the key column list throws on GetValue.
						Dim s As String = CType(o.GetValue(i), String)
						' Business proxy tables key their elements by UniqueName, and all other
						' tables by InternalName.
						If (ShippersTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.BusinessProxyTable) Then 
							retValue.AddElement(col.UniqueName, s)
						Else 
							retValue.AddElement(col.InternalName, s)
						End If
						i = i + 1
					Next
				End If

			Else ' otherwise, not a composite key
				retValue = ShippersTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
			End If
		End If
		Return retValue
	End Function

#End Region

End Class


#End Region
