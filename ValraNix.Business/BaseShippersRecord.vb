' Gives a Shippers row typed access to its three columns. Each column is read or written through
' the inherited GetValue and SetValue, against the columns of the shared ShippersTable.Instance.
' For each column there are ColumnValue getters, converted field-value getters, a property, a
' Specified check and the column default, and CompanyName and Phone also have setter methods.
Imports BaseClasses
Imports BaseClasses.Data

Imports ValraNix.Data

''' <summary>
''' The generated superclass for the <see cref="ShippersRecord"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="ShippersTable"></see> class.
''' </remarks>
''' <seealso cref="ShippersTable"></seealso>

<Serializable()> _
Public Class BaseShippersRecord
  Inherits PrimaryKeyRecord

  ''' <summary>
  ''' Set once when the class is initialized and passed to every constructor, so all records share
  ''' one table object and its column definitions.
  ''' </summary>
  Public Shared ReadOnly TableUtils As ShippersTable = ShippersTable.Instance

#Region "Constructors"

  ' Constructor 
  Protected Sub New()
    MyBase.New(TableUtils)
  End Sub ' New

  ' Constructor 
  Protected Sub New(ByVal record As PrimaryKeyRecord)
    MyBase.New(record, TableUtils)
  End Sub ' New

#End Region

  ' Column Getters
  Public Function GetShipperIDValue() As ColumnValue
    Return GetValue(TableUtils.ShipperIDColumn)
  End Function
  ' Value Getter
  Public Function GetShipperIDFieldValue() As System.Int32
    ' The value from GetValue is converted without a Nothing check, unlike in ShipperIDSpecified,
    ' so check that property first when the column may be unset.
    Return GetValue(TableUtils.ShipperIDColumn).ToInt32()
  End Function
  ' Column Getters
  Public Function GetCompanyNameValue() As ColumnValue
    Return GetValue(TableUtils.CompanyNameColumn)
  End Function
  ' Value Getter
  Public Function GetCompanyNameFieldValue() As System.String
    Return GetValue(TableUtils.CompanyNameColumn).ToString()
  End Function
  ' Value Setter
  Public Overloads Sub SetCompanyNameFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.CompanyNameColumn)
  End Sub
  ''' <summary>
  ''' Wraps the string in a ColumnValue before SetValue, whereas the CompanyName property setter
  ''' goes through SetString instead.
  ''' </summary>
  Public Overloads Sub SetCompanyNameFieldValue(ByVal val As System.String)
    Dim colValue As ColumnValue = New ColumnValue(Val)
    SetValue(colValue, TableUtils.CompanyNameColumn)
  End Sub

  ' Column Getters
  Public Function GetPhoneValue() As ColumnValue
    Return GetValue(TableUtils.PhoneColumn)
  End Function
  ' Value Getter
  Public Function GetPhoneFieldValue() As System.String
    Return GetValue(TableUtils.PhoneColumn).ToString()
  End Function
  ' Value Setter
  Public Overloads Sub SetPhoneFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.PhoneColumn)
  End Sub
  Public Overloads Sub SetPhoneFieldValue(ByVal val As System.String)
    Dim colValue As ColumnValue = New ColumnValue(Val)
    SetValue(colValue, TableUtils.PhoneColumn)
  End Sub


  '  Convenience methods to get/set values of fields
  ' ShipperID
  Public Property ShipperID() As Integer
    Get
      Return GetValue(TableUtils.ShipperIDColumn).ToInt32()
    End Get
    Set(ByVal val As Integer)
      ' The property setter is the only member of this class that writes ShipperID; there is no
      ' SetShipperIDFieldValue method.
      Dim colValue As ColumnValue = New ColumnValue(Val)
      SetValue(colValue, TableUtils.ShipperIDColumn)
    End Set
  End Property

  Public ReadOnly Property ShipperIDSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.ShipperIDColumn)
      ' A missing value and a database null both count as not specified.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If
      Return True
    End Get
  End Property
  Public ReadOnly Property ShipperIDDefault() As String
    Get
      ' Returns the column default as a string, even though the ShipperID property itself is an
      ' Integer.
      Return TableUtils.ShipperIDColumn.DefaultValue
    End Get
  End Property

  ' CompanyName
  Public Property CompanyName() As String
    Get
      Return GetValue(TableUtils.CompanyNameColumn).ToString()
    End Get
    Set(ByVal Val As String)
      Me.SetString(Val, TableUtils.CompanyNameColumn)
    End Set
  End Property

  Public ReadOnly Property CompanyNameSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.CompanyNameColumn)
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If
      Return True
    End Get
  End Property
  Public ReadOnly Property CompanyNameDefault() As String
    Get
      Return TableUtils.CompanyNameColumn.DefaultValue
    End Get
  End Property

  ' Phone
  Public Property Phone() As String
    Get
      Return GetValue(TableUtils.PhoneColumn).ToString()
    End Get
    Set(ByVal Val As String)
      ' As with CompanyName, the property setter uses SetString, while SetPhoneFieldValue(String)
      ' wraps the value in a ColumnValue.
      Me.SetString(Val, TableUtils.PhoneColumn)
    End Set
  End Property

  Public ReadOnly Property PhoneSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.PhoneColumn)
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If
      Return True
    End Get
  End Property
  Public ReadOnly Property PhoneDefault() As String
    Get
      Return TableUtils.PhoneColumn.DefaultValue
    End Get
  End Property


End Class
