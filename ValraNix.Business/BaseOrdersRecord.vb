Imports Microsoft.VisualBasic
Imports System
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

'
' The base class for the Orders record in the Orders database table.
'
<Serializable()> _
Public class BaseOrdersRecord
	Inherits PrimaryKeyRecord 


	''' <summary>
	''' Shared, so every instance and both constructors use this one OrdersTable, and every column
	''' reference in this class goes through it. Because the field is Shared, it belongs to the type
	''' and not to any instance, so it is not part of the instance state that serialization of this
	''' Serializable class writes out.
	''' </summary>
	Public Shared ReadOnly TableUtils As OrdersTable = OrdersTable.Instance


	''' <summary>
	''' Protected, so only this class and derived classes can create records. The base constructor
	''' receives TableUtils so it knows which table's columns the record holds.
	''' </summary>
	Protected Sub New()
		MyBase.New(TableUtils)
	End Sub
	
	''' <summary>
	''' This builds the record from an existing PrimaryKeyRecord and pairs it with the same shared
	''' TableUtils as the parameterless constructor.
	''' </summary>
	Protected Sub New(ByVal record As PrimaryKeyRecord)
		MyBase.New(record, TableUtils)
	End Sub

#Region "Convenience methods to get/set values of fields"
	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's OrderID field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetOrderIDValue() As ColumnValue
		' This returns the ColumnValue itself, so a caller can test IsNull before converting. The
		' typed getter and the OrderID property convert straight to Int32 instead.
		Return GetValue(TableUtils.OrderIDColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's OrderID field,
    ''' as a Int32 object.
    ''' </summary>
	Public Function GetOrderIDFieldValue() As Int32
		' GetValue is dereferenced here with no Nothing check, while OrderIDSpecified does test
		' for Nothing. If GetValue returns Nothing, this line throws NullReferenceException. Int32
		' also cannot signal a missing value, so call OrderIDSpecified first when the field may be
		' empty.
		Return CType(GetValue(TableUtils.OrderIDColumn).ToInt32(), Int32)
	End Function

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's CustomerID field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetCustomerIDValue() As ColumnValue
		Return GetValue(TableUtils.CustomerIDColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's CustomerID field,
    ''' as a String object.
    ''' </summary>
	Public Function GetCustomerIDFieldValue() As String
        ' ToString is called on the result of GetValue without a Nothing check, so test
        ' CustomerIDSpecified first if the field may not have been loaded.
        Return CType(GetValue(TableUtils.CustomerIDColumn).ToString(), String)
    End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CustomerID field.
    ''' </summary>
	Public Sub SetCustomerIDFieldValue(ByVal val As ColumnValue)
		SetValue(val, TableUtils.CustomerIDColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CustomerID field.
    ''' </summary>
    Public Sub SetCustomerIDFieldValue(ByVal val As String)
        ' This overload wraps the string directly in a ColumnValue, while the CustomerID property
        ' setter passes the same string to SetString. The two routes are separate calls, so a
        ' change to one does not carry over to the other.
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.CustomerIDColumn)
    End Sub

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's EmployeeID field,
    ''' as a ColumnValue object.
	''' </summary>
    Public Function GetEmployeeIDValue() As ColumnValue
		Return GetValue(TableUtils.EmployeeIDColumn)
	End Function

	''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's EmployeeID field,
    ''' as a Int32 object.
    ''' </summary>
	Public Function GetEmployeeIDFieldValue() As Int32
		' As with OrderID, GetValue is dereferenced with no Nothing check and Int32 cannot express
		' a missing value, so test EmployeeIDSpecified first.
		Return CType(GetValue(TableUtils.EmployeeIDColumn).ToInt32(), Int32)
	End Function

	''' <summary>
	''' This is a convenience method that lets you set the value of the record's EmployeeID field.
    ''' </summary>
    Public Sub SetEmployeeIDFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.EmployeeIDColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's EmployeeID field.
    ''' </summary>
    Public Sub SetEmployeeIDFieldValue(ByVal val As String)
        ' The raw string goes to SetString instead of into a ColumnValue, so turning text such as
        ' "5" into this integer column's value is left to the base class.
        SetString(val, TableUtils.EmployeeIDColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's EmployeeID field.
    ''' </summary>
    Public Sub SetEmployeeIDFieldValue(ByVal val As Double)
        ' An Integer argument never binds to this overload. Integer widens to Long, Decimal and
        ' Double, and VB picks Long as the most specific, so SetEmployeeIDFieldValue(5) runs the
        ' Long overload. A literal such as 5.0 is a Double and does come here.
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.EmployeeIDColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's EmployeeID field.
    ''' </summary>
    Public Sub SetEmployeeIDFieldValue(ByVal val As Decimal)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.EmployeeIDColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's EmployeeID field.
    ''' </summary>
    Public Sub SetEmployeeIDFieldValue(ByVal val As Long)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.EmployeeIDColumn)
    End Sub


    ''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's OrderDate field,
    ''' as a ColumnValue object.
	''' </summary>
    Public Function GetOrderDateValue() As ColumnValue
		Return GetValue(TableUtils.OrderDateColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's OrderDate field,
    ''' as a DateTime object.
    ''' </summary>
    Public Function GetOrderDateFieldValue() As DateTime
        ' DateTime is a non-nullable value type, so an empty OrderDate cannot come back as Nothing
        ' from this method. Check OrderDateSpecified first.
        Return CType(GetValue(TableUtils.OrderDateColumn).ToDateTime(), DateTime)
    End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's OrderDate field.
    ''' </summary>
    Public Sub SetOrderDateFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.OrderDateColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's OrderDate field.
    ''' </summary>
    Public Sub SetOrderDateFieldValue(ByVal val As String)
        ' The date text goes to SetString, so how it is parsed is decided there and not here. Use
        ' the DateTime overload below when the value is already a date, since that path involves
        ' no string.
        SetString(val, TableUtils.OrderDateColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's OrderDate field.
    ''' </summary>
    Public Sub SetOrderDateFieldValue(ByVal val As DateTime)
        ' The DateTime is wrapped as passed, with no string in between, so no text parsing happens
        ' on this path.
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.OrderDateColumn)
    End Sub


    ''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's RequiredDate field,
    ''' as a ColumnValue object.
	''' </summary>
    Public Function GetRequiredDateValue() As ColumnValue
		Return GetValue(TableUtils.RequiredDateColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's RequiredDate field,
    ''' as a DateTime object.
    ''' </summary>
    Public Function GetRequiredDateFieldValue() As DateTime
        ' An empty RequiredDate cannot be shown through the DateTime return type. Test
        ' RequiredDateSpecified before using the result.
        Return CType(GetValue(TableUtils.RequiredDateColumn).ToDateTime(), DateTime)
    End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's RequiredDate field.
    ''' </summary>
    Public Sub SetRequiredDateFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.RequiredDateColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's RequiredDate field.
    ''' </summary>
    Public Sub SetRequiredDateFieldValue(ByVal val As String)
        SetString(val, TableUtils.RequiredDateColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's RequiredDate field.
    ''' </summary>
    Public Sub SetRequiredDateFieldValue(ByVal val As DateTime)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.RequiredDateColumn)
    End Sub


    ''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShippedDate field,
    ''' as a ColumnValue object.
	''' </summary>
    Public Function GetShippedDateValue() As ColumnValue
		Return GetValue(TableUtils.ShippedDateColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShippedDate field,
    ''' as a DateTime object.
    ''' </summary>
    Public Function GetShippedDateFieldValue() As DateTime
        ' An empty ShippedDate cannot be shown through the DateTime return type. Test
        ' ShippedDateSpecified before using the result.
        Return CType(GetValue(TableUtils.ShippedDateColumn).ToDateTime(), DateTime)
    End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShippedDate field.
    ''' </summary>
    Public Sub SetShippedDateFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.ShippedDateColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShippedDate field.
    ''' </summary>
    Public Sub SetShippedDateFieldValue(ByVal val As String)
        SetString(val, TableUtils.ShippedDateColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShippedDate field.
    ''' </summary>
    Public Sub SetShippedDateFieldValue(ByVal val As DateTime)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.ShippedDateColumn)
    End Sub


    ''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShipVia field,
    ''' as a ColumnValue object.
	''' </summary>
    Public Function GetShipViaValue() As ColumnValue
		Return GetValue(TableUtils.ShipViaColumn)
	End Function

	''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShipVia field,
    ''' as a Int32 object.
    ''' </summary>
	Public Function GetShipViaFieldValue() As Int32
		Return CType(GetValue(TableUtils.ShipViaColumn).ToInt32(), Int32)
	End Function

	''' <summary>
	''' This is a convenience method that lets you set the value of the record's ShipVia field.
    ''' </summary>
    Public Sub SetShipViaFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.ShipViaColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipVia field.
    ''' </summary>
    Public Sub SetShipViaFieldValue(ByVal val As String)
        SetString(val, TableUtils.ShipViaColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipVia field.
    ''' </summary>
    Public Sub SetShipViaFieldValue(ByVal val As Double)
        ' The overload rules match EmployeeID: an Integer argument binds to the Long overload
        ' below, and only Double values reach this one.
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.ShipViaColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipVia field.
    ''' </summary>
    Public Sub SetShipViaFieldValue(ByVal val As Decimal)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.ShipViaColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipVia field.
    ''' </summary>
    Public Sub SetShipViaFieldValue(ByVal val As Long)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.ShipViaColumn)
    End Sub


	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's Freight field,
    ''' as a ColumnValue object.
	''' </summary>
    Public Function GetFreightValue() As ColumnValue
		Return GetValue(TableUtils.FreightColumn)
	End Function


    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's Freight field,
    ''' as a Decimal object.
    ''' </summary>
    Public Function GetFreightFieldValue() As Decimal
        ' GetValue is dereferenced without a Nothing check, and Decimal cannot express a missing
        ' value, so test FreightSpecified first.
        Return CType(GetValue(TableUtils.FreightColumn).ToDecimal(), Decimal)
    End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's Freight field.
    ''' </summary>
    Public Sub SetFreightFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.FreightColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's Freight field.
    ''' </summary>
    Public Sub SetFreightFieldValue(ByVal val As String)
        SetString(val, TableUtils.FreightColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's Freight field.
    ''' </summary>
    Public Sub SetFreightFieldValue(ByVal val As Double)
        ' In VB a literal such as 12.5 is a Double and binds to this overload. Write 12.5D to
        ' reach the Decimal overload below. An Integer argument such as 12 binds to the Long
        ' overload, because Long is the most specific widening target of Integer.
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.FreightColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's Freight field.
    ''' </summary>
    Public Sub SetFreightFieldValue(ByVal val As Decimal)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.FreightColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's Freight field.
    ''' </summary>
    Public Sub SetFreightFieldValue(ByVal val As Long)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.FreightColumn)
    End Sub


	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShipName field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetShipNameValue() As ColumnValue
		Return GetValue(TableUtils.ShipNameColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShipName field,
    ''' as a String object.
    ''' </summary>
    Public Function GetShipNameFieldValue() As [String]
        ' ToString is called on the result of GetValue without a Nothing check, so check
        ' ShipNameSpecified when the field may be unset.
        Return CType(GetValue(TableUtils.ShipNameColumn).ToString(), [String])
    End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipName field.
    ''' </summary>
    Public Sub SetShipNameFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.ShipNameColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipName field.
    ''' </summary>
	Public Sub SetShipNameFieldValue(ByVal val As [String])
		' This overload builds a ColumnValue from the string, while the ShipName property setter
		' uses SetString. The two routes write the same column differently.
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.ShipNameColumn)
    End Sub

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShipAddress field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetShipAddressValue() As ColumnValue
		Return GetValue(TableUtils.ShipAddressColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShipAddress field,
    ''' as a String object.
    ''' </summary>
    Public Function GetShipAddressFieldValue() As [String]
        Return CType(GetValue(TableUtils.ShipAddressColumn).ToString(), [String])
    End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipAddress field.
    ''' </summary>
    Public Sub SetShipAddressFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.ShipAddressColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipAddress field.
    ''' </summary>
	Public Sub SetShipAddressFieldValue(ByVal val As [String])
		' This overload builds a ColumnValue directly, while the ShipAddress property setter uses
		' SetString.
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.ShipAddressColumn)
    End Sub

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShipCity field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetShipCityValue() As ColumnValue
		Return GetValue(TableUtils.ShipCityColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShipCity field,
    ''' as a String object.
    ''' </summary>
	Public Function GetShipCityFieldValue() As String
		Return CType(GetValue(TableUtils.ShipCityColumn).ToString(), String)
	End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipCity field.
    ''' </summary>
	Public Sub SetShipCityFieldValue(ByVal val As ColumnValue)
		SetValue(val, TableUtils.ShipCityColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipCity field.
    ''' </summary>
	Public Sub SetShipCityFieldValue(ByVal val As String)
		' This overload builds a ColumnValue directly, while the ShipCity property setter uses
		' SetString.
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.ShipCityColumn)
    End Sub

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShipRegion field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetShipRegionValue() As ColumnValue
		Return GetValue(TableUtils.ShipRegionColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShipRegion field,
    ''' as a String object.
    ''' </summary>
	Public Function GetShipRegionFieldValue() As String
		Return CType(GetValue(TableUtils.ShipRegionColumn).ToString(), String)
	End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipRegion field.
    ''' </summary>
	Public Sub SetShipRegionFieldValue(ByVal val As ColumnValue)
		SetValue(val, TableUtils.ShipRegionColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipRegion field.
    ''' </summary>
	Public Sub SetShipRegionFieldValue(ByVal val As String)
		' This overload builds a ColumnValue directly, while the ShipRegion property setter uses
		' SetString.
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.ShipRegionColumn)
    End Sub

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShipPostalCode field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetShipPostalCodeValue() As ColumnValue
		Return GetValue(TableUtils.ShipPostalCodeColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShipPostalCode field,
    ''' as a String object.
    ''' </summary>
	Public Function GetShipPostalCodeFieldValue() As String
		Return CType(GetValue(TableUtils.ShipPostalCodeColumn).ToString(), String)
	End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipPostalCode field.
    ''' </summary>
	Public Sub SetShipPostalCodeFieldValue(ByVal val As ColumnValue)
		SetValue(val, TableUtils.ShipPostalCodeColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipPostalCode field.
    ''' </summary>
	Public Sub SetShipPostalCodeFieldValue(ByVal val As String)
		' This overload builds a ColumnValue directly, while the ShipPostalCode property setter
		' uses SetString.
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.ShipPostalCodeColumn)
    End Sub

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's ShipCountry field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetShipCountryValue() As ColumnValue
		Return GetValue(TableUtils.ShipCountryColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's ShipCountry field,
    ''' as a String object.
    ''' </summary>
	Public Function GetShipCountryFieldValue() As String
		Return CType(GetValue(TableUtils.ShipCountryColumn).ToString(), String)
	End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipCountry field.
    ''' </summary>
	Public Sub SetShipCountryFieldValue(ByVal val As ColumnValue)
		SetValue(val, TableUtils.ShipCountryColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's ShipCountry field.
    ''' </summary>
	Public Sub SetShipCountryFieldValue(ByVal val As String)
		' This overload builds a ColumnValue directly, while the ShipCountry property setter uses
		' SetString.
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.ShipCountryColumn)
    End Sub

	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's CreatedBy field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetCreatedByValue() As ColumnValue
		Return GetValue(TableUtils.CreatedByColumn)
	End Function

	''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's CreatedBy field,
    ''' as a Int32 object.
    ''' </summary>
	Public Function GetCreatedByFieldValue() As Int32
		' GetValue is dereferenced with no Nothing check, and Int32 cannot express a missing
		' value, so test CreatedBySpecified first.
		Return CType(GetValue(TableUtils.CreatedByColumn).ToInt32(), Int32)
	End Function

	''' <summary>
	''' This is a convenience method that lets you set the value of the record's CreatedBy field.
    ''' </summary>
    Public Sub SetCreatedByFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.CreatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CreatedBy field.
    ''' </summary>
    Public Sub SetCreatedByFieldValue(ByVal val As String)
        SetString(val, TableUtils.CreatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CreatedBy field.
    ''' </summary>
    Public Sub SetCreatedByFieldValue(ByVal val As Double)
        ' The overload rules match EmployeeID: an Integer argument binds to the Long overload, and
        ' only Double values reach this one.
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.CreatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CreatedBy field.
    ''' </summary>
    Public Sub SetCreatedByFieldValue(ByVal val As Decimal)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.CreatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CreatedBy field.
    ''' </summary>
    Public Sub SetCreatedByFieldValue(ByVal val As Long)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.CreatedByColumn)
    End Sub


	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's CreatedOn field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetCreatedOnValue() As ColumnValue
		Return GetValue(TableUtils.CreatedOnColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's CreatedOn field,
    ''' as a DateTime object.
    ''' </summary>
	Public Function GetCreatedOnFieldValue() As DateTime
		' An empty CreatedOn cannot be shown through the DateTime return type. Test
		' CreatedOnSpecified before using the result.
		Return CType(GetValue(TableUtils.CreatedOnColumn).ToDateTime(), DateTime)
	End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CreatedOn field.
    ''' </summary>
	Public Sub SetCreatedOnFieldValue(ByVal val As ColumnValue)
		SetValue(val, TableUtils.CreatedOnColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CreatedOn field.
    ''' </summary>
	Public Sub SetCreatedOnFieldValue(ByVal val As String)
		' The text goes to SetString. Use the DateTime overload below when the value is already a
		' date, so that no string is involved.
		SetString(val, TableUtils.CreatedOnColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's CreatedOn field.
    ''' </summary>
	Public Sub SetCreatedOnFieldValue(ByVal val As DateTime)
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.CreatedOnColumn)
	End Sub


	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's UpdatedBy field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetUpdatedByValue() As ColumnValue
		Return GetValue(TableUtils.UpdatedByColumn)
	End Function

	''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's UpdatedBy field,
    ''' as a Int32 object.
    ''' </summary>
	Public Function GetUpdatedByFieldValue() As Int32
		' GetValue is dereferenced with no Nothing check, and Int32 cannot express a missing
		' value, so test UpdatedBySpecified first.
		Return CType(GetValue(TableUtils.UpdatedByColumn).ToInt32(), Int32)
	End Function

	''' <summary>
	''' This is a convenience method that lets you set the value of the record's UpdatedBy field.
    ''' </summary>
    Public Sub SetUpdatedByFieldValue(ByVal val As ColumnValue)
        SetValue(val, TableUtils.UpdatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's UpdatedBy field.
    ''' </summary>
    Public Sub SetUpdatedByFieldValue(ByVal val As String)
        SetString(val, TableUtils.UpdatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's UpdatedBy field.
    ''' </summary>
    Public Sub SetUpdatedByFieldValue(ByVal val As Double)
        ' The overload rules match EmployeeID: an Integer argument binds to the Long overload, and
        ' only Double values reach this one.
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.UpdatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's UpdatedBy field.
    ''' </summary>
    Public Sub SetUpdatedByFieldValue(ByVal val As Decimal)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.UpdatedByColumn)
    End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's UpdatedBy field.
    ''' </summary>
    Public Sub SetUpdatedByFieldValue(ByVal val As Long)
        Dim colVal As ColumnValue
        colVal = New ColumnValue(val)
        SetValue(colVal, TableUtils.UpdatedByColumn)
    End Sub


	''' <summary>
	''' This is a convenience method that provides direct access to the value of the record's UpdatedOn field,
    ''' as a ColumnValue object.
	''' </summary>
	Public Function GetUpdatedOnValue() As ColumnValue
		Return GetValue(TableUtils.UpdatedOnColumn)
	End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the record's UpdatedOn field,
    ''' as a DateTime object.
    ''' </summary>
	Public Function GetUpdatedOnFieldValue() As DateTime
		' An empty UpdatedOn cannot be shown through the DateTime return type. Test
		' UpdatedOnSpecified before using the result.
		Return CType(GetValue(TableUtils.UpdatedOnColumn).ToDateTime(), DateTime)
	End Function

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's UpdatedOn field.
    ''' </summary>
	Public Sub SetUpdatedOnFieldValue(ByVal val As ColumnValue)
		SetValue(val, TableUtils.UpdatedOnColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's UpdatedOn field.
    ''' </summary>
	Public Sub SetUpdatedOnFieldValue(ByVal val As String)
		' The text goes to SetString. Use the DateTime overload below when the value is already a
		' date, so that no string is involved.
		SetString(val, TableUtils.UpdatedOnColumn)
	End Sub

    ''' <summary>
    ''' This is a convenience method that lets you set the value of the record's UpdatedOn field.
    ''' </summary>
	Public Sub SetUpdatedOnFieldValue(ByVal val As DateTime)
		Dim colVal As ColumnValue
		colVal = New ColumnValue(val)
		SetValue(colVal, TableUtils.UpdatedOnColumn)
        End Sub

#End Region

#Region "Convenience methods to get field names"
    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's OrderID field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
    Public Property OrderID() As Int32
        Get
            ' Int32 is a value type, so this getter cannot report an empty field through its
            ' return value. Read OrderIDSpecified first when the field may be unset.
            Return GetValue(TableUtils.OrderIDColumn).ToInt32()
        End Get
        Set(ByVal Value As Int32)
            ' This setter is the only member of this class that writes OrderIDColumn, because the
            ' class declares no SetOrderIDFieldValue overloads. It wraps the Int32 in a new
            ' ColumnValue before storing it.
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.OrderIDColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the OrderID field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property OrderIDSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.OrderIDColumn)
            ' OrElse short-circuits, so IsNull is read only when GetValue returned an object. Both
            ' Nothing and a ColumnValue whose IsNull is True count as not specified. The test
            ' looks only at the value GetValue returns and does not compare it with the column's
            ' DefaultValue.
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the OrderID field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the OrderID field.</value>
    Public ReadOnly Property OrderIDDefault() As String
        Get
            ' This returns the column's DefaultValue from the shared TableUtils and reads nothing
            ' from this record, so every instance returns the same string for this field.
            Return TableUtils.OrderIDColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's CustomerID field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property CustomerID() As [String]
        Get
            ' The same Nothing rule as GetCustomerIDFieldValue applies: check CustomerIDSpecified
            ' before relying on this text.
            Return GetValue(TableUtils.CustomerIDColumn).ToString()
        End Get
		Set(ByVal Value As [String])
			' This setter goes through SetString, unlike SetCustomerIDFieldValue(String), which
			' builds a ColumnValue itself. The property and the method can therefore store the
			' same text by different routes.
			SetString(Value, TableUtils.CustomerIDColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the CustomerID field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property CustomerIDSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.CustomerIDColumn)
            ' The test is the same as in OrderIDSpecified: both Nothing and a null ColumnValue
            ' count as not specified, and OrElse keeps IsNull from being read on Nothing.
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the CustomerID field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the CustomerID field.</value>
    Public ReadOnly Property CustomerIDDefault() As String
        Get
            Return TableUtils.CustomerIDColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's EmployeeID field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property EmployeeID() As Int32
        Get
            ' The Int32 return cannot show that EmployeeID is empty. EmployeeIDSpecified is the
            ' check for that.
            Return GetValue(TableUtils.EmployeeIDColumn).ToInt32()
        End Get
        Set(ByVal Value As Int32)
            ' The Int32 is wrapped in a ColumnValue, while the String overload of
            ' SetEmployeeIDFieldValue goes through SetString. Numeric and text input take
            ' different routes to the same column.
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.EmployeeIDColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the EmployeeID field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property EmployeeIDSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.EmployeeIDColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the EmployeeID field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the EmployeeID field.</value>
    Public ReadOnly Property EmployeeIDDefault() As String
        Get
            Return TableUtils.EmployeeIDColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's OrderDate field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property OrderDate() As DateTime
        Get
            ' The same rule applies to the property: a DateTime always holds some date, so
            ' OrderDateSpecified is the only test here for an unset field.
            Return GetValue(TableUtils.OrderDateColumn).ToDateTime()
        End Get
        Set(ByVal Value As DateTime)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.OrderDateColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the OrderDate field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property OrderDateSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.OrderDateColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the OrderDate field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the OrderDate field.</value>
    Public ReadOnly Property OrderDateDefault() As String
        Get
            Return TableUtils.OrderDateColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's RequiredDate field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property RequiredDate() As DateTime
        Get
            Return GetValue(TableUtils.RequiredDateColumn).ToDateTime()
        End Get
        Set(ByVal Value As DateTime)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.RequiredDateColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the RequiredDate field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property RequiredDateSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.RequiredDateColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the RequiredDate field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the RequiredDate field.</value>
    Public ReadOnly Property RequiredDateDefault() As String
        Get
            Return TableUtils.RequiredDateColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShippedDate field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShippedDate() As DateTime
        Get
            ' The property has the same limit: read ShippedDateSpecified to tell an unset
            ' ShippedDate from a real date.
            Return GetValue(TableUtils.ShippedDateColumn).ToDateTime()
        End Get
        Set(ByVal Value As DateTime)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.ShippedDateColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShippedDate field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShippedDateSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShippedDateColumn)
            ' This is the check to make before reading ShippedDate, because the DateTime getters
            ' cannot report an empty value themselves.
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShippedDate field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShippedDate field.</value>
    Public ReadOnly Property ShippedDateDefault() As String
        Get
            Return TableUtils.ShippedDateColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShipVia field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShipVia() As Int32
        Get
            ' The Int32 return cannot show that ShipVia is empty. ShipViaSpecified is the check
            ' for that.
            Return GetValue(TableUtils.ShipViaColumn).ToInt32()
        End Get
        Set(ByVal Value As Int32)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.ShipViaColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShipVia field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShipViaSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShipViaColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShipVia field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShipVia field.</value>
    Public ReadOnly Property ShipViaDefault() As String
        Get
            Return TableUtils.ShipViaColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's Freight field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property Freight() As Decimal
        Get
            ' The property cannot tell an unset Freight from a stored value either. Use
            ' FreightSpecified for that.
            Return GetValue(TableUtils.FreightColumn).ToDecimal()
        End Get
        Set(ByVal Value As Decimal)
            ' The property takes a Decimal, so no Double or Long conversion is involved, unlike
            ' the matching SetFreightFieldValue overloads.
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.FreightColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the Freight field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property FreightSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.FreightColumn)
            ' This is the check to make before reading Freight, because the Decimal getters cannot
            ' report an empty value themselves.
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the Freight field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the Freight field.</value>
    Public ReadOnly Property FreightDefault() As String
        Get
            Return TableUtils.FreightColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShipName field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShipName() As [String]
        Get
            Return GetValue(TableUtils.ShipNameColumn).ToString()
        End Get
		Set(ByVal Value As [String])
			' This setter uses SetString, unlike SetShipNameFieldValue(String), which wraps the
			' string in a ColumnValue first.
			SetString(Value, TableUtils.ShipNameColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShipName field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShipNameSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShipNameColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShipName field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShipName field.</value>
    Public ReadOnly Property ShipNameDefault() As String
        Get
            Return TableUtils.ShipNameColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShipAddress field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShipAddress() As [String]
        Get
            Return GetValue(TableUtils.ShipAddressColumn).ToString()
        End Get
		Set(ByVal Value As [String])
			' This setter uses SetString, unlike SetShipAddressFieldValue(String), which wraps the
			' string in a ColumnValue first.
			SetString(Value, TableUtils.ShipAddressColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShipAddress field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShipAddressSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShipAddressColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShipAddress field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShipAddress field.</value>
    Public ReadOnly Property ShipAddressDefault() As String
        Get
            Return TableUtils.ShipAddressColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShipCity field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShipCity() As String
        Get
            Return GetValue(TableUtils.ShipCityColumn).ToString()
        End Get
		Set(ByVal Value As String)
			' This setter uses SetString, unlike SetShipCityFieldValue(String), which wraps the
			' string in a ColumnValue first.
			SetString(Value, TableUtils.ShipCityColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShipCity field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShipCitySpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShipCityColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShipCity field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShipCity field.</value>
    Public ReadOnly Property ShipCityDefault() As String
        Get
            Return TableUtils.ShipCityColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShipRegion field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShipRegion() As String
        Get
            Return GetValue(TableUtils.ShipRegionColumn).ToString()
        End Get
		Set(ByVal Value As String)
			' This setter uses SetString, unlike SetShipRegionFieldValue(String), which wraps the
			' string in a ColumnValue first.
			SetString(Value, TableUtils.ShipRegionColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShipRegion field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShipRegionSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShipRegionColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShipRegion field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShipRegion field.</value>
    Public ReadOnly Property ShipRegionDefault() As String
        Get
            Return TableUtils.ShipRegionColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShipPostalCode field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShipPostalCode() As String
        Get
            Return GetValue(TableUtils.ShipPostalCodeColumn).ToString()
        End Get
		Set(ByVal Value As String)
			' This setter uses SetString, unlike SetShipPostalCodeFieldValue(String), which wraps
			' the string in a ColumnValue first.
			SetString(Value, TableUtils.ShipPostalCodeColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShipPostalCode field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShipPostalCodeSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShipPostalCodeColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShipPostalCode field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShipPostalCode field.</value>
    Public ReadOnly Property ShipPostalCodeDefault() As String
        Get
            Return TableUtils.ShipPostalCodeColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's ShipCountry field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property ShipCountry() As [String]
        Get
            Return GetValue(TableUtils.ShipCountryColumn).ToString()
        End Get
		Set(ByVal Value As [String])
			' This setter uses SetString, unlike SetShipCountryFieldValue(String), which wraps the
			' string in a ColumnValue first.
			SetString(Value, TableUtils.ShipCountryColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the ShipCountry field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property ShipCountrySpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.ShipCountryColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the ShipCountry field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the ShipCountry field.</value>
    Public ReadOnly Property ShipCountryDefault() As String
        Get
            Return TableUtils.ShipCountryColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's CreatedBy field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property CreatedBy() As Int32
        Get
            Return GetValue(TableUtils.CreatedByColumn).ToInt32()
        End Get
        Set(ByVal Value As Int32)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.CreatedByColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the CreatedBy field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property CreatedBySpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.CreatedByColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the CreatedBy field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the CreatedBy field.</value>
    Public ReadOnly Property CreatedByDefault() As String
        Get
            Return TableUtils.CreatedByColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's CreatedOn field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property CreatedOn() As DateTime
        Get
            Return GetValue(TableUtils.CreatedOnColumn).ToDateTime()
        End Get
        Set(ByVal Value As DateTime)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.CreatedOnColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the CreatedOn field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property CreatedOnSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.CreatedOnColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the CreatedOn field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the CreatedOn field.</value>
    Public ReadOnly Property CreatedOnDefault() As String
        Get
            Return TableUtils.CreatedOnColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's UpdatedBy field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property UpdatedBy() As Int32
        Get
            Return GetValue(TableUtils.UpdatedByColumn).ToInt32()
        End Get
        Set(ByVal Value As Int32)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.UpdatedByColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the UpdatedBy field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property UpdatedBySpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.UpdatedByColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the UpdatedBy field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the UpdatedBy field.</value>
    Public ReadOnly Property UpdatedByDefault() As String
        Get
            Return TableUtils.UpdatedByColumn.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the record's UpdatedOn field
    ''' without having to create a ColumnValue object or explicitly call the record's GetValue method.
    ''' </summary>
	Public Property UpdatedOn() As DateTime
        Get
            Return GetValue(TableUtils.UpdatedOnColumn).ToDateTime()
        End Get
        Set(ByVal Value As DateTime)
            Dim c As ColumnValue = New ColumnValue(Value)
            SetValue(c, TableUtils.UpdatedOnColumn)
        End Set
    End Property

    ''' <summary>
    ''' This is a convenience method that returns True if the UpdatedOn field has been set in the database,
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property UpdatedOnSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue
            val = GetValue(TableUtils.UpdatedOnColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method that returns an explanatory string that lets you know what type of data you can store in the UpdatedOn field.
    ''' </summary>
    ''' <value>A string that contains an explanation of the type of data you can store in the UpdatedOn field.</value>
    Public ReadOnly Property UpdatedOnDefault() As String
        Get
            ' Like every ...Default property here, this depends only on the shared column
            ' definition and not on the record's contents.
            Return TableUtils.UpdatedOnColumn.DefaultValue
        End Get
    End Property

#End Region

End Class
