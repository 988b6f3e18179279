#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Data

Imports BaseClasses
Imports BaseClasses.Data
Imports ValraNix.Data

#End Region

#Region " BaseEmployeesRecord "

''' <summary>
''' The generated superclass for the <see cref="EmployeesRecord"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="EmployeesTable"></see> class.
''' </remarks>
''' <seealso cref="EmployeesTable"></seealso>
''' <seealso cref="EmployeesRecord"></seealso>

<Serializable()> _
Public class BaseEmployeesRecord
	Inherits PrimaryKeyRecord

    ''' <summary>
    ''' Shared by every instance and read by every accessor below, so each record resolves its
    ''' columns against the one EmployeesTable.Instance. Because it is Shared, it is not part of a
    ''' record's serialized state. A deserialized record uses whatever instance is current in that
    ''' process.
    ''' </summary>
    Public Shared ReadOnly TableUtils As EmployeesTable = EmployeesTable.Instance


#Region " Constructors "

	' Constructors
' (Note: Use the Factory classes to get an instance of this class.)
	
	Protected Sub New() 
		' Passes the shared TableUtils so the base record knows which table's columns it holds.
		' Both constructors are Protected, so instances come from a derived class or the
		' EmployeesTable factory methods.
		MyBase.New(TableUtils)
	End Sub
    	
	''' <summary>
	''' Builds this record from an existing PrimaryKeyRecord, bound to the same shared TableUtils.
	''' Which state is taken from the source record is decided by the base constructor.
	''' </summary>
	Protected Sub New(ByVal record As PrimaryKeyRecord) 
		MyBase.New(record, TableUtils)
	End Sub
	
#End Region

#Region " Object Accessors "


    ''' <summary>
    ''' Each field has a ColumnValue getter, which keeps NULL visible through IsNull, and a typed
    ''' getter, which converts the value. For Integer and DateTime fields that conversion cannot
    ''' show NULL at all.
    ''' </summary>
    Public Function GetEmployeeIDValue() As ColumnValue 
		Return Me.GetValue(TableUtils.EmployeeIDColumn)
    End Function

    ''' <summary>
    ''' Integer has no NULL state. When the record may not yet hold an identifier, check
    ''' EmployeeIDSpecified first, because this returns whatever ToInt32 yields for the stored
    ''' value.
    ''' </summary>
    Public Function GetEmployeeIDFieldValue() As Integer 
		Return Me.GetValue(TableUtils.EmployeeIDColumn).ToInt32()
    End Function

    Public Function GetLastNameValue() As ColumnValue 
		Return Me.GetValue(TableUtils.LastNameColumn)
    End Function

    Public Function GetLastNameFieldValue() As String 
		Return Me.GetValue(TableUtils.LastNameColumn).ToString()
    End Function
	
    ''' <summary>
    ''' The ColumnValue is handed to SetValue as is. A value read with a Get...Value method,
    ''' including one whose IsNull is True, can be written to this column without going through a
    ''' typed conversion.
    ''' </summary>
    Public Sub SetLastNameFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.LastNameColumn)
	End Sub
	
    ''' <summary>
    ''' This overload wraps the text in a ColumnValue and calls SetValue, whereas the LastName
    ''' property setter passes the same text to SetString. The two write paths for one column are
    ''' different calls into the base record, so a change to one is not a change to both.
    ''' </summary>
    Public Sub SetLastNameFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.LastNameColumn)
	End Sub

    Public Function GetFirstNameValue() As ColumnValue 
		Return Me.GetValue(TableUtils.FirstNameColumn)
    End Function

    Public Function GetFirstNameFieldValue() As String 
		Return Me.GetValue(TableUtils.FirstNameColumn).ToString()
    End Function
	
    Public Sub SetFirstNameFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.FirstNameColumn)
	End Sub
	
    Public Sub SetFirstNameFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.FirstNameColumn)
	End Sub

    Public Function GetTitleValue() As ColumnValue 
		Return Me.GetValue(TableUtils.TitleColumn)
    End Function

    Public Function GetTitleFieldValue() As String 
		Return Me.GetValue(TableUtils.TitleColumn).ToString()
    End Function
	
    Public Sub SetTitleFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.TitleColumn)
	End Sub
	
    Public Sub SetTitleFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.TitleColumn)
	End Sub

    Public Function GetTitleOfCourtesyValue() As ColumnValue 
		Return Me.GetValue(TableUtils.TitleOfCourtesyColumn)
    End Function

    Public Function GetTitleOfCourtesyFieldValue() As String 
		Return Me.GetValue(TableUtils.TitleOfCourtesyColumn).ToString()
    End Function
	
    Public Sub SetTitleOfCourtesyFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.TitleOfCourtesyColumn)
	End Sub
	
    Public Sub SetTitleOfCourtesyFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.TitleOfCourtesyColumn)
	End Sub

    Public Function GetEmailAddressValue() As ColumnValue 
		Return Me.GetValue(TableUtils.EmailAddressColumn)
    End Function

    Public Function GetEmailAddressFieldValue() As String 
		Return Me.GetValue(TableUtils.EmailAddressColumn).ToString()
    End Function
	
    Public Sub SetEmailAddressFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.EmailAddressColumn)
	End Sub
	
    Public Sub SetEmailAddressFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.EmailAddressColumn)
	End Sub

    Public Function GetBirthDateValue() As ColumnValue 
		Return Me.GetValue(TableUtils.BirthDateColumn)
    End Function

    Public Function GetBirthDateFieldValue() As DateTime 
		Return Me.GetValue(TableUtils.BirthDateColumn).ToDateTime()
    End Function
	
    Public Sub SetBirthDateFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.BirthDateColumn)
	End Sub
	
    ''' <summary>
    ''' The text goes to SetString for the base record to turn into a date. The DateTime overload
    ''' below skips that step and wraps the value directly.
    ''' </summary>
    Public Sub SetBirthDateFieldValue(val As String)
		Me.SetString(val, TableUtils.BirthDateColumn)
	End Sub
	
    ''' <summary>
    ''' A DateTime is wrapped as given, with no text parsing involved.
    ''' </summary>
    Public Sub SetBirthDateFieldValue(val As DateTime)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.BirthDateColumn)
	End Sub

    Public Function GetHireDateValue() As ColumnValue 
		Return Me.GetValue(TableUtils.HireDateColumn)
    End Function

    Public Function GetHireDateFieldValue() As DateTime 
		Return Me.GetValue(TableUtils.HireDateColumn).ToDateTime()
    End Function
	
    Public Sub SetHireDateFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.HireDateColumn)
	End Sub
	
    ''' <summary>
    ''' Same split as for BirthDate: text goes to SetString, and a DateTime is wrapped directly by
    ''' the next overload.
    ''' </summary>
    Public Sub SetHireDateFieldValue(val As String)
		Me.SetString(val, TableUtils.HireDateColumn)
	End Sub
	
    Public Sub SetHireDateFieldValue(val As DateTime)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.HireDateColumn)
	End Sub

    Public Function GetAddressValue() As ColumnValue 
		Return Me.GetValue(TableUtils.AddressColumn)
    End Function

    Public Function GetAddressFieldValue() As String 
		Return Me.GetValue(TableUtils.AddressColumn).ToString()
    End Function
	
    Public Sub SetAddressFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.AddressColumn)
	End Sub
	
    Public Sub SetAddressFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.AddressColumn)
	End Sub

    Public Function GetCityValue() As ColumnValue 
		Return Me.GetValue(TableUtils.CityColumn)
    End Function

    Public Function GetCityFieldValue() As String 
		Return Me.GetValue(TableUtils.CityColumn).ToString()
    End Function
	
    Public Sub SetCityFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.CityColumn)
	End Sub
	
    Public Sub SetCityFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.CityColumn)
	End Sub

    Public Function GetRegionValue() As ColumnValue 
		Return Me.GetValue(TableUtils.RegionColumn)
    End Function

    Public Function GetRegionFieldValue() As String 
		Return Me.GetValue(TableUtils.RegionColumn).ToString()
    End Function
	
    Public Sub SetRegionFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.RegionColumn)
	End Sub
	
    Public Sub SetRegionFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.RegionColumn)
	End Sub

    Public Function GetPostalCodeValue() As ColumnValue 
		Return Me.GetValue(TableUtils.PostalCodeColumn)
    End Function

    Public Function GetPostalCodeFieldValue() As String 
		Return Me.GetValue(TableUtils.PostalCodeColumn).ToString()
    End Function
	
    Public Sub SetPostalCodeFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.PostalCodeColumn)
	End Sub
	
    Public Sub SetPostalCodeFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.PostalCodeColumn)
	End Sub

    Public Function GetCountryValue() As ColumnValue 
		Return Me.GetValue(TableUtils.CountryColumn)
    End Function

    Public Function GetCountryFieldValue() As String 
		Return Me.GetValue(TableUtils.CountryColumn).ToString()
    End Function
	
    Public Sub SetCountryFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.CountryColumn)
	End Sub
	
    Public Sub SetCountryFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.CountryColumn)
	End Sub

    Public Function GetHomePhoneValue() As ColumnValue 
		Return Me.GetValue(TableUtils.HomePhoneColumn)
    End Function

    Public Function GetHomePhoneFieldValue() As String 
		Return Me.GetValue(TableUtils.HomePhoneColumn).ToString()
    End Function
	
    Public Sub SetHomePhoneFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.HomePhoneColumn)
	End Sub
	
    Public Sub SetHomePhoneFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.HomePhoneColumn)
	End Sub

    Public Function GetExtensionValue() As ColumnValue 
		Return Me.GetValue(TableUtils.ExtensionColumn)
    End Function

    Public Function GetExtensionFieldValue() As String 
		Return Me.GetValue(TableUtils.ExtensionColumn).ToString()
    End Function
	
    Public Sub SetExtensionFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.ExtensionColumn)
	End Sub
	
    Public Sub SetExtensionFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.ExtensionColumn)
	End Sub

    Public Function GetReportsToValue() As ColumnValue 
		Return Me.GetValue(TableUtils.ReportsToColumn)
    End Function

    Public Function GetReportsToFieldValue() As Integer 
		Return Me.GetValue(TableUtils.ReportsToColumn).ToInt32()
    End Function
	
    Public Sub SetReportsToFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.ReportsToColumn)
	End Sub
	
    ''' <summary>
    ''' The text is handed to SetString rather than wrapped in a ColumnValue, so any conversion to
    ''' the integer column is left to the base record.
    ''' </summary>
    Public Sub SetReportsToFieldValue(val As String)
		Me.SetString(val, TableUtils.ReportsToColumn)
	End Sub
	
    ''' <summary>
    ''' The Double, Decimal and Long overloads wrap the value as given, but both getters read it
    ''' back only through ToInt32. How a fraction or a value beyond the Int32 range converts is
    ''' decided by ColumnValue, not by this class.
    ''' </summary>
    Public Sub SetReportsToFieldValue(val As Double)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.ReportsToColumn)
	End Sub
	
    Public Sub SetReportsToFieldValue(val As Decimal)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.ReportsToColumn)
	End Sub
	
    Public Sub SetReportsToFieldValue(val As Long)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.ReportsToColumn)
	End Sub

    Public Function GetPasswordValue() As ColumnValue 
		Return Me.GetValue(TableUtils.PasswordColumn)
    End Function

    Public Function GetPasswordFieldValue() As String 
		Return Me.GetValue(TableUtils.PasswordColumn).ToString()
    End Function
	
    Public Sub SetPasswordFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.PasswordColumn)
	End Sub
	
    Public Sub SetPasswordFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.PasswordColumn)
	End Sub

    Public Function GetPhotoValue() As ColumnValue 
		Return Me.GetValue(TableUtils.PhotoColumn)
    End Function

    ''' <summary>
    ''' Reads the stored value through ToBinary. Check PhotoSpecified first to tell a NULL photo
    ''' from a stored one.
    ''' </summary>
    Public Function GetPhotoFieldValue() As Byte() 
		Return Me.GetValue(TableUtils.PhotoColumn).ToBinary()
    End Function
	
    Public Sub SetPhotoFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.PhotoColumn)
	End Sub
	
    ''' <summary>
    ''' Text for the binary Photo column goes to SetString. The Byte() overload is the one that
    ''' places an array in a ColumnValue.
    ''' </summary>
    Public Sub SetPhotoFieldValue(val As String)
		Me.SetString(val, TableUtils.PhotoColumn)
	End Sub
	
    ''' <summary>
    ''' The array is wrapped as passed. The Photo property setter takes the same route.
    ''' </summary>
    Public Sub SetPhotoFieldValue(val As Byte())
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.PhotoColumn)
	End Sub

    Public Function GetNotesValue() As ColumnValue 
		Return Me.GetValue(TableUtils.NotesColumn)
    End Function

    Public Function GetNotesFieldValue() As String 
		Return Me.GetValue(TableUtils.NotesColumn).ToString()
    End Function
	
    Public Sub SetNotesFieldValue(val As ColumnValue)
		Me.SetValue(val, TableUtils.NotesColumn)
	End Sub
	
    Public Sub SetNotesFieldValue(val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.NotesColumn)
	End Sub

#End Region

#Region " Convenience methods to get/set values of fields "

#Region " EmployeeID "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.EmployeeID" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.EmployeeID
	''' </remarks>
	Public Property EmployeeID() As Integer
		Get
            ' Same conversion as GetEmployeeIDFieldValue. A record without a stored identifier
            ' still returns an Integer here.
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.EmployeeIDColumn).ToInt32()
		End Get

		Set(ByVal Value As Integer)
            ' This setter is the only write path for EmployeeID in this class. The accessor region
            ' offers getters for it but no Set method.
            Dim val As New ColumnValue(Value)
            Me.SetValue(val, BaseEmployeesRecord.TableUtils.EmployeeIDColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.EmployeeID" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.EmployeeID
	''' </remarks>
	Public ReadOnly Property EmployeeIDSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.EmployeeIDColumn)
			
			' Tests for Nothing as well as IsNull, so both a missing ColumnValue and one holding
			' NULL count as unspecified. The typed getters call a conversion on the GetValue
			' result with neither check, so use the Specified properties to test a field before
			' reading it.
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.EmployeeID" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.EmployeeID
	''' </remarks>
    Public ReadOnly Property EmployeeIDDefault() As String
        Get
            ' The column's DefaultValue is returned as text, not converted to Integer. Callers
            ' that need a number must parse it themselves.
            Return BaseEmployeesRecord.TableUtils.EmployeeIDColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " LastName "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.LastName" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.LastName
	''' </remarks>
	Public Property LastName() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.LastNameColumn).ToString()
		End Get

		Set(ByVal Value As String)
            ' Goes through SetString, unlike SetLastNameFieldValue(String), which builds a
            ' ColumnValue and calls SetValue. The same split holds for every text field in this
            ' class.
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.LastNameColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.LastName" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.LastName
	''' </remarks>
	Public ReadOnly Property LastNameSpecified() As Boolean
		Get
            ' Same rule as EmployeeIDSpecified: any stored non-NULL value makes this True,
            ' whatever its content.
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.LastNameColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.LastName" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.LastName
	''' </remarks>
    Public ReadOnly Property LastNameDefault() As String
        Get
            ' Every Default property reads DefaultValue from the shared column object, so the
            ' result is the same for every record instance.
            Return BaseEmployeesRecord.TableUtils.LastNameColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " FirstName "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.FirstName" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.FirstName
	''' </remarks>
	Public Property FirstName() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.FirstNameColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.FirstNameColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.FirstName" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.FirstName
	''' </remarks>
	Public ReadOnly Property FirstNameSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.FirstNameColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.FirstName" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.FirstName
	''' </remarks>
    Public ReadOnly Property FirstNameDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.FirstNameColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Title "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Title" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Title
	''' </remarks>
	Public Property Title() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.TitleColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.TitleColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Title" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Title
	''' </remarks>
	Public ReadOnly Property TitleSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.TitleColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Title" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Title
	''' </remarks>
    Public ReadOnly Property TitleDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.TitleColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " TitleOfCourtesy "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.TitleOfCourtesy" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.TitleOfCourtesy
	''' </remarks>
	Public Property TitleOfCourtesy() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.TitleOfCourtesyColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.TitleOfCourtesyColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.TitleOfCourtesy" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.TitleOfCourtesy
	''' </remarks>
	Public ReadOnly Property TitleOfCourtesySpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.TitleOfCourtesyColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.TitleOfCourtesy" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.TitleOfCourtesy
	''' </remarks>
    Public ReadOnly Property TitleOfCourtesyDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.TitleOfCourtesyColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " EmailAddress "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.EmailAddress" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.E-mailAddress
	''' </remarks>
	Public Property EmailAddress() As String
		Get
            ' The database column is E-mailAddress. Member names drop the hyphen because a Visual
            ' Basic identifier cannot contain one. EmailAddressColumn, not the member name,
            ' decides which column is read.
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.EmailAddressColumn).ToString()
		End Get

		Set(ByVal Value As String)
            ' Text goes through SetString, as for the other string properties.
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.EmailAddressColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.EmailAddress" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.E-mailAddress
	''' </remarks>
	Public ReadOnly Property EmailAddressSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.EmailAddressColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.EmailAddress" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.E-mailAddress
	''' </remarks>
    Public ReadOnly Property EmailAddressDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.EmailAddressColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " BirthDate "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.BirthDate" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.BirthDate
	''' </remarks>
	Public Property BirthDate() As Date
		Get
            ' Date and DateTime are the same type in Visual Basic, so this property and
            ' GetBirthDateFieldValue return identical values.
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.BirthDateColumn).ToDateTime()
		End Get

		Set(ByVal Value As Date)
            ' The Date is wrapped directly rather than passed through SetString, matching
            ' SetBirthDateFieldValue(DateTime).
            Dim val As New ColumnValue(Value)
            Me.SetValue(val, BaseEmployeesRecord.TableUtils.BirthDateColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.BirthDate" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.BirthDate
	''' </remarks>
	Public ReadOnly Property BirthDateSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.BirthDateColumn)
			
			' Date is a value type, so BirthDate can never return Nothing. This property is the
			' only way here to see that no birth date is stored.
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.BirthDate" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.BirthDate
	''' </remarks>
    Public ReadOnly Property BirthDateDefault() As String
        Get
            ' A String default, not a Date. No parsing happens here, so the text is in the
            ' database's terms.
            Return BaseEmployeesRecord.TableUtils.BirthDateColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " HireDate "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.HireDate" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.HireDate
	''' </remarks>
	Public Property HireDate() As Date
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.HireDateColumn).ToDateTime()
		End Get

		Set(ByVal Value As Date)
            ' Wraps the Date directly, as SetHireDateFieldValue(DateTime) does. The string
            ' overload of that method takes the SetString route instead.
            Dim val As New ColumnValue(Value)
            Me.SetValue(val, BaseEmployeesRecord.TableUtils.HireDateColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.HireDate" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.HireDate
	''' </remarks>
	Public ReadOnly Property HireDateSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.HireDateColumn)
			
			' As with BirthDate, HireDate cannot carry NULL through its Date return type. Check
			' this before trusting the date read.
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.HireDate" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.HireDate
	''' </remarks>
    Public ReadOnly Property HireDateDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.HireDateColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Address "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Address" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Address
	''' </remarks>
	Public Property Address() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.AddressColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.AddressColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Address" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Address
	''' </remarks>
	Public ReadOnly Property AddressSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.AddressColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Address" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Address
	''' </remarks>
    Public ReadOnly Property AddressDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.AddressColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " City "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.City" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.City
	''' </remarks>
	Public Property City() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.CityColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.CityColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.City" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.City
	''' </remarks>
	Public ReadOnly Property CitySpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.CityColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.City" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.City
	''' </remarks>
    Public ReadOnly Property CityDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.CityColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Region "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Region" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Region
	''' </remarks>
	Public Property Region() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.RegionColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.RegionColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Region" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Region
	''' </remarks>
	Public ReadOnly Property RegionSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.RegionColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Region" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Region
	''' </remarks>
    Public ReadOnly Property RegionDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.RegionColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " PostalCode "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.PostalCode" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.PostalCode
	''' </remarks>
	Public Property PostalCode() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.PostalCodeColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.PostalCodeColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.PostalCode" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.PostalCode
	''' </remarks>
	Public ReadOnly Property PostalCodeSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.PostalCodeColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.PostalCode" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.PostalCode
	''' </remarks>
    Public ReadOnly Property PostalCodeDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.PostalCodeColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Country "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Country" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Country
	''' </remarks>
	Public Property Country() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.CountryColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.CountryColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Country" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Country
	''' </remarks>
	Public ReadOnly Property CountrySpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.CountryColumn)
			
			' Same Nothing-or-IsNull rule as every other Specified property. Keep the checks in
			' step if one of them changes.
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Country" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Country
	''' </remarks>
    Public ReadOnly Property CountryDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.CountryColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " HomePhone "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.HomePhone" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.HomePhone
	''' </remarks>
	Public Property HomePhone() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.HomePhoneColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.HomePhoneColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.HomePhone" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.HomePhone
	''' </remarks>
	Public ReadOnly Property HomePhoneSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.HomePhoneColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.HomePhone" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.HomePhone
	''' </remarks>
    Public ReadOnly Property HomePhoneDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.HomePhoneColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Extension "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Extension" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Extension
	''' </remarks>
	Public Property Extension() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.ExtensionColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.ExtensionColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Extension" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Extension
	''' </remarks>
	Public ReadOnly Property ExtensionSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.ExtensionColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Extension" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Extension
	''' </remarks>
    Public ReadOnly Property ExtensionDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.ExtensionColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " ReportsTo "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.ReportsTo" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.ReportsTo
	''' </remarks>
	Public Property ReportsTo() As Integer
		Get
            ' ReportsTo returns Integer, which has no NULL state. A NULL ReportsTo cannot be told
            ' apart here from a stored number, so test ReportsToSpecified before relying on this
            ' value.
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.ReportsToColumn).ToInt32()
		End Get

		Set(ByVal Value As Integer)
            ' The property accepts only Integer. Values wider than Int32 can reach the column only
            ' through the Long, Double or Decimal method overloads.
            Dim val As New ColumnValue(Value)
            Me.SetValue(val, BaseEmployeesRecord.TableUtils.ReportsToColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.ReportsTo" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.ReportsTo
	''' </remarks>
	Public ReadOnly Property ReportsToSpecified() As Boolean
		Get
            ' This is the only way in this class to tell a NULL ReportsTo from a stored number,
            ' since both typed getters return Integer.
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.ReportsToColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.ReportsTo" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.ReportsTo
	''' </remarks>
    Public ReadOnly Property ReportsToDefault() As String
        Get
            ' Returned as text even though ReportsTo is read and written as a number elsewhere in
            ' this class.
            Return BaseEmployeesRecord.TableUtils.ReportsToColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Password "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Password" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Password
	''' </remarks>
	Public Property Password() As String
		Get
            ' Read with ToString like every other text field. This class applies no conversion of
            ' its own on either read or write.
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.PasswordColumn).ToString()
		End Get

		Set(ByVal Value As String)
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.PasswordColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Password" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Password
	''' </remarks>
	Public ReadOnly Property PasswordSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.PasswordColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Password" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Password
	''' </remarks>
    Public ReadOnly Property PasswordDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.PasswordColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Photo "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Photo" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Photo
	''' </remarks>
	Public Property Photo() As Byte()
		Get
            ' Returns whatever ToBinary yields. Check PhotoSpecified to distinguish a NULL photo.
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.PhotoColumn).ToBinary()
		End Get

		Set(ByVal Value As Byte())
            Dim val As New ColumnValue(Value)
            Me.SetValue(val, BaseEmployeesRecord.TableUtils.PhotoColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Photo" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Photo
	''' </remarks>
	Public ReadOnly Property PhotoSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.PhotoColumn)
			
			' Depends only on Nothing and IsNull. The length of the stored bytes is not examined.
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Photo" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Photo
	''' </remarks>
    Public ReadOnly Property PhotoDefault() As String
        Get
            ' Even for the binary Photo column the default comes back as a String, not a Byte
            ' array.
            Return BaseEmployeesRecord.TableUtils.PhotoColumn.DefaultValue
        End Get
    End Property

#End Region

#Region " Notes "

	''' <summary>
	''' Convenience method to get/set <see cref="EmployeesRecord.Notes" /> field.
	''' </summary>			
	''' <remarks>
	''' Maps to database field: Employees.Notes
	''' </remarks>
	Public Property Notes() As String
		Get
            Return Me.GetValue(BaseEmployeesRecord.TableUtils.NotesColumn).ToString()
		End Get

		Set(ByVal Value As String)
            ' Uses SetString like the other string property setters, while
            ' SetNotesFieldValue(String) wraps the text in a ColumnValue instead.
            Me.SetString(Value, BaseEmployeesRecord.TableUtils.NotesColumn)
		End Set
	End Property
	
	''' <summary>
	''' Returns True if the <see cref="EmployeesRecord.Notes" /> field has been initialized with a non-NULL value.
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Notes
	''' </remarks>
	Public ReadOnly Property NotesSpecified() As Boolean
		Get
            Dim val As ColumnValue = Me.GetValue(BaseEmployeesRecord.TableUtils.NotesColumn)
			
			If val Is Nothing OrElse val.IsNull
				Return False
			Else
				Return True
			End If
		End Get
	End Property
	
	''' <summary>
	''' Return the string default for the <see cref="EmployeesRecord.Notes" /> in database terms. 
	''' </summary>
	''' <remarks>
	''' Maps to database field: Employees.Notes
	''' </remarks>
    Public ReadOnly Property NotesDefault() As String
        Get
            Return BaseEmployeesRecord.TableUtils.NotesColumn.DefaultValue
        End Get
    End Property



#End Region

#End Region


End Class

#End Region
