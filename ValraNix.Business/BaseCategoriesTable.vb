Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Data
Imports BaseClasses

''' <summary>
''' The generated superclass for the <see cref="CategoriesTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="CategoriesTable"></see> class.
''' </remarks>
''' <seealso cref="CategoriesTable"></seealso>
<Serializable()> _
Public Class BaseCategoriesTable
    Inherits PrimaryKeyTable

#Region "Shared Constants"
    
	'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
	
#End Region

#Region "Member Variables"


	'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
	
	Private ReadOnly TableDefinitionString As String 
#End Region

#Region "Constructors"

    ' Constructor
	'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
	
    Protected Sub New()
        ' Initialize the table properties
        TableDefinitionString = CategoriesDefinition.GetXMLString()
        Initialize()
    End Sub

#End Region

#Region "Initialization"

    'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
	 Protected Overridable Sub Initialize()
	    Dim definition As New XmlTableDefinition(TableDefinitionString)
        TableDefinition = New TableDefinition()
        TableDefinition.TableClassName = Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.CategoriesTable")
        
		definition.InitializeTableDefinition(TableDefinition)
        ConnectionName = definition.GetConnectionName()
        RecordClassName = Reflection.Assembly.CreateQualifiedName("ValraNix.Business", "ValraNix.Business.CategoriesRecord")
        ApplicationName = "ValraNix"
        DataAdapter = New Data.CategoriesSqlTable()
        CType(DataAdapter, SqlProvider.MicrosoftDynamicSQLAdapter).ConnectionName = ConnectionName
        
        TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
		
		CategoryIDColumn.CodeName = "CategoryID"
		CategoryNameColumn.CodeName = "CategoryName"
		DescriptionColumn.CodeName = "Description"
		PictureColumn.CodeName = "Picture"
		ArticleColumn.CodeName = "Article"
		ArticlePathColumn.CodeName = "ArticlePath"
	End Sub

#End Region

#Region "Table Properties"

	'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
		
#Region "CategoryID"

    Public ReadOnly Property CategoryIDColumn() As NumberColumn
        Get
            Return CType(TableDefinition.ColumnList(0), NumberColumn)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the Number column object that contains the database and schema information 
    ''' for the CategoryID column for the Categories table.  
    ''' This static property allows you to access the column object without having an object instance.
    ''' This is an excellent way to store a "reference" to a column.
    ''' </summary>
    Public Shared ReadOnly Property CategoryID() As NumberColumn
        Get
            Return CategoriesTable.Instance.CategoryIDColumn
        End Get
    End Property

#End Region

#Region "CategoryName"

    Public ReadOnly Property CategoryNameColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(1), StringColumn)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the String column object that contains the database and schema information 
    ''' for the CategoryName column for the Categories table.  
    ''' This static property allows you to access the column object without having an object instance.
    ''' This is an excellent way to store a "reference" to a column.
    ''' </summary>
    Public Shared ReadOnly Property CategoryName() As StringColumn
        Get
            Return CategoriesTable.Instance.CategoryNameColumn
        End Get
    End Property

#End Region

#Region "Description"

    Public ReadOnly Property DescriptionColumn() As ClobColumn
        Get
            Return CType(TableDefinition.ColumnList(2), ClobColumn)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the Clob column object that contains the database and schema information 
    ''' for the Description column for the Categories table.  
    ''' This static property allows you to access the column object without having an object instance.
    ''' This is an excellent way to store a "reference" to a column.
    ''' </summary>
    Public Shared ReadOnly Property Description() As ClobColumn
        Get
            Return CategoriesTable.Instance.DescriptionColumn
        End Get
    End Property

#End Region

#Region "Picture"

    Public ReadOnly Property PictureColumn() As ImageColumn
        Get
            Return CType(TableDefinition.ColumnList(3), ImageColumn)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the Image column object that contains the database and schema information 
    ''' for the Picture column for the Categories table.  
    ''' This static property allows you to access the column object without having an object instance.
    ''' This is an excellent way to store a "reference" to a column.
    ''' </summary>
    Public Shared ReadOnly Property Picture() As ImageColumn
        Get
            Return CategoriesTable.Instance.PictureColumn
        End Get
    End Property

#End Region

#Region "Article"

    Public ReadOnly Property ArticleColumn() As ImageColumn
        Get
            Return CType(TableDefinition.ColumnList(4), ImageColumn)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the Image column object that contains the database and schema information 
    ''' for the Article column for the Categories table.  
    ''' This static property allows you to access the column object without having an object instance.
    ''' This is an excellent way to store a "reference" to a column.
    ''' </summary>
    Public Shared ReadOnly Property Article() As ImageColumn
        Get
            Return CategoriesTable.Instance.ArticleColumn
        End Get
    End Property

#End Region

#Region "ArticlePath"

    Public ReadOnly Property ArticlePathColumn() As StringColumn
        Get
            Return CType(TableDefinition.ColumnList(5), StringColumn)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the String column object that contains the database and schema information 
    ''' for the ArticlePath column for the Categories table.  
    ''' This static property allows you to access the column object without having an object instance.
    ''' This is an excellent way to store a "reference" to a column.
    ''' </summary>
    Public Shared ReadOnly Property ArticlePath() As StringColumn
        Get
            Return CategoriesTable.Instance.ArticlePathColumn
        End Get
    End Property

#End Region

#End Region

#Region "GetRecord Methods"

    ' Use "DataTable" methods instead

    ''' <summary>
    ''' Returns an array of <see cref="CategoriesRecord"></see> objects from the database, using the filtering,
    ''' sorting and paging specified as arguments to this function.
    ''' </summary>
    ''' <returns>
    ''' An array of CategoriesRecord instances.
    ''' </returns>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <remarks>
    ''' This function is useful when you need to access data in 
    ''' the Categories table but do not have access to a DbTransaction object.  The records 
    ''' in the array correspond to the records retrieved by performing a SQL SELECT statement 
    ''' against the database using the various arguments as the respective SQL clauses 
    ''' for the statement.  If you need to access the data using a specific DbTransaction 
    ''' instance, then use <see cref="GetRecordList(BaseFilter, OrderBy, Integer, Integer, DbTransaction)"></see> instead.
    ''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
	
    Public Overloads Shared Function GetRecords(ByVal where As String) As CategoriesRecord()
        Return GetRecords(where, Nothing, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    End Function

    ''' <summary>
    ''' Returns an array of <see cref="CategoriesRecord"></see> objects from the database, using the filtering and
    ''' sorting specified as arguments to this function.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <param name="orderBy">An SQL ORDER BY clause indicating the sort order applied to the query</param>
    ''' <returns>
    ''' An array of CategoriesRecord instances.
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you need to access data in 
    ''' the Categories table but do not have access to a DbTransaction object.  The records 
    ''' in the array correspond to the records retrieved by performing a SQL SELECT statement 
    ''' against the database using the various arguments as the respective SQL clauses 
    ''' for the statement.  If you need to access the data using a specific DbTransaction 
    ''' instance, then use <see cref="GetRecordList(BaseFilter, OrderBy, Integer, Integer, DbTransaction)"></see> instead.
    ''' 
    ''' This method is regenerated each time the project is compiled the template
    ''' used to generate this file
    ''' </remarks>
    Public Overloads Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As CategoriesRecord()
        Return GetRecords(where, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
    End Function

    ''' <summary>
    ''' Returns an array of <see cref="CategoriesRecord"></see> objects from the database, using the filtering,
    ''' sorting and paging specified as arguments to this function.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <param name="orderBy">An SQL ORDER BY clause indicating the sort order applied to the query</param>
    ''' <param name="pageIndex">Specifies which page of data to return based on the page size</param>
    ''' <param name="pageSize">Specifies the number of elements in a page</param>
    ''' <returns>
    ''' An array of CategoriesRecord instances.
    ''' </returns>
    ''' <seealso cref="GetRecordList(BaseFilter, OrderBy, Int32, Int32, DbTransaction)"></seealso>
    ''' <remarks>
    ''' This function is useful when you need to access data in 
    ''' the Categories table but do not have access to a DbTransaction object.  The records 
    ''' in the array correspond to the records retrieved by performing a SQL SELECT statement 
    ''' against the database using the various arguments as the respective SQL clauses 
    ''' for the statement.  If you need to access the data using a specific DbTransaction 
    ''' instance, then use <see cref="GetRecordList(BaseFilter, OrderBy, Integer, Integer, DbTransaction)"></see> instead.
    ''' 
    ''' This method is regenerated each time the project is compiled the template
    ''' used to generate this file
    ''' </remarks>
	
    Public Overloads Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, _
      ByVal pageIndex As Integer, ByVal pageSize As Integer) As CategoriesRecord()
            
        Dim criteria As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim() = "" Then
            criteria = New SqlFilter(where)
        End If

        Dim recList As ArrayList = CategoriesTable.Instance.GetRecordList(criteria, orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(CategoriesRecord)), CategoriesRecord())
    End Function

    ''' <summary>
    ''' Returns an array of <see cref="CategoriesRecord"></see> objects from the database, using the filtering,
    ''' sorting and paging specified as arguments to this function.
    ''' </summary>
    ''' <param name="where">A WhereClause object to determine which records to return</param>
    ''' <param name="orderBy">An order by clause to specify the ordering of the records to be returned</param>
    ''' <param name="pageIndex">Specifies which page of data to return based on the page size</param>
    ''' <param name="pageSize">Specifies the number of elements in a page</param>
    ''' <returns>
    ''' An array of CategoriesRecord instances
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you need to access data in 
    ''' the Categories table but do not have access to a DbTransaction object.  The records 
    ''' in the array correspond to the records retrieved by performing a SQL SELECT statement 
    ''' against the database using the various arguments as the respective SQL clauses 
    ''' for the statement.  If you need to access the data using a specific DbTransaction 
    ''' instance, then use <see cref="GetRecordList(BaseFilter, OrderBy, Integer, Integer, DbTransaction)"></see> instead.
    ''' 
    ''' This method is regenerated each time the template
    ''' used to generate this file
    ''' </remarks>
    Public Overloads Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, _
        ByVal pageIndex As Integer, ByVal pageSize As Integer) As CategoriesRecord()


        Dim recList As ArrayList = CategoriesTable.Instance.GetRecordList(where.GetFilter(), orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(CategoriesRecord)), CategoriesRecord())
    End Function

#End Region


#Region "GetRecordCount Methods"

    ' Use "DataTable" methods instead
	
    'DO NOT EDIT THIS METHOD
    'This method is regenerated each time the project is compiled  from the template
    'used to generate this file
	
	''' <summary>
    ''' Allows the retrieval of the number of records from a query against the database based on 
    ''' the filter specified.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <returns>
    ''' An Integer indicating the number of records in the query.
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you need to query for the number of records in 
    ''' the Categories table but do not have access to a database connection object. The 
    ''' integer returned corresponds to the number of records returned by performing a SQL 
    ''' SELECT Count(*) statement against the database using the various arguments as the 
    ''' respective SQL clauses for the statement.
    ''' </remarks>
    ''' <seealso cref="GetRecordCount(WhereClause)"></seealso>
    Public Overloads Shared Function GetRecordCount(ByVal where As String) As Integer
        Dim filter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim() = "" Then
            filter = New SqlFilter(where)
        End If
        Return CInt(CategoriesTable.Instance.GetRecordListCount(filter, Nothing))
    End Function

    ''' <summary>
    ''' Allows the retrieval of the number of records from a query against the database based on 
    ''' the filter specified.
    ''' </summary>
    ''' <param name="where">A WhereClause object to determine which records to return</param>
    ''' <returns>
    ''' An Integer indicating the number of records in the query.
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you need to query for the number of records in 
    ''' the Categories table but do not have access to a database connection object. The 
    ''' integer returned corresponds to the number of records returned by performing a SQL 
    ''' SELECT Count(*) statement against the database using the various arguments as the 
    ''' respective SQL clauses for the statement.
    ''' </remarks>
    ''' <seealso cref="GetRecordCount(String)"></seealso>

    Public Overloads Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
        Return CInt(CategoriesTable.Instance.GetRecordListCount(where.GetFilter(), Nothing))
    End Function

#End Region

#Region "GetRecord Methods"
    
	'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
	
    ''' <summary>
    ''' Returns an array of <see cref="CategoriesRecord"></see> objects from the database, using the filtering
    ''' specified as an argument to this function.
    ''' </summary>
    ''' <returns>
    ''' An array of CategoriesRecord instances.
    ''' </returns>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <remarks>
    ''' This function is useful when you need to access data in 
    ''' the Categories table but do not have access to a DbTransaction object.  The record 
    ''' returned is the first one returned by performing a SQL SELECT statement against the database
    ''' using the where argument as the WHERE clause for the statement and no ORDER BY clause.
    ''' If you need to access the database then use <see cref="GetRecordList(BaseFilter, OrderBy, Integer, Integer, DbTransaction)"></see> instead.
    ''' </remarks>
	
    Public Overloads Shared Function GetRecord(ByVal where As String) As CategoriesRecord
    
        Dim orderBy As OrderBy = Nothing
        Return GetRecord(where, orderBy)
    
    End Function

    ''' <summary>
    ''' Returns an array of <see cref="CategoriesRecord"></see> objects from the database, using the filtering, 
    ''' sorting and paging specified.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <param name="orderBy">An SQL ORDER BY clause indicating the sort order applied to the query</param>
    ''' <returns>
    ''' A CategoriesRecord instance
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you need to access data in 
    ''' the Categories table but do not have access to a DbTransaction object.  The record 
    ''' returned is the first one returned by performing a SQL SELECT statement against the database
    ''' using the where argument as the WHERE clause for the statement and the orderBy argument
    ''' as the ORDER BY clause.
    ''' If you need to access the database then use <see cref="GetRecordList(BaseFilter, OrderBy, Integer, Integer, DbTransaction)"></see> instead.
    ''' </remarks>
    ''' <seealso cref="BaseColumn.Ascending"></seealso>
    ''' <seealso cref="BaseColumn.Descending"></seealso>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file


    Public Overloads Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As CategoriesRecord
        Dim filter As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim() = "" Then
            filter = New SqlFilter(where)
        End If

        Dim recList As ArrayList = CategoriesTable.Instance.GetRecordList(filter, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MIN_BATCH_SIZE)
        Dim rec As CategoriesRecord = Nothing
        If recList.Count > 0 Then
            rec = CType(recList(0), CategoriesRecord)
        End If
        Return rec
    End Function

#End Region

#Region "GetValues Method"
    ''' <summary>
    ''' Returns an array of the values from the records specified by the <paramref name="where"></paramref> argument.  Only
    ''' values from the column passed in as the <paramref name="col"></paramref> argument are returned in
    ''' the array.
    ''' </summary>
    ''' <param name="col">The column object specifying the column to return data for</param>
    ''' <param name="where">A WhereClause object to determine which records to use to retrieve the values</param>
    ''' <param name="orderBy"> An OrderBy object to specify the ordering of the records used to retrieve the values</param>
    ''' <param name="maxItems">The maximum number of values to return in the array </param>
    ''' <returns>
    ''' An array of String holding the values of the columns.
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you need to access data in 
    ''' the Categories table but do not have access to a DbTransaction object.  
    ''' The column is retrieved for the records returned by performing a SQL SELECT statement 
    ''' against the database using the where argument as the WHERE clause and the orderBy 
    ''' statement as the ORDER BY clause.
    ''' </remarks>

	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the template
	'used to generate this file
	
    Public Overloads Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, _
      ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()

        Dim sql As New SqlBuilderColumnSelection(False, True)
        sql.AddColumn(col)
        Return CategoriesTable.Instance.GetColumnValues(sql, where.GetFilter(), orderBy, _
          BaseTable.MIN_PAGE_NUMBER, maxItems)
    End Function

#End Region

#Region "GetDataTable"

    ''' <summary>
    ''' Returns a DataTable object based on the specified WHERE clause from the Categories table.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <returns>
    ''' A DataTable instance
    ''' </returns>
    ''' <remarks>
    ''' This function is useful if you need to get a DataTable quickly based on a WHERE clause object for display purposes.
    ''' Since the DataTable is disconnected, changes to the table itself (such as updating values in the table) are
    ''' not persisted to the database.  Use an array of CategoriesRecord objects if you need to modify
    ''' those records and save the changes back to the database.
    ''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function GetDataTable(ByVal where As String) As DataTable
        Dim recs() As CategoriesRecord = GetRecords(where)
        Return CategoriesTable.Instance.CreateDataTable(recs, Nothing)
    End Function

    ''' <summary>
    ''' Returns a DataTable object based on the specified WHERE and ORDER BY clauses from the Categories table.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <param name="orderBy">An SQL ORDER BY clause indicating the sort order applied to the query</param>
    ''' <returns>
    ''' A DataTable instance
    ''' </returns>
    ''' <remarks>
    ''' <P>This function is useful if you need to get a DataTable quickly based on a query for display purposes.
    ''' Since the DataTable is disconnected, changes to the table itself (such as updating values in the table) are
    ''' not persisted to the database.  Use an array of CategoriesRecord objects if you need to modify
    ''' those records and save the changes back to the database.</P>
    ''' </remarks>
    ''' <seealso cref="BaseColumn.Ascending"></seealso>
    ''' <seealso cref="BaseColumn.Descending"></seealso>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
        Dim recs() As CategoriesRecord = GetRecords(where, orderBy)
        Return CategoriesTable.Instance.CreateDataTable(recs, Nothing)
    End Function

    ''' <summary>
    ''' Returns a DataTable object based on the specified WHERE and ORDER BY clauses, starting at the page indicated by the
    ''' pageIndex parameter with pageSize number of rows returned.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <param name="orderBy">An SQL ORDER BY clause indicating the sort order applied to the query</param>
    ''' <param name="pageIndex">Specifies which page of data to return based on the page size</param>
    ''' <param name="pageSize">Specifies the number of elements in a page</param>
    ''' <returns>
    ''' A DataTable instance
    ''' </returns>
    ''' <remarks>
    ''' <P>This function is useful if you need to get a DataTable quickly based on a query for display purposes.
    ''' Since the DataTable is disconnected, changes to the table itself (such as updating values in the table) are
    ''' not persisted to the database.  Use an array of CategoriesRecord objects if you need to modify
    ''' those records and save the changes back to the database.</P>
    ''' </remarks>
    ''' <seealso cref="BaseColumn.Ascending"></seealso>
    ''' <seealso cref="BaseColumn.Descending"></seealso>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function GetDataTable(ByVal where As String, _
        ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
        Dim recs() As CategoriesRecord = GetRecords(where, orderBy, pageIndex, pageSize)
        Return CategoriesTable.Instance.CreateDataTable(recs, Nothing)
    End Function

#End Region	

#Region "DeleteRecords Methods"

    ''' <summary>
    ''' Deletes records from the table based on the WHERE clause specified by the <paramref name="where"></paramref> argument.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <remarks>
    ''' This function is useful when you need to delete data in 
    ''' the Categories but do not have access to a DbTransaction object.  The records 
    ''' matching the criteria are deleted by performing a SQL DELETE statement 
    ''' against the database using the where argument as the WHERE
    ''' clause for the statement.
    ''' </remarks>	
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Shared Sub DeleteRecords(ByVal where As String)
        If where = Nothing Then
            Return
        ElseIf where.Trim() = "" Then
            Return
        End If

        Dim criteria As New SqlFilter(where)
        CategoriesTable.Instance.DeleteRecordList(criteria)
    End Sub

#End Region

#Region "Export Methods"

    ''' <summary>
    ''' Exports the database records defined by the <paramref name="where"></paramref> argument into a tab-delimited file.
    ''' </summary>
    ''' <param name="where">An SQL WHERE clause indicating the filter to apply to the query</param>
    ''' <returns>
    ''' A System.String containing the path and filename of the created export file.
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you need to export a file but do not have access to a DbTransaction object.  
    ''' The exported file contains all the records in Categories by performing a SQL SELECT statement 
    ''' against the database using the where argument as the WHERE clause.  This file is written
    ''' to the directory indicated by the DefaultExportDirectory property in Configuration.vb.  
    ''' </remarks>
    ''' <seealso cref="Export(WhereClause)"></seealso>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function Export(ByVal where As String) As String
        ' Selects rows and get the Adapter
        Dim criteria As SqlFilter = Nothing
        If Not where Is Nothing AndAlso Not where.Trim() = "" Then
            criteria = New SqlFilter(where)
        End If

        Return CategoriesTable.Instance.ExportRecordData(criteria)
    End Function

    ''' <summary>
    ''' Exports the database records defined by the <paramref name="where"></paramref> argument into a tab-delimited file.
    ''' </summary>
    ''' <param name="where">A WhereClause object to determine which records to export</param>
    ''' <remarks>
    ''' This function is useful when you need to export a file but do not have access to a DbTransaction object.  
    ''' The exported file contains all the records in Categories by performing a SQL SELECT statement 
    ''' against the database using the where argument as the WHERE clause.  This file is written
    ''' to the directory indicated by the DefaultExportDirectory property in Configuration.vb.  
    ''' </remarks>
    ''' <seealso cref="Export(String)"></seealso>

    Public Overloads Shared Function Export(ByVal where As WhereClause) As String
        ' Selects rows and get the Adapter
        Dim filter As BaseFilter = Nothing
        If Not where Is Nothing Then
            filter = where.GetFilter()
        End If

        Return CategoriesTable.Instance.ExportRecordData(filter)
    End Function

#End Region

#Region "Get...By... methods"
	'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
	
#End Region

#Region "Columns, DataTables and Clauses"

#Region "GetColumnStatistics"

    Public Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, _
        ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

        Dim sql As New SqlBuilderColumnSelection(False, False)
        sql.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
        Return CategoriesTable.Instance.GetColumnStatistics(sql, where.GetFilter(), orderBy, pageIndex, pageSize)
    End Function

    Public Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, _
        ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

        Dim sql As New SqlBuilderColumnSelection(False, False)
        sql.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
        Return CategoriesTable.Instance.GetColumnStatistics(sql, where.GetFilter(), orderBy, pageIndex, pageSize)
    End Function

#End Region

	''' <summary>
	''' This static method returns all the columns in the table in an array.
	''' </summary>
	''' <returns>An array containing all the BaseColumn objects</returns>
	''' <remarks>
	''' The array returned is NOT sorted and is in the order of the columns on the table. 
	''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function GetColumns() As BaseColumn()
        Return CategoriesTable.Instance.TableDefinition.Columns
    End Function

    Public Shared Function GetColumnList() As ColumnList
        Return CategoriesTable.Instance.TableDefinition.ColumnList
    End Function

#Region "NewRecord methods"

	'DO NOT EDIT THIS REGION
	'This region is regenerated each time the project is compiled the template
	'used to generate this file
	
    ''' <summary>
    ''' This function creates a new <see cref="IRecord"></see> object from the database based on
    ''' the ID value specified as the argument to this function.
    ''' </summary>
    ''' <remarks>
    ''' Use this function if you need to create a new Categories 
    ''' and save it in the database after you edit it.  When you create a new record you
    ''' can specify values for its fields so you don't have to make additional calls to modify it. 
    ''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
	 
    Public Overloads Shared Function CreateNewRecord() As IRecord

        Return CategoriesTable.Instance.CreateRecord()
    End Function

    ''' <summary>
    ''' This function creates a new <see cref="IRecord"></see> object which is given the tempID value 
    ''' specified as the argument to this function.
    ''' </summary>
    ''' <param name="tempId">Used argument to specify that the ID that is made up at record creation time
    ''' is the same value that as originally persisted.  Used in multi-user conflict determination.</param>
    ''' <returns>Returns a new CategoriesRecord instance</returns>
    ''' <remarks>Use this function if you need to create a new Categories
    ''' and save it in the database after you edit it.  When you create a new record you
    ''' can specify values for its fields so you don't have to make additional calls to modify it. </remarks>
    ''' <seealso cref="IRecord.GetID"></seealso>
    Public Overloads Shared Function CreateNewRecord(ByVal tempId As String) As IRecord

        Return CategoriesTable.Instance.CreateRecord(tempId)
    End Function

#End Region

#Region "IsItemReadOnly methods"

	''' <summary>
        ''' This function accepts a column's unique name and returns a boolean value indicating
        ''' whether or not the column's Values are read-only. If <c>False</c> is returned then
        ''' the column allows values to be set in a call to the <c>SetValue()</c> method.
        ''' 
        ''' </summary>
        ''' <param name="columnName">The Unique Name of the column</param>
        ''' <returns>Boolean indicating if the columns Values are read only</returns>
        'DO NOT EDIT THIS METHOD
		'This method is regenerated each time the project is compiled the template
		'used to generate this file
        Public Overloads Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
            Dim column As BaseColumn = GetColumn(columnName)

            If IsNothing(column) Then
                Return True
            Else
                Return column.IsValuesReadOnly
            End If
        End Function

#End Region

#Region "GetColumn by unique column name"

    ''' <summary>
    ''' Returns a column object when given a unique column name.  Unique names take the form of "TABLENAME_COLUMNNAME".
    ''' </summary>
    ''' <param name="uniqueColumnName">A string specifying the unique column name</param>
    ''' <returns>
    ''' A BaseColumn instance corresponding to the unique column name specified.
    ''' </returns>
    ''' <remarks>
    ''' Unique names take the form of "TABLENAME_COLUMNNAME".  You can retrieve the unique
    ''' name of the column directly from the BaseColumn instance using the 
    ''' <see cref="BaseColumn.UniqueName">BaseColumn.UniqueName</see> property.
    ''' </remarks>
    Public Overloads Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
        Return CategoriesTable.Instance.TableDefinition.ColumnList _
            .GetByUniqueName(uniqueColumnName)
    End Function

#End Region

#End Region

#Region "GetRecord methods"

    ''' <summary>
    ''' Given a key, this command will return the Record object.
    ''' </summary>
    ''' <param name="id">String id, the key of the record to find.</param>
    ''' <returns>A CategoriesRecord record.</returns>
    ''' <remarks>
    ''' Similar to the <see cref="GetRecord(String)"></see> method.  This will use the ID
    ''' if the primary key value for the Table was not provided.
    ''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As CategoriesRecord
        Return CType(CategoriesTable.Instance.GetRecordData(id, bMutable), CategoriesRecord)
    End Function

    ''' <summary>
    ''' Given a key, this method returns the Record object
    ''' </summary>
    ''' <param name="id">A KeyValue object that specifies the target record</param>
    ''' <returns>
    ''' A CategoriesRecord instance
    ''' </returns>
    ''' <seealso cref="GetRecord(String)"></seealso>
    ''' <seealso cref="IRecord.GetID"></seealso>
    ''' <remarks>
    ''' Similar to the <see cref="GetRecord(String)"></see> method.  This will use the ID
    ''' if the primary key value for the Table was not provided.
    ''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As CategoriesRecord
        Return CType(CategoriesTable.Instance.GetRecordData(id, bMutable), CategoriesRecord)
    End Function

#End Region

#Region "NewRecord Method"

    ''' <summary>
    ''' Constructs a new (default) instance of <see cref="CategoriesRecord"></see> and adds it to the table.
    ''' </summary>
    ''' <returns>
    ''' A new CategoriesRecord instance
    ''' </returns>
    ''' <remarks>
    ''' This function is useful when you would prefer to use default column values instead of loading
    ''' actual data and want the record to be saved upon exiting the transaction.
    ''' </remarks>
	
   Public Overloads Function NewRecord(ByVal CategoryNameValue As String, ByVal DescriptionValue As String, ByVal PictureValue As String, ByVal ArticleValue As String, ByVal ArticlePathValue As String) As KeyValue
    
        ' Keep the ID of the new record
        Dim newID As KeyValue
        
        ' Create a new record
        Dim rec As IPrimaryKeyRecord = CType(Me.CreateRecord(), IPrimaryKeyRecord)

        'Add value for CategoryName
        rec.SetString(CategoryNameValue, Me.CategoryNameColumn)
        'Add value for Description
        rec.SetString(DescriptionValue, Me.DescriptionColumn)
        'Add value for Picture
        rec.SetString(PictureValue, Me.PictureColumn)
        'Add value for Article
        rec.SetString(ArticleValue, Me.ArticleColumn)
        'Add value for ArticlePath
        rec.SetString(ArticlePathValue, Me.ArticlePathColumn)
        ' Save the record
        rec.Create()

        ' Store the new ID
        newID = rec.GetID()
        
        Return newID
    
    End Function

#End Region

#Region "DeleteRecord method"

    ''' <summary>
    ''' Given a key, this command will delete the record from the table.
    ''' </summary>
    ''' <param name="kv">Key Value of the record to delete.</param>
    ''' <remarks>
    ''' This performs the same function as calling the DeleteRecord method
    ''' of the Record object, but does not require an instance of the record
    ''' to already exist. This will save unnecessary database IO.
    ''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
	
    Public Overloads Shared Sub DeleteRecord(ByVal kv As KeyValue)
        CategoriesTable.Instance.DeleteOneRecord(kv)
    End Sub

#End Region

#Region "Record exists"

	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
	
    Public Overloads Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
        Dim recExists As Boolean = True
        Try
            GetRecord(kv, False)
        Catch e As System.Data.Common.DbException
            Throw
        Catch e As Exception
            recExists = False
        End Try
        Return recExists
    End Function

#End Region

#Region "Key functions"

	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
    Public Overloads Shared Function GetPrimaryKeyColumns() As ColumnList
        If (Not IsNothing(CategoriesTable.Instance.TableDefinition.PrimaryKey)) Then
            Return CategoriesTable.Instance.TableDefinition.PrimaryKey.Columns
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' This function returns a <see cref="KeyValue"></see> object when given a key value.
    ''' </summary>
    ''' <remarks>As opposed to make you worry about what the key value looks like,
    ''' the <see cref="GetKeyValue(Object)"></see> function will take the key value 
    ''' of the record you are trying to retrieve and return the correct <see cref="KeyValue"></see>
    ''' object that allows you to make calls to the Get(record) functions. This function 
    ''' represents a simpler way to get the key value in the form of the <see cref="KeyValue"></see>
    ''' object.
    ''' </remarks>
	'DO NOT EDIT THIS METHOD
	'This method is regenerated each time the project is compiled the template
	'used to generate this file
	 
    Public Overloads Shared Function GetKeyValue(ByVal key As Object) As KeyValue
        Dim kv As KeyValue = Nothing


        If Not IsNothing(CategoriesTable.Instance.TableDefinition.PrimaryKey) Then
            Dim bIsComposite As Boolean = False
            bIsComposite = CategoriesTable.Instance.TableDefinition.PrimaryKey.IsCompositeKey

            If bIsComposite AndAlso key.GetType().IsArray Then
                kv = New KeyValue()
                Dim compositeString As String = ""
                Dim keyArray As Array = CType(key, Array)
                If Not IsNothing(keyArray) Then
                    Dim upperBound As Integer = keyArray.Length
                    Dim cols As ColumnList = CategoriesTable.Instance.TableDefinition.PrimaryKey.Columns
                    Dim col As BaseColumn
                    Dim i As Integer = 0
                    For Each col In cols
                        Dim keyValPart As String = CType(keyArray.GetValue(i), String)
                        If CategoriesTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.XMLFile Then
                            kv.AddElement(col.UniqueName, keyValPart)
                        Else
                            kv.AddElement(col.InternalName, keyValPart)
                        End If
                        i += 1
                    Next
                End If
            Else
                kv = CategoriesTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
            End If
        End If
        Return kv
    End Function

#End Region
End Class
