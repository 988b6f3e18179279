' Wraps one row of the categories table as a typed record, reading and writing each column through
' the shared CategoriesTable instance held in TableUtils. Every accessor hands a column object
' from TableUtils to the inherited GetValue or SetValue, so the record and the table metadata must
' agree on column definitions. Each column gets a ColumnValue getter, a typed getter, property
' access, a Specified flag for presence and a Default read from the column definition. CategoryID
' has no Set...FieldValue methods, so its property setter is the only member here that writes it.
Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


''' <summary>
''' Marked serializable so the runtime can serialize instances, and any field added to this class
''' must be serializable as well.
''' </summary>
<Serializable()> _
Public Class BaseCategoriesRecord
    Inherits PrimaryKeyRecord

    ''' <summary>
    ''' One shared table descriptor, fetched from CategoriesTable.Instance. Both constructors pass
    ''' it to the base class, and every accessor below looks up its column through it.
    ''' </summary>
    Public Shared ReadOnly TableUtils As CategoriesTable = CategoriesTable.Instance

    ''' <summary>
    ''' Protected, so only derived types can create records; this overload starts a record bound to
    ''' the categories table.
    ''' </summary>
    Protected Sub New()
        MyBase.New(TableUtils)

    End Sub

    ''' <summary>
    ''' Builds a categories record from an existing PrimaryKeyRecord and passes TableUtils along,
    ''' tying it to this table's columns.
    ''' </summary>
    Protected Sub New(ByVal record As PrimaryKeyRecord)
        MyBase.New(record, TableUtils)
    End Sub

    
    
    
    
    ''' <summary>
    ''' Returns the raw ColumnValue and leaves null handling to the caller; the typed getter below
    ''' converts it instead.
    ''' </summary>
    Public Function GetCategoryIDValue() As ColumnValue 
        Return Me.GetValue(TableUtils.CategoryIDColumn)
    End Function

    
    ''' <summary>
    ''' Converts with ToInt32, then CType keeps Option Strict satisfied for the declared Int32
    ''' result.
    ''' </summary>
    Public Function GetCategoryIDFieldValue() As Int32
        Return CType(Me.GetValue(TableUtils.CategoryIDColumn).ToInt32(), Int32)
    End Function
    
    
    
    
    Public Function GetCategoryNameValue() As ColumnValue 
        Return Me.GetValue(TableUtils.CategoryNameColumn)
    End Function

    
    Public Function GetCategoryNameFieldValue() As String
        Return CType(Me.GetValue(TableUtils.CategoryNameColumn).ToString(), String)
    End Function
    
    ''' <summary>
    ''' Stores the given ColumnValue unchanged, which lets a caller pass a null value.
    ''' </summary>
    Public Sub SetCategoryNameFieldValue(ByVal val As ColumnValue)
        Me.SetValue(val, TableUtils.CategoryNameColumn)
    End Sub
    
    ''' <summary>
    ''' Wraps the text in a new ColumnValue directly, unlike the CategoryName property setter, which
    ''' goes through SetString.
    ''' </summary>
    Public Sub SetCategoryNameFieldValue(ByVal val As String)
        Dim colVal As ColumnValue = New ColumnValue(val)
        Me.SetValue(colVal, TableUtils.CategoryNameColumn)
    End Sub

    
    
    
    Public Function GetDescriptionValue() As ColumnValue 
        Return Me.GetValue(TableUtils.DescriptionColumn)
    End Function

    
    Public Function GetDescriptionFieldValue() As String
        Return CType(Me.GetValue(TableUtils.DescriptionColumn).ToString(), String)
    End Function
    
    Public Sub SetDescriptionFieldValue(ByVal val As ColumnValue)
        Me.SetValue(val, TableUtils.DescriptionColumn)
    End Sub
    
    Public Sub SetDescriptionFieldValue(ByVal val As String)
        Dim colVal As ColumnValue = New ColumnValue(val)
        Me.SetValue(colVal, TableUtils.DescriptionColumn)
    End Sub

    
    
    
    Public Function GetPictureValue() As ColumnValue 
        Return Me.GetValue(TableUtils.PictureColumn)
    End Function

    
    ''' <summary>
    ''' Binary columns are read with ToBinary rather than ToString.
    ''' </summary>
    Public Function GetPictureFieldValue() As Byte()
        Return CType(Me.GetValue(TableUtils.PictureColumn).ToBinary(), Byte())
    End Function
    
    Public Sub SetPictureFieldValue(ByVal val As ColumnValue)
        Me.SetValue(val, TableUtils.PictureColumn)
    End Sub
    
    ''' <summary>
    ''' Text for this binary column goes through SetString, which leaves the conversion to the base
    ''' class; use the Byte() overload to store raw bytes.
    ''' </summary>
    Public Sub SetPictureFieldValue(ByVal val As String)
        SetString(val, TableUtils.PictureColumn)
    End Sub
    
    ''' <summary>
    ''' Wraps the byte array in a new ColumnValue and stores it as the column value.
    ''' </summary>
    Public Sub SetPictureFieldValue(ByVal val As Byte())
        Dim colVal As ColumnValue = New ColumnValue(val)
        Me.SetValue(colVal, TableUtils.PictureColumn)
    End Sub

    
    
    
    Public Function GetArticleValue() As ColumnValue 
        Return Me.GetValue(TableUtils.ArticleColumn)
    End Function

    
    Public Function GetArticleFieldValue() As Byte()
        Return CType(Me.GetValue(TableUtils.ArticleColumn).ToBinary(), Byte())
    End Function
    
    Public Sub SetArticleFieldValue(ByVal val As ColumnValue)
        Me.SetValue(val, TableUtils.ArticleColumn)
    End Sub
    
    ''' <summary>
    ''' Same pattern as Picture: text goes through SetString, while bytes go in through the Byte()
    ''' overload below.
    ''' </summary>
    Public Sub SetArticleFieldValue(ByVal val As String)
        SetString(val, TableUtils.ArticleColumn)
    End Sub
    
    Public Sub SetArticleFieldValue(ByVal val As Byte())
        Dim colVal As ColumnValue = New ColumnValue(val)
        Me.SetValue(colVal, TableUtils.ArticleColumn)
    End Sub

    
    
    
    Public Function GetArticlePathValue() As ColumnValue 
        Return Me.GetValue(TableUtils.ArticlePathColumn)
    End Function

    
    Public Function GetArticlePathFieldValue() As String
        Return CType(Me.GetValue(TableUtils.ArticlePathColumn).ToString(), String)
    End Function
    
    Public Sub SetArticlePathFieldValue(ByVal val As ColumnValue)
        Me.SetValue(val, TableUtils.ArticlePathColumn)
    End Sub
    
    ''' <summary>
    ''' Wraps the path text in a ColumnValue directly, whereas the ArticlePath property setter uses
    ''' SetString.
    ''' </summary>
    Public Sub SetArticlePathFieldValue(ByVal val As String)
        Dim colVal As ColumnValue = New ColumnValue(val)
        Me.SetValue(colVal, TableUtils.ArticlePathColumn)
    End Sub

    
    
    ''' <summary>
    ''' Reads through the same ToInt32 conversion as GetCategoryIDFieldValue. The setter is the only
    ''' writer of CategoryID in this class.
    ''' </summary>
    Public Property CategoryID() As Int32
        Get
            Return Me.GetValue(TableUtils.CategoryIDColumn).ToInt32()
        End Get
        Set(ByVal value As Int32)
            Dim newValue As ColumnValue = New ColumnValue(value)
            Me.SetValue(newValue, TableUtils.CategoryIDColumn)
        End Set
    End Property
    
    Public ReadOnly Property CategoryIDSpecified() As Boolean
        Get
            Dim val As ColumnValue = Me.GetValue(TableUtils.CategoryIDColumn)
            ' Nothing and a null value are treated alike. Callers can check this before using a
            ' typed getter, which calls a method on the returned value.
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            Else 
                Return True
            End If
        End Get
    End Property
    
    ''' <summary>
    ''' Returns the column's declared default as a String, whatever the column type.
    ''' </summary>
    Public ReadOnly Property CategoryIDDefault() As String
        Get
            Return TableUtils.CategoryIDColumn.DefaultValue
        End Get
    End Property
	
    
    Public Property CategoryName() As String
        Get
            Return Me.GetValue(TableUtils.CategoryNameColumn).ToString()
        End Get
        Set(ByVal value As String)
            ' Routes through SetString, so the conversion rules for property writes live in the
            ' base class.
            SetString(value, TableUtils.CategoryNameColumn)
        End Set
    End Property
    
    Public ReadOnly Property CategoryNameSpecified() As Boolean
        Get
            Dim val As ColumnValue = Me.GetValue(TableUtils.CategoryNameColumn)
            ' Returns False both when no value exists and when the value is null; any other value,
            ' including empty text, returns True.
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            Else 
                Return True
            End If
        End Get
    End Property
    
    Public ReadOnly Property CategoryNameDefault() As String
        Get
            Return TableUtils.CategoryNameColumn.DefaultValue
        End Get
    End Property
	
    
    Public Property Description() As String
        Get
            Return Me.GetValue(TableUtils.DescriptionColumn).ToString()
        End Get
        Set(ByVal value As String)
            SetString(value, TableUtils.DescriptionColumn)
        End Set
    End Property
    
    Public ReadOnly Property DescriptionSpecified() As Boolean
        Get
            Dim val As ColumnValue = Me.GetValue(TableUtils.DescriptionColumn)
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            Else 
                Return True
            End If
        End Get
    End Property
    
    ''' <summary>
    ''' Reads the default from the column definition rather than from this record, so it is the same
    ''' for every record.
    ''' </summary>
    Public ReadOnly Property DescriptionDefault() As String
        Get
            Return TableUtils.DescriptionColumn.DefaultValue
        End Get
    End Property
	
    
    Public Property Picture() As Byte()
        Get
            ' Reads the picture through ToBinary, matching GetPictureFieldValue.
            Return Me.GetValue(TableUtils.PictureColumn).ToBinary()
        End Get
        Set(ByVal value As Byte())
            ' The byte array is wrapped in a new ColumnValue before SetValue. The String path
            ' through SetString is not used here.
            Dim newValue As ColumnValue = New ColumnValue(value)
            Me.SetValue(newValue, TableUtils.PictureColumn)
        End Set
    End Property
    
    Public ReadOnly Property PictureSpecified() As Boolean
        Get
            Dim val As ColumnValue = Me.GetValue(TableUtils.PictureColumn)
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            Else 
                Return True
            End If
        End Get
    End Property
    
    Public ReadOnly Property PictureDefault() As String
        Get
            Return TableUtils.PictureColumn.DefaultValue
        End Get
    End Property
	
    
    Public Property Article() As Byte()
        Get
            Return Me.GetValue(TableUtils.ArticleColumn).ToBinary()
        End Get
        Set(ByVal value As Byte())
            ' Same wrapping as Picture; the String setter overload is the only Article path
            ' through SetString.
            Dim newValue As ColumnValue = New ColumnValue(value)
            Me.SetValue(newValue, TableUtils.ArticleColumn)
        End Set
    End Property
    
    Public ReadOnly Property ArticleSpecified() As Boolean
        Get
            Dim val As ColumnValue = Me.GetValue(TableUtils.ArticleColumn)
            ' Same presence test as the other Specified properties: Nothing or null means not
            ' specified.
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            Else 
                Return True
            End If
        End Get
    End Property
    
    Public ReadOnly Property ArticleDefault() As String
        Get
            Return TableUtils.ArticleColumn.DefaultValue
        End Get
    End Property
	
    
    Public Property ArticlePath() As String
        Get
            ' Reads the path with ToString, the same conversion GetArticlePathFieldValue uses.
            Return Me.GetValue(TableUtils.ArticlePathColumn).ToString()
        End Get
        Set(ByVal value As String)
            ' Uses SetString like the other String properties, while
            ' SetArticlePathFieldValue(String) wraps the value itself.
            SetString(value, TableUtils.ArticlePathColumn)
        End Set
    End Property
    
    Public ReadOnly Property ArticlePathSpecified() As Boolean
        Get
            Dim val As ColumnValue = Me.GetValue(TableUtils.ArticlePathColumn)
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            Else 
                Return True
            End If
        End Get
    End Property
    
    Public ReadOnly Property ArticlePathDefault() As String
        Get
            ' Reads the default from the column definition, the same pattern as the other Default
            ' properties.
            Return TableUtils.ArticlePathColumn.DefaultValue
        End Get
    End Property
	
End Class
