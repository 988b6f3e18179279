#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.EditSuppliers

#Region "Section 1: Do not modify this section."

''' <summary>
''' Row control for one product of a supplier, shown inside ProductsTableControl. It keeps its
''' record key in ViewState across postbacks and writes the product under the SuppliersRecordControl
''' record on the page.
''' </summary>
Public Class BaseProductsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl
#End Region




#Region "Event Handlers"

        ' _Init event is fired when the record control is
        ' initialized.
        '
        ' Code in this event should relate to initializing the record control
        ' along with any datasources.
        Protected Overridable Sub Control_Init(sender As Object, e As EventArgs) _
            Handles MyBase.Init

            ' Enter your event handling code which would be included 
            ' every time this event is called.
            ' Any code you enter here will be overwritten by the 
            ' code generator.
            ' Do not paste any code in this method.
            ' Accept the default implementation of this
            ' event, and enter your code in the partial 
            ' ProductsTableControlRow class.

        End Sub

        ' _Load event is fired when the record control is
        ' loaded.
        '
        ' The code in this event should be used to initialize
        ' the UI and load previous UI Data.
        Protected Overridable Sub Control_Load(sender As Object, e As EventArgs) _
            Handles MyBase.Load

            ' Enter your event handling code which would be included 
            ' every time this event is called.
            ' Do not paste any code in this method unless you paste 
            ' the entire method.
            ' Any code you enter here will be overwritten by the 
            ' code generator.
            ' Accept the default implementation of this
            ' event, and enter your code in the partial 
            ' ProductsTableControlRow class.

            Page.LoadFocusScripts(Me)

      ' Attach a jscript confirmation method to the Row's Delete button to prompt the
      ' user when the delete button is clicked.
      ProductsRowDeleteButton.Attributes.Add("onClick","return " & "(confirm('" & Page.GetResourceValue("DeleteRecordConfirm", "ValraNix" ) & "'));")

      
      ' Handlers attached with AddHandler do not survive a postback, so they are attached again on
      ' every Load. Postback change and click events are raised after Load, so they still reach
      ' these handlers.
      AddHandler ProductsRowDeleteButton.Click, AddressOf ProductsRowDeleteButton_Click
      AddHandler ProductsRowEditButton.Click, AddressOf ProductsRowEditButton_Click
      
            ' Setup the event handlers
            AddHandler CategoryID.SelectedIndexChanged, AddressOf CategoryID_SelectedIndexChanged
            AddHandler Discontinued.CheckedChanged, AddressOf Discontinued_CheckedChanged
            AddHandler ProductName.TextChanged, AddressOf ProductName_TextChanged
            AddHandler QuantityPerUnit.TextChanged, AddressOf QuantityPerUnit_TextChanged
            AddHandler ReorderLevel.TextChanged, AddressOf ReorderLevel_TextChanged
            AddHandler UnitPrice.TextChanged, AddressOf UnitPrice_TextChanged
            AddHandler UnitsInStock.TextChanged, AddressOf UnitsInStock_TextChanged
            AddHandler UnitsOnOrder.TextChanged, AddressOf UnitsOnOrder_TextChanged

        End Sub


#End Region

#Region "Setting DataSource"

  ' LoadData reads database data and assigns it to UI controls.
  ' Copy any formatting, AutoDataBind logic into Row DataBind method
  Public Overridable Sub LoadData()
  
    ' A Nothing, empty or whitespace-only RecordUniqueId means a new row, and a blank
    ' ProductsRecord is created instead of reading the table.
    If Not (RecordUniqueId Is Nothing) AndAlso Not (RecordUniqueId.Trim = "") Then
      ' Load data from record based on RecordUniqueId
      DataSource = BaseProductsTable.GetRecord(RecordUniqueId, True)
      Return
    End If

    ' Create new record and populate data source.
    DataSource = New ProductsRecord()

  End Sub

  ' AutoDataBind does automatic draw down for the UI Control
  ' values based on the passed in dataset.
  Public Overrides Sub DataBind()

    ' The DataBind method binds the data in this UI to the data from the database.
    ' If UIData is previously stored in the ViewState or Session object, then the
    ' Previous UI data is stored in the PreviousUIData dictionary object so that
    ' the subclass can load previous UI data if required.
    
    MyBase.DataBind()


    ' Make sure that the DataSource is initialized.
    If ( DataSource Is Nothing ) Then
      ' With no DataSource, no control is set and IsNewRecord and RecordUniqueId keep their
      ' earlier values.
      Return
    End If

    ' Call the Set methods for each controls on the panel
    SetCategoryID()
    ' The Set methods run before IsNewRecord is updated, so they test DataSource.IsCreated
    ' directly rather than IsNewRecord.
    SetDiscontinued()
    SetProductName()
    SetQuantityPerUnit()
    SetReorderLevel()
    SetUnitPrice()
    SetUnitsInStock()
    SetUnitsOnOrder()

    ' Set IsNewRecord to true if DataSource is not yet initialized.
    IsNewRecord = True
    ' Set IsNewRecord to false if DataSource is already initialized, i.e. corresponds to a record already existing in the table.
    ' Here the AutoGenerateDataBinding set's the record id with database primary key columns.
    If DataSource.IsCreated Then
      ' Refreshing RecordUniqueId from the bound record lets the next postback's LoadData, Delete
      ' and GetRecord find the same row.
      IsNewRecord = False
      'We set the RecordUniqueId string to indicate the record that is being currently displayed in the edit or view mode.
      RecordUniqueId = DataSource.GetID.ToXMLString()
    End If
  End Sub

  ''' <summary>
  ''' Precedence is the previously posted UI value, then the record's value, then nothing for an
  ''' existing record, then the column default for a new record. An existing product with no
  ''' category keeps the "please select" entry and is not given the default.
  ''' </summary>
  Public Overridable Sub SetCategoryID()

        If PreviousUIData.ContainsKey(CategoryID.ID) Then
            If PreviousUIData(CategoryID.ID) Is Nothing Then
                ' A stored Nothing means the previous UI value was empty, so the list is rebuilt
                ' with no selection.
                PopulateCategoryIDDropDownList(Nothing, 100)
            Else
                PopulateCategoryIDDropDownList(PreviousUIData(CategoryID.ID).ToString(), 100)
            End If
            Return
        End If

        If Not DataSource Is Nothing AndAlso DataSource.CategoryIDSpecified Then
            PopulateCategoryIDDropDownList(DataSource.CategoryID.ToString(), 100)
        ElseIf Not DataSource Is Nothing AndAlso DataSource.IsCreated Then
            PopulateCategoryIDDropDownList(Nothing, 100)
        Else
            PopulateCategoryIDDropDownList(BaseProductsTable.CategoryID.DefaultValue, 100)
        End If
    End Sub

  Public Overridable Sub SetDiscontinued()

        If PreviousUIData.ContainsKey(Discontinued.ID) Then
            Discontinued.Checked = Convert.ToBoolean(PreviousUIData(Discontinued.ID))
            Return
        End If

        ' An existing record with an unspecified Discontinued value leaves the checkbox as it is.
        ' Only a new record gets the column default.
        If Not DataSource Is Nothing AndAlso DataSource.DiscontinuedSpecified Then
            Discontinued.Checked = DataSource.Discontinued
        ElseIf Not DataSource.IsCreated Then
            Discontinued.Checked = BaseProductsTable.Discontinued.ParseValue(BaseProductsTable.Discontinued.DefaultValue).ToBoolean()
        End If
    End Sub

  Public Overridable Sub SetProductName()

        If PreviousUIData.ContainsKey(ProductName.ID) Then
            ProductName.Text = PreviousUIData(ProductName.ID).ToString()
            Return
        End If

        ' Unlike the category list, an existing record with no product name still shows the column
        ' default.
        If Not DataSource Is Nothing AndAlso DataSource.ProductNameSpecified Then
            Dim formattedValue As String = DataSource.Format(BaseProductsTable.ProductName)
            ProductName.Text = formattedValue
        Else
            ProductName.Text = BaseProductsTable.ProductName.Format(BaseProductsTable.ProductName.DefaultValue)
        End If
    End Sub

  Public Overridable Sub SetQuantityPerUnit()

        If PreviousUIData.ContainsKey(QuantityPerUnit.ID) Then
            QuantityPerUnit.Text = PreviousUIData(QuantityPerUnit.ID).ToString()
            Return
        End If

        If Not DataSource Is Nothing AndAlso DataSource.QuantityPerUnitSpecified Then
            Dim formattedValue As String = DataSource.Format(BaseProductsTable.QuantityPerUnit)
            QuantityPerUnit.Text = formattedValue
        Else
            QuantityPerUnit.Text = BaseProductsTable.QuantityPerUnit.Format(BaseProductsTable.QuantityPerUnit.DefaultValue)
        End If
    End Sub

  Public Overridable Sub SetReorderLevel()

        If PreviousUIData.ContainsKey(ReorderLevel.ID) Then
            ReorderLevel.Text = PreviousUIData(ReorderLevel.ID).ToString()
            Return
        End If

        ' "G" is the general numeric format, so 15 shows as "15", with no grouping or decimals.
        If Not DataSource Is Nothing AndAlso DataSource.ReorderLevelSpecified Then
            Dim formattedValue As String = DataSource.Format(BaseProductsTable.ReorderLevel, "G")
            ReorderLevel.Text = formattedValue
        Else
            ReorderLevel.Text = BaseProductsTable.ReorderLevel.Format(BaseProductsTable.ReorderLevel.DefaultValue , "G")
        End If
    End Sub

  Public Overridable Sub SetUnitPrice()

        If PreviousUIData.ContainsKey(UnitPrice.ID) Then
            UnitPrice.Text = PreviousUIData(UnitPrice.ID).ToString()
            Return
        End If

        If Not DataSource Is Nothing AndAlso DataSource.UnitPriceSpecified Then
            ' The part after ';' formats negative values. 1234.5 shows as "$1,234.50" and -3 shows
            ' as "($3.00)", with parentheses and no minus sign.
            Dim formattedValue As String = DataSource.Format(BaseProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
            UnitPrice.Text = formattedValue
        Else
            UnitPrice.Text = BaseProductsTable.UnitPrice.Format(BaseProductsTable.UnitPrice.DefaultValue , "$#,##0.00;($#,##0.00)")
        End If
    End Sub

  Public Overridable Sub SetUnitsInStock()

        If PreviousUIData.ContainsKey(UnitsInStock.ID) Then
            UnitsInStock.Text = PreviousUIData(UnitsInStock.ID).ToString()
            Return
        End If

        If Not DataSource Is Nothing AndAlso DataSource.UnitsInStockSpecified Then
            Dim formattedValue As String = DataSource.Format(BaseProductsTable.UnitsInStock, "G")
            UnitsInStock.Text = formattedValue
        Else
            UnitsInStock.Text = BaseProductsTable.UnitsInStock.Format(BaseProductsTable.UnitsInStock.DefaultValue , "G")
        End If
    End Sub

  Public Overridable Sub SetUnitsOnOrder()

        If PreviousUIData.ContainsKey(UnitsOnOrder.ID) Then
            UnitsOnOrder.Text = PreviousUIData(UnitsOnOrder.ID).ToString()
            Return
        End If

        If Not DataSource Is Nothing AndAlso DataSource.UnitsOnOrderSpecified Then
            Dim formattedValue As String = DataSource.Format(BaseProductsTable.UnitsOnOrder, "G")
            UnitsOnOrder.Text = formattedValue
        Else
            UnitsOnOrder.Text = BaseProductsTable.UnitsOnOrder.Format(BaseProductsTable.UnitsOnOrder.DefaultValue , "G")
        End If
    End Sub


#End Region

#Region "Evaluate Formula And Setting Control Properties"

  ' Use this method to evaluate a formula string using
  ' the specified values in the DataSource
  Public Overridable Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional format As String = Nothing) As String

    ' With no explicit record, the formula is evaluated against this row's DataSource. A Nothing
    ' result always gives "", and the format is applied only to a non-Nothing result.
    Dim evaluator As New FormulaEvaluator()
    If dataSourceForEvaluate Is Nothing Then
      evaluator.DataSource = DataSource
    Else
      evaluator.DataSource = dataSourceForEvaluate
    End If
    evaluator.CallingControl = Me
    Dim result As Object = evaluator.Evaluate(formula)
    If Not result Is Nothing Then
      If Not format Is Nothing Then
          Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
      End If
      Return result.ToString()
    End If
    Return ""
  End Function

#End Region
  
#Region "Handling events and populating the data to the DB"

  Public Overridable Sub RegisterPostback()
  End Sub


  ' Use this methods in your subclass to write the values in this
  '  Row back to the database. 
  Public Overridable Sub SaveData()
      
    ' LoadData runs before the UI values are read, so they are parsed onto a record freshly
    ' fetched by RecordUniqueId, or onto a new record, never onto a stale DataSource.
    LoadData()
    
    ' The parent is found by control ID anywhere on the page. If it is missing or has no record
    ' even after its own LoadData, the save throws the Err:NoParentRecId message.
    Dim parentControl As SuppliersRecordControl = CType(Page.FindControlRecursively("SuppliersRecordControl"), SuppliersRecordControl)
    
    If Not IsNothing(parentControl) AndAlso IsNothing(parentControl.DataSource) Then
        parentControl.LoadData()
    End If
    
    If IsNothing(parentControl) OrElse IsNothing(parentControl.DataSource) Then
        Throw New System.Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
    End If
    
    ' The supplier key is set on every save, so a new row joins the displayed supplier and an
    ' existing row is reassigned to it.
    DataSource.SupplierID = parentControl.DataSource.SupplierID
    
    ' Validate runs before GetUIData, so an override sees the raw control values while DataSource
    ' still holds the database values.
    Validate()
    GetUIData()

  ' Nothing is written when no value changed, and the parent table is flagged for reload only
  ' after a real save.
  If DataSource.IsAnyValueChanged
    DataSource.Save()

    CType(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
    CType(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True
  End If
  ' The row is flagged even without a save, so PreRender reloads and rebinds it from the database.
  DataChanged = True
  ResetData = True
  End Sub

  Public Overridable Sub GetUIData()

    GetCategoryID()
    GetDiscontinued()
    GetProductName()
    GetQuantityPerUnit()
    GetReorderLevel()
    GetUnitPrice()
    GetUnitsInStock()
    GetUnitsOnOrder()
  End Sub


  Public Overridable Sub GetCategoryID()
    DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(CategoryID), BaseProductsTable.CategoryID)
  End Sub

  ''' <summary>
  ''' A checkbox always yields True or False, so Discontinued is always specified after GetUIData,
  ''' even on a new row.
  ''' </summary>
  Public Overridable Sub GetDiscontinued()
    DataSource.Discontinued = Discontinued.Checked
  End Sub

  Public Overridable Sub GetProductName()
    DataSource.Parse(ProductName.Text, BaseProductsTable.ProductName)
  End Sub

  Public Overridable Sub GetQuantityPerUnit()
    DataSource.Parse(QuantityPerUnit.Text, BaseProductsTable.QuantityPerUnit)
  End Sub

  Public Overridable Sub GetReorderLevel()
    DataSource.Parse(ReorderLevel.Text, BaseProductsTable.ReorderLevel)
  End Sub

  Public Overridable Sub GetUnitPrice()
    DataSource.Parse(UnitPrice.Text, BaseProductsTable.UnitPrice)
  End Sub

  Public Overridable Sub GetUnitsInStock()
    DataSource.Parse(UnitsInStock.Text, BaseProductsTable.UnitsInStock)
  End Sub

  Public Overridable Sub GetUnitsOnOrder()
    DataSource.Parse(UnitsOnOrder.Text, BaseProductsTable.UnitsOnOrder)
  End Sub


#End Region

#Region " Create default filter"

  ' This CreateWhereClause is used for loading the data. 
  Public Overridable Function CreateWhereClause() As WhereClause
  
    ' Returning Nothing means the row adds no filter of its own when loading.
    Return Nothing
  End Function

#End Region
    
#Region "Validation"

  ' Validate method is used to validate the data in the UI controls.
  ' Override this method in the subclass to add your custom validations if needed.
  ' Page.IsValid property must be checked in this method prior to any validations
  ' to specify if any server side validator has failed to validate, in which case 
  ' any custom validations can be skipped since the page is already invalid.
  ' In the override method for the subclass, make sure that the base method is
  ' called to ensure that the Page.IsPageValid logic is executed.
  
  Public Overridable Sub Validate()

  End Sub
  
#End Region

#Region "Delete Records"
    ''' <summary>
    ''' Deletes at once by the key in RecordUniqueId. A new row has no stored record, so nothing
    ''' happens.
    ''' </summary>
    Public Overridable Sub Delete()
        If IsNewRecord Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)

        BaseProductsTable.DeleteRecord(pkValue)


        ' Flags the parent table so it reloads its rows without the deleted record.
        CType(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
        CType(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True
    End Sub

#End Region

#Region "Operations to perform during the prerender phase of the page's lifecycle"

'  This event is fires just before page's rendering is called.
' The RegisterPostback() method must be called at this point in order
' for an UpdatePanel to be triggered on the page. In the RegisterPostback 
' method you will register the appropriate control on the page that
' triggers an UpdatePanel control to refresh itself.
' The RegisterPostback method is overriden in the subclass to register 
' custom controls that triggers the updatepanel. 

  Protected Overridable Sub Control_PreRender(sender As Object, e As EventArgs) _
    Handles MyBase.PreRender

    ' The page is not refreshed on a page refresh. The current data is redisplayed on 
    ' a Page refresh.
    ' ResetData and DataChanged properties are set to true in this method and also
    ' on Add and DeleteRecord methods of TableControlRow. This is done so that when the 
    ' page is refreshed, then data is fetched from the database and redisplayed. If
    ' the DataChanges and ResetData properties are set prior to the prerender phase of the 
    ' page getting executed on a PostBack event then the data is refreshed from the database
    ' See the ProductsTableControlRow class for the DataBind method used in refreshing the data.
    
    Try
    
      ' The reload runs inside its own transaction. Any exception is shown as a browser alert and
      ' does not fail the request.
      BaseClasses.Utils.DbUtils.StartTransaction
  
      RegisterPostback()
  
      ' Skipping the reload when an error is on the page keeps the user's entered values visible
      ' instead of replacing them with database values.
      If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse DataChanged OrElse ResetData) Then
        LoadData()
        DataBind()
      End If
      
    
  Catch ex AS Exception
    MiscUtils.RegisterJScriptAlert(me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    BaseClasses.Utils.DbUtils.EndTransaction
  End Try
  End Sub

  Protected Overrides Sub LoadViewState(savedState As Object)
    MyBase.LoadViewState(savedState)

    ' IsNewRecord round-trips as "True" or "False". A missing or blank entry leaves the field
    ' default of True.
    Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
    If Not (isNewRecordText Is Nothing) AndAlso isNewRecordText.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordText)
    End If

    Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
    If Not (myCheckSum Is Nothing) AndAlso myCheckSum.Trim <> "" Then
      Me.CheckSum = myCheckSum
    End If

  End Sub

  ''' <summary>
  ''' These values must be written before MyBase.SaveViewState, or they would not be included in the
  ''' saved state.
  ''' </summary>
  Protected Overrides Function SaveViewState() As Object
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString
    ViewState("CheckSum") = Me.CheckSum
    Return MyBase.SaveViewState
  End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Filled by MyBase.DataBind from values kept in ViewState or Session. When it holds a
    ''' control's ID, the Set methods show that value instead of the record's.
    ''' </summary>
    Public Overridable Property PreviousUIData As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a clause with no filters added. Overriding it narrows the categories offered in the
    ''' dropdown.
    ''' </summary>
    Public Overridable Function CreateWhereClause_CategoryIDDropDownList() as WhereClause
        
        Dim wc as WhereClause
        wc = New WhereClause()
              
        Return wc
    
    End Function
        
    ''' <summary>
    ''' Rebuilds the category list from scratch, with at most maxItems categories plus the leading
    ''' "please select" entry. The selectedValue is kept even when it falls outside those items.
    ''' </summary>
    Protected Overridable Sub PopulateCategoryIDDropDownList(selectedValue As String, maxItems As Integer)

        CategoryID.Items.Clear()
        ' This entry always sits at index 0, so the list is never empty and a count of 1 means no
        ' categories were loaded.
        CategoryID.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--" ))
        ' Setup the WHERE and the ORDER BY clause based on the 
        ' CreateWhereClause_CategoryIDDropDownList method.  You can modify
        ' the CreateWhereClause_CategoryIDDropDownList to change
        ' the WHERE and/or the ORDER BY clauses of this query.
        Dim wc As WhereClause = CreateWhereClause_CategoryIDDropDownList()
        ' Categories are listed in ascending CategoryName order.
        Dim orderBy As OrderBy = New OrderBy(false, true)      
        orderBy.Add(BaseCategoriesTable.CategoryName, OrderByItem.OrderDir.Asc)                                                    
        Dim catId As String
        Dim catValue As String
        Dim itemValue As ListItem
        Dim jj As Integer = 0
        Dim pageNum As Integer = 0
        Dim recs() As CategoriesRecord = Nothing
        Dim rec As CategoriesRecord
        If wc.RunQuery
          ' Pages are read until one comes back shorter than maxItems or maxItems items are
          ' listed. With 40 categories and maxItems 100, one page is read. With 250 categories,
          ' page 0 alone fills the list and the loop stops.
          Do
            ' Read the records one page of maxItems at a time.
            recs = BaseCategoriesTable.GetRecords(wc, orderBy, pageNum, maxItems)           
            For Each rec In recs
              catId = Nothing
              catValue = Nothing
              ' Categories without an ID are skipped. A blank name falls back to showing the ID as
              ' text.
              If rec.CategoryIDSpecified Then
                catId = rec.CategoryID.ToString()
                catValue = rec.Format(BaseCategoriesTable.CategoryName)
                If catValue Is Nothing OrElse catValue.Trim = "" Then
                  catValue = catId
                End If
                ' ListItem equality compares both text and value, so the duplicate check catches
                ' only items matching on both.
                itemValue = New ListItem(catValue, catId)
                ' Add the item only while fewer than maxItems items are listed
                ' and the item is not in the list yet.
                If jj < maxItems AndAlso Not CategoryID.Items.Contains(itemValue) Then
                  CategoryID.Items.Add(itemValue)
                  jj += 1
                End If
              End If
            Next
            pageNum += 1
          Loop While recs.Length = maxItems AndAlso jj < maxItems
        End If
 
        ' Ensure that the SelectedValue is populated in the Dropdown.  This code
        ' ensures that a value selected in the dropdown is shown selected
        ' even if it is not in the original list shown in Dropdown.
        If Not selectedValue Is Nothing AndAlso selectedValue.Trim<>"" Then
          ' The selection is matched first by value, then by display text, and only then looked up
          ' in the categories table.
          If Not MiscUtils.SetSelectedValue(CategoryID, selectedValue) Then
            If Not MiscUtils.SetSelectedDisplayText(CategoryID, selectedValue) Then
              Dim whereSelectedItem As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
              Dim wcSelectedItem As WhereClause = New WhereClause
              whereSelectedItem.AddFilter(New ColumnValueFilter(BaseCategoriesTable.CategoryID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              wcSelectedItem.AddFilter(whereSelectedItem, CompoundFilter.CompoundingOperators.And_Operator)
              Try
                ' Only one matching category is read. If the lookup throws, the error is swallowed
                ' and the dropdown is left without the selected value.
                Dim joinRecs() As CategoriesRecord = BaseCategoriesTable.GetRecords( wcSelectedItem, New OrderBy(False, False), 0, 1)
                If Not joinRecs Is Nothing AndAlso joinRecs.Length = 1 Then
                  catValue = BaseProductsTable.CategoryID.Format(selectedValue)
                  If catValue Is Nothing OrElse catValue.Trim = "" Then
                    catValue = selectedValue
                  End If
                  itemValue = New ListItem(catValue, selectedValue)
                  itemValue.Selected = True
                  CategoryID.Items.Add(itemValue)
                End If
              Catch
              End Try
            End If
          End If
        End If

        
    End Sub
    
	''' <summary>
	''' The row is only hidden and queued on the parent table. The actual delete happens when the
	''' parent processes its deleted IDs.
	''' </summary>
	Public Overridable Sub ProductsRowDeleteButton_Click(sender As Object, args As ImageClickEventArgs)
	  
    Try
      BaseClasses.Utils.DbUtils.StartTransaction
  
      ' A refreshed page would replay the click, so the row is not queued a second time.
      If Not Page.IsPageRefresh Then
        
        Dim parentControl As ProductsTableControl = CType(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl)
        If Not IsNothing(parentControl) Then
          ' A row never saved has nothing to delete in the database, so it is only hidden.
          If Not Me.IsNewRecord Then
            parentControl.AddToDeletedRecordIds(CType(CObj(Me), ProductsTableControlRow))
          End If
          ' Hiding happens only when the parent table is found. Without a parent, the click does
          ' nothing.
          Me.Visible = False
        End If
      End If
      Page.CommitTransaction(sender)
    Catch ex As Exception
      Page.RollBackTransaction(sender)
      Page.ErrorOnPage = True
    
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      BaseClasses.Utils.DbUtils.EndTransaction
    End Try
  End Sub
  
	Public Overridable Sub ProductsRowEditButton_Click(sender As Object, args As ImageClickEventArgs)
	  
    ' {PK} is replaced with this row's key by ModifyRedirectUrl. That step throws if no record can
    ' be found for the row.
    Dim url As String = "../Products/EditProducts.aspx?Products={PK}"
    Dim shouldRedirect As Boolean = True
    Dim formId As String= Nothing
    Dim eventArgument As String= Nothing
    Dim validateContent As String= Nothing
    Dim whereClauseKey As String= Nothing
    
    Try
      BaseClasses.Utils.DbUtils.StartTransaction
      
      url = ModifyRedirectUrl(url, "",False)
      url = Page.ModifyRedirectUrl(url, "",False)
      Page.CommitTransaction(sender)
    Catch ex As Exception
      Page.RollBackTransaction(sender)
      shouldRedirect = False
      Page.ErrorOnPage = True
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      BaseClasses.Utils.DbUtils.EndTransaction
    End Try
    ' Response.Redirect ends the request by throwing ThreadAbortException. Keeping the redirect
    ' outside the Try stops that exception from being treated as an error and rolled back.
    If shouldRedirect Then
      Page.ShouldSaveControlsToSession = True
      ' Controls are saved to the session first so the page state can be restored on return.
      Page.Response.Redirect(url)
    ElseIf Not formId Is Nothing AndAlso Not shouldRedirect
      Page.ShouldSaveControlsToSession = True
      Page.CloseWindow(True)
    End If
  End Sub
  
#End Region

#Region "Actions to perform during IndexChanged or CheckChanged of controls on this record control if it is set to autopostback"

  ' These event handlers handle the actions involved when the
  ' values of a control on this control are changed on the client.
  ' If any event handler causes a postback to occur then it is
  ' recommended to set the CauseValidation property to false unless you
  ' intend to validate the data entry forms using client side javascript.
  ' The Setting of CausesValidation to 'false' will ensure that if
  ' client-side validation is used and if there are validation
  ' errors on the form, then the postback will not be cancelled.
  
  ' Following are the IndexChanged and CheckChecked Handlers
  Protected Overridable Sub CategoryID_SelectedIndexChanged(sender As Object, args As EventArgs)

    ' Try to make sure that the value selected forces the value to be in the
    ' list of items.  This helps to show the correct value when the
    ' drop down is re-populated in the PopulateDropDown function.
    If CategoryID.Items.Count > 1 Then
      ' This runs only when categories were loaded beyond the "please select" entry. It puts the
      ' posted value back into the list if repopulating dropped it.
      Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(CategoryID)
      If Not selectedValue Is Nothing AndAlso selectedValue.Trim<>"" Then
        If Not MiscUtils.SetSelectedValue(CategoryID, selectedValue) Then
          If Not MiscUtils.SetSelectedDisplayText(CategoryID, selectedValue) Then
            Dim whereSelectedItem As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim wcSelectedItem As WhereClause = New WhereClause          
            whereSelectedItem.AddFilter(New ColumnValueFilter(BaseCategoriesTable.CategoryID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            wcSelectedItem.AddFilter(whereSelectedItem, CompoundFilter.CompoundingOperators.And_Operator)
            Try
              Dim joinRecs() As CategoriesRecord = BaseCategoriesTable.GetRecords( wcSelectedItem, New OrderBy(False, False), 0, 1)
              If Not joinRecs Is Nothing AndAlso joinRecs.Length = 1 Then
                Dim catValue As String = BaseProductsTable.CategoryID.Format(selectedValue)
                If catValue Is Nothing OrElse catValue.Trim = "" Then
                  catValue = selectedValue
                End If
                Dim itemValue As New ListItem(catValue, selectedValue)
                itemValue.Selected = True
                CategoryID.Items.Add(itemValue)
              End If
            Catch
            End Try
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' These empty handlers are hooks for overrides and are attached in Control_Load.
  ''' </summary>
  Protected Overridable Sub Discontinued_CheckedChanged(sender As Object, args As EventArgs)
  End Sub

  Protected Overridable Sub ProductName_TextChanged(sender As Object, args As EventArgs)
  End Sub

  Protected Overridable Sub QuantityPerUnit_TextChanged(sender As Object, args As EventArgs)
  End Sub

  Protected Overridable Sub ReorderLevel_TextChanged(sender As Object, args As EventArgs)
  End Sub

  Protected Overridable Sub UnitPrice_TextChanged(sender As Object, args As EventArgs)
  End Sub

  Protected Overridable Sub UnitsInStock_TextChanged(sender As Object, args As EventArgs)
  End Sub

  Protected Overridable Sub UnitsOnOrder_TextChanged(sender As Object, args As EventArgs)
  End Sub


#End Region 
  
#Region "Helper Properties"

    ''' <summary>
    ''' Shadows hides the base member, so code holding a base-class reference reads the base value,
    ''' not this field.
    ''' </summary>
    Public Overridable Shadows Property IsNewRecord() As Boolean
        Get
            Return CType(_IsNewRecord, Boolean)
        End Get
        Set(ByVal value As Boolean)
            _IsNewRecord = value
        End Set
    End Property
    Public Overridable Shadows Property DataChanged() As Boolean
        Get
            Return CType(_DataChanged, Boolean)
        End Get
        Set(ByVal value As Boolean)
            _DataChanged = value
        End Set
    End Property
    Public Overridable Shadows Property ResetData() As Boolean
        Get
            Return CType(_ResetData, Boolean)
        End Get
        Set(ByVal value As Boolean)
            _ResetData = value
        End Set
    End Property

    Private _PreviousUIData As New Hashtable()
    ''' <summary>
    ''' A row counts as new until DataBind sees a created record or ViewState restores "False".
    ''' </summary>
    Private _IsNewRecord As Boolean = True
    Private _DataChanged As Boolean = False
    Private _ResetData As Boolean = False


    ''' <summary>
    ''' Stored in ViewState so the row can find its record again on postback. It holds the key in
    ''' XML form, as written by GetID.ToXMLString and read by KeyValue.XmlToKey.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseProductsTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseProductsTableControlRow_Rec") = value
        End Set
    End Property

    Public Shadows Property DataSource() As ProductsRecord
        Get
            Return Me._DataSource
        End Get
        Set(value As ProductsRecord)
            Me._DataSource = value
        End Set
    End Property
    Private _DataSource As ProductsRecord

    ' The CheckSum property is a hashtable containing values indexed by 
    ' the name of the control.  This hashtable is Stored in the ViewState and 
    ' ensures that the values in the UI don't change across postback calls.
    ' You can override this property for the Sub-Class if you
    ' do not desire this feature, or if you want to add additional controls
    ' to the CheckSum
    Public Overridable Property CheckSum() As String
        Get
            ' Persisted through ViewState with IsNewRecord. It is restored only when the stored
            ' value is non-blank.
            Return _checkSum
        End Get
        Set(value As String)
            _checkSum = value
        End Set
    End Property
    Private _checkSum As String

    ' Page object for table
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

    ''' <summary>
    ''' Each access searches the control tree again. Callers that use a control many times may keep
    ''' a local reference.
    ''' </summary>
    Public ReadOnly Property [CategoryID]() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryID"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property
    Public ReadOnly Property [Discontinued]() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Discontinued"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property
    Public ReadOnly Property [ProductName]() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ProductName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property [ProductsRecordRowSelection]() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ProductsRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property
    ' Control data for Row Delete button
    Public ReadOnly Property [ProductsRowDeleteButton]() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ProductsRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    ' Control data for Row Edit link
    Public ReadOnly Property [ProductsRowEditButton]() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ProductsRowEditButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property [QuantityPerUnit]() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "QuantityPerUnit"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property [ReorderLevel]() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ReorderLevel"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property [UnitPrice]() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UnitPrice"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property [UnitsInStock]() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UnitsInStock"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property [UnitsOnOrder]() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UnitsOnOrder"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

'  TotalPages property stores the total number of pages
  Public Property TotalPages() As Integer 
  Get
    Return _TotalPages
  End Get
  Set (Value As Integer)
    _TotalPages = Value
  End Set  
  End Property
  Private _TotalPages As Integer

  
  '  PageIndex property stores the page number of
  '  the currently displayed in the UI of the pagination control
  Public Property PageIndex() As Integer 
  Get
    Return _PageIndex
  End Get
  Set (Value As Integer)
    _PageIndex = Value
  End Set  
  End Property
  Private _PageIndex As Integer
  
  '  The DisplayLastPage property is used to indicate
  '  if the last page is being displayed
  Public Property DisplayLastPage() As Boolean 
  Get
    Return _DisplayLastPage
  End Get
  Set (Value as Boolean)
    _DisplayLastPage = Value
  End Set  
  End Property
  Private _DisplayLastPage As Boolean
 
#End Region
        
#Region "Helper Functions"

  Public Overrides Overloads Function ModifyRedirectUrl (url As String, arg As String, ByVal bEncrypt As Boolean) As String
    return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  ''' <summary>
  ''' Failures in GetRecord are ignored. An error is raised only when the URL contains a '{'
  ''' placeholder that needs a record.
  ''' </summary>
  Overloads Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
    Dim rec As ProductsRecord  = Nothing
    Try
      rec = GetRecord()
    Catch ex As Exception
    End Try
    
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
    End If
    
    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

    ''' <summary>
    ''' Prefers the bound DataSource and reads from the table only when none is set. It returns
    ''' Nothing when there is neither a DataSource nor a RecordUniqueId.
    ''' </summary>
    Public Overridable Function GetRecord() As ProductsRecord
    
      If Not Me.DataSource Is Nothing Then
        Return Me.DataSource
      End If
      
      If Not Me.RecordUniqueId Is Nothing Then
          Return BaseProductsTable.GetRecord(Me.RecordUniqueId, True)          
      End If
      
      Return Nothing
    
    End Function
 

#End Region

  
End Class

End Namespace
