' Maps the Order_Details table onto typed .NET objects: a record class that reads and writes one
' row's five columns, and a table class that loads the table's metadata and runs queries. The
' table class builds its TableDefinition from an XML definition string when it is constructed,
' links a SQL data adapter to the connection named there, and then exposes each column by its
' fixed position in ColumnList. The record class resolves every column through the shared
' Order_DetailsTable singleton, so that singleton must finish Initialize before any record
' accessor runs. The shared helpers also go through the singleton, and most of them turn a blank
' string where-clause into no filter at all rather than an empty SqlFilter.
Option Explicit On

Imports BaseClasses
Imports BaseClasses.Data

''' <summary>
''' One row of Order_Details; values are stored as ColumnValue objects in the base PrimaryKeyRecord,
''' keyed by the column objects of the table singleton.
''' </summary>
<Serializable()> _
Public Class BaseOrder_DetailsRecord
  Inherits BaseClasses.Data.PrimaryKeyRecord


  ''' <summary>
  ''' Shared and read-only, so it is captured once on first use of the class; Shadows hides the base
  ''' member of the same name so every accessor below resolves columns against Order_DetailsTable.
  ''' </summary>
  Public Shared Shadows ReadOnly TableUtils As Order_DetailsTable = Order_DetailsTable.Instance

  ' Factory methods

  Protected Sub New()
    ' Binds a new, empty record to this table's metadata; protected, so only this class and
    ' derived classes can call it.
    MyBase.New(TableUtils)
  End Sub

  Protected Sub New(ByVal record As PrimaryKeyRecord)
    ' Passes an existing record to the base together with the same table metadata, so the result
    ' uses the same columns as the other constructor.
    MyBase.New(record, TableUtils)
  End Sub


' BEGIN USER CODE AREA
' END USER CODE AREA

#Region "Convenience methods to get/set values of fields"
    ' Convenience methods to get field values
  Public Function GetOrderIDValue() As ColumnValue
    ' Returns the raw ColumnValue, which may be Nothing or a database null, as the Specified
    ' properties check for both cases.
    Return MyBase.GetValue(TableUtils.OrderIDColumn)
  End Function

  Public Function GetOrderIDFieldValue() As Int32
    ' Converts without any null check: if GetValue returns Nothing the ToInt32 call throws
    ' NullReferenceException, so test OrderIDSpecified first when the value may be missing.
    Return CType(MyBase.GetValue(TableUtils.OrderIDColumn).ToInt32(), Int32)
  End Function

    ' Convenience method to set field values
  Public Sub SetOrderIDFieldValue(ByVal val As ColumnValue)
    ' Stores the given ColumnValue as-is, with no conversion.
    Me.SetValue(val, TableUtils.OrderIDColumn)
  End Sub

  Public Sub SetOrderIDFieldValue(ByVal val As String)
    ' Text goes through SetString, the same path NewRecord uses for every column, so any parsing
    ' of the string is left to the base record.
    Me.SetString(val, TableUtils.OrderIDColumn)
  End Sub

  Public Sub SetOrderIDFieldValue(ByVal val As Double)
    ' The Double, Decimal and Long overloads wrap the number in a new ColumnValue without rounding
    ' or a range check, so a value such as 3.7, or a Long above Int32.MaxValue, reaches the record
    ' unchanged and any narrowing happens later, in ColumnValue or the ToInt32 read.
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.OrderIDColumn)
  End Sub

  Public Sub SetOrderIDFieldValue(ByVal val As Decimal)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.OrderIDColumn)
  End Sub

  Public Sub SetOrderIDFieldValue(ByVal val As Long)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.OrderIDColumn)
  End Sub

  ' Convenience methods to get field values
  Public Function GetProductIDValue() As ColumnValue
    ' ProductID uses the same get/set pattern as OrderID and has the same null caveat on the typed
    ' read.
    Return MyBase.GetValue(TableUtils.ProductIDColumn)
  End Function

  Public Function GetProductIDFieldValue() As Int32
    Return CType(MyBase.GetValue(TableUtils.ProductIDColumn).ToInt32(), Int32)
  End Function

    ' Convenience method to set field values
  Public Sub SetProductIDFieldValue(ByVal val As ColumnValue)
    Me.SetValue(val, TableUtils.ProductIDColumn)
  End Sub

  Public Sub SetProductIDFieldValue(ByVal val As String)
    Me.SetString(val, TableUtils.ProductIDColumn)
  End Sub

  Public Sub SetProductIDFieldValue(ByVal val As Double)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.ProductIDColumn)
  End Sub

  Public Sub SetProductIDFieldValue(ByVal val As Decimal)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.ProductIDColumn)
  End Sub

  Public Sub SetProductIDFieldValue(ByVal val As Long)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.ProductIDColumn)
  End Sub

  ' Convenience methods to get field values
  Public Function GetUnitPriceValue() As ColumnValue
    Return MyBase.GetValue(TableUtils.UnitPriceColumn)
  End Function

  Public Function GetUnitPriceFieldValue() As Decimal
    ' The table class declares UnitPrice as a CurrencyColumn, and it is read back here as Decimal.
    Return CType(MyBase.GetValue(TableUtils.UnitPriceColumn).ToDecimal(), Decimal)
  End Function

    ' Convenience method to set field values
  Public Sub SetUnitPriceFieldValue(ByVal val As ColumnValue)
    Me.SetValue(val, TableUtils.UnitPriceColumn)
  End Sub

  Public Sub SetUnitPriceFieldValue(ByVal val As String)
    ' Currency text is passed to SetString unparsed, as with the other columns.
    Me.SetString(val, TableUtils.UnitPriceColumn)
  End Sub

  Public Sub SetUnitPriceFieldValue(ByVal val As Double)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.UnitPriceColumn)
  End Sub

  Public Sub SetUnitPriceFieldValue(ByVal val As Decimal)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.UnitPriceColumn)
  End Sub

  Public Sub SetUnitPriceFieldValue(ByVal val As Long)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.UnitPriceColumn)
  End Sub

  ' Convenience methods to get field values
  Public Function GetQuantityValue() As ColumnValue
    Return MyBase.GetValue(TableUtils.QuantityColumn)
  End Function

  Public Function GetQuantityFieldValue() As Int32
    Return CType(MyBase.GetValue(TableUtils.QuantityColumn).ToInt32(), Int32)
  End Function

    ' Convenience method to set field values
  Public Sub SetQuantityFieldValue(ByVal val As ColumnValue)
    Me.SetValue(val, TableUtils.QuantityColumn)
  End Sub

  Public Sub SetQuantityFieldValue(ByVal val As String)
    Me.SetString(val, TableUtils.QuantityColumn)
  End Sub

  Public Sub SetQuantityFieldValue(ByVal val As Double)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.QuantityColumn)
  End Sub

  Public Sub SetQuantityFieldValue(ByVal val As Decimal)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.QuantityColumn)
  End Sub

  Public Sub SetQuantityFieldValue(ByVal val As Long)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.QuantityColumn)
  End Sub

  ' Convenience methods to get field values
  Public Function GetDiscountValue() As ColumnValue
    Return MyBase.GetValue(TableUtils.DiscountColumn)
  End Function

  Public Function GetDiscountFieldValue() As Single
    ' Discount is read as Single even though setters accept Double and Decimal, so a stored 0.15
    ' comes back as the nearest single-precision value, not exactly 0.15.
    Return CType(MyBase.GetValue(TableUtils.DiscountColumn).ToSingle(), Single)
  End Function

    ' Convenience method to set field values
  Public Sub SetDiscountFieldValue(ByVal val As ColumnValue)
    Me.SetValue(val, TableUtils.DiscountColumn)
  End Sub

  Public Sub SetDiscountFieldValue(ByVal val As String)
    Me.SetString(val, TableUtils.DiscountColumn)
  End Sub

  Public Sub SetDiscountFieldValue(ByVal val As Double)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.DiscountColumn)
  End Sub

  Public Sub SetDiscountFieldValue(ByVal val As Decimal)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.DiscountColumn)
  End Sub

  Public Sub SetDiscountFieldValue(ByVal val As Long)
    Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
    Me.SetValue(tmpColumnValue, TableUtils.DiscountColumn)
  End Sub

#End Region

#Region "Convenience methods to get field names"

  ''' <summary>
  ''' Typed property over the same storage as the Get/Set methods; the setter accepts only Int32, so
  ''' no widening or narrowing is involved.
  ''' </summary>
  Public Property OrderID() As Int32
    Get
      Return MyBase.GetValue(TableUtils.OrderIDColumn).ToInt32()
    End Get
    Set(ByVal val As Int32)
      Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
      Me.SetValue(tmpColumnValue, TableUtils.OrderIDColumn)
    End Set
  End Property
  
  ''' <summary>
  ''' False both when no value was ever stored (Nothing) and when the stored value is a database
  ''' null; the typed getters make neither distinction.
  ''' </summary>
  Public ReadOnly Property OrderIDSpecified() As Boolean
    Get
      Dim val As ColumnValue = MyBase.GetValue(TableUtils.OrderIDColumn)
      If val Is Nothing OrElse val.IsNull Then
        Return False 
      End If
    Return True
    End Get
  End Property


  ''' <summary>
  ''' Returns the column's default from the table definition as text; it does not reflect anything
  ''' stored in this record.
  ''' </summary>
  Public ReadOnly Property OrderIDDefault() As String
    Get
      Return TableUtils.OrderIDColumn.DefaultValue
    End Get
  End Property

  Public Property ProductID() As Int32
    Get
      Return MyBase.GetValue(TableUtils.ProductIDColumn).ToInt32()
    End Get
    Set(ByVal val As Int32)
      Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
      Me.SetValue(tmpColumnValue, TableUtils.ProductIDColumn)
    End Set
  End Property
  
  Public ReadOnly Property ProductIDSpecified() As Boolean
    Get
      Dim val As ColumnValue = MyBase.GetValue(TableUtils.ProductIDColumn)
      If val Is Nothing OrElse val.IsNull Then
        Return False 
      End If
    Return True
    End Get
  End Property


  Public ReadOnly Property ProductIDDefault() As String
    Get
      Return TableUtils.ProductIDColumn.DefaultValue
    End Get
  End Property

  ''' <summary>
  ''' Decimal property over the CurrencyColumn; reading an unset value has the same Nothing risk as
  ''' the Get methods.
  ''' </summary>
  Public Property UnitPrice() As Decimal
    Get
      Return MyBase.GetValue(TableUtils.UnitPriceColumn).ToDecimal()
    End Get
    Set(ByVal val As Decimal)
      Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
      Me.SetValue(tmpColumnValue, TableUtils.UnitPriceColumn)
    End Set
  End Property
  
  Public ReadOnly Property UnitPriceSpecified() As Boolean
    Get
      Dim val As ColumnValue = MyBase.GetValue(TableUtils.UnitPriceColumn)
      If val Is Nothing OrElse val.IsNull Then
        Return False 
      End If
    Return True
    End Get
  End Property


  Public ReadOnly Property UnitPriceDefault() As String
    Get
      Return TableUtils.UnitPriceColumn.DefaultValue
    End Get
  End Property

  Public Property Quantity() As Int32
    Get
      Return MyBase.GetValue(TableUtils.QuantityColumn).ToInt32()
    End Get
    Set(ByVal val As Int32)
      Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
      Me.SetValue(tmpColumnValue, TableUtils.QuantityColumn)
    End Set
  End Property
  
  Public ReadOnly Property QuantitySpecified() As Boolean
    Get
      Dim val As ColumnValue = MyBase.GetValue(TableUtils.QuantityColumn)
      If val Is Nothing OrElse val.IsNull Then
        Return False 
      End If
    Return True
    End Get
  End Property


  Public ReadOnly Property QuantityDefault() As String
    Get
      Return TableUtils.QuantityColumn.DefaultValue
    End Get
  End Property

  ''' <summary>
  ''' The setter takes Single, so Double precision is lost before the value is stored.
  ''' </summary>
  Public Property Discount() As Single
    Get
      Return MyBase.GetValue(TableUtils.DiscountColumn).ToSingle()
    End Get
    Set(ByVal val As Single)
      Dim tmpColumnValue as ColumnValue = New ColumnValue(val)
      Me.SetValue(tmpColumnValue, TableUtils.DiscountColumn)
    End Set
  End Property
  
  Public ReadOnly Property DiscountSpecified() As Boolean
    Get
      Dim val As ColumnValue = MyBase.GetValue(TableUtils.DiscountColumn)
      If val Is Nothing OrElse val.IsNull Then
        Return False 
      End If
    Return True
    End Get
  End Property


  Public ReadOnly Property DiscountDefault() As String
    Get
      Return TableUtils.DiscountColumn.DefaultValue
    End Get
  End Property


#End Region

' BEGIN USER CODE AREA
' END USER CODE AREA
End Class

''' <summary>
''' Table-level metadata and shared query helpers for Order_Details; the record accessors and the
''' shared methods below all reach it through Order_DetailsTable.Instance.
''' </summary>
<Serializable()> _
Public Class BaseOrder_DetailsTable
  Inherits BaseClasses.Data.PrimaryKeyTable

  ' define the database metadata in form of UDD
  Private ReadOnly TableDefinitionString As String = Order_DetailsDefinition.GetXMLString()

  ''' <summary>
  ''' Initialize is Overridable and runs from the constructor, so a derived override executes before
  ''' that derived class's own field initializers, while this class's TableDefinitionString is
  ''' already set.
  ''' </summary>
  Protected Sub New()
    Me.Initialize()
    ' BEGIN USER CODE AREA
    ' END USER CODE AREA
  End Sub

  Protected Overridable Sub Initialize()
    ' Parses the XML definition; the columns are only filled into the new TableDefinition by the
    ' InitializeTableDefinition call that follows.
    Dim tableDef As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)    
    Me.TableDefinition = New TableDefinition()
    
    ' CreateQualifiedName yields "ValraNix.Business.Order_DetailsTable, ValraNix.Business", an
    ' assembly-qualified type name.
    Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.Order_DetailsTable")
    ' Must run before GetConnectionName and before any column accessor, since both read what this
    ' call fills in.
    tableDef.InitializeTableDefinition(Me.TableDefinition)
    Me.ConnectionName = tableDef.GetConnectionName()
    
    ' Names the concrete record type; GetRecords converts its list with
    ' ToArray(GetType(Order_DetailsRecord)), which throws InvalidCastException if the list holds
    ' any other type.
    Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.Order_DetailsRecord")
        ' Setup the DataAdapter
    Me.ApplicationName = "ValraNix"
    ' The adapter is created here so its AdapterMetaData can be copied into TableDefinition just
    ' below.
    Me.DataAdapter = New ValraNix.Data.Order_DetailsSqlTable()

    ' The cast throws InvalidCastException if the adapter does not derive from
    ' MicrosoftDynamicSQLAdapter.
    CType(Me.DataAdapter, BaseClasses.Data.SqlProvider.MicrosoftDynamicSQLAdapter).ConnectionName = Me.ConnectionName
    
    ' make sure we update the AdapterMetaData in the TableDefinition object
    Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData

    ' BEGIN USER CODE AREA
    ' END USER CODE AREA
    ' set the column code name and sqlcolumn name here for all the fields to improve performance
    Me.OrderIDColumn.CodeName = "OrderID"
    ' These accessors index ColumnList by position, so they depend on InitializeTableDefinition
    ' having loaded the columns in definition order.
    Me.ProductIDColumn.CodeName = "ProductID"
    Me.UnitPriceColumn.CodeName = "UnitPrice"
    Me.QuantityColumn.CodeName = "Quantity"
    Me.DiscountColumn.CodeName = "Discount"

  End Sub

#Region "Convenience methods to get to field names"


  Public ReadOnly Property OrderIDColumn() As BaseClasses.Data.NumberColumn
    Get
      ' Position 0 must be a NumberColumn; if the XML definition reorders columns, this cast fails
      ' or returns the wrong column.
      Return CType(Me.TableDefinition.ColumnList(0), BaseClasses.Data.NumberColumn)
    End Get 
  End Property

  ''' <summary>
  ''' Shared shortcut to the same column object, reached through the singleton instead of a table
  ''' instance.
  ''' </summary>
  Public Shared ReadOnly Property OrderID() As BaseClasses.Data.NumberColumn
    Get
      Return Order_DetailsTable.Instance.OrderIDColumn
    End Get 
  End Property


  Public ReadOnly Property ProductIDColumn() As BaseClasses.Data.NumberColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(1), BaseClasses.Data.NumberColumn)
    End Get 
  End Property

  Public Shared ReadOnly Property ProductID() As BaseClasses.Data.NumberColumn
    Get
      Return Order_DetailsTable.Instance.ProductIDColumn
    End Get 
  End Property


  Public ReadOnly Property UnitPriceColumn() As BaseClasses.Data.CurrencyColumn
    Get
      ' Position 2 is cast to CurrencyColumn, unlike the NumberColumn casts used for the other
      ' four positions.
      Return CType(Me.TableDefinition.ColumnList(2), BaseClasses.Data.CurrencyColumn)
    End Get 
  End Property

  Public Shared ReadOnly Property UnitPrice() As BaseClasses.Data.CurrencyColumn
    Get
      Return Order_DetailsTable.Instance.UnitPriceColumn
    End Get 
  End Property


  Public ReadOnly Property QuantityColumn() As BaseClasses.Data.NumberColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(3), BaseClasses.Data.NumberColumn)
    End Get 
  End Property

  Public Shared ReadOnly Property Quantity() As BaseClasses.Data.NumberColumn
    Get
      Return Order_DetailsTable.Instance.QuantityColumn
    End Get 
  End Property


  Public ReadOnly Property DiscountColumn() As BaseClasses.Data.NumberColumn
    Get
      ' Discount is a NumberColumn on the table even though the record reads it as Single.
      Return CType(Me.TableDefinition.ColumnList(4), BaseClasses.Data.NumberColumn)
    End Get 
  End Property

  Public Shared ReadOnly Property Discount() As BaseClasses.Data.NumberColumn
    Get
      Return Order_DetailsTable.Instance.DiscountColumn
    End Get 
  End Property


#End Region

  ' shared convenience methods
  ' They allow you to work with records without getting their table instance

  ' GetRecords Methods

  Public Overloads Shared Function GetRecords(ByVal where As String) As Order_DetailsRecord()
    ' With no explicit page, queries start at MIN_PAGE_NUMBER and return at most MAX_BATCH_SIZE
    ' rows, so large tables are truncated silently.
    Return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
  End Function

  Public Overloads Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As Order_DetailsRecord()
    Return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
  End Function

  Public Overloads Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As Order_DetailsRecord()
    Dim aFilter as SqlFilter = Nothing
    ' A Nothing, empty or whitespace-only clause leaves aFilter as Nothing, so GetRecordList
    ' receives no filter instead of an empty SqlFilter.
    If Not where Is Nothing AndAlso Not where.Trim = "" Then aFilter = New SqlFilter(where)
    Dim recList As ArrayList = Order_DetailsTable.Instance.GetRecordList(aFilter, orderBy, pageIndex, pageSize)
    ' ArrayList.ToArray with a type creates a typed array, so callers get Order_DetailsRecord()
    ' instead of Object().
    Return CType(recList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
  End Function

  Public Overloads Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As Order_DetailsRecord()
    ' Calls where.GetFilter() directly, so where must not be Nothing here; the Export overload
    ' handles that case differently.
    Dim recList As ArrayList = Order_DetailsTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
    Return CType(recList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
  End Function
  ' GetRecordCount Methods

  Public Overloads Shared Function GetRecordCount(ByVal where As String) As Integer
    Dim aFilter as SqlFilter = Nothing
    If Not where Is Nothing AndAlso Not where.Trim = "" Then aFilter = New SqlFilter(where)
    ' Uses the same blank-clause rule as GetRecords and passes no ordering, since ordering does
    ' not affect a count.
    Return CType(Order_DetailsTable.Instance.GetRecordListCount(aFilter, Nothing), Int32)
  End Function

  Public Overloads Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
    Return CType(Order_DetailsTable.Instance.GetRecordListCount(where.GetFilter(), Nothing), Int32)
  End Function
 
  ' GetRecord Methods

  Public Overloads Shared Function GetRecord(ByVal where As String) As Order_DetailsRecord
    Dim orderBy As OrderBy = Nothing
    ' A typed Nothing local selects the OrderBy overload unambiguously.
    Return GetRecord(where, orderBy)
  End Function
  Public Overloads Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As Order_DetailsRecord
    Dim aFilter as SqlFilter = Nothing
    If Not where Is Nothing AndAlso Not where.Trim = "" Then aFilter = New SqlFilter(where)
    ' Fetches only MIN_BATCH_SIZE rows from the first page, because just the first record is used.
    Dim recList As ArrayList = Order_DetailsTable.Instance.GetRecordList(aFilter, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)
    ' Assigning to the function name sets the return value; it stays Nothing when no row matches.
    GetRecord = Nothing
    If recList.Count > 0 Then GetRecord = CType(recList(0), Order_DetailsRecord)
  End Function

  ' GetValues Methods (for one column)

  Public Overloads Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
    ' Builds a selection of this single column; GetColumnValues returns its values as strings.
    Dim selList As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
    selList.AddColumn(col)
    ' maxItems serves as the page size of the first page, so at most maxItems values are returned.
    Return Order_DetailsTable.Instance.GetColumnValues(selList, where.GetFilter(), orderBy, MIN_PAGE_NUMBER, maxItems)
  End Function

  ' GetDataTable Methods

  Public Overloads Shared Function GetDataTable(ByVal where As String) As DataTable
    ' Loads the records first, so the DataTable has the same paging limit as GetRecords.
    Dim recs As Order_DetailsRecord() = GetRecords(where)
    Return Order_DetailsTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  Public Overloads Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
    Dim recs As Order_DetailsRecord() = GetRecords(where, orderBy)
    Return Order_DetailsTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  Public Overloads Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
    Dim recs As Order_DetailsRecord() = GetRecords(where, orderBy, pageIndex, pageSize)
    Return Order_DetailsTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  ' DeleteRecords Methods

  Public Overloads Shared Sub DeleteRecords(ByVal where As String)
    ' In VB, comparing a String to Nothing with = is also True for "", so Nothing and empty both
    ' exit here; the next check adds whitespace, so a blank clause never deletes without a filter.
    If where = Nothing Then Exit Sub
    If where.Trim = "" Then Exit Sub
    Dim aFilter as SqlFilter = New SqlFilter(where)
    Order_DetailsTable.Instance.DeleteRecordList(aFilter)
  End Sub

  ' Export Methods

  Public Overloads Shared Function Export(ByVal where As String) As String
    Dim aFilter as SqlFilter = Nothing
    If Not where Is Nothing AndAlso Not where.Trim = "" Then aFilter = New SqlFilter(where)
    ' Same blank-clause rule as GetRecords: no filter is passed when the text is blank.
    Return Order_DetailsTable.Instance.ExportRecordData(aFilter)
  End Function

  Public Overloads Shared Function Export(ByVal where As WhereClause) As String
    Dim aFilter as BaseFilter = Nothing
    ' A Nothing WhereClause here means no filter, whereas GetRecords and GetSum would call
    ' GetFilter on it.
    If Not where Is Nothing Then aFilter = where.GetFilter()
    Return Order_DetailsTable.Instance.ExportRecordData(aFilter)
  End Function

  ' GetSum Methods 

  Public Overloads Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
    Dim selList As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, False)
    ' The Sum operation is applied to the column, and GetColumnStatistics returns the result as a
    ' string within the given page window.
    selList.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
    Return Order_DetailsTable.Instance.GetColumnStatistics(selList, where.GetFilter(), orderBy, pageIndex, pageSize)
  End Function

  ' GetCount Methods 

  Public Overloads Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
    Dim selList As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, False)
    ' Same as GetSum but with the Count operation.
    selList.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
    Return Order_DetailsTable.Instance.GetColumnStatistics(selList, where.GetFilter(), orderBy, pageIndex, pageSize)
  End Function

    ' Return all the columns for this table
  Public Shared Function GetColumns() as BaseColumn()
    ' Returns the columns as an array, while GetColumnList returns the ColumnList that the
    ' positional accessors index.
    Return Order_DetailsTable.Instance.TableDefinition.Columns
  End Function

  Public Shared Function GetColumnList() as ColumnList
    Return Order_DetailsTable.Instance.TableDefinition.ColumnList
  End Function

  Public Shared Function CreateNewRecord() as IRecord
      Return Order_DetailsTable.Instance.CreateRecord()
  End Function

  Public Shared Function CreateNewRecord(ByVal tempId as String) as IRecord
      Return Order_DetailsTable.Instance.CreateRecord(tempId)
    End Function

  Public Shared Function isReadOnlyColumn(ByVal columnName As String) as Boolean
     Dim column As BaseColumn = GetColumn(columnName)
     ' An unknown column name is reported as read-only, so callers do not write to it.
     If(IsNothing(column)) Then Return True 
     Return column.IsValuesReadOnly   
  End Function

  Public Shared Function GetColumn(ByVal uniqueColumnName as String) as BaseColumn
    ' Looks the column up by its unique name, not by CodeName or position.
    Return Order_DetailsTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
  End Function


  ' Get the record given the KeyValue
  Public Overloads Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As Order_DetailsRecord
    ' bMutable is passed through to GetRecordData unchanged; the string key is handed over without
    ' parsing here.
    Return CType(Order_DetailsTable.Instance.GetRecordData(id, bMutable), Order_DetailsRecord)
  End Function

  ' Get the record given the KeyValue
  Public Overloads Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As Order_DetailsRecord
    Return CType(Order_DetailsTable.Instance.GetRecordData(id, bMutable), Order_DetailsRecord)
  End Function

    Public Function NewRecord( _
       ByVal OrderIDValue As String, _
       ByVal ProductIDValue As String, _
       ByVal UnitPriceValue As String, _
       ByVal QuantityValue As String, _
       ByVal DiscountValue As String) As KeyValue

    ' Instance method: all five values go in as text through SetString, then Create is called and
    ' the new record's key is returned.
    Dim rec As IPrimaryKeyRecord = CType((Me.CreateRecord),IPrimaryKeyRecord)
    rec.SetString(OrderIDValue, Me.OrderIDColumn)
    rec.SetString(ProductIDValue, Me.ProductIDColumn)
    rec.SetString(UnitPriceValue, Me.UnitPriceColumn)
    rec.SetString(QuantityValue, Me.QuantityColumn)
    rec.SetString(DiscountValue, Me.DiscountColumn)
      rec.Create()
      Return rec.GetID()
	  End Function

    Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
      ' Removes one record by key through the singleton.
      Order_DetailsTable.Instance.DeleteOneRecord(kv)
    End Sub

    ' Check if the record with primary key 'kv' exists.
    ' There are cases when this function will return True even if the record is not physically in the database. 
    ' This happens when the record is logically deleted. Therefore it's a bad idea 
    ' to use this function for checking if the record exists before Inserting a new record. 
    ' That's why the Insert() function will throw an exception if it tries to insert a record
    ' which logically exists.
    Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
      ' A database error is passed on. Any other exception from GetRecord yields False.
      Dim bRet As Boolean = True
      Try
        GetRecord(kv, False)
      Catch ex As System.Data.Common.DbException
        ' A bare Throw rethrows the same exception and keeps its original stack trace.
        Throw
      Catch ex As Exception
        ' The result of GetRecord is discarded; only whether it threw matters.
        bRet = False
      End Try
      Return bRet
    End Function

    Public Shared Function GetPrimaryKeyColumns() As ColumnList
      ' Nothing is returned when the definition has no primary key, so callers must check the
      ' result before iterating it.
      If Not IsNothing(Order_DetailsTable.Instance.TableDefinition.PrimaryKey) Then
        Return CType(Order_DetailsTable.Instance.TableDefinition.PrimaryKey,BaseKey).Columns
      End If
	  ' if there is no primary key defined on the table, just return null.
		Return Nothing
    End Function


		' this function will take the Object and build a KeyValue
    ' The Key parameter could be:
    '   a KeyValue
    '   An object array
    '   A hashtable
    '   an Integer;  in case of integer it will only work if the PK has only one colum which is integer
	Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
		' Returns Nothing when the table has no primary key.
		Dim retVal As KeyValue = Nothing
		If (Not IsNothing(Order_DetailsTable.Instance.TableDefinition.PrimaryKey)) Then
			Dim isComposite As Boolean = False
			' The array branch applies only to composite keys; a single-column key always goes
			' through ParseValue, even when an array is passed.
			isComposite = CType(Order_DetailsTable.Instance.TableDefinition.PrimaryKey,BaseKey).IsCompositeKey
			' if the PK is composite and value passed is an array
			If (isComposite AndAlso key.GetType().IsArray) Then
				' Array elements are matched to key columns by position: for a two-column key and
				' {"7","3"}, the first key column gets "7" and the second gets "3".
				Dim valueArray As System.Array = CType(key, System.Array)
				retVal = New KeyValue
				Dim valueArrayAsString As String = ""
				If Not(IsNothing(valueArray)) Then
					Dim totalKeys As Integer = valueArray.Length
					Dim keyColumns As ColumnList = CType(Order_DetailsTable.Instance.TableDefinition.PrimaryKey,BaseKey).Columns
					Dim counter As Integer = 0
					Dim column As BaseColumn
					For Each column In keyColumns
						' CType to String turns a numeric element such as 7 into "7" before it is
						' added to the key.
						Dim currentValue As String = CType(valueArray.GetValue(counter), String)
						' Key tables defined from a query are keyed by UniqueName; all other key
						' tables use InternalName.
						If (Order_DetailsTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.UserDefinedFromQuery) Then
							retVal.AddElement(column.UniqueName, currentValue)
						Else
							retVal.AddElement(column.InternalName, currentValue)
						End If
						counter = counter + 1
					Next
				End If
			Else
        ' A non-array key is converted to text first, so an Integer 42 becomes "42" and is then
        ' parsed by the primary key definition.
        retVal = Order_DetailsTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
			End If

		End If
		' Nothing here means there is no primary key; in the array branch an empty KeyValue is
		' still returned.
		Return retVal
	End Function



End Class
