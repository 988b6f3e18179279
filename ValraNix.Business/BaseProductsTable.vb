' Gives the Products table a shared, typed access layer. The constructor loads the table's XML
' definition, and Initialize turns it into a TableDefinition, a data adapter and a connection
' name. After that, ten column properties read the definition's ColumnList by position. Every
' shared method goes through ProductsTable.Instance, so all callers share one configured table
' object and its definition. String filters are wrapped in SqlFilter, with blank text treated as
' no filter, while WhereClause overloads pass their own filter on to the inherited table methods.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Xml.XPath
Imports System.Web
Imports System.Reflection
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports ValraNix.Data

''' <summary>
''' The generated superclass for the <see cref="ProductsTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="ProductsTable"></see> class.
''' </remarks>
''' <seealso cref="ProductsTable"></seealso>

<Serializable()> _
Public Class BaseProductsTable
  Inherits PrimaryKeyTable

  ''' <summary>
  ''' Holds the XML definition text that is read once in the constructor and then parsed by
  ''' Initialize.
  ''' </summary>
  Private ReadOnly TableDefinitionString As String

  Protected Sub New()
    MyBase.New()
    ' The string must be assigned before Initialize runs, because Initialize builds the
    ' XmlTableDefinition from it; swapping these two lines would parse an unset string.
    TableDefinitionString = ProductsDefinition.GetXMLString()
    ' Initialize is overridable and runs inside the base constructor, so an override in a subclass
    ' executes before that subclass's own constructor body.
    Initialize()
  End Sub

  ''' <summary>
  ''' The order matters: the definition is populated first so the column properties have columns to
  ''' read, the adapter is given the same connection name as the table, and the adapter's metadata
  ''' is then attached to the definition.
  ''' </summary>
  Protected Overridable Sub Initialize()
    Dim def As New XmlTableDefinition(TableDefinitionString)
    Me.TableDefinition = New BaseClasses.Data.TableDefinition()
    ' The class names are stored as assembly-qualified strings in the "type, assembly" form that
    ' reflection type lookup accepts.
    Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.ProductsTable")
    def.InitializeTableDefinition(Me.TableDefinition)
    Me.ConnectionName = def.GetConnectionName()
    Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.ProductsRecord")
    Me.ApplicationName = "ValraNix"
    Me.DataAdapter = New ProductsSqlTable()
    CType(Me.DataAdapter, ProductsSqlTable).ConnectionName = Me.ConnectionName
    Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
    ' These assignments go through the positional column properties, so they only work after
    ' InitializeTableDefinition has filled ColumnList with at least ten columns in the expected
    ' order.
    ProductIDColumn.CodeName = "ProductID"
    ProductNameColumn.CodeName = "ProductName"
    SupplierIDColumn.CodeName = "SupplierID"
    CategoryIDColumn.CodeName = "CategoryID"
    QuantityPerUnitColumn.CodeName = "QuantityPerUnit"
    UnitPriceColumn.CodeName = "UnitPrice"
    UnitsInStockColumn.CodeName = "UnitsInStock"
    UnitsOnOrderColumn.CodeName = "UnitsOnOrder"
    ReorderLevelColumn.CodeName = "ReorderLevel"
    DiscontinuedColumn.CodeName = "Discontinued"
  End Sub

  ' Property declarations for the columns in the Products table.
  Public ReadOnly Property ProductIDColumn() As NumberColumn
    Get
      ' Columns are fetched by index, not by name, so position 0 of the XML definition must be
      ' ProductID. If the column at that index is of another type, the CType throws an
      ' InvalidCastException. The same holds for indexes 1 to 9 below.
      Return (CType(TableDefinition.ColumnList(0), NumberColumn))
    End Get
  End Property

  ''' <summary>
  ''' Shared shortcuts like this one let callers write ProductsTable.ProductID without holding an
  ''' instance; each one reads the column from ProductsTable.Instance.
  ''' </summary>
  Shared Public ReadOnly Property ProductID() As NumberColumn
    Get
      Return ProductsTable.Instance.ProductIDColumn
    End Get
  End Property
  Public ReadOnly Property ProductNameColumn() As StringColumn
    Get
      Return (CType(TableDefinition.ColumnList(1), StringColumn))
    End Get
  End Property

  Shared Public ReadOnly Property ProductName() As StringColumn
    Get
      Return ProductsTable.Instance.ProductNameColumn
    End Get
  End Property
  Public ReadOnly Property SupplierIDColumn() As NumberColumn
    Get
      Return (CType(TableDefinition.ColumnList(2), NumberColumn))
    End Get
  End Property

  Shared Public ReadOnly Property SupplierID() As NumberColumn
    Get
      Return ProductsTable.Instance.SupplierIDColumn
    End Get
  End Property
  Public ReadOnly Property CategoryIDColumn() As NumberColumn
    Get
      Return (CType(TableDefinition.ColumnList(3), NumberColumn))
    End Get
  End Property

  Shared Public ReadOnly Property CategoryID() As NumberColumn
    Get
      Return ProductsTable.Instance.CategoryIDColumn
    End Get
  End Property
  Public ReadOnly Property QuantityPerUnitColumn() As StringColumn
    Get
      Return (CType(TableDefinition.ColumnList(4), StringColumn))
    End Get
  End Property

  Shared Public ReadOnly Property QuantityPerUnit() As StringColumn
    Get
      Return ProductsTable.Instance.QuantityPerUnitColumn
    End Get
  End Property
  Public ReadOnly Property UnitPriceColumn() As CurrencyColumn
    Get
      Return (CType(TableDefinition.ColumnList(5), CurrencyColumn))
    End Get
  End Property

  Shared Public ReadOnly Property UnitPrice() As CurrencyColumn
    Get
      Return ProductsTable.Instance.UnitPriceColumn
    End Get
  End Property
  Public ReadOnly Property UnitsInStockColumn() As NumberColumn
    Get
      Return (CType(TableDefinition.ColumnList(6), NumberColumn))
    End Get
  End Property

  Shared Public ReadOnly Property UnitsInStock() As NumberColumn
    Get
      Return ProductsTable.Instance.UnitsInStockColumn
    End Get
  End Property
  Public ReadOnly Property UnitsOnOrderColumn() As NumberColumn
    Get
      Return (CType(TableDefinition.ColumnList(7), NumberColumn))
    End Get
  End Property

  Shared Public ReadOnly Property UnitsOnOrder() As NumberColumn
    Get
      Return ProductsTable.Instance.UnitsOnOrderColumn
    End Get
  End Property
  Public ReadOnly Property ReorderLevelColumn() As NumberColumn
    Get
      Return (CType(TableDefinition.ColumnList(8), NumberColumn))
    End Get
  End Property

  Shared Public ReadOnly Property ReorderLevel() As NumberColumn
    Get
      Return ProductsTable.Instance.ReorderLevelColumn
    End Get
  End Property
  Public ReadOnly Property DiscontinuedColumn() As BooleanColumn
    Get
      Return (CType(TableDefinition.ColumnList(9), BooleanColumn))
    End Get
  End Property

  Shared Public ReadOnly Property Discontinued() As BooleanColumn
    Get
      Return ProductsTable.Instance.DiscontinuedColumn
    End Get
  End Property

  ' end of property declarations

  ' any static methods defined here

  ' Get records method, overloaded to accept different parameters
  Public Shared Function GetRecords(ByVal where As String) As ProductsRecord()

    ' Defaults to no ordering, the first page and the largest batch size, so an empty filter
    ' returns as many rows as MAX_BATCH_SIZE allows.
    Return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
  End Function ' GetRecords
  Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As ProductsRecord()

    Return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
  End Function ' GetRecords
  Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ProductsRecord()

    Dim whereClause As SqlFilter = Nothing
    ' Nothing, an empty string or whitespace such as "  " leaves whereClause as Nothing, which is
    ' passed on as no filter rather than rejected.
    If Not (where Is Nothing OrElse where.Trim = "") Then
      whereClause = New SqlFilter(where)
    End If
    Dim recordList As ArrayList = ProductsTable.Instance.GetRecordList(whereClause, orderBy, pageIndex, pageSize)
    ' The ArrayList holds untyped objects; ToArray with the ProductsRecord type builds a typed
    ' array, and any element of another type makes it throw.
    Return CType(recordList.ToArray(GetType(ProductsRecord)), ProductsRecord())
  End Function ' GetRecords

  Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ProductsRecord()

    ' Unlike the string overload, this one dereferences where at once, so a Nothing WhereClause
    ' raises a NullReferenceException instead of meaning no filter.
    Dim recordList As ArrayList = ProductsTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
    Return CType(recordList.ToArray(GetType(ProductsRecord)), ProductsRecord())
  End Function ' GetRecords

  ' Get count of records  
  Public Shared Function GetRecordCount(ByVal where As String) As Integer

    Dim whereClause As SqlFilter = Nothing
    If Not (where Is Nothing OrElse where.Trim = "") Then
      whereClause = New SqlFilter(where)
    End If
    ' Counts the rows matching the filter with no ordering, so a blank filter counts the whole
    ' table.
    Return CType(ProductsTable.Instance.GetRecordListCount(whereClause, Nothing), Integer)
  End Function ' GetRecordCount
  Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer

    Return CType(ProductsTable.Instance.GetRecordListCount(where.GetFilter(), Nothing), Integer)
  End Function ' GetRecordCount


  ' Get single record methods, overloaded
  Public Shared Function GetRecord(ByVal where As String) As ProductsRecord
    Dim orderBy As OrderBy = Nothing
    ' A typed OrderBy variable is used instead of a literal Nothing, which could also match the
    ' GetRecord(String, Boolean) overload.
    Return GetRecord(where, orderBy)

  End Function
 
  Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As ProductsRecord
    Dim recordList As ArrayList
    Dim whereClause As SqlFilter = Nothing
    If Not (where Is Nothing OrElse where.Trim = "") Then
      whereClause = New SqlFilter(where)
    End If
    ' Only MIN_BATCH_SIZE rows of the first page are requested, since only the first match is
    ' used; when orderBy is set, that is the first record in that order.
    recordList = ProductsTable.Instance.GetRecordList(whereClause, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)

    ' Assigning to the function name sets the return value, so when nothing matches the method
    ' returns Nothing rather than throwing.
    GetRecord = Nothing
    If recordList.Count > 0 Then
      GetRecord = CType(recordList(0), ProductsRecord)
    End If

  End Function

  ' Column Values
  Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()

    Dim builder As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
    builder.AddColumn(col)
    ' maxItems acts as the page size on the first page, capping how many values come back.
    Return ProductsTable.Instance.GetColumnValues(builder, where.GetFilter(), orderBy, BaseTable.MIN_PAGE_NUMBER, maxItems)
  End Function ' GetValues

  ' Create DataTable method
  '   This method is good for binding to DataGrids, when no records are found.
  Overloads Public Shared Function GetDataTable(ByVal where As String) As DataTable
    Dim recordList() As ProductsRecord = GetRecords(where)
    Return ProductsTable.Instance.CreateDataTable(CType(recordList, BaseRecord()), Nothing)
  End Function

  Overloads Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
    Dim recordList() As ProductsRecord = GetRecords(where, orderBy)
    Return ProductsTable.Instance.CreateDataTable(CType(recordList, BaseRecord()), Nothing)
  End Function

  ''' <summary>
  ''' Pages are fetched through the matching GetRecords overload, so a blank where yields all rows
  ''' of the requested page, turned into a DataTable.
  ''' </summary>
  Overloads Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
    Dim recordList() As ProductsRecord = GetRecords(where, orderBy, pageIndex, pageSize)
    Return ProductsTable.Instance.CreateDataTable(CType(recordList, BaseRecord()), Nothing)
  End Function

  ' Delete Records 
  Public Shared Sub DeleteRecords(ByVal where As String)
    ' Unlike the read methods, a blank filter here means do nothing, and the caller is not told
    ' that no rows were deleted.
    If where Is Nothing OrElse where.Trim = "" Then Return  'don't delete everything
    Dim whereClause As New SqlFilter(where)
    ProductsTable.Instance.DeleteRecordList(whereClause)
  End Sub

  ' Export Records
  Public Shared Function [Export](ByVal where As String) As String
    Dim rfilter As SqlFilter = Nothing
    If Not (where Is Nothing OrElse where.Trim = "") Then
      rfilter = New SqlFilter(where)
    End If
    ' A blank string exports every row in the form that ExportRecordData produces.
    Return ProductsTable.Instance.ExportRecordData(rfilter)
  End Function

  Public Shared Function [Export](ByVal where As WhereClause) As String
    Dim whereFilter As BaseFilter = Nothing
    ' Unlike the other WhereClause methods, this overload accepts Nothing and exports with no
    ' filter.
    If Not where Is Nothing Then
      whereFilter = where.GetFilter()
    End If
    Return ProductsTable.Instance.ExportRecordData(whereFilter)
  End Function
  ' Return GetSum 
  Public Overloads Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
    ' Builds a selection with one Sum column; the result comes back as a String, so callers have
    ' to parse it for arithmetic.
    Dim builder As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
    builder.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
    Return ProductsTable.Instance.GetColumnStatistics(builder, where.GetFilter, orderBy, pageIndex, pageSize)
  End Function ' Sum

  Public Overloads Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
    Dim builder As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
    ' Follows the same path as GetSum, but with a Count operation on the column.
    builder.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
    Return ProductsTable.Instance.GetColumnStatistics(builder, where.GetFilter, orderBy, pageIndex, pageSize)
  End Function ' GetCount


  Public Shared Function GetColumns() As BaseColumn()
    Return ProductsTable.Instance.TableDefinition.Columns
  End Function ' GetColumns


  Public Shared Function GetColumnList() As ColumnList
    Return ProductsTable.Instance.TableDefinition.ColumnList
  End Function ' GetColumnList


  '	 Create and return a Record object for this table.
  '	 This enables polymorphic behavior in a BaseTable.
  Public Shared Function CreateNewRecord() As IRecord
    Return ProductsTable.Instance.CreateRecord()
  End Function ' CreateNewRecord

  ''' <summary>
  ''' Both overloads return the record as IRecord, so callers cast to ProductsRecord to use its
  ''' typed members.
  ''' </summary>
  Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
    Return ProductsTable.Instance.CreateRecord(tempId)
  End Function ' CreateNewRecord

  Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
    Dim col As BaseColumn = GetColumn(columnName)
    ' OrElse stops before IsValuesReadOnly is read, so a name that gives no column is reported as
    ' read-only instead of throwing.
    Return IsNothing(col) OrElse col.IsValuesReadOnly
  End Function

  ' Get Column given unique name
  Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
    Return ProductsTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
  End Function

  '   End methods of base table


  ' Get single record methods, overloaded
  Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As ProductsRecord
    ' The string id overload and the KeyValue overload below differ only in the form of key passed
    ' to GetRecordData; bMutable is handed on unchanged.
    Return CType(ProductsTable.Instance.GetRecordData(id, bMutable), ProductsRecord)
  End Function

  Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As ProductsRecord
    Return CType(ProductsTable.Instance.GetRecordData(id, bMutable), ProductsRecord)
  End Function

  ''' <summary>
  ''' Unlike the shared helpers, NewRecord is an instance method: it fills nine columns from
  ''' strings, calls Create and returns the new key.
  ''' </summary>
  Public Function NewRecord( _
                       ByVal ProductNameValue As String,  _
                       ByVal SupplierIDValue As String,  _
                       ByVal CategoryIDValue As String,  _
                       ByVal QuantityPerUnitValue As String,  _
                       ByVal UnitPriceValue As String,  _
                       ByVal UnitsInStockValue As String,  _
                       ByVal UnitsOnOrderValue As String,  _
                       ByVal ReorderLevelValue As String,  _
                       ByVal DiscontinuedValue As String _
                      ) As KeyValue

     ' ProductID is not assigned here; the returned key is read from the record with GetID after
     ' Create.
     Dim newRec As IPrimaryKeyRecord = CType(CreateRecord(), IPrimaryKeyRecord)

   ' Every value arrives as a string and SetString applies it to the given column, so
   ' UnitPriceValue goes to a CurrencyColumn and DiscontinuedValue to a BooleanColumn as text.
   newRec.SetString(ProductNameValue, ProductNameColumn)
   newRec.SetString(SupplierIDValue, SupplierIDColumn)
   newRec.SetString(CategoryIDValue, CategoryIDColumn)
   newRec.SetString(QuantityPerUnitValue, QuantityPerUnitColumn)
   newRec.SetString(UnitPriceValue, UnitPriceColumn)
   newRec.SetString(UnitsInStockValue, UnitsInStockColumn)
   newRec.SetString(UnitsOnOrderValue, UnitsOnOrderColumn)
   newRec.SetString(ReorderLevelValue, ReorderLevelColumn)
   newRec.SetString(DiscontinuedValue, DiscontinuedColumn)

    newRec.Create()

    Return newRec.GetID()
  End Function

  Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
    ProductsTable.Instance.DeleteOneRecord(kv)
  End Sub

  '   Return True if a record specified by a KeyValue exists.
  Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
    ' A database error is passed on. Any other exception counts as the record not existing.
    Dim bRecordExists As Boolean = True

    Try
      ' The loaded record is discarded and only an exception decides the result, so a GetRecord
      ' call that returns Nothing without throwing still counts as existing.
      GetRecord(kv, False)
    Catch ex As System.Data.Common.DbException
      Throw
    Catch ex As Exception
      bRecordExists = False
    End Try

    Return bRecordExists

  End Function

  '  Return the columns that make up the primary key.    
  Public Shared Function GetPrimaryKeyColumns() As ColumnList
    ' A table without a primary key gives Nothing, so callers must check before iterating.
    If Not IsNothing(ProductsTable.Instance.TableDefinition.PrimaryKey) Then
      Return ProductsTable.Instance.TableDefinition.PrimaryKey.Columns
    End If
    Return Nothing
  End Function

  '  Convert key from string to KeyValue
  Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
    Dim retVal As KeyValue = Nothing

    If Not IsNothing(ProductsTable.Instance.TableDefinition.PrimaryKey) Then

      Dim isCompositeKey As Boolean = False
      Dim vals As Array
      isCompositeKey = ProductsTable.Instance.TableDefinition.PrimaryKey.IsCompositeKey

      ' An array is split per column only for composite keys; any other case, including a
      ' composite key given as one string, goes to ParseValue. AndAlso skips GetType when the key
      ' is not composite, so a Nothing key then reaches ParseValue as a Nothing string.
      If isCompositeKey AndAlso key.GetType().IsArray Then

        retVal = New KeyValue()
        Dim colValue As String = ""
        vals = CType(key, Array)
        If Not IsNothing(vals) Then
          Dim upperBound As Integer = vals.Length
          Dim valueArrayIndex As Integer = 0
          Dim col As BaseColumn
          Dim columns As ColumnList
          columns = ProductsTable.Instance.TableDefinition.PrimaryKey.Columns ' Lookup Columns

          ' Array elements are matched to key columns by position: for a two-column key and {"10",
          ' "3"}, the first key column gets "10" and the second gets "3". The array needs at least
          ' as many elements as there are key columns, or GetValue throws.
          For Each col In columns
            ' CType to String converts non-string elements, such as a boxed Integer, to their text
            ' form.
            colValue = CType(vals.GetValue(valueArrayIndex), [String])

            ' Remoted tables name key elements by UniqueName, and all other table types by
            ' InternalName.
            If ProductsTable.Instance.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Remoted Then
              retVal.AddElement(col.UniqueName, colValue)
            Else
              retVal.AddElement(col.InternalName, colValue)
            End If
            valueArrayIndex = valueArrayIndex + 1
          Next
        End If
      Else
        retVal = ProductsTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
      End If
    End If
    Return retVal
  End Function

End Class
