Imports System

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports ValraNix.Data

''' <summary>
''' Marked serializable so record instances can be serialized. TableUtils is Shared, so the table
''' definition is not part of an instance's serialized state; the reading process gets it from its
''' own CustomersTable.Instance.
''' </summary>
<Serializable()> _
Public Class BaseCustomersRecord
  Inherits PrimaryKeyRecord 

  ''' <summary>
  ''' Shadows hides the base member of the same name, so code in this class sees the typed
  ''' CustomersTable and can reach CustomerIDColumn and the other columns directly. Code holding a
  ''' base-typed reference still sees the base member. All instances share the single
  ''' CustomersTable.Instance, and ReadOnly keeps it from being replaced after type
  ''' initialization.
  ''' </summary>
  Public Shared Shadows ReadOnly TableUtils As CustomersTable = CustomersTable.Instance

#Region "Constructors"

  ' constructor
  Protected Sub New()
    ' Protected, so records are created only through derived types. The base record is bound to
    ' the shared Customers table definition before any field is read or written.
    MyBase.New(TableUtils)
  End Sub 

  Protected Sub New(ByVal record As PrimaryKeyRecord)
    ' The parameter type accepts a PrimaryKeyRecord of any table. The Customers definition is
    ' passed alongside it, so the result is always tied to this table.
    MyBase.New(record, TableUtils)
  End Sub 
#End Region

#Region "Convenience methods to get/set values of fields"

  ''' <summary>
  ''' Returns the raw ColumnValue, which may be Nothing or hold a null. Use this rather than the
  ''' string getter when an unset field must be told apart from a set one.
  ''' </summary>
  Public Function GetCustomerIDValue() As ColumnValue
    Return GetValue(TableUtils.CustomerIDColumn)
  End Function

  Public Function GetCustomerIDFieldValue() As String
    ' Calls ToString with no check, so if GetValue returns Nothing this raises
    ' NullReferenceException. CustomerIDSpecified treats Nothing as a possible result, so test
    ' it first when the field may be unset.
    Return GetValue(TableUtils.CustomerIDColumn).ToString()
  End Function

  Public Sub SetCustomerIDFieldValue(ByVal val As ColumnValue)
    ' The caller's ColumnValue is passed on as given, with no conversion in this class.
    SetValue(val, TableUtils.CustomerIDColumn)
  End Sub

  Public Sub SetCustomerIDFieldValue(ByVal val As String)
    ' Wraps the string in a new ColumnValue before SetValue. The CustomerID property setter
    ' writes through SetString instead, so the two string setters reach the base record by
    ' different calls.
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.CustomerIDColumn)
  End Sub

  Public Function GetCompanyNameValue() As ColumnValue
    Return GetValue(TableUtils.CompanyNameColumn)
  End Function

  Public Function GetCompanyNameFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test CompanyNameSpecified first when
    ' the field may be unset.
    Return GetValue(TableUtils.CompanyNameColumn).ToString()
  End Function

  Public Sub SetCompanyNameFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.CompanyNameColumn)
  End Sub

  Public Sub SetCompanyNameFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.CompanyNameColumn)
  End Sub

  Public Function GetContactNameValue() As ColumnValue
    Return GetValue(TableUtils.ContactNameColumn)
  End Function

  Public Function GetContactNameFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test ContactNameSpecified first.
    Return GetValue(TableUtils.ContactNameColumn).ToString()
  End Function

  Public Sub SetContactNameFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.ContactNameColumn)
  End Sub

  Public Sub SetContactNameFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.ContactNameColumn)
  End Sub

  Public Function GetEmailAddressValue() As ColumnValue
    Return GetValue(TableUtils.EmailAddressColumn)
  End Function

  Public Function GetEmailAddressFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test EmailAddressSpecified first.
    Return GetValue(TableUtils.EmailAddressColumn).ToString()
  End Function

  Public Sub SetEmailAddressFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.EmailAddressColumn)
  End Sub

  Public Sub SetEmailAddressFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.EmailAddressColumn)
  End Sub

  Public Function GetContactTitleValue() As ColumnValue
    Return GetValue(TableUtils.ContactTitleColumn)
  End Function

  Public Function GetContactTitleFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test ContactTitleSpecified first.
    Return GetValue(TableUtils.ContactTitleColumn).ToString()
  End Function

  Public Sub SetContactTitleFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.ContactTitleColumn)
  End Sub

  Public Sub SetContactTitleFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.ContactTitleColumn)
  End Sub

  Public Function GetAddressValue() As ColumnValue
    Return GetValue(TableUtils.AddressColumn)
  End Function

  Public Function GetAddressFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test AddressSpecified first.
    Return GetValue(TableUtils.AddressColumn).ToString()
  End Function

  Public Sub SetAddressFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.AddressColumn)
  End Sub

  Public Sub SetAddressFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.AddressColumn)
  End Sub

  Public Function GetCityValue() As ColumnValue
    Return GetValue(TableUtils.CityColumn)
  End Function

  Public Function GetCityFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test CitySpecified first.
    Return GetValue(TableUtils.CityColumn).ToString()
  End Function

  Public Sub SetCityFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.CityColumn)
  End Sub

  Public Sub SetCityFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.CityColumn)
  End Sub

  Public Function GetRegionValue() As ColumnValue
    Return GetValue(TableUtils.RegionColumn)
  End Function

  Public Function GetRegionFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test RegionSpecified first.
    Return GetValue(TableUtils.RegionColumn).ToString()
  End Function

  Public Sub SetRegionFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.RegionColumn)
  End Sub

  Public Sub SetRegionFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.RegionColumn)
  End Sub

  Public Function GetPostalCodeValue() As ColumnValue
    Return GetValue(TableUtils.PostalCodeColumn)
  End Function

  Public Function GetPostalCodeFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test PostalCodeSpecified first.
    Return GetValue(TableUtils.PostalCodeColumn).ToString()
  End Function

  Public Sub SetPostalCodeFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.PostalCodeColumn)
  End Sub

  Public Sub SetPostalCodeFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.PostalCodeColumn)
  End Sub

  Public Function GetCountryValue() As ColumnValue
    Return GetValue(TableUtils.CountryColumn)
  End Function

  Public Function GetCountryFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test CountrySpecified first.
    Return GetValue(TableUtils.CountryColumn).ToString()
  End Function

  Public Sub SetCountryFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.CountryColumn)
  End Sub

  Public Sub SetCountryFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.CountryColumn)
  End Sub

  Public Function GetPhoneValue() As ColumnValue
    Return GetValue(TableUtils.PhoneColumn)
  End Function

  Public Function GetPhoneFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test PhoneSpecified first.
    Return GetValue(TableUtils.PhoneColumn).ToString()
  End Function

  Public Sub SetPhoneFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.PhoneColumn)
  End Sub

  Public Sub SetPhoneFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.PhoneColumn)
  End Sub

  Public Function GetFaxValue() As ColumnValue
    Return GetValue(TableUtils.FaxColumn)
  End Function

  Public Function GetFaxFieldValue() As String
    ' Unchecked ToString: a Nothing from GetValue throws. Test FaxSpecified first.
    Return GetValue(TableUtils.FaxColumn).ToString()
  End Function

  Public Sub SetFaxFieldValue(ByVal val As ColumnValue)
    SetValue(val, TableUtils.FaxColumn)
  End Sub

  Public Sub SetFaxFieldValue(ByVal val As String)
    Dim colValue As ColumnValue = New ColumnValue(val)
    SetValue(colValue, TableUtils.FaxColumn)
  End Sub

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' CustomerIDColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.CustomerID.</value>
  Public Property CustomerID() As String
    Get
      ' Same unchecked ToString as GetCustomerIDFieldValue: an unset field that comes back as
      ' Nothing throws here.
      Return GetValue(TableUtils.CustomerIDColumn).ToString()
    End Get
    Set(ByVal val As String)
      ' Goes through SetString, not the ColumnValue wrapping used by
      ' SetCustomerIDFieldValue(String).
      SetString(val, TableUtils.CustomerIDColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field CustomerIDColumn
  ''' has been set.
  ''' <seealso cref="BaseCustomersRecord.CustomerID" />
  ''' <seealso cref="BaseCustomersRecord.CustomerIDDefault" />
  ''' </summary>
  ''' <value>True if the CustomerID field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property CustomerIDSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.CustomerIDColumn)

      ' Returns False both when no ColumnValue exists and when it holds a null. Any other
      ' ColumnValue counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' CustomerIDColumn.
  ''' <seealso cref="BaseCustomersRecord.CustomerID" />
  ''' <seealso cref="BaseCustomersRecord.CustomerIDSpecified" />
  ''' </summary>
  Public ReadOnly Property CustomerIDDefault() As String
    Get
      ' Read from the shared column definition, not from this record. It is the same for every
      ' instance, and reading it neither assigns nor changes the field.
      Return TableUtils.CustomerIDColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' CompanyNameColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.CompanyName.</value>
  Public Property CompanyName() As String
    Get
      Return GetValue(TableUtils.CompanyNameColumn).ToString()
    End Get
    Set(ByVal val As String)
      ' Uses SetString, a different base call from the ColumnValue overload of
      ' SetCompanyNameFieldValue.
      SetString(val, TableUtils.CompanyNameColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field
  ''' CompanyNameColumn has been set.
  ''' <seealso cref="BaseCustomersRecord.CompanyName" />
  ''' <seealso cref="BaseCustomersRecord.CompanyNameDefault" />
  ''' </summary>
  ''' <value>True if the CompanyName field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property CompanyNameSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.CompanyNameColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' CompanyNameColumn.
  ''' <seealso cref="BaseCustomersRecord.CompanyName" />
  ''' <seealso cref="BaseCustomersRecord.CompanyNameSpecified" />
  ''' </summary>
  Public ReadOnly Property CompanyNameDefault() As String
    Get
      ' Comes from the shared column definition, so it is identical across records and is never
      ' written into this one.
      Return TableUtils.CompanyNameColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' ContactNameColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.ContactName.</value>
  Public Property ContactName() As String
    Get
      Return GetValue(TableUtils.ContactNameColumn).ToString()
    End Get
    Set(ByVal val As String)
      SetString(val, TableUtils.ContactNameColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field
  ''' ContactNameColumn has been set.
  ''' <seealso cref="BaseCustomersRecord.ContactName" />
  ''' <seealso cref="BaseCustomersRecord.ContactNameDefault" />
  ''' </summary>
  ''' <value>True if the ContactName field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property ContactNameSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.ContactNameColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' ContactNameColumn.
  ''' <seealso cref="BaseCustomersRecord.ContactName" />
  ''' <seealso cref="BaseCustomersRecord.ContactNameSpecified" />
  ''' </summary>
  Public ReadOnly Property ContactNameDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.ContactNameColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' EmailAddressColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.EmailAddress.</value>
  Public Property EmailAddress() As String
    Get
      Return GetValue(TableUtils.EmailAddressColumn).ToString()
    End Get
    Set(ByVal val As String)
      ' Stores the string through SetString, so no format check is made in this class.
      SetString(val, TableUtils.EmailAddressColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field
  ''' EmailAddressColumn has been set.
  ''' <seealso cref="BaseCustomersRecord.EmailAddress" />
  ''' <seealso cref="BaseCustomersRecord.EmailAddressDefault" />
  ''' </summary>
  ''' <value>True if the EmailAddress field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property EmailAddressSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.EmailAddressColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' EmailAddressColumn.
  ''' <seealso cref="BaseCustomersRecord.EmailAddress" />
  ''' <seealso cref="BaseCustomersRecord.EmailAddressSpecified" />
  ''' </summary>
  Public ReadOnly Property EmailAddressDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.EmailAddressColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' ContactTitleColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.ContactTitle.</value>
  Public Property ContactTitle() As String
    Get
      Return GetValue(TableUtils.ContactTitleColumn).ToString()
    End Get
    Set(ByVal val As String)
      SetString(val, TableUtils.ContactTitleColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field
  ''' ContactTitleColumn has been set.
  ''' <seealso cref="BaseCustomersRecord.ContactTitle" />
  ''' <seealso cref="BaseCustomersRecord.ContactTitleDefault" />
  ''' </summary>
  ''' <value>True if the ContactTitle field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property ContactTitleSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.ContactTitleColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' ContactTitleColumn.
  ''' <seealso cref="BaseCustomersRecord.ContactTitle" />
  ''' <seealso cref="BaseCustomersRecord.ContactTitleSpecified" />
  ''' </summary>
  Public ReadOnly Property ContactTitleDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.ContactTitleColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' AddressColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.Address.</value>
  Public Property Address() As String
    Get
      Return GetValue(TableUtils.AddressColumn).ToString()
    End Get
    Set(ByVal val As String)
      SetString(val, TableUtils.AddressColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field AddressColumn has
  ''' been set.
  ''' <seealso cref="BaseCustomersRecord.Address" />
  ''' <seealso cref="BaseCustomersRecord.AddressDefault" />
  ''' </summary>
  ''' <value>True if the Address field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property AddressSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.AddressColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' AddressColumn.
  ''' <seealso cref="BaseCustomersRecord.Address" />
  ''' <seealso cref="BaseCustomersRecord.AddressSpecified" />
  ''' </summary>
  Public ReadOnly Property AddressDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.AddressColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' CityColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.City.</value>
  Public Property City() As String
    Get
      Return GetValue(TableUtils.CityColumn).ToString()
    End Get
    Set(ByVal val As String)
      SetString(val, TableUtils.CityColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field CityColumn has
  ''' been set.
  ''' <seealso cref="BaseCustomersRecord.City" />
  ''' <seealso cref="BaseCustomersRecord.CityDefault" />
  ''' </summary>
  ''' <value>True if the City field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property CitySpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.CityColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' CityColumn.
  ''' <seealso cref="BaseCustomersRecord.City" />
  ''' <seealso cref="BaseCustomersRecord.CitySpecified" />
  ''' </summary>
  Public ReadOnly Property CityDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.CityColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' RegionColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.Region.</value>
  Public Property Region() As String
    Get
      Return GetValue(TableUtils.RegionColumn).ToString()
    End Get
    Set(ByVal val As String)
      SetString(val, TableUtils.RegionColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field RegionColumn has
  ''' been set.
  ''' <seealso cref="BaseCustomersRecord.Region" />
  ''' <seealso cref="BaseCustomersRecord.RegionDefault" />
  ''' </summary>
  ''' <value>True if the Region field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property RegionSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.RegionColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' RegionColumn.
  ''' <seealso cref="BaseCustomersRecord.Region" />
  ''' <seealso cref="BaseCustomersRecord.RegionSpecified" />
  ''' </summary>
  Public ReadOnly Property RegionDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.RegionColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' PostalCodeColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.PostalCode.</value>
  Public Property PostalCode() As String
    Get
      Return GetValue(TableUtils.PostalCodeColumn).ToString()
    End Get
    Set(ByVal val As String)
      ' Stores the string through SetString, so no format check is made in this class.
      SetString(val, TableUtils.PostalCodeColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field PostalCodeColumn
  ''' has been set.
  ''' <seealso cref="BaseCustomersRecord.PostalCode" />
  ''' <seealso cref="BaseCustomersRecord.PostalCodeDefault" />
  ''' </summary>
  ''' <value>True if the PostalCode field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property PostalCodeSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.PostalCodeColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' PostalCodeColumn.
  ''' <seealso cref="BaseCustomersRecord.PostalCode" />
  ''' <seealso cref="BaseCustomersRecord.PostalCodeSpecified" />
  ''' </summary>
  Public ReadOnly Property PostalCodeDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.PostalCodeColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' CountryColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.Country.</value>
  Public Property Country() As String
    Get
      Return GetValue(TableUtils.CountryColumn).ToString()
    End Get
    Set(ByVal val As String)
      SetString(val, TableUtils.CountryColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field CountryColumn has
  ''' been set.
  ''' <seealso cref="BaseCustomersRecord.Country" />
  ''' <seealso cref="BaseCustomersRecord.CountryDefault" />
  ''' </summary>
  ''' <value>True if the Country field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property CountrySpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.CountryColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' CountryColumn.
  ''' <seealso cref="BaseCustomersRecord.Country" />
  ''' <seealso cref="BaseCustomersRecord.CountrySpecified" />
  ''' </summary>
  Public ReadOnly Property CountryDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.CountryColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' PhoneColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.Phone.</value>
  Public Property Phone() As String
    Get
      Return GetValue(TableUtils.PhoneColumn).ToString()
    End Get
    Set(ByVal val As String)
      ' Stores the string through SetString, so no format check is made in this class.
      SetString(val, TableUtils.PhoneColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field PhoneColumn has
  ''' been set.
  ''' <seealso cref="BaseCustomersRecord.Phone" />
  ''' <seealso cref="BaseCustomersRecord.PhoneDefault" />
  ''' </summary>
  ''' <value>True if the Phone field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property PhoneSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.PhoneColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' PhoneColumn.
  ''' <seealso cref="BaseCustomersRecord.Phone" />
  ''' <seealso cref="BaseCustomersRecord.PhoneSpecified" />
  ''' </summary>
  Public ReadOnly Property PhoneDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.PhoneColumn.DefaultValue
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides direct access to the value of the record field identified by the field
  ''' FaxColumn.
  ''' </summary>
  ''' <value>This is a string property of the Customers.Fax.</value>
  Public Property Fax() As String
    Get
      Return GetValue(TableUtils.FaxColumn).ToString()
    End Get
    Set(ByVal val As String)
      SetString(val, TableUtils.FaxColumn)
    End Set
  End Property 

  ''' <summary>
  ''' This is a convenience method that indicates if the value of the record field known by the field FaxColumn has
  ''' been set.
  ''' <seealso cref="BaseCustomersRecord.Fax" />
  ''' <seealso cref="BaseCustomersRecord.FaxDefault" />
  ''' </summary>
  ''' <value>True if the Fax field has been assigned a value, False otherwise.</value>
  Public ReadOnly Property FaxSpecified() As Boolean
    Get
      Dim val As ColumnValue = GetValue(TableUtils.FaxColumn)

      ' False for a missing ColumnValue and for a null one; anything else counts as set.
      If val Is Nothing OrElse val.IsNull Then
        Return False
      End If

      Return True
    End Get
  End Property 

  ''' <summary>
  ''' This is a convenience method that provides access to the default value of the field identified by the field
  ''' FaxColumn.
  ''' <seealso cref="BaseCustomersRecord.Fax" />
  ''' <seealso cref="BaseCustomersRecord.FaxSpecified" />
  ''' </summary>
  Public ReadOnly Property FaxDefault() As String
    Get
      ' Shared column default, the same for every record and not applied to this one.
      Return TableUtils.FaxColumn.DefaultValue
    End Get
  End Property 

#End Region

End Class 
' end of BaseCustomersRecord 
