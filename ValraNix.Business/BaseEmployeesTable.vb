' Gives typed access to the employee table: its column layout, record queries, counts, exports,
' creation, deletion and primary-key parsing. Initialize builds the table definition from an XML
' string, attaches a SQL adapter, and fixes the code name of each column by its position in the
' column list. Every Shared member goes through the EmployeesTable.Instance singleton, so the
' static API and the instance properties read the same definition and adapter. String filters are
' turned into SqlFilter objects, and WhereClause filters into the result of GetFilter, before
' being handed to the inherited record-list, statistics and delete methods.
Option Strict On

Imports System
Imports BaseClasses
Imports BaseClasses.Data
Imports System.Data

Imports ValraNix.Data


''' <summary>
''' Serializable base for the employee table. All column positions, class names and the adapter are
''' set up once in Initialize, and the Shared helpers reach that state through
''' EmployeesTable.Instance rather than through a new object.
''' </summary>
<Serializable()> _
Public Class BaseEmployeesTable
    Inherits PrimaryKeyTable


    ''' <summary>
    ''' The XML definition is read in the field initializer, which runs before the constructor body,
    ''' so it is already set when New calls Initialize.
    ''' </summary>
    Private ReadOnly TableDefinitionString As String = EmployeesDefinition.GetXMLString()
    
    Protected Sub New()
        Initialize()
    End Sub
    
    ''' <summary>
    ''' The order of steps matters here. The definition must be filled from the XML at the
    ''' InitializeTableDefinition call before the connection name is read and before any column
    ''' property indexes ColumnList. The adapter must exist before its metadata is copied back onto
    ''' the definition.
    ''' </summary>
    Protected Overridable Sub Initialize()

        Dim tableDef As New XmlTableDefinition(TableDefinitionString)
        TableDefinition = New TableDefinition()
        ' The assembly-qualified name of the concrete subclass, not this base class, is stored so
        ' that the definition refers to the type callers actually use.
        TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.EmployeesTable")
        tableDef.InitializeTableDefinition(TableDefinition)
        ConnectionName = tableDef.GetConnectionName()
        RecordClassName = System.Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.EmployeesRecord")
        ApplicationName = "ValraNix" 
        DataAdapter = New EmployeesSqlTable()
        ' DataAdapter is typed as the general adapter, so it is cast back to set the connection
        ' name taken from the XML definition.
        CType(Me.DataAdapter, EmployeesSqlTable).ConnectionName = ConnectionName
        TableDefinition.AdapterMetaData = DataAdapter.AdapterMetaData
        ' These assignments rely on ColumnList already being populated. Run before the XML
        ' initialization above, the indexed getters would fail.
        EmployeeIDColumn.CodeName = "EmployeeID"
        LastNameColumn.CodeName = "LastName"
        FirstNameColumn.CodeName = "FirstName"
        TitleColumn.CodeName = "Title"
        TitleOfCourtesyColumn.CodeName = "TitleOfCourtesy"
        EmailAddressColumn.CodeName = "EmailAddress"
        BirthDateColumn.CodeName = "BirthDate"
        HireDateColumn.CodeName = "HireDate"
        AddressColumn.CodeName = "Address"
        CityColumn.CodeName = "City"
        RegionColumn.CodeName = "Region"
        PostalCodeColumn.CodeName = "PostalCode"
        CountryColumn.CodeName = "Country"
        HomePhoneColumn.CodeName = "HomePhone"
        ExtensionColumn.CodeName = "Extension"
        ReportsToColumn.CodeName = "ReportsTo"
        PasswordColumn.CodeName = "Password"
        PhotoColumn.CodeName = "Photo"
        NotesColumn.CodeName = "Notes"
        
    End Sub

    ''' <summary>
    ''' Each column property casts a fixed position in ColumnList to its column type. The XML
    ''' definition must list the columns in this order (0 to 18), or the cast throws
    ''' InvalidCastException or returns the wrong column.
    ''' </summary>
    Public ReadOnly Property EmployeeIDColumn() As NumberColumn
        Get
            Return CType(TableDefinition.ColumnList(0), NumberColumn)
        End Get
    End Property
    ''' <summary>
    ''' The Shared twin of each column property goes through the singleton, so callers can name a
    ''' column in filters without holding a table instance.
    ''' </summary>
    Public Shared ReadOnly Property EmployeeID() As NumberColumn
        Get
            Return EmployeesTable.Instance.EmployeeIDColumn
        End Get
    End Property
   
    Public ReadOnly Property LastNameColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(1), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property LastName() As StringColumn
        Get
            Return EmployeesTable.Instance.LastNameColumn
        End Get
    End Property
   
    Public ReadOnly Property FirstNameColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(2), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property FirstName() As StringColumn
        Get
            Return EmployeesTable.Instance.FirstNameColumn
        End Get
    End Property
   
    Public ReadOnly Property TitleColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(3), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Title() As StringColumn
        Get
            Return EmployeesTable.Instance.TitleColumn
        End Get
    End Property
   
    Public ReadOnly Property TitleOfCourtesyColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(4), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property TitleOfCourtesy() As StringColumn
        Get
            Return EmployeesTable.Instance.TitleOfCourtesyColumn
        End Get
    End Property
   
    Public ReadOnly Property EmailAddressColumn() As EmailColumn
        Get
            Return CType(TableDefinition.ColumnList(5), EmailColumn)
        End Get
    End Property
    Public Shared ReadOnly Property EmailAddress() As EmailColumn
        Get
            Return EmployeesTable.Instance.EmailAddressColumn
        End Get
    End Property
   
    Public ReadOnly Property BirthDateColumn() As DateColumn
        Get
            Return CType(TableDefinition.ColumnList(6), DateColumn)
        End Get
    End Property
    Public Shared ReadOnly Property BirthDate() As DateColumn
        Get
            Return EmployeesTable.Instance.BirthDateColumn
        End Get
    End Property
   
    Public ReadOnly Property HireDateColumn() As DateColumn
        Get
            Return CType(TableDefinition.ColumnList(7), DateColumn)
        End Get
    End Property
    Public Shared ReadOnly Property HireDate() As DateColumn
        Get
            Return EmployeesTable.Instance.HireDateColumn
        End Get
    End Property
   
    Public ReadOnly Property AddressColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(8), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Address() As StringColumn
        Get
            Return EmployeesTable.Instance.AddressColumn
        End Get
    End Property
   
    Public ReadOnly Property CityColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(9), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property City() As StringColumn
        Get
            Return EmployeesTable.Instance.CityColumn
        End Get
    End Property
   
    Public ReadOnly Property RegionColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(10), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Region() As StringColumn
        Get
            Return EmployeesTable.Instance.RegionColumn
        End Get
    End Property
   
    Public ReadOnly Property PostalCodeColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(11), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property PostalCode() As StringColumn
        Get
            Return EmployeesTable.Instance.PostalCodeColumn
        End Get
    End Property
   
    Public ReadOnly Property CountryColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(12), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Country() As StringColumn
        Get
            Return EmployeesTable.Instance.CountryColumn
        End Get
    End Property
   
    Public ReadOnly Property HomePhoneColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(13), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property HomePhone() As StringColumn
        Get
            Return EmployeesTable.Instance.HomePhoneColumn
        End Get
    End Property
   
    Public ReadOnly Property ExtensionColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(14), StringColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Extension() As StringColumn
        Get
            Return EmployeesTable.Instance.ExtensionColumn
        End Get
    End Property
   
    Public ReadOnly Property ReportsToColumn() As NumberColumn
        Get
            Return CType(TableDefinition.ColumnList(15), NumberColumn)
        End Get
    End Property
    Public Shared ReadOnly Property ReportsTo() As NumberColumn
        Get
            Return EmployeesTable.Instance.ReportsToColumn
        End Get
    End Property
   
    ''' <summary>
    ''' Position 16 is typed as a PasswordColumn, and position 17 below as an ImageColumn. A
    ''' reordered definition shows up here as a cast failure.
    ''' </summary>
    Public ReadOnly Property PasswordColumn() As PasswordColumn
        Get
            Return CType(TableDefinition.ColumnList(16), PasswordColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Password() As PasswordColumn
        Get
            Return EmployeesTable.Instance.PasswordColumn
        End Get
    End Property
   
    Public ReadOnly Property PhotoColumn() As ImageColumn
        Get
            Return CType(TableDefinition.ColumnList(17), ImageColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Photo() As ImageColumn
        Get
            Return EmployeesTable.Instance.PhotoColumn
        End Get
    End Property
   
    Public ReadOnly Property NotesColumn() As ClobColumn
        Get
            Return CType(TableDefinition.ColumnList(18), ClobColumn)
        End Get
    End Property
    Public Shared ReadOnly Property Notes() As ClobColumn
        Get
            Return EmployeesTable.Instance.NotesColumn
        End Get
    End Property
   

    ' GetRecords


    Public Overloads Shared Function GetRecords(ByVal where As String) As EmployeesRecord()
        ' With no ordering, the result is the first page at the largest batch size BaseTable
        ' allows.
        Return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    End Function
        
    Public Overloads Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As EmployeesRecord()
       Return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    End Function
        
    ''' <summary>
    ''' A null, empty or whitespace-only where string leaves the filter as Nothing. For example, "
    ''' " trims to "" and no SqlFilter is built. The ArrayList from the base query is then copied
    ''' into a strongly typed array.
    ''' </summary>
    Public Overloads Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex as Integer, ByVal pageSize As Integer) As EmployeesRecord()
        Dim aFilter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim = "" Then
            aFilter = New SqlFilter(where)
        End If
        Dim recordList As ArrayList = EmployeesTable.Instance.GetRecordList(aFilter, orderBy, pageIndex, pageSize)
        Return CType(recordList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
        
    End Function
        
    ''' <summary>
    ''' This overload calls where.GetFilter() without a null check, so the where argument must not
    ''' be Nothing.
    ''' </summary>
    Public Overloads Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex as Integer, ByVal pageSize As Integer) As EmployeesRecord()
        Dim recordList As ArrayList = EmployeesTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
        Return CType(recordList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
    End Function
    
    ''' <summary>
    ''' Applies the same blank-string rule as GetRecords. No ordering is passed, since it does not
    ''' affect a count, and the result is narrowed with CInt.
    ''' </summary>
    Public Overloads Shared Function GetRecordCount(ByVal where As String) As Integer
        Dim aFilter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim = "" Then
            aFilter = New SqlFilter(where)
        End If
        Return CInt(EmployeesTable.Instance.GetRecordListCount(aFilter, Nothing))
        
    End Function
    
    Public Overloads Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
        Return CInt(EmployeesTable.Instance.GetRecordListCount(where.GetFilter(), Nothing))
    End Function
    
    ' GetRecords End


    ' GetRecord


    Public Overloads Shared Function GetRecord(ByVal where As String) As EmployeesRecord
        ' A typed local Nothing is used so that the call binds to the (String, OrderBy) overload
        ' rather than to the (String, Boolean) id lookup.
        Dim orderBy As OrderBy = Nothing
        Return GetRecord(where, orderBy)
    End Function


    ''' <summary>
    ''' Asks for the first page at the minimum batch size and keeps only element 0. With several
    ''' matches, orderBy decides which one comes back. With no match, the result is Nothing.
    ''' </summary>
    Public Overloads Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As EmployeesRecord
        Dim aFilter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim = "" Then
            aFilter = New SqlFilter(where)
        End If
        Dim recordList As ArrayList = EmployeesTable.Instance.GetRecordList(aFilter, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)
        Dim aRec As EmployeesRecord = Nothing
        If recordList.Count > 0 Then
            aRec = CType(recordList(0), EmployeesRecord)
        End If

        Return aRec
    End Function

    ' GetValues One Column for many records.
    Public Overloads Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
        
        ' Selects the single column passed in. maxItems is used as the page size of the first
        ' page, so it caps how many values come back.
        Dim aSelection As SqlBuilderColumnSelection = new SqlBuilderColumnSelection(false, True)
        aSelection.AddColumn(col)
        Return EmployeesTable.Instance.GetColumnValues(aSelection, where.GetFilter(), orderBy, BaseTable.MIN_PAGE_NUMBER, maxItems)
    End Function


    ' GetDataTable
        
    Public Overloads Shared Function GetDataTable(ByVal where As String) As DataTable
        ' Each GetDataTable overload first loads the typed records into memory through the
        ' matching GetRecords overload, then builds the DataTable from that array.
        Dim recordList() As EmployeesRecord = GetRecords(where)
        Return EmployeesTable.Instance.CreateDataTable(recordList, Nothing)
    End Function
        
    Public Overloads Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
        Dim recordList() As EmployeesRecord = GetRecords(where, orderBy) 
        Return EmployeesTable.Instance.CreateDataTable(recordList, Nothing)
        
    End Function
        
    Public Overloads Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
        Dim recordList() As EmployeesRecord = GetRecords(where, orderBy, pageIndex, pageSize)
        Return EmployeesTable.Instance.CreateDataTable(recordList, Nothing)
       
    End Function
    
    ''' <summary>
    ''' A blank filter makes this method return without calling DeleteRecordList.
    ''' </summary>
    Public Shared Sub DeleteRecords(ByVal where As String)
       
        ' In VB, comparing a String to Nothing with = is also true for "". This line therefore
        ' catches both null and empty, and the Trim check below catches whitespace-only input.
        If where = Nothing Then
            Exit Sub
        End If
        
        If where.Trim = "" Then
            Exit Sub
        End If
        
        Dim aFilter As SqlFilter = new SqlFilter(where)
        
        EmployeesTable.Instance.DeleteRecordList(aFilter)
    End Sub
    
       
   ''' <summary>
   ''' A blank or null where string exports with a Nothing filter.
   ''' </summary>
   Public Shared Function Export(ByVal where As String) As String
        Dim aFilter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim = "" Then
            aFilter = New SqlFilter(where)
        End If

        Return EmployeesTable.Instance.ExportRecordData(aFilter)   
   End Function

   ''' <summary>
   ''' Unlike the other WhereClause overloads, this one accepts Nothing and passes a Nothing filter
   ''' on.
   ''' </summary>
   Public Shared Function Export(ByVal where As WhereClause) As String
        Dim aFilter As BaseFilter = Nothing
		If Not where Is Nothing Then
            aFilter = where.GetFilter
        End If        
        
		Return EmployeesTable.Instance.ExportRecordData(aFilter)   
   End Function
    
   ''' <summary>
   ''' Builds a selection holding one Sum operation on the column. The statistic comes back from the
   ''' base class as a String, not as a number.
   ''' </summary>
   Public Overloads Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex as Integer, ByVal pageSize As Integer) As String

        Dim aSelection As SqlBuilderColumnSelection = new SqlBuilderColumnSelection(false, false)
        aSelection.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
        Return EmployeesTable.Instance.GetColumnStatistics(aSelection, where.GetFilter(), orderBy, pageIndex, pageSize)

    End Function

    ''' <summary>
    ''' Same as GetSum but with a Count operation. The result is also returned as a String.
    ''' </summary>
    Public Overloads Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex as Integer, ByVal pageSize As Integer) As String

        Dim aSelection As SqlBuilderColumnSelection = new SqlBuilderColumnSelection(false, False)
        aSelection.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
        Return EmployeesTable.Instance.GetColumnStatistics(aSelection, where.GetFilter(), orderBy, pageIndex, pageSize)

    End Function

    ''' <summary>
    ''' Returns the definition's own column collection from the singleton, as filled from the XML
    ''' during Initialize.
    ''' </summary>
    Public Shared Function GetColumns() As BaseColumn()
        
        Return EmployeesTable.Instance.TableDefinition.Columns
        
    End Function
    
    Public Shared Function GetColumnList() As ColumnList
             
        Return EmployeesTable.Instance.TableDefinition.ColumnList
        
    End Function
    
    ''' <summary>
    ''' Creates the record through the singleton. The overload below passes a temporary id on to
    ''' CreateRecord.
    ''' </summary>
    Public Shared Function CreateNewRecord() As IRecord
        Return EmployeesTable.Instance.CreateRecord()
    End Function
    
    Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
        Return EmployeesTable.Instance.CreateRecord(tempId)
    End Function
    
    ''' <summary>
    ''' A name that matches no column counts as read-only, so unknown columns are treated as not
    ''' editable.
    ''' </summary>
    Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
        Dim col As BaseColumn = GetColumn(columnName)
        Return IsNothing(col) OrElse col.IsValuesReadOnly
    End Function

    ''' <summary>
    ''' Looks the column up by its unique name in the singleton's definition.
    ''' </summary>
    Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
        Return EmployeesTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
    End Function
    
    ''' <summary>
    ''' Fetches by primary key through GetRecordData, with bMutable passed on unchanged, and casts
    ''' the result to the employee record type.
    ''' </summary>
    Public Overloads Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As EmployeesRecord
       
        Return CType(EmployeesTable.Instance.GetRecordData(id, bMutable), EmployeesRecord)
        
    End Function
    
    Public Overloads Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As EmployeesRecord
       
        Return CType(EmployeesTable.Instance.GetRecordData(id, bMutable), EmployeesRecord)
        
    End Function
    
    ''' <summary>
    ''' This is an instance method, unlike the other helpers. Every field arrives as a string and is
    ''' converted by SetString for its column. No value is taken for EmployeeID; the key is read
    ''' back after Create.
    ''' </summary>
    Public Overloads Function NewRecord(ByVal LastNameValue as String, _
        ByVal FirstNameValue as String, _
        ByVal TitleValue as String, _
        ByVal TitleOfCourtesyValue as String, _
        ByVal EmailAddressValue as String, _
        ByVal BirthDateValue as String, _
        ByVal HireDateValue as String, _
        ByVal AddressValue as String, _
        ByVal CityValue as String, _
        ByVal RegionValue as String, _
        ByVal PostalCodeValue as String, _
        ByVal CountryValue as String, _
        ByVal HomePhoneValue as String, _
        ByVal ExtensionValue as String, _
        ByVal ReportsToValue as String, _
        ByVal PasswordValue as String, _
        ByVal PhotoValue as String, _
        ByVal NotesValue as String) As KeyValue

        ' CreateRecord returns a general record. It is cast to IPrimaryKeyRecord so that Create
        ' and GetID are available.
        Dim newRec as IPrimaryKeyRecord = CType(Me.CreateRecord(), IPrimaryKeyRecord)
        
        newRec.SetString(LastNameValue, Me.LastNameColumn)
        newRec.SetString(FirstNameValue, Me.FirstNameColumn)
        newRec.SetString(TitleValue, Me.TitleColumn)
        newRec.SetString(TitleOfCourtesyValue, Me.TitleOfCourtesyColumn)
        newRec.SetString(EmailAddressValue, Me.EmailAddressColumn)
        newRec.SetString(BirthDateValue, Me.BirthDateColumn)
        newRec.SetString(HireDateValue, Me.HireDateColumn)
        newRec.SetString(AddressValue, Me.AddressColumn)
        newRec.SetString(CityValue, Me.CityColumn)
        newRec.SetString(RegionValue, Me.RegionColumn)
        newRec.SetString(PostalCodeValue, Me.PostalCodeColumn)
        newRec.SetString(CountryValue, Me.CountryColumn)
        newRec.SetString(HomePhoneValue, Me.HomePhoneColumn)
        newRec.SetString(ExtensionValue, Me.ExtensionColumn)
        newRec.SetString(ReportsToValue, Me.ReportsToColumn)
        newRec.SetString(PasswordValue, Me.PasswordColumn)
        newRec.SetString(PhotoValue, Me.PhotoColumn)
        newRec.SetString(NotesValue, Me.NotesColumn)
        ' Create must run before GetID so that the returned KeyValue identifies the stored record.
        newRec.Create()
        Return newRec.GetID()
        
    End Function

    ''' <summary>
    ''' Passes the key to the singleton's DeleteOneRecord.
    ''' </summary>
    Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
        EmployeesTable.Instance.DeleteOneRecord(kv)
    End Sub
    
    ''' <summary>
    ''' A database error is passed on. Any other exception during the lookup gives False.
    ''' </summary>
    Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
        
        ' The result starts as True and only becomes False when the lookup throws a non-database
        ' exception. What GetRecord returns is never checked.
        Dim recordExists As Boolean = True
        
        Try
            ' Fetches read-only, because the record is only probed and not changed.
            GetRecord(kv, false)
        Catch ex As System.Data.Common.DbException
            Throw
        Catch ex As System.Exception
            recordExists = False
        End Try
        
        Return recordExists
    End Function
    
	''' <summary>
	''' Returns Nothing when the table definition has no primary key.
	''' </summary>
	Public Shared Function GetPrimaryKeyColumns() As ColumnList
		If Not IsNothing( EmployeesTable.Instance.TableDefinition.PrimaryKey ) Then
			Return CType(EmployeesTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
		End If
		
		Return Nothing
	End Function

    ''' <summary>
    ''' Returns Nothing when there is no primary key. A composite key given as an array is built
    ''' element by element. Anything else is cast to String and parsed by the key itself.
    ''' </summary>
    Public Shared Function GetKeyValue(key as Object) As KeyValue
        Dim retValue As KeyValue = Nothing
        If Not IsNothing( EmployeesTable.Instance.TableDefinition.PrimaryKey ) Then
            Dim iscompositeKey As Boolean= false
            iscompositeKey  = CType(EmployeesTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey
            ' A composite key passed as a single string is not handled here. It falls through to
            ' ParseValue in the Else branch.
            If (iscompositeKey AndAlso key.GetType().IsArray) Then
				retValue = New KeyValue()
                Dim keyStr As String = "" 
                Dim values As System.Array = CType(key, System.Array)
                If (Not IsNothing(values)) Then
                
                    ' Array values are matched to key columns by position. The array must hold at
                    ' least as many elements as there are key columns, or GetValue throws
                    ' IndexOutOfRangeException. For example, a two-column key given {"3", "7"}
                    ' maps the first column to "3" and the second to "7".
                    Dim len As Integer = values.Length
                    Dim keyCols As BaseClasses.Data.ColumnList = CType( EmployeesTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
                    Dim count As Integer = 0
                    For Each col As BaseClasses.Data.BaseColumn In keyCols
                        Dim colvalue As String = CType(values.GetValue(count), String)
                        ' User-defined views key their elements by the column's unique name, while
                        ' other tables use the internal name.
                        If EmployeesTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.UserDefinedView Then
                            retValue.AddElement(col.UniqueName, colvalue)
                        Else
                            retValue.AddElement(col.InternalName, colvalue)
                        End If
                        count += 1
                    Next 				
                End If
            Else
                ' With a non-composite key, a non-array key object must be convertible to String,
                ' or this CType throws.
                retValue = EmployeesTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
			End If
        End If
        Return retValue
    End Function	

End Class
