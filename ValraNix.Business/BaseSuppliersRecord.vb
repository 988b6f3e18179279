' Wraps one row of the supplier table in a typed record built on PrimaryKeyRecord, with an
' accessor for each column. Every accessor reads or writes through the inherited GetValue,
' SetValue or SetString, keyed by a column object taken from the shared TableUtils instance. Each
' text column is exposed in two styles: Get/Set...FieldValue methods, and a property with matching
' ...Specified and ...Default members. The ...Value getters return the raw ColumnValue, while the
' ...FieldValue getters and the properties convert it to Integer or String. The supplier ID has
' getters in both styles, but within this class it is written only through the SupplierID
' property.
Imports System
Imports System.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

#Region "BaseSuppliersRecord "

''' <summary>
''' Instances are marked serializable; TableUtils is Shared, so it belongs to the type and is not
''' part of an instance's serialized state.
''' </summary>
<System.Serializable()> _
Public Class BaseSuppliersRecord

	Inherits PrimaryKeyRecord
	
	''' <summary>
	''' One table object serves every record of this type, so all column lookups below resolve
	''' against the same column definitions; the field is assigned once, when the type is
	''' initialized.
	''' </summary>
	Public Shared ReadOnly TableUtils As SuppliersTable = SuppliersTable.Instance

#Region "Constructors"

	''' <summary>
	''' Protected, so only derived classes can create records; the base class is handed the table so
	''' the new record knows which columns it holds.
	''' </summary>
	Protected Sub New()
		MyBase.New(TableUtils)
	End Sub

	''' <summary>
	''' Builds this record from an existing PrimaryKeyRecord, with the base receiving both that
	''' record and the supplier table.
	''' </summary>
	Protected Sub New(ByVal record As PrimaryKeyRecord)
		MyBase.New(record, TableUtils)
	End Sub

#End Region

#Region "Convenience methods to get/set values of fields"

	''' <summary>
	''' Returns the ColumnValue exactly as stored, without conversion, so a caller can test IsNull
	''' itself; the ...Specified properties also allow for Nothing here.
	''' </summary>
	Public Function GetSupplierIDValue() As ColumnValue
		Return Me.GetValue(TableUtils.SupplierIDColumn)
	End Function

	''' <summary>
	''' Converts through ColumnValue.ToInt32; the CInt around it only restates the Integer type and
	''' does no further conversion.
	''' </summary>
	Public Function GetSupplierIDFieldValue() As Integer
		Return CInt(Me.GetValue(TableUtils.SupplierIDColumn).ToInt32())
	End Function

	Public Function GetCompanyNameValue() As ColumnValue
		Return Me.GetValue(TableUtils.CompanyNameColumn)
	End Function

	''' <summary>
	''' Text getters call ToString on the stored value, so the result is whatever
	''' ColumnValue.ToString produces for that column's content.
	''' </summary>
	Public Function GetCompanyNameFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.CompanyNameColumn).ToString())
	End Function

	''' <summary>
	''' Stores a ColumnValue the caller has already built, which lets a caller pass a value such as
	''' a null one that a plain String cannot express.
	''' </summary>
	Public Sub SetCompanyNameFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.CompanyNameColumn)
	End Sub

	''' <summary>
	''' Wraps the String in a new ColumnValue and goes through SetValue, unlike the CompanyName
	''' property setter, which calls SetString; any handling that SetString applies therefore
	''' reaches only the property path.
	''' </summary>
	Public Sub SetCompanyNameFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.CompanyNameColumn)
	End Sub

	Public Function GetContactNameValue() As ColumnValue
		Return Me.GetValue(TableUtils.ContactNameColumn)
	End Function

	Public Function GetContactNameFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.ContactNameColumn).ToString())
	End Function

	''' <summary>
	''' Same two-overload pattern as the company name: the ColumnValue form stores the value as
	''' given, and the String form wraps it first.
	''' </summary>
	Public Sub SetContactNameFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.ContactNameColumn)
	End Sub

	Public Sub SetContactNameFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.ContactNameColumn)
	End Sub

	Public Function GetContactTitleValue() As ColumnValue
		Return Me.GetValue(TableUtils.ContactTitleColumn)
	End Function

	Public Function GetContactTitleFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.ContactTitleColumn).ToString())
	End Function

	Public Sub SetContactTitleFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.ContactTitleColumn)
	End Sub

	Public Sub SetContactTitleFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.ContactTitleColumn)
	End Sub

	Public Function GetAddressValue() As ColumnValue
		Return Me.GetValue(TableUtils.AddressColumn)
	End Function

	Public Function GetAddressFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.AddressColumn).ToString())
	End Function

	Public Sub SetAddressFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.AddressColumn)
	End Sub

	Public Sub SetAddressFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.AddressColumn)
	End Sub

	Public Function GetCityValue() As ColumnValue
		Return Me.GetValue(TableUtils.CityColumn)
	End Function

	Public Function GetCityFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.CityColumn).ToString())
	End Function

	Public Sub SetCityFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.CityColumn)
	End Sub

	''' <summary>
	''' All String setters in this region use New ColumnValue(val) followed by SetValue, so their
	''' behavior on Nothing or empty input is whatever the ColumnValue constructor and SetValue
	''' decide.
	''' </summary>
	Public Sub SetCityFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.CityColumn)
	End Sub

	Public Function GetRegionValue() As ColumnValue
		Return Me.GetValue(TableUtils.RegionColumn)
	End Function

	Public Function GetRegionFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.RegionColumn).ToString())
	End Function

	Public Sub SetRegionFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.RegionColumn)
	End Sub

	Public Sub SetRegionFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.RegionColumn)
	End Sub

	Public Function GetPostalCodeValue() As ColumnValue
		Return Me.GetValue(TableUtils.PostalCodeColumn)
	End Function

	Public Function GetPostalCodeFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.PostalCodeColumn).ToString())
	End Function

	Public Sub SetPostalCodeFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.PostalCodeColumn)
	End Sub

	Public Sub SetPostalCodeFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.PostalCodeColumn)
	End Sub

	Public Function GetCountryValue() As ColumnValue
		Return Me.GetValue(TableUtils.CountryColumn)
	End Function

	Public Function GetCountryFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.CountryColumn).ToString())
	End Function

	Public Sub SetCountryFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.CountryColumn)
	End Sub

	Public Sub SetCountryFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.CountryColumn)
	End Sub

	Public Function GetPhoneValue() As ColumnValue
		Return Me.GetValue(TableUtils.PhoneColumn)
	End Function

	Public Function GetPhoneFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.PhoneColumn).ToString())
	End Function

	Public Sub SetPhoneFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.PhoneColumn)
	End Sub

	Public Sub SetPhoneFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.PhoneColumn)
	End Sub

	Public Function GetFaxValue() As ColumnValue
		Return Me.GetValue(TableUtils.FaxColumn)
	End Function

	Public Function GetFaxFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.FaxColumn).ToString())
	End Function

	Public Sub SetFaxFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.FaxColumn)
	End Sub

	''' <summary>
	''' Writes go only to this record's in-memory value; nothing in this class saves the row.
	''' </summary>
	Public Sub SetFaxFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.FaxColumn)
	End Sub

	Public Function GetHomePageValue() As ColumnValue
		Return Me.GetValue(TableUtils.HomePageColumn)
	End Function

	Public Function GetHomePageFieldValue() As String
		Return CStr(Me.GetValue(TableUtils.HomePageColumn).ToString())
	End Function

	Public Sub SetHomePageFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.HomePageColumn)
	End Sub

	Public Sub SetHomePageFieldValue(ByVal val As String)
		Dim colVal As New ColumnValue(val)
		Me.SetValue(colVal, TableUtils.HomePageColumn)
	End Sub

#End Region

#Region "Convenience methods to get the values of each field"

	''' <summary>
	''' Integer view of the key column; the getter uses ToInt32 on the stored value, and the setter
	''' boxes the Integer in a ColumnValue before calling SetValue.
	''' </summary>
	Public Property SupplierID() As Integer
		Get
			Return Me.GetValue(TableUtils.SupplierIDColumn).ToInt32()
		End Get
		Set(ByVal Value As Integer)
			Dim val As ColumnValue = New ColumnValue(Value)
			Me.SetValue(val, TableUtils.SupplierIDColumn)
		End Set
	End Property
	
	''' <summary>
	''' False when GetValue returns Nothing or a ColumnValue whose IsNull is True, and True
	''' otherwise; an empty string is non-null, so it would count as specified.
	''' </summary>
	Public ReadOnly Property SupplierIDSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.SupplierIDColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	''' <summary>
	''' Returns the column's DefaultValue as a String even though the column is read as Integer, so
	''' callers must convert it themselves.
	''' </summary>
	Public ReadOnly Property SupplierIDDefault() As String
		Get
			Return TableUtils.SupplierIDColumn.DefaultValue
		End Get
	End Property

	''' <summary>
	''' The getter applies ToString to the stored value with no null test; use CompanyNameSpecified
	''' to tell a null column apart from text.
	''' </summary>
	Public Property CompanyName() As String
		Get
			Return Me.GetValue(TableUtils.CompanyNameColumn).ToString()
		End Get
		Set(ByVal Value As String)
			' Uses the inherited SetString, which takes the raw String, rather than building a
			' ColumnValue the way SetCompanyNameFieldValue does.
			Me.SetString(Value, TableUtils.CompanyNameColumn)
		End Set
	End Property
	
	''' <summary>
	''' Each ...Specified property repeats this test against its own column: it returns True only if
	''' a ColumnValue exists and is not null.
	''' </summary>
	Public ReadOnly Property CompanyNameSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.CompanyNameColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property CompanyNameDefault() As String
		Get
			Return TableUtils.CompanyNameColumn.DefaultValue
		End Get
	End Property

	''' <summary>
	''' ContactName and each text property after it use the same pattern: ToString to read,
	''' SetString to write, and a Specified and Default pair keyed to the same column.
	''' </summary>
	Public Property ContactName() As String
		Get
			Return Me.GetValue(TableUtils.ContactNameColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.ContactNameColumn)
		End Set
	End Property
	
	Public ReadOnly Property ContactNameSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.ContactNameColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	''' <summary>
	''' Default values come from the column definition held by TableUtils, not from this record, so
	''' every record of this type reports the same default.
	''' </summary>
	Public ReadOnly Property ContactNameDefault() As String
		Get
			Return TableUtils.ContactNameColumn.DefaultValue
		End Get
	End Property

	Public Property ContactTitle() As String
		Get
			Return Me.GetValue(TableUtils.ContactTitleColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.ContactTitleColumn)
		End Set
	End Property
	
	Public ReadOnly Property ContactTitleSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.ContactTitleColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property ContactTitleDefault() As String
		Get
			Return TableUtils.ContactTitleColumn.DefaultValue
		End Get
	End Property

	Public Property Address() As String
		Get
			Return Me.GetValue(TableUtils.AddressColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.AddressColumn)
		End Set
	End Property
	
	Public ReadOnly Property AddressSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.AddressColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property AddressDefault() As String
		Get
			Return TableUtils.AddressColumn.DefaultValue
		End Get
	End Property

	Public Property City() As String
		Get
			Return Me.GetValue(TableUtils.CityColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.CityColumn)
		End Set
	End Property
	
	Public ReadOnly Property CitySpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.CityColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property CityDefault() As String
		Get
			Return TableUtils.CityColumn.DefaultValue
		End Get
	End Property

	''' <summary>
	''' Region is declared as a property of this class and is unrelated to the #Region directives
	''' used to group members.
	''' </summary>
	Public Property Region() As String
		Get
			Return Me.GetValue(TableUtils.RegionColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.RegionColumn)
		End Set
	End Property
	
	Public ReadOnly Property RegionSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.RegionColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property RegionDefault() As String
		Get
			Return TableUtils.RegionColumn.DefaultValue
		End Get
	End Property

	Public Property PostalCode() As String
		Get
			Return Me.GetValue(TableUtils.PostalCodeColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.PostalCodeColumn)
		End Set
	End Property
	
	Public ReadOnly Property PostalCodeSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.PostalCodeColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property PostalCodeDefault() As String
		Get
			Return TableUtils.PostalCodeColumn.DefaultValue
		End Get
	End Property

	Public Property Country() As String
		Get
			Return Me.GetValue(TableUtils.CountryColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.CountryColumn)
		End Set
	End Property
	
	''' <summary>
	''' Reports whether the country column holds a non-null value, using the same Nothing-or-IsNull
	''' test as the other ...Specified properties.
	''' </summary>
	Public ReadOnly Property CountrySpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.CountryColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property CountryDefault() As String
		Get
			Return TableUtils.CountryColumn.DefaultValue
		End Get
	End Property

	Public Property Phone() As String
		Get
			Return Me.GetValue(TableUtils.PhoneColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.PhoneColumn)
		End Set
	End Property
	
	Public ReadOnly Property PhoneSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.PhoneColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property PhoneDefault() As String
		Get
			Return TableUtils.PhoneColumn.DefaultValue
		End Get
	End Property

	''' <summary>
	''' Fax mirrors Phone: a String read through ToString and a write through SetString on its own
	''' column.
	''' </summary>
	Public Property Fax() As String
		Get
			Return Me.GetValue(TableUtils.FaxColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.FaxColumn)
		End Set
	End Property
	
	Public ReadOnly Property FaxSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.FaxColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public ReadOnly Property FaxDefault() As String
		Get
			Return TableUtils.FaxColumn.DefaultValue
		End Get
	End Property

	''' <summary>
	''' HomePage is the last column accessor; its value is treated as plain text, with no format
	''' check on read or write.
	''' </summary>
	Public Property HomePage() As String
		Get
			Return Me.GetValue(TableUtils.HomePageColumn).ToString()
		End Get
		Set(ByVal Value As String)
			Me.SetString(Value, TableUtils.HomePageColumn)
		End Set
	End Property
	
	Public ReadOnly Property HomePageSpecified() As Boolean
		Get
			Dim val As ColumnValue = Me.GetValue(TableUtils.HomePageColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	''' <summary>
	''' Read-only, like every ...Default property, because it reflects the column definition rather
	''' than any value stored in this record.
	''' </summary>
	Public ReadOnly Property HomePageDefault() As String
		Get
			Return TableUtils.HomePageColumn.DefaultValue
		End Get
	End Property

#End Region


End Class

#End Region
