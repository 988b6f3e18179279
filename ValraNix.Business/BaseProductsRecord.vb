#Region "Imports statements"

Imports System

Imports BaseClasses
Imports BaseClasses.Data

#End Region



#Region "BaseProductsRecord class"

<Serializable()> _
Public class BaseProductsRecord
Inherits BaseClasses.Data.PrimaryKeyRecord

#Region "Convenience methods to get/set values of fields"

	
' Convenience method for retrieving the value of the Products.ProductID column as an object of type ColumnValue
Public Function GetProductIDValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.ProductIDColumn)
End Function

' Convenience method for retrieving the value of the Products.ProductID column as an integer
Public Function GetProductIDFieldValue() As Integer
  Return Me.GetValue(TableUtils.ProductIDColumn).ToInt32
End Function


' Convenience method for retrieving the value of the Products.ProductName column as an object of type ColumnValue
Public Function GetProductNameValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.ProductNameColumn)
End Function

' Convenience method for retrieving the value of the Products.ProductName column as a string
Public Function GetProductNameFieldValue() As String
  Return Me.GetValue(TableUtils.ProductNameColumn).ToString
End Function

' Convenience method for setting the value of the Products.ProductName column with a strongly-typed ColumnValue
Public Sub SetProductNameFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.ProductNameColumn)
End Sub

' Convenience method for setting the value of the Products.ProductName column as a string
Public Sub SetProductNameFieldValue(ByVal val As String)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.ProductNameColumn)
End Sub


' Convenience method for retrieving the value of the Products.SupplierID column as an object of type ColumnValue
Public Function GetSupplierIDValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.SupplierIDColumn)
End Function

' Convenience method for retrieving the value of the Products.SupplierID column as an integer
Public Function GetSupplierIDFieldValue() As Integer
  Return Me.GetValue(TableUtils.SupplierIDColumn).ToInt32
End Function

' Convenience method for setting the value of the Products.SupplierID column with a strongly-typed ColumnValue
Public Sub SetSupplierIDFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.SupplierIDColumn)
End Sub

' Convenience method for setting the value of the Products.SupplierID column as a string
Public Sub SetSupplierIDFieldValue(ByVal val As String)
  Me.SetString(val, TableUtils.SupplierIDColumn)
End Sub

' Convenience method for setting the value of the Products.SupplierID column as a double
Public Sub SetSupplierIDFieldValue(ByVal val As Double)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.SupplierIDColumn)
End Sub

' Convenience method for setting the value of the Products.SupplierID column as a decimal
Public Sub SetSupplierIDFieldValue(ByVal val As Decimal)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.SupplierIDColumn)
End Sub

' Convenience method for setting the value of the Products.SupplierID column as a long
Public Sub SetSupplierIDFieldValue(ByVal val As Long)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.SupplierIDColumn)
End Sub


' Convenience method for retrieving the value of the Products.CategoryID column as an object of type ColumnValue
Public Function GetCategoryIDValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.CategoryIDColumn)
End Function

' Convenience method for retrieving the value of the Products.CategoryID column as an integer
Public Function GetCategoryIDFieldValue() As Integer
  Return Me.GetValue(TableUtils.CategoryIDColumn).ToInt32
End Function

' Convenience method for setting the value of the Products.CategoryID column with a strongly-typed ColumnValue
Public Sub SetCategoryIDFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.CategoryIDColumn)
End Sub

' Convenience method for setting the value of the Products.CategoryID column as a string
Public Sub SetCategoryIDFieldValue(ByVal val As String)
  Me.SetString(val, TableUtils.CategoryIDColumn)
End Sub

' Convenience method for setting the value of the Products.CategoryID column as a double
Public Sub SetCategoryIDFieldValue(ByVal val As Double)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.CategoryIDColumn)
End Sub

' Convenience method for setting the value of the Products.CategoryID column as a decimal
Public Sub SetCategoryIDFieldValue(ByVal val As Decimal)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.CategoryIDColumn)
End Sub

' Convenience method for setting the value of the Products.CategoryID column as a long
Public Sub SetCategoryIDFieldValue(ByVal val As Long)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.CategoryIDColumn)
End Sub


' Convenience method for retrieving the value of the Products.QuantityPerUnit column as an object of type ColumnValue
Public Function GetQuantityPerUnitValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.QuantityPerUnitColumn)
End Function

' Convenience method for retrieving the value of the Products.QuantityPerUnit column as a string
Public Function GetQuantityPerUnitFieldValue() As String
  Return Me.GetValue(TableUtils.QuantityPerUnitColumn).ToString
End Function

' Convenience method for setting the value of the Products.QuantityPerUnit column with a strongly-typed ColumnValue
Public Sub SetQuantityPerUnitFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.QuantityPerUnitColumn)
End Sub

' Convenience method for setting the value of the Products.QuantityPerUnit column as a string
Public Sub SetQuantityPerUnitFieldValue(ByVal val As String)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.QuantityPerUnitColumn)
End Sub


' Convenience method for retrieving the value of the Products.UnitPrice column as an object of type ColumnValue
Public Function GetUnitPriceValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.UnitPriceColumn)
End Function

' Convenience method for retrieving the value of the Products.UnitPrice column as a decimal
Public Function GetUnitPriceFieldValue() As Decimal
  Return Me.GetValue(TableUtils.UnitPriceColumn).ToDecimal
End Function

' Convenience method for setting the value of the Products.UnitPrice column with a strongly-typed ColumnValue
Public Sub SetUnitPriceFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.UnitPriceColumn)
End Sub

' Convenience method for setting the value of the Products.UnitPrice column as a string
Public Sub SetUnitPriceFieldValue(ByVal val As String)
  Me.SetString(val, TableUtils.UnitPriceColumn)
End Sub

' Convenience method for setting the value of the Products.UnitPrice column as a double
Public Sub SetUnitPriceFieldValue(ByVal val As Double)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitPriceColumn)
End Sub

' Convenience method for setting the value of the Products.UnitPrice column as a decimal
Public Sub SetUnitPriceFieldValue(ByVal val As Decimal)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitPriceColumn)
End Sub

' Convenience method for setting the value of the Products.UnitPrice column as a long
Public Sub SetUnitPriceFieldValue(ByVal val As Long)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitPriceColumn)
End Sub


' Convenience method for retrieving the value of the Products.UnitsInStock column as an object of type ColumnValue
Public Function GetUnitsInStockValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.UnitsInStockColumn)
End Function

' Convenience method for retrieving the value of the Products.UnitsInStock column as an integer
Public Function GetUnitsInStockFieldValue() As Integer
  Return Me.GetValue(TableUtils.UnitsInStockColumn).ToInt32
End Function

' Convenience method for setting the value of the Products.UnitsInStock column with a strongly-typed ColumnValue
Public Sub SetUnitsInStockFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.UnitsInStockColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsInStock column as a string
Public Sub SetUnitsInStockFieldValue(ByVal val As String)
  Me.SetString(val, TableUtils.UnitsInStockColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsInStock column as a double
Public Sub SetUnitsInStockFieldValue(ByVal val As Double)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitsInStockColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsInStock column as a decimal
Public Sub SetUnitsInStockFieldValue(ByVal val As Decimal)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitsInStockColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsInStock column as a long
Public Sub SetUnitsInStockFieldValue(ByVal val As Long)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitsInStockColumn)
End Sub


' Convenience method for retrieving the value of the Products.UnitsOnOrder column as an object of type ColumnValue
Public Function GetUnitsOnOrderValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.UnitsOnOrderColumn)
End Function

' Convenience method for retrieving the value of the Products.UnitsOnOrder column as an integer
Public Function GetUnitsOnOrderFieldValue() As Integer
  Return Me.GetValue(TableUtils.UnitsOnOrderColumn).ToInt32
End Function

' Convenience method for setting the value of the Products.UnitsOnOrder column with a strongly-typed ColumnValue
Public Sub SetUnitsOnOrderFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.UnitsOnOrderColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsOnOrder column as a string
Public Sub SetUnitsOnOrderFieldValue(ByVal val As String)
  Me.SetString(val, TableUtils.UnitsOnOrderColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsOnOrder column as a double
Public Sub SetUnitsOnOrderFieldValue(ByVal val As Double)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitsOnOrderColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsOnOrder column as a decimal
Public Sub SetUnitsOnOrderFieldValue(ByVal val As Decimal)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitsOnOrderColumn)
End Sub

' Convenience method for setting the value of the Products.UnitsOnOrder column as a long
Public Sub SetUnitsOnOrderFieldValue(ByVal val As Long)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.UnitsOnOrderColumn)
End Sub


' Convenience method for retrieving the value of the Products.ReorderLevel column as an object of type ColumnValue
Public Function GetReorderLevelValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.ReorderLevelColumn)
End Function

' Convenience method for retrieving the value of the Products.ReorderLevel column as an integer
Public Function GetReorderLevelFieldValue() As Integer
  Return Me.GetValue(TableUtils.ReorderLevelColumn).ToInt32
End Function

' Convenience method for setting the value of the Products.ReorderLevel column with a strongly-typed ColumnValue
Public Sub SetReorderLevelFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.ReorderLevelColumn)
End Sub

' Convenience method for setting the value of the Products.ReorderLevel column as a string
Public Sub SetReorderLevelFieldValue(ByVal val As String)
  Me.SetString(val, TableUtils.ReorderLevelColumn)
End Sub

' Convenience method for setting the value of the Products.ReorderLevel column as a double
Public Sub SetReorderLevelFieldValue(ByVal val As Double)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.ReorderLevelColumn)
End Sub

' Convenience method for setting the value of the Products.ReorderLevel column as a decimal
Public Sub SetReorderLevelFieldValue(ByVal val As Decimal)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.ReorderLevelColumn)
End Sub

' Convenience method for setting the value of the Products.ReorderLevel column as a long
Public Sub SetReorderLevelFieldValue(ByVal val As Long)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.ReorderLevelColumn)
End Sub


' Convenience method for retrieving the value of the Products.Discontinued column as an object of type ColumnValue
Public Function GetDiscontinuedValue() As BaseClasses.Data.ColumnValue
  Return Me.GetValue(TableUtils.DiscontinuedColumn)
End Function

' Convenience method for retrieving the value of the Products.Discontinued column as a Boolean
Public Function GetDiscontinuedFieldValue() As Boolean
  Return Me.GetValue(TableUtils.DiscontinuedColumn).ToBoolean
End Function

' Convenience method for setting the value of the Products.Discontinued column with a strongly-typed ColumnValue
Public Sub SetDiscontinuedFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
  Me.SetValue(val, TableUtils.DiscontinuedColumn)
End Sub

' Convenience method for setting the value of the Products.Discontinued column as a string
Public Sub SetDiscontinuedFieldValue(ByVal val As String)
  Me.SetString(val, TableUtils.DiscontinuedColumn)
End Sub

' Convenience method for setting the value of the Products.Discontinued column as a Boolean
Public Sub SetDiscontinuedFieldValue(ByVal val As Boolean)
  Dim colValue As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
  Me.SetValue(colValue, TableUtils.DiscontinuedColumn)
End Sub

#End Region

#Region "Convenience methods to get field names"

Public Property ProductID() As Integer
Get
Return Me.GetValue(TableUtils.ProductIDColumn).ToInt32
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.ProductIDColumn)
End Set
End Property

Public ReadOnly Property ProductIDSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.ProductIDColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
				Return False
Else
				Return True
End If
End Get
End Property

Public ReadOnly Property ProductIDDefault() As String
Get
Return TableUtils.ProductIDColumn.DefaultValue
End Get
End Property


Public Property ProductName() As String
Get
Return Me.GetValue(TableUtils.ProductNameColumn).ToString
End Get
Set
Me.SetString(value, TableUtils.ProductNameColumn)
End Set
End Property

Public ReadOnly Property ProductNameSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.ProductNameColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
				Return False
Else
				Return True
End If
End Get
End Property

Public ReadOnly Property ProductNameDefault() As String
Get
Return TableUtils.ProductNameColumn.DefaultValue
End Get
End Property



Public Property SupplierID() As Integer
Get
Return Me.GetValue(TableUtils.SupplierIDColumn).ToInt32
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.SupplierIDColumn)
End Set
End Property

Public ReadOnly Property SupplierIDSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.SupplierIDColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
   	Return False
Else
   	Return True
End If
End Get
End Property

Public ReadOnly Property SupplierIDDefault() As String
Get
Return TableUtils.SupplierIDColumn.DefaultValue
End Get
End Property

Public Property CategoryID() As Integer
Get
Return Me.GetValue(TableUtils.CategoryIDColumn).ToInt32
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.CategoryIDColumn)
End Set
End Property

Public ReadOnly Property CategoryIDSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.CategoryIDColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
   	Return False
Else
   	Return True
End If
End Get
End Property

Public ReadOnly Property CategoryIDDefault() As String
Get
Return TableUtils.CategoryIDColumn.DefaultValue
End Get
End Property


Public Property QuantityPerUnit() As String
Get
Return Me.GetValue(TableUtils.QuantityPerUnitColumn).ToString
End Get
Set
Me.SetString(value, TableUtils.QuantityPerUnitColumn)
End Set
End Property

Public ReadOnly Property QuantityPerUnitSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.QuantityPerUnitColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
				Return False
Else
				Return True
End If
End Get
End Property

Public ReadOnly Property QuantityPerUnitDefault() As String
Get
Return TableUtils.QuantityPerUnitColumn.DefaultValue
End Get
End Property


Public Property UnitPrice() As Decimal
Get
Return Me.GetValue(TableUtils.UnitPriceColumn).ToDecimal
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.UnitPriceColumn)
End Set
End Property

Public ReadOnly Property UnitPriceSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.UnitPriceColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
   	Return False
Else
   	Return True
End If
End Get
End Property

Public ReadOnly Property UnitPriceDefault() As String
Get
Return TableUtils.UnitPriceColumn.DefaultValue
End Get
End Property


Public Property UnitsInStock() As Integer
Get
Return Me.GetValue(TableUtils.UnitsInStockColumn).ToInt32
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.UnitsInStockColumn)
End Set
End Property

Public ReadOnly Property UnitsInStockSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.UnitsInStockColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
   	Return False
Else
   	Return True
End If
End Get
End Property

Public ReadOnly Property UnitsInStockDefault() As String
Get
Return TableUtils.UnitsInStockColumn.DefaultValue
End Get
End Property


Public Property UnitsOnOrder() As Integer
Get
Return Me.GetValue(TableUtils.UnitsOnOrderColumn).ToInt32
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.UnitsOnOrderColumn)
End Set
End Property

Public ReadOnly Property UnitsOnOrderSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.UnitsOnOrderColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
   	Return False
Else
   	Return True
End If
End Get
End Property

Public ReadOnly Property UnitsOnOrderDefault() As String
Get
Return TableUtils.UnitsOnOrderColumn.DefaultValue
End Get
End Property


Public Property ReorderLevel() As Integer
Get
Return Me.GetValue(TableUtils.ReorderLevelColumn).ToInt32
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.ReorderLevelColumn)
End Set
End Property

Public ReadOnly Property ReorderLevelSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.ReorderLevelColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
   	Return False
Else
   	Return True
End If
End Get
End Property

Public ReadOnly Property ReorderLevelDefault() As String
Get
Return TableUtils.ReorderLevelColumn.DefaultValue
End Get
End Property


Public Property Discontinued() As Boolean
Get
Return Me.GetValue(TableUtils.DiscontinuedColumn).ToBoolean
End Get
Set
SetValue(New BaseClasses.Data.ColumnValue(value), TableUtils.DiscontinuedColumn)
End Set
End Property

Public ReadOnly Property DiscontinuedSpecified() As Boolean
Get
Dim val As BaseClasses.Data.ColumnValue
val = Me.GetValue(TableUtils.DiscontinuedColumn)
if (val Is Nothing) OrElse (val.IsNull) Then
   	Return False
Else
   	Return True
End If
End Get
End Property

Public ReadOnly Property DiscontinuedDefault() As String
Get
Return TableUtils.DiscontinuedColumn.DefaultValue
End Get
End Property


#End Region

Public Shared ReadOnly TableUtils As ProductsTable = ProductsTable.Instance

#Region "Constructors"

' Constructor
Protected Sub New()
MyBase.New(TableUtils)
End Sub

' Constructor
Protected Sub New(ByVal record As BaseClasses.Data.PrimaryKeyRecord)
MyBase.New(record, TableUtils)
End Sub
#End Region

End Class
#End Region
