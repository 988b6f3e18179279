#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.AddProducts

#Region "BaseProductsRecordControl Class"


''' <summary>
''' The BaseProductsRecordControl implements the user interface logic for the Products table.
''' </summary>
Public class BaseProductsRecordControl
        Inherits BaseApplicationRecordControl
#Region "Event Handlers"

''' <summary>
''' This event handler initializes the record control.
''' </summary>
''' <param name="sender">The source object.</param>
''' <param name="e">The event arguments.</param>
''' <remarks>
''' You can add extra initialization code of your own to this method.
''' </remarks>
Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
End Sub 'Control_Init

''' <summary>
''' This event handler attaches external event handlers to the record control.
''' </summary>
''' <param name="sender">The source object.</param>
''' <param name="e">The event arguments.</param>
Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

  ' Attach the events
  AddHandler CategoryID.SelectedIndexChanged, AddressOf CategoryID_SelectedIndexChanged
  ' These handlers, like the one above, are attached on every request because handlers added with
  ' AddHandler do not survive between requests.
  AddHandler SupplierID.SelectedIndexChanged, AddressOf SupplierID_SelectedIndexChanged
  AddHandler Discontinued.CheckedChanged, AddressOf Discontinued_CheckedChanged
  AddHandler ProductName.TextChanged, AddressOf ProductName_TextChanged
  AddHandler QuantityPerUnit.TextChanged, AddressOf QuantityPerUnit_TextChanged
  AddHandler ReorderLevel.TextChanged, AddressOf ReorderLevel_TextChanged
  AddHandler UnitPrice.TextChanged, AddressOf UnitPrice_TextChanged
  AddHandler UnitsInStock.TextChanged, AddressOf UnitsInStock_TextChanged
  AddHandler UnitsOnOrder.TextChanged, AddressOf UnitsOnOrder_TextChanged

End Sub 'Control_Load

#End Region

#Region "Load, Create and Setup Data Methods"

''' <summary>
''' Loads the record from the key in ViewState, else from the "Products" query-string key, else
''' starts a blank record.
''' </summary>
Public Overridable Sub LoadData()
  ' Load the data from the database

  
  If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim <> "" Then
    ' Load the record based on the record id specified in the URL
    
    Me.DataSource = BaseProductsTable.GetRecord(Me.RecordUniqueId, True)
    ' A key kept in ViewState wins over the query string, so once a record has been bound every
    ' later LoadData reloads that same record.
    Return
    
  End If

  ' Load the record based on the data specified in the URL 

  
  Dim wc As WhereClause = CreateWhereClause()
  ' With no "Products" key in the query string CreateWhereClause returns Nothing and the form
  ' starts from a blank record for adding.
  If wc Is Nothing OrElse Not wc.RunQuery Then
    ' Initialize an empty record
    Me.DataSource = New ProductsRecord()
    Return
  End If

  
  ' If all good, then load the record
  Dim recList() As ProductsRecord = BaseProductsTable.GetRecords(wc, Nothing, 0, 2)
  ' Only the first fetched row is bound. When nothing matches, DataSource is left as it was and
  ' the clause is flagged not to run.
  If recList.Length = 0 Then
    ' Remove the Where Clause if it didn't return any records
    wc.RunQuery = False
    Exit Sub
  End If

  Me.DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recList(0), False), ProductsRecord)
End Sub

''' <summary>
''' Fills every field from DataSource and then sets IsNewRecord and RecordUniqueId from whether the
''' record exists.
''' </summary>
Public Overrides Sub DataBind()
  ' The DataBind method binds the user interface controls to 
  ' the value(s) from the database record.
  ' It sets the text and selected values of the controls
  ' as well as set visibility of Panel controls

  ' The DataBind method is made up of numerous calls to
  ' other DataBind methods for each of the displayed columns.

  MyBase.DataBind()

  ' Without a data source nothing is bound, and IsNewRecord and RecordUniqueId keep their earlier
  ' values.
  If Me.DataSource Is Nothing Then Return

    SetCategoryIDLabel()
    SetDiscontinued()
    SetDiscontinuedLabel()
    SetProductName()
    SetProductNameLabel()
    SetQuantityPerUnit()
    SetQuantityPerUnitLabel()
    SetReorderLevel()
    SetReorderLevelLabel()
    SetSupplierIDLabel()
    SetUnitPrice()
    SetUnitPriceLabel()
    SetUnitsInStock()
    SetUnitsInStockLabel()
    SetUnitsOnOrder()
    SetUnitsOnOrderLabel()
    SetCategoryID()
    SetSupplierID()

    ' The following code must be called the last to
    ' set the IsNewRecord flag 
    Me.IsNewRecord = True
    ' IsNewRecord is reset to True first and cleared only for a record that already exists in the
    ' database. For a new record RecordUniqueId keeps whatever value it had before.
    If Me.DataSource.IsCreated Then
      Me.IsNewRecord = False
      ' The key is stored as XML in ViewState; Delete reads it back with KeyValue.XmlToKey, and
      ' LoadData uses it in preference to the query string on later requests.
      Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
    End If
    
    ' The following code can be customized
    Dim anyDataDisplayed As Boolean = False
  
End Sub

Public Overridable Sub SetDiscontinued()
  ' Set the value in the Discontinued field
  ' Replace the following code with any logic you need to add 
  ' to customize the way the value is set.
  
  
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DiscontinuedSpecified Then
  
      ' An existing record with Discontinued unset leaves the checkbox as it is; only a new record
      ' gets the column default.
      Me.Discontinued.Checked = Me.DataSource.Discontinued
    
  ElseIf Not Me.DataSource.IsCreated Then
  
      Me.Discontinued.Checked = ProductsTable.Discontinued.ParseValue(ProductsTable.Discontinued.DefaultValue).ToBoolean()
    
  End If
End Sub

Public Overridable Sub SetProductName()
  ' Set the value in the ProductName field
  ' Replace the following code with any logic you need to add 
  ' to customize the way the value is set.
  
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ProductNameSpecified Then
    
    Dim formattedValue As String = Me.DataSource.Format(ProductsTable.ProductName)
    Me.ProductName.Text = formattedValue
    
  Else
      ' Unlike Discontinued, the text fields fall back to the column default for both new and
      ' saved records when the value is unset.
      Me.ProductName.Text = ProductsTable.ProductName.Format(ProductsTable.ProductName.DefaultValue)
  End If
End Sub

Public Overridable Sub SetQuantityPerUnit()
  ' Set the value in the QuantityPerUnit field
  ' Replace the following code with any logic you need to add 
  ' to customize the way the value is set.
  
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.QuantityPerUnitSpecified Then
    
    Dim formattedValue As String = Me.DataSource.Format(ProductsTable.QuantityPerUnit)
    Me.QuantityPerUnit.Text = formattedValue
    
  Else
      Me.QuantityPerUnit.Text = ProductsTable.QuantityPerUnit.Format(ProductsTable.QuantityPerUnit.DefaultValue)
  End If
End Sub

Public Overridable Sub SetReorderLevel()
  ' Set the value in the ReorderLevel field
  ' Replace the following code with any logic you need to add 
  ' to customize the way the value is set.
  
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ReorderLevelSpecified Then
    
    ' "G" shows the number without group separators, e.g. 1500 as "1500".
    Dim formattedValue As String = Me.DataSource.Format(ProductsTable.ReorderLevel, "G")
    Me.ReorderLevel.Text = formattedValue
    
  Else
      Me.ReorderLevel.Text = ProductsTable.ReorderLevel.Format(ProductsTable.ReorderLevel.DefaultValue, "G")
  End If
End Sub

Public Overridable Sub SetUnitPrice()
  ' Set the value in the UnitPrice field
  ' Replace the following code with any logic you need to add 
  ' to customize the way the value is set.
  
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
    
    ' Positive and negative amounts use separate sections: 1234.5 shows as "$1,234.50" and -1234.5
    ' as "($1,234.50)".
    Dim formattedValue As String = Me.DataSource.Format(ProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
    Me.UnitPrice.Text = formattedValue
    
  Else
      Me.UnitPrice.Text = ProductsTable.UnitPrice.Format(ProductsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
  End If
End Sub

Public Overridable Sub SetUnitsInStock()
  ' Set the value in the UnitsInStock field
  ' Replace the following code with any logic you need to add 
  ' to customize the way the value is set.
  
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitsInStockSpecified Then
    
    Dim formattedValue As String = Me.DataSource.Format(ProductsTable.UnitsInStock, "G")
    Me.UnitsInStock.Text = formattedValue
    
  Else
      Me.UnitsInStock.Text = ProductsTable.UnitsInStock.Format(ProductsTable.UnitsInStock.DefaultValue, "G")
  End If
End Sub

Public Overridable Sub SetUnitsOnOrder()
  ' Set the value in the UnitsOnOrder field
  ' Replace the following code with any logic you need to add 
  ' to customize the way the value is set.
  
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitsOnOrderSpecified Then
    
    Dim formattedValue As String = Me.DataSource.Format(ProductsTable.UnitsOnOrder, "G")
    Me.UnitsOnOrder.Text = formattedValue
    
  Else
      Me.UnitsOnOrder.Text = ProductsTable.UnitsOnOrder.Format(ProductsTable.UnitsOnOrder.DefaultValue, "G")
  End If
End Sub

''' <summary>
''' This method is called to set the dropdownlist control which lets
'''   the user pick a value for the table's foreign key field.
''' </summary>
Public Overridable Sub SetCategoryID()

  ' A saved record shows its stored category. A new record uses the MyCategoryID cookie written by
  ' SaveData, or 1 when that cookie is empty. The list holds at most 100 categories.
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
    PopulateCategoryIDDropDownList(Me.DataSource.CategoryID.ToString(), 100)
    Return
  End If

  ' If the selection is based on a cookie or other information, use that
  PopulateCategoryIDDropDownList(Me.EvaluateFormula( _
    "IF(COOKIE(""MyCategoryID"") = """", 1, ParseDecimal(COOKIE(""MyCategoryID"")))" _
    ), 100)
End Sub

''' <summary>
''' This method is called to set the dropdownlist control which lets
'''   the user pick a value for the table's foreign key field.
''' </summary>
Public Overridable Sub SetSupplierID()

  ' A saved record shows its stored supplier. A new record uses the MySupplierID cookie written by
  ' SaveData, or 1 when that cookie is empty. The list holds at most 100 suppliers.
  If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
    PopulateSupplierIDDropDownList(Me.DataSource.SupplierID.ToString(), 100)
    Return
  End If

  ' If the selection is based on a cookie or other information, use that
  PopulateSupplierIDDropDownList(Me.EvaluateFormula( _
    "IF(COOKIE(""MySupplierID"") = """", 1, ParseDecimal(COOKIE(""MySupplierID"")))" _
    ), 100)
End Sub



'' Label management functions

Public Overridable Sub SetCategoryIDLabel()
  ' Set the value in the SetCategoryIDLabel
End Sub

Public Overridable Sub SetDiscontinuedLabel()
  ' Set the value in the DiscontinuedLabel
End Sub

Public Overridable Sub SetProductNameLabel()
  ' Set the value in the ProductNameLabel
End Sub

Public Overridable Sub SetQuantityPerUnitLabel()
  ' Set the value in the QuantityPerUnitLabel
End Sub

Public Overridable Sub SetReorderLevelLabel()
  ' Set the value in the ReorderLevelLabel
End Sub

Public Overridable Sub SetSupplierIDLabel()
  ' Set the value in the SupplierIDLabel
End Sub

Public Overridable Sub SetUnitPriceLabel()
  ' Set the value in the UnitPriceLabel
End Sub

Public Overridable Sub SetUnitsInStockLabel()
  ' Set the value in the UnitsInStockLabel
End Sub

Public Overridable Sub SetUnitsOnOrderLabel()
  ' Set the value in the UnitsOnOrderLabel
End Sub

#End Region

#Region "Reset Data Methods"

Public Overridable Sub ResetControl()
  ' Reset any user interface elements to their unmodified state.

  ' Most UI elements are reset when their underlying data value is reset
  ' in the ResetData method.  Any other changes to the UI made by the user
  ' are lost on Postback by the nature of HTTP.  So there is nothing to do
  ' in this method for most applications.

  ' Any changes to the control that are not made in response to Postback events
  ' which need to be reset, should be reset here.

End Sub ' ResetControl

#End Region

#Region "FormulaEvaluator Evaluate methods"

''' <summary>
''' This function evaluates a formula in the context of this control.
''' </summary>
''' <param name="formula">The formula to evaluate.</param>
''' <param name="dataSourceForEvaluate">The data source over which to evaluate the formula; if null, uses the form's data source.</param>
''' <param name="format">The format string for the result. If null, just returns the date as is.</param>
''' <returns>A string type value.</returns>
''' <remarks>This function can be used to evaluate the values of any valid content in a <% %> blocks on the aspx file.</remarks>
Public Overridable Function EvaluateFormula(ByVal formula As String, _
    Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, _
    Optional ByVal format As String = Nothing) As String

  ' A new evaluator is made per call; without an explicit source it evaluates against the form's
  ' DataSource.
  Dim evaluator As New FormulaEvaluator()

  ' Set the data source for the expression evaluator.  If one is not passed in
  ' then set it to DataSource, the form's main data source.

  If dataSourceForEvaluate Is Nothing Then
    ' Set the default datasource to the form's datasource
    evaluator.DataSource = DataSource

  Else
    ' If a data source is passed in, use it for evaluating the expression
    evaluator.DataSource = dataSourceForEvaluate

  End If

  ' Set the calling control 
  evaluator.CallingControl = Me

  ' Call FormulaEvaluator.Evaluate to evaluate the expression
  Dim result As Object = evaluator.Evaluate(formula)

  ' Format and return the results 
  If result Is Nothing Then
    ' A null result becomes an empty string, so callers never receive Nothing.
    Return ""

  End If
  ' The format is applied only when one is given; otherwise the raw result's ToString is returned.
  If format IsNot Nothing Then
    Return BaseFormulaUtils.Format(result, format)

  End If
  Return result.ToString()

End Function 'EvaluateFormula

''' <summary>
''' This function is no longer used and exists only for backwards compatibility
'''   with older projects.
''' </summary>
Public Overridable Sub RegisterPostback()
  ' No code required here
End Sub ' RegisterPostback

#End Region

#Region "SaveData, GetUIData and Validate Methods"

''' <summary>
''' This method is called to save the modified values of the 
''' Products record from the user interface to the database.
''' </summary>
Public Overridable Sub SaveData()
  ' Get the latest record from the database before updating it
  LoadData()

  ' Validate the data before saving
  Validate()

  ' Get the user interface data for this record
  ' This will set the values for this record 
  ' based on the values entered by the user in the user interface
  Me.GetUIData()

  ' SaveData first calls LoadData to refetch the record, then GetUIData overwrites its fields with
  ' the form's values, so the save applies to the current database row. Nothing is written when no
  ' value changed, but the cookies below are still set.
  If DataSource.IsAnyValueChanged Then
    ' Save the record to the database
    DataSource.Save()
  End If
  
  
  
  ' These cookies carry the last chosen category and supplier into the next new record. No expiry
  ' is set, so they last only for the browser session.
  Me.Page.Response.Cookies("MyCategoryID").Value = Me.EvaluateFormula("ProductsRecordControl.CategoryID.SelectedValue")
  Me.Page.Response.Cookies("MySupplierID").Value = Me.EvaluateFormula("ProductsRecordControl.SupplierID.SelectedValue")

  ' Both flags make Control_PreRender reload and rebind the form from the database.
  Me.DataChanged = True
  Me.ResetData = True
End Sub

Public Overridable Sub GetUIData()
  ' Get the values in the user interface control for this record
  ' Clear out any existing value
  
  Dim anyDataDisplayed As Boolean = False
  Dim col As BaseColumn
  For Each col In ProductsRecord.TableUtils.TableDefinition.Columns
    ' If any column of the table has column type 19, the record fetched by LoadData is replaced by
    ' a new empty ProductsRecord before the form is read, so only the fields read below are set on
    ' it.
    If col.ColumnType.Equals(CType(19, BaseColumn.ColumnTypes)) Then
      anyDataDisplayed = True
    End If
  Next
  If anyDataDisplayed
    Me.DataSource = New ProductsRecord()
  End If


  ' Now read data from the user interface (UI) and set the record object properties
  ' to the values in the UI.

  Me.GetDiscontinued()
  Me.GetProductName()
  Me.GetQuantityPerUnit()
  Me.GetReorderLevel()
  Me.GetUnitPrice()
  Me.GetUnitsInStock()
  Me.GetUnitsOnOrder()
  Me.GetCategoryID()
  Me.GetSupplierID()
End Sub

  Public Overridable Sub GetDiscontinued()
  ' Read the value from the Discontinued field into the data source
  ' Modify the following code if you need to read different data or 
  ' read the data in a different way.
  
  Me.DataSource.Discontinued = Me.Discontinued.Checked

End Sub

Public Overridable Sub GetProductName()
  ' Read the value from the ProductName field into the data source
  ' Modify the following code if you need to read different data or 
  ' read the data in a different way.
  
  Me.DataSource.Parse(Me.ProductName.Text, ProductsTable.ProductName)

End Sub

Public Overridable Sub GetQuantityPerUnit()
  ' Read the value from the QuantityPerUnit field into the data source
  ' Modify the following code if you need to read different data or 
  ' read the data in a different way.
  
  Me.DataSource.Parse(Me.QuantityPerUnit.Text, ProductsTable.QuantityPerUnit)

End Sub

Public Overridable Sub GetReorderLevel()
  ' Read the value from the ReorderLevel field into the data source
  ' Modify the following code if you need to read different data or 
  ' read the data in a different way.
  
  Me.DataSource.Parse(Me.ReorderLevel.Text, ProductsTable.ReorderLevel)

End Sub

Public Overridable Sub GetUnitPrice()
  ' Read the value from the UnitPrice field into the data source
  ' Modify the following code if you need to read different data or 
  ' read the data in a different way.
  
  Me.DataSource.Parse(Me.UnitPrice.Text, ProductsTable.UnitPrice)

End Sub

Public Overridable Sub GetUnitsInStock()
  ' Read the value from the UnitsInStock field into the data source
  ' Modify the following code if you need to read different data or 
  ' read the data in a different way.
  
  Me.DataSource.Parse(Me.UnitsInStock.Text, ProductsTable.UnitsInStock)

End Sub

Public Overridable Sub GetUnitsOnOrder()
  ' Read the value from the UnitsOnOrder field into the data source
  ' Modify the following code if you need to read different data or 
  ' read the data in a different way.
  
  Me.DataSource.Parse(Me.UnitsOnOrder.Text, ProductsTable.UnitsOnOrder)

End Sub

''' <summary>
''' Read the value selected by the user in the dropdown and saves it 
'''   to the data source.
''' </summary>
Public Overridable Sub GetCategoryID()

  ' Read the value from the UI control CategoryID
  ' in the CategoryID field in the data source.

  ' Note - All values get read into the BaseTable fields, then
  ' get saved from the BaseTable fields to the database.

  ' The following line of code reads the value of the CategoryID field
  ' as string from the control and then calls Parse to set that into
  ' the BaseTable field CategoryID.
  Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(Me.CategoryID), ProductsTable.CategoryID)

End Sub

''' <summary>
''' Read the value selected by the user in the dropdown and saves it 
'''   to the data source.
''' </summary>
Public Overridable Sub GetSupplierID()

  ' Read the value from the UI control SupplierID
  ' in the SupplierID field in the data source.

  ' Note - All values get read into the BaseTable fields, then
  ' get saved from the BaseTable fields to the database.

  ' The following line of code reads the value of the SupplierID field
  ' as string from the control and then calls Parse to set that into
  ' the BaseTable field SupplierID.
  Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(Me.SupplierID), ProductsTable.SupplierID)

End Sub

#End Region

#Region "CreateWhereClause Method"

' This CreateWhereClause is used for loading the data.
Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
  ' The table's InnerFilter is cleared so a filter set elsewhere cannot narrow this lookup.
  ProductsTable.Instance.InnerFilter = Nothing
  Dim wc As WhereClause = New WhereClause()
  ' Compose the WHERE clause consiting of:
  ' 1. Static clause defined at design time.
  ' 2. User selected search criteria.
  ' 3. User selected additional criteria.
  
  Dim recKey As String
  ' The "Products" parameter holds either an XML key or a raw ProductID value; both are turned
  ' into an equality test on ProductID.
  recKey = Me.Page.Request.QueryString("Products")
  If recKey Is Nothing OrElse recKey.Trim = "" Then
    ' Cannot load record without key information
    Return Nothing
  Else
  
    ' Save recKey to Session. This is necessary for transactions that are database intensive. Refer to event handlers in MyPage.aspx.vb
    ' for more information on how this is used
    
    HttpContext.Current.Session("QueryString in AddProducts") = recKey    
    If KeyValue.IsXmlKey(recKey) Then
      Dim pk As KeyValue = KeyValue.XmlToKey(recKey)
      ' Get the value for a key with a single value.
      wc.iAND(ProductsTable.ProductID, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValue(ProductsTable.ProductID).ToString())
    Else
      ' Get the raw value for a simple key 
      wc.iAND(ProductsTable.ProductID, BaseFilter.ComparisonOperator.EqualsTo, recKey)
    End If
  End If
  Return wc
End Function
  ' This CreateWhereClause is used for loading a list of records.
Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As BaseClasses.Data.WhereClause
  ProductsTable.Instance.InnerFilter = Nothing
  Dim wc As WhereClause = New WhereClause()

  Dim searchWhereClause As WhereClause
    Dim appRelativeVirtualPath As String 
    appRelativeVirtualPath = Ctype(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String) 
    
  ' This overload always returns a clause with no conditions.
  Return wc
End Function

#End Region

#Region "Auto Type Ahead Functions"
  
''' <summary>
''' Builds the display text for one type-ahead result and appends it to resultList. Returns True
''' only when a new entry was added.
''' </summary>
Public Overridable Function FormatSuggestions(ByVal prefixText as String, ByVal resultItem as String, ByVal columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String, ByVal resultList as ArrayList) As Boolean
  
  Dim position as Integer
  ' Case-insensitive position of the prefix under the current culture; -1 when it does not occur.
  position = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
    
  Dim truncatedResult as String = ""
    
  Dim startsWithWordsMatched as Boolean = false
    
  Dim retVal as Boolean = False
    
  ' In words-starting mode a match not at the start of the item is accepted only when the prefix
  ' follows a word separator.
  If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And position <> 0 Then
    'Only display words starting with search string
             
    Dim regEx As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex((AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    If regEx.IsMatch(resultItem) Then
      position = regEx.Match(resultItem).Index
      startsWithWordsMatched = true
    End If
    
    If Not resultItem(position).ToString() = " " Then
      Dim regEx2 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
      If regEx2.IsMatch(resultItem) Then
        position = regEx2.Match(resultItem).Index
        startsWithWordsMatched = true
      End If
    End If

  End If
  
  ' Items that fail the matching rules above are not added and the function returns False.
  If (position = 0) Or startsWithWordsMatched Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
    
    If ((StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring"))) Then
      'Calculations for Display at Beginning of Matched String 
      
      Dim regEx As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)  
      If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
        If regEx.IsMatch(resultItem) Then
          position = regEx.Match(resultItem).Index
          startsWithWordsMatched = true
        End If
      End If
      
      ' The result is meant to fit columnLength including ellipses. For example, with columnLength
      ' 20 and a match at position 10 in a 50-character item, the result is "..." + 14 characters
      ' + "...", 20 characters in all.
      If (Len(resultItem) - position <= columnLength) Then
        ' No truncation required.  
        If position = 0 Then
          ' Found string in Beginning of the resultItem. No truncation required.
          truncatedResult = resultItem
        Else 
          ' Found string in Middle or at the End of the resultItem
          truncatedResult = "..." + resultItem.Substring(position, (Len(resultItem) - position))
        End If
      Else
        ' Truncation required      
        If position = 0 Then
          ' Found string in Beginning of the resultItem. No truncation required.
          truncatedResult = resultItem.Substring(position, columnLength - 3) + "..."
        Else 
          ' Found string in Middle or at the End of the resultItem
          truncatedResult = "..." + resultItem.Substring(position, columnLength - 6) + "..."
        End If      
      End If
    ElseIf ((StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring"))) Then
      'Calculations for Display in Middle of Matched String
      Dim sectionSize As Integer 
      ' sectionSize is half of columnLength, e.g. 10 for 20. The conversion rounds halves to even,
      ' so 15 gives 8 and 21 gives 10.
      sectionSize = Ctype(columnLength / 2, Integer)
      
      If (Len(resultItem) <= columnLength) Then
        ' No truncation required.  
        truncatedResult = resultItem
      Else
        ' Truncation required
        If position + Len(prefixText) = columnLength Then  
          'prefix text is at the end of the columnLength before truncation
        
          truncatedResult = resultItem.Substring(0, columnLength) + "..."
        
        Else If (Len(resultItem) - position < sectionSize) Then 
          'prefix text occurs at the end of the resultItem
        
          truncatedResult = "..." + resultItem.Substring(Len(resultItem) - columnLength, columnLength)
        
        Else If (position <= sectionSize) Then 
          'prefix text occurs at the beginning of the resultItem
        
          truncatedResult = resultItem.Substring(0, columnLength) + "..."
        
        Else
          ' The window starts sectionSize characters before the match so the match sits
          ' mid-window. With columnLength 20 and the match at 30, characters 20 to 39 are shown
          ' between ellipses.
          truncatedResult = "..." + resultItem.Substring(position - sectionSize, columnLength)+ "..."
        End If
      End If
      
    ElseIf ((StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring"))) Then
      'Calculations for Display at End of Matched String  
      
      Dim newLine As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(Chr(92) & Chr(115), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
      ' The end position moves to the next newLine match after the prefix start, or to the end of
      ' the item when there is none.
      If newLine.IsMatch(resultItem, (position + 1)) then
        position = newLine.Match(resultItem, (position + 1)).Index
      Else
        position = resultItem.Length
      End If
      
      If position > Len(resultItem) Then
        position = Len(resultItem)
      End If
      
      If (position <= columnLength) Then
        ' No truncation required.  
        If position = Len(resultItem) Then
          'String ends at or before the end of columnLength
          truncatedResult = resultItem.Substring(0, position)
        Else
          'text is being truncated at end
          truncatedResult = resultItem.Substring(0, position)+ "..."
        End If   
      Else
        ' Truncation required
        If position = Len(resultItem) Then
          'String ends at or before the end of columnLength
          truncatedResult = "..." +resultItem.Substring(position - (columnLength - 3), (columnLength - 3))
        Else
          ' The window ends at position. With columnLength 20 and position 40, the 14 characters
          ' from 26 to 39 are shown between ellipses.
          truncatedResult = "..." + resultItem.Substring((position - (columnLength-6)), columnLength - 6 )+ "..."
        End If
        
      End If
    End If
  
    'Removing New lines 
    Dim EOLPosition As Integer
    ' Breaks are searched relative to where the prefix lands in the shortened text, not in
    ' resultItem.
    EOLPosition = truncatedResult.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
    
    Dim newLine2 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(Chr(40) & Chr(13) & Chr(10) & Chr(124) & Chr(10) & Chr(41), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    Dim newLine2Position As Integer = -1
    ' Text from the first newLine2 match at or after the prefix onward is dropped.
    If EOLPosition >= 0 AndAlso newLine2.IsMatch(truncatedResult, EOLPosition) Then
      newLine2Position = newLine2.Match(truncatedResult, EOLPosition).Index
    End If
    
    If (newLine2Position > -1) Then
      ' A trailing ellipsis from the truncation above is kept after the cut.
      If truncatedResult.EndsWith("...") Then
        truncatedResult = truncatedResult.Substring(0, newLine2Position) + "..."
      Else
        truncatedResult = truncatedResult.Substring(0, newLine2Position)
      End If        
    End If

    ' RightToLeft makes the search run backwards from the prefix, so newLine3 finds the last match
    ' before it and only the text after that match is kept.
    Dim newLine3 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(Chr(40) & Chr(13) & Chr(10) & Chr(124) & Chr(10) & Chr(41), System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
    Dim newLine3Position As Integer = -1
    If EOLPosition >= 0 AndAlso newLine3.IsMatch(truncatedResult, EOLPosition) Then
      newLine3Position = newLine3.Match(truncatedResult, EOLPosition).Index
    End If
    
    If (newLine3Position > -1) Then
      If truncatedResult.StartsWith("...") Then
        truncatedResult = "..." + truncatedResult.Substring(newLine3Position + newLine3.Match(truncatedResult, EOLPosition).Length)
      Else
        truncatedResult = truncatedResult.Substring(newLine3Position + newLine3.Match(truncatedResult, EOLPosition).Length)
      End If        
    End If
    
    'Avoiding duplicate entries
    If Not truncatedResult Is Nothing AndAlso Not resultList.Contains(truncatedResult) Then
      ' Duplicate display strings are skipped, and retVal is True only when this call appended
      ' one.
      resultList.Add(truncatedResult)
      retVal = true
    End If
    
  End If
  
  Return retVal
  
End Function
  
#End Region

#Region "Validate Method"

''' <summary>
''' This function validates the data on the user interface.  If additional custom 
'''   validation is required, this method should be overridden in 
'''   ValraNix\UI\Controls\AddProducts\ProductsRecordControl.vb file
'''   and the custom validation code should be placed there.
'''   Always call MyBase.Validate when overriding this method.
''' </summary>
Public Overridable Sub Validate()
  ' Add code here to validate the data on your own.
  ' When implementing custom validation, always look for additional information
  ' in the BaseClasses installation directory\Documentation\index.htm
  ' and the topic Validation
End Sub

#End Region

#Region "Delete Method"

Public Overridable Sub Delete()
  ' A new record has no stored key, so there is nothing to delete.
  If Me.IsNewRecord Then
      Return
  End If
  
  ' RecordUniqueId holds the XML key written by DataBind.
  Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
  BaseProductsTable.DeleteRecord(pkValue)
  
End Sub

#End Region

#Region "PreRender and ViewState Methods"

Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
  ' PreRender event is raised just before the control is displayed.
  Try
    DbUtils.StartTransaction()

    Me.RegisterPostback()

    ' The reload is skipped when the page already reports an error, so the user's entries stay on
    ' screen. Otherwise it runs on a page refresh, after SaveData (DataChanged) or when ResetData
    ' is set.
    If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
      ' Re-load the data and update the web page if necessary.
      Me.LoadData()
      Me.DataBind()
    End If
  Catch ex As Exception
    ' Any exception from the reload is shown to the user as a script alert instead of propagating;
    ' the transaction is still ended in Finally.
    BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    DbUtils.EndTransaction()
  End Try
End Sub

Protected Overrides Sub LoadViewState(ByVal savedState As Object)
  MyBase.LoadViewState(savedState)

  ' IsNewRecord and CheckSum round-trip through ViewState as strings. A missing or blank entry
  ' keeps the current value, so IsNewRecord stays True unless a saved state says otherwise.
  Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
  If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
    Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
  End If

  Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
  If Not checkSumValue Is Nothing AndAlso checkSumValue.Trim <> "" Then
    Me.CheckSum = checkSumValue
  End If
End Sub

Protected Overrides Function SaveViewState() As Object
  ' These entries must be written before MyBase.SaveViewState runs, or they would be missing from
  ' the saved state and LoadViewState would find nothing on the next postback.
  ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
  ViewState("CheckSum") = Me.CheckSum
  Return MyBase.SaveViewState()
End Function

#End Region

#Region "Dropdown List Methods"

Public Overridable Function CreateWhereClause_CategoryIDDropDownList() As WhereClause
  ' By default, we simply return a new WhereClause.
  Dim wc As WhereClause = New WhereClause()
  Return wc
End Function

Public Overridable Function CreateWhereClause_SupplierIDDropDownList() As WhereClause
  ' By default, we simply return a new WhereClause.
  Dim wc As WhereClause = New WhereClause()
  Return wc
End Function

''' <summary>
''' Fills the CategoryID dropdown list with the categories and selects the given value.
''' </summary>
Protected Overridable Sub PopulateCategoryIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

  ' The list is rebuilt on every call; the first entry is always the Please Select item with value
  ' "--PLEASE_SELECT--".
  Me.CategoryID.Items.Clear()

  ' Add the Please Select item.
  Me.CategoryID.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

  ' Set up the WHERE and the ORDER BY clause.
  Dim wc As WhereClause = CreateWhereClause_CategoryIDDropDownList()
  ' Categories are listed by CategoryName, ascending.
  Dim sortOrder As OrderBy = New OrderBy(False, True)
  sortOrder.Add(BaseCategoriesTable.CategoryName, OrderByItem.OrderDir.Asc)

  Dim itemValues() As CategoriesRecord = Nothing

  ' Categories are read in pages of maxItems until a page comes back short or maxItems entries
  ' have been added. With maxItems 100 the list shows the first 100 categories by name, plus the
  ' Please Select item.
  If wc.RunQuery Then
    Dim counter As Integer = 0
    Dim pageNum As Integer = 0
    Do
      itemValues = BaseCategoriesTable.GetRecords(wc, sortOrder, pageNum, maxItems)
      For Each itemValue As CategoriesRecord In itemValues
        ' Create the item and add to the list.
        Dim cvalue As String = Nothing
        Dim fvalue As String = Nothing
        ' Records without a CategoryID are skipped; a blank name falls back to the ID text.
        If itemValue.CategoryIDSpecified Then
          cvalue = itemValue.CategoryID.ToString()
          fvalue = itemValue.Format(BaseCategoriesTable.CategoryName)
          If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
            fvalue = cvalue
          End If
          Dim newItem As ListItem = New ListItem(fvalue, cvalue)
          ' ListItem equality compares both text and value, so a repeated pair is neither added
          ' nor counted.
          If counter < maxItems AndAlso Not Me.CategoryID.Items.Contains(newItem) Then
            Me.CategoryID.Items.Add(newItem)
            counter += 1
          End If
        End If
      Next
      pageNum += 1
    Loop While itemValues.Length = maxItems AndAlso counter < maxItems
  End If

  ' Set the selected value; add it to the list if it is not there yet.
  If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" AndAlso _
      Not MiscUtils.SetSelectedValue(Me.CategoryID, selectedValue) AndAlso _
      Not MiscUtils.SetSelectedDisplayText(Me.CategoryID, selectedValue) Then
    ' Reached only when selectedValue matches neither a value nor a display text in the list, for
    ' example a category beyond the first maxItems. It is added and selected only if the category
    ' exists; lookup errors are ignored and nothing is added.
    Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
    Dim selectionWc As WhereClause = New WhereClause()
    filter.AddFilter(New ColumnValueFilter(BaseCategoriesTable.CategoryID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
    selectionWc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
    Try
      Dim rc() As CategoriesRecord = BaseCategoriesTable.GetRecords(selectionWc, New OrderBy(False, False), 0, 1)
      If Not rc Is Nothing AndAlso rc.Length = 1 Then
        ' The display text comes from the Products column format, falling back to the raw value
        ' when blank.
        Dim displayText As String = ProductsTable.CategoryID.Format(selectedValue)
        If displayText Is Nothing OrElse displayText.Trim() = "" Then
          displayText = selectedValue
        End If
        Dim item As ListItem = New ListItem(displayText, selectedValue)
        item.Selected = True
        Me.CategoryID.Items.Add(item)
      End If
    Catch ex As Exception
    End Try
  End If

End Sub

''' <summary>
''' Fills the SupplierID dropdown list with the suppliers and selects the given value.
''' </summary>
Protected Overridable Sub PopulateSupplierIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

  ' Same rules as PopulateCategoryIDDropDownList, with suppliers ordered by CompanyName.
  Me.SupplierID.Items.Clear()

  ' Add the Please Select item.
  Me.SupplierID.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

  ' Set up the WHERE and the ORDER BY clause.
  Dim wc As WhereClause = CreateWhereClause_SupplierIDDropDownList()
  Dim sortOrder As OrderBy = New OrderBy(False, True)
  sortOrder.Add(BaseSuppliersTable.CompanyName, OrderByItem.OrderDir.Asc)

  Dim itemValues() As SuppliersRecord = Nothing

  If wc.RunQuery Then
    Dim counter As Integer = 0
    Dim pageNum As Integer = 0
    Do
      itemValues = BaseSuppliersTable.GetRecords(wc, sortOrder, pageNum, maxItems)
      For Each itemValue As SuppliersRecord In itemValues
        ' Create the item and add to the list.
        Dim cvalue As String = Nothing
        Dim fvalue As String = Nothing
        If itemValue.SupplierIDSpecified Then
          cvalue = itemValue.SupplierID.ToString()
          fvalue = itemValue.Format(BaseSuppliersTable.CompanyName)
          If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
            fvalue = cvalue
          End If
          Dim newItem As ListItem = New ListItem(fvalue, cvalue)
          If counter < maxItems AndAlso Not Me.SupplierID.Items.Contains(newItem) Then
            Me.SupplierID.Items.Add(newItem)
            counter += 1
          End If
        End If
      Next
      pageNum += 1
    Loop While itemValues.Length = maxItems AndAlso counter < maxItems
  End If

  ' Set the selected value; add it to the list if it is not there yet.
  If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" AndAlso _
      Not MiscUtils.SetSelectedValue(Me.SupplierID, selectedValue) AndAlso _
      Not MiscUtils.SetSelectedDisplayText(Me.SupplierID, selectedValue) Then
    Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
    Dim selectionWc As WhereClause = New WhereClause()
    filter.AddFilter(New ColumnValueFilter(BaseSuppliersTable.SupplierID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
    selectionWc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
    Try
      Dim rc() As SuppliersRecord = BaseSuppliersTable.GetRecords(selectionWc, New OrderBy(False, False), 0, 1)
      If Not rc Is Nothing AndAlso rc.Length = 1 Then
        Dim displayText As String = ProductsTable.SupplierID.Format(selectedValue)
        If displayText Is Nothing OrElse displayText.Trim() = "" Then
          displayText = selectedValue
        End If
        Dim item As ListItem = New ListItem(displayText, selectedValue)
        item.Selected = True
        Me.SupplierID.Items.Add(item)
      End If
    Catch ex As Exception
    End Try
  End If

End Sub

#End Region

#Region "Control Event Handlers"

Protected Overridable Sub CategoryID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
  ' A value inserted by a quick add button or a large list selector
  ' has to be added to the list during postback.
  If Me.CategoryID.Items.Count > 1 Then
    ' Runs only when the list holds more than the Please Select item. A posted value missing from
    ' the list is added and selected if the category exists in the database.
    Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(Me.CategoryID)
    If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" AndAlso _
        Not MiscUtils.SetSelectedValue(Me.CategoryID, selectedValue) AndAlso _
        Not MiscUtils.SetSelectedDisplayText(Me.CategoryID, selectedValue) Then
      Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
      Dim selectionWc As WhereClause = New WhereClause()
      filter.AddFilter(New ColumnValueFilter(BaseCategoriesTable.CategoryID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
      selectionWc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
      Try
        Dim rc() As CategoriesRecord = BaseCategoriesTable.GetRecords(selectionWc, New OrderBy(False, False), 0, 1)
        If Not rc Is Nothing AndAlso rc.Length = 1 Then
          Dim displayText As String = ProductsTable.CategoryID.Format(selectedValue)
          If displayText Is Nothing OrElse displayText.Trim() = "" Then
            displayText = selectedValue
          End If
          Dim item As ListItem = New ListItem(displayText, selectedValue)
          item.Selected = True
          Me.CategoryID.Items.Add(item)
        End If
      Catch ex As Exception
      End Try
    End If
  End If
End Sub

Protected Overridable Sub SupplierID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
  ' A value inserted by a quick add button or a large list selector
  ' has to be added to the list during postback.
  If Me.SupplierID.Items.Count > 1 Then
    ' Runs only when the list holds more than the Please Select item. A posted value missing from
    ' the list is added and selected if the supplier exists in the database.
    Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(Me.SupplierID)
    If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" AndAlso _
        Not MiscUtils.SetSelectedValue(Me.SupplierID, selectedValue) AndAlso _
        Not MiscUtils.SetSelectedDisplayText(Me.SupplierID, selectedValue) Then
      Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
      Dim selectionWc As WhereClause = New WhereClause()
      filter.AddFilter(New ColumnValueFilter(BaseSuppliersTable.SupplierID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
      selectionWc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
      Try
        Dim rc() As SuppliersRecord = BaseSuppliersTable.GetRecords(selectionWc, New OrderBy(False, False), 0, 1)
        If Not rc Is Nothing AndAlso rc.Length = 1 Then
          Dim displayText As String = ProductsTable.SupplierID.Format(selectedValue)
          If displayText Is Nothing OrElse displayText.Trim() = "" Then
            displayText = selectedValue
          End If
          Dim item As ListItem = New ListItem(displayText, selectedValue)
          item.Selected = True
          Me.SupplierID.Items.Add(item)
        End If
      Catch ex As Exception
      End Try
    End If
  End If
End Sub

Protected Overridable Sub Discontinued_CheckedChanged(ByVal sender As Object, ByVal args As EventArgs)
End Sub

Protected Overridable Sub ProductName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
End Sub

Protected Overridable Sub QuantityPerUnit_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
End Sub

Protected Overridable Sub ReorderLevel_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
End Sub

Protected Overridable Sub UnitPrice_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
End Sub

Protected Overridable Sub UnitsInStock_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
End Sub

Protected Overridable Sub UnitsOnOrder_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
End Sub

#End Region

#Region "Public Properties"

Public Overridable Property PreviousUIData() As Hashtable
  Get
    Return _PreviousUIData
  End Get
  Set(ByVal value As Hashtable)
    _PreviousUIData = value
  End Set
End Property
Private _PreviousUIData As Hashtable = New Hashtable() 

Public Property RecordUniqueId As String
  Get
    ' Kept in ViewState so it survives postbacks.
    Return CType(ViewState("BaseProductsRecordControl_Rec"), String)
  End Get
  Set(Value As string)
    ViewState("BaseProductsRecordControl_Rec") = Value
  End Set
End Property
  
Public Property DataSource() As ProductsRecord
  Get
    Return _DataSource
  End Get
  Set(ByVal value As ProductsRecord)
    _DataSource = value
  End Set
End Property
  
Private _DataSource As ProductsRecord
  
Public Overridable Property IsNewRecord() As Boolean
  Get
    Return _IsNewRecord
  End Get
  Set(ByVal value As Boolean)
    _IsNewRecord = value
  End Set
End Property
  
''' <summary>
''' Stays True until DataBind finds a created record or ViewState restores a saved value.
''' </summary>
Private _IsNewRecord As Boolean = True
  
Public Overridable Property DataChanged() As Boolean
  Get
    Return _DataChanged
  End Get
  Set(ByVal value As Boolean)
    _DataChanged = value
  End Set
End Property
  
Private _DataChanged As Boolean = False
  
Public Overridable Property ResetData() As Boolean
  Get
    Return _ResetData
  End Get
  Set(ByVal value As Boolean)
    _ResetData = value
  End Set
End Property
  
Private _ResetData As Boolean = False


'''<summary>
''' Tracks if there is critical calculated data and if it has changed
''' during a post back.
'''</summary>
Private _checkSum As String

Public Overridable Property CheckSum() As String
  Get
    Return _checkSum
  End Get
  Set(ByVal value As String)
    _checkSum = value
  End Set
End Property
  ' Handle paging data across posts
  
Public Property TotalPages() As Integer
  Get
    Return Me._TotalPages
  End Get
  Set
    Me._TotalPages = value
  End Set
End Property
Private _TotalPages As Integer

Public Property PageIndex() As Integer
  Get
    Return Me._PageIndex
  End Get
  Set
    Me._PageIndex = value
  End Set
End Property
Private _PageIndex As Integer

Public Property PageSize() As Integer
  Get
    Return Me._PageSize
  End Get
  Set
    Me._PageSize = value
  End Set
End Property
Private _PageSize As Integer
  
Public Property TotalRecords() As Integer
  Get
    Return Me._TotalRecords
  End Get
  Set
    If Me.PageSize > 0 Then
      ' Example: 45 records with PageSize 10 gives 5 pages. With PageSize 0 or less, TotalPages is
      ' left unchanged.
      Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
    End If
    Me._TotalRecords = value
  End Set
End Property
Private _TotalRecords As Integer

Public Property DisplayLastPage() As Boolean
  Get
    Return Me._DisplayLastPage
  End Get
  Set
    Me._DisplayLastPage = value
  End Set
End Property
Private _DisplayLastPage As Boolean

#Region "Helper Properties"
  
Public ReadOnly Property CategoryIDLabel() As System.Web.UI.WebControls.Literal
  Get
    ' Each helper property searches the control tree again on every access; the result is not
    ' cached.
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoryIDLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property Discontinued() As System.Web.UI.WebControls.CheckBox
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Discontinued"), System.Web.UI.WebControls.CheckBox)
  End Get
End Property
  
Public ReadOnly Property DiscontinuedLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscontinuedLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property ProductName() As System.Web.UI.WebControls.TextBox
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductName"), System.Web.UI.WebControls.TextBox)
  End Get
End Property
  
Public ReadOnly Property ProductNameLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductNameLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property ProductsTitle() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsTitle"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property QuantityPerUnit() As System.Web.UI.WebControls.TextBox
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnit"), System.Web.UI.WebControls.TextBox)
  End Get
End Property
  
Public ReadOnly Property QuantityPerUnitLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnitLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property ReorderLevel() As System.Web.UI.WebControls.TextBox
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevel"), System.Web.UI.WebControls.TextBox)
  End Get
End Property
  
Public ReadOnly Property ReorderLevelLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevelLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property SupplierIDLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SupplierIDLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.TextBox
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPrice"), System.Web.UI.WebControls.TextBox)
  End Get
End Property
  
Public ReadOnly Property UnitPriceLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property UnitsInStock() As System.Web.UI.WebControls.TextBox
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStock"), System.Web.UI.WebControls.TextBox)
  End Get
End Property
  
Public ReadOnly Property UnitsInStockLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStockLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property UnitsOnOrder() As System.Web.UI.WebControls.TextBox
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrder"), System.Web.UI.WebControls.TextBox)
  End Get
End Property
  
Public ReadOnly Property UnitsOnOrderLabel() As System.Web.UI.WebControls.Literal
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrderLabel"), System.Web.UI.WebControls.Literal)
  End Get
End Property
  
Public ReadOnly Property CategoryID() As System.Web.UI.WebControls.DropDownList
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoryID"), System.Web.UI.WebControls.DropDownList)
  End Get
End Property
  
Public ReadOnly Property SupplierID() As System.Web.UI.WebControls.DropDownList
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SupplierID"), System.Web.UI.WebControls.DropDownList)
  End Get
End Property
  
            
Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
  ' Expression evaluation is left to the page, with this control passed as the context.
  Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
End Function
  
            
Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    ' Get the current record.
    ' This call will fail if current record is not yet initialized.  In that case, just get an empty record
    Dim rec as ProductsRecord = Nothing
    ' GetRecord never returns Nothing, so rec stays Nothing only when the call throws.
    Try
      Rec = GetRecord()
      Catch ex As Exception
    End Try
    ' Only URLs containing "{" need a record; other URLs are evaluated even without one.
    If Rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Expression present and no current record to bind to.  Do not redirect
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
    End If
    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function
  
          
Public Overridable Function GetRecord() As ProductsRecord
  If Not Me.DataSource Is Nothing Then
    Return Me.DataSource
  Else 
    ' A new, unsaved record is returned on each call when there is no data source.
    Return New ProductsRecord()
  End If
End Function
  
Public Shadows ReadOnly Property Page() As BaseApplicationPage
  Get
    ' The cast throws if the control sits on a page that does not derive from BaseApplicationPage.
    Return CType(MyBase.Page, BaseApplicationPage)
  End Get
End Property
  
#End Region

#End Region

End Class
  
#End Region

End Namespace
