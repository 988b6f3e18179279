' Drives one editable row of an order-details grid, showing a product drop-down, quantity, unit
' price and discount boxes and a computed extended price for one Order_DetailsRecord. LoadData
' fetches the record by the key held in ViewState or starts a blank one, and DataBind fills the
' controls. Each Set method takes a value from PreviousUIData first, then from the record, then
' from the column default. SaveData reloads the record, copies OrderID from the page's
' OrdersRecordControl, validates, parses the controls back and saves, then flags this row and the
' parent Order_DetailsTableControl so PreRender reloads and rebinds. Text edits post back at once
' to recompute the extended price and the parent table's formulas, while the delete button only
' hides the row and hands its key to the parent table.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.EditOrders

#Region "Section 1: Do not modify this section."
    
''' <summary>
''' Several casts below, such as the one in the delete handler, expect the running instance to be
''' the derived Order_DetailsTableControlRow, so this class is used through that subclass rather
''' than on its own.
''' </summary>
Public Class BaseOrder_DetailsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Empty hook bound to Init through Handles; a subclass overrides it to add setup before
        ''' Load.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' To customize, override this method in Order_DetailsTableControlRow.
        End Sub

        ''' <summary>
        ''' Handlers are attached on every Load, because AddHandler wiring is not kept between
        ''' requests and a postback event needs them in place before it is raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The page is given this row so it can emit its focus scripts for the row's controls.
            Me.Page.LoadFocusScripts(Me)
    
            ' Show confirmation message on Click
            Me.Order_DetailsRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
            ' Setup the button and input events.
            
            AddHandler Me.Order_DetailsRowDeleteButton.Click, AddressOf Order_DetailsRowDeleteButton_Click
            ' The drop-down event fires when the selection changed on postback, and the handler
            ' re-selects or looks up the posted product.
            AddHandler Me.ProductID.SelectedIndexChanged, AddressOf ProductID_SelectedIndexChanged
            ' The three text-box handlers fire right away because SetQuantity, SetUnitPrice and
            ' SetDiscount turn on AutoPostBack.
            AddHandler Me.Quantity.TextChanged, AddressOf Quantity_TextChanged
            AddHandler Me.UnitPrice.TextChanged, AddressOf UnitPrice_TextChanged
            AddHandler Me.Discount.TextChanged, AddressOf Discount_TextChanged
        End Sub

        ''' <summary>
        ''' If RecordUniqueId holds a key, the stored record is read; otherwise DataSource becomes a
        ''' new unsaved record, so afterwards DataSource is never Nothing.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into the DataSource.
        
            ' Read data from database. Returns an object of data source business class.

            If (Not Me.RecordUniqueId Is Nothing AndAlso Not Me.RecordUniqueId.Trim = "" ) Then 
              ' RecordUniqueId is the XML key string written by DataBind, so this reads back the
              ' same row that was last bound.
              Me.DataSource = BaseOrder_DetailsTable.GetRecord(Me.RecordUniqueId, True)

              ' Returning here keeps the fetched record from being replaced by the blank one
              ' below.
              Return
            End If
    
            ' Create an instance of the business class.
            Me.DataSource = New ValraNix.Business.Order_DetailsRecord()
    
        End Sub

        ''' <summary>
        ''' Binds controls from DataSource and then works out from it whether the row is new.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface control to the values from the DataSource. Make multiples calls to the
            '   other SetXXX methods to set the individual input controls. Controls which display
            '   multiple data values, such as lists, are bound in the SetXXX methods.
            
            MyBase.DataBind()
            
            ' With no data source the controls keep their state, and IsNewRecord and
            ' RecordUniqueId are left untouched.
            If DataSource Is Nothing Then
                Return
            End If

            Me.SetProductID()
            Me.SetQuantity()
            Me.SetUnitPrice()
            Me.SetDiscount()
            ' Must come after the three text boxes are set, because the extended-price formula
            ' reads their Text rather than the record's fields.
            Me.SetExtendedPrice()

            ' Determine whether the record is a new record or an existing record.
            Me.IsNewRecord = True
            
            ' IsCreated marks a record that already exists in the database; only then is there a
            ' key to store for later LoadData, GetRecord and Delete calls.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' The key goes to ViewState as XML, and Delete turns it back with
                ' KeyValue.XmlToKey.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            
            End If
            
            Dim bDataBinding As Boolean = False
        End Sub

        ''' <summary>
        ''' Picks which ProductID to preselect, in order: value kept in PreviousUIData, value on the
        ''' record, nothing for a stored record with a null product, else the column default for a
        ''' new record.
        ''' </summary>
        Public Overridable Sub SetProductID()
            ' The ProductID DropDownList control is populated by PopulateProductIDDropDownList,
            ' which reads at most 100 items.
            ' Since the ProductID column in the database is nullable, this DropDownList has 
            '   been rendered with an extra item at the beginning associated 
            '   with value of "--PLEASE_SELECT--", which represents the null value.
            
            ' If the ProductID has a valid value, and we didn't retrieve it from the Session, then use it.
            
            If Me.PreviousUIData.ContainsKey(Me.ProductID.ID) Then
                ' If the previous UI data already contains the value for the ProductID,
                '   do not read new data from database.
                ' Populate the DropDownList with previously entered data by the user.
                If Me.PreviousUIData(Me.ProductID.ID) Is Nothing Then
                    ' Passing Nothing leaves the "--PLEASE_SELECT--" item, added first by
                    ' PopulateProductIDDropDownList, as the selection.
                    Me.PopulateProductIDDropDownList(Nothing, 100)
                Else
                    Me.PopulateProductIDDropDownList(Me.PreviousUIData(Me.ProductID.ID).ToString(), 100)
                End If
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.ProductIDSpecified Then
                ' The record is being retrieved from the database and the value of the
                '   column is valid.
                
                Me.PopulateProductIDDropDownList(Me.DataSource.ProductID.ToString(), 100)
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                ' The record has being retrieved from the database, and the value of 
                '   the column is null
                Me.PopulateProductIDDropDownList(Nothing, 100)
            Else
                ' Only a record not yet in the database reaches here, so a new row starts on the
                ' column's default product.
                Me.PopulateProductIDDropDownList(Order_DetailsTable.ProductID.DefaultValue, 100)
            End If
            
        End Sub

        ''' <summary>
        ''' Fills the quantity box with the same precedence as SetProductID: kept UI value, stored
        ''' value, then column default.
        ''' </summary>
        Public Overridable Sub SetQuantity()

            ' AutoPostBack makes each edit post back at once so Quantity_TextChanged can recompute
            ' the extended price.
            Me.Quantity.AutoPostBack = True
            
            
            ' If the Quantity has a valid value, and we did not retrieve it from the Session, then use it.

            If Me.PreviousUIData.ContainsKey(Me.Quantity.ID) Then
                ' Populate the TextBox with the data previously entered by the user.
                Me.Quantity.Text = Me.PreviousUIData(Me.Quantity.ID).ToString()
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.QuantitySpecified Then
                ' Read the data from database and populate the control. 

                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Quantity, "G")
                
                ' "G" is the general numeric format, so a quantity of 12 shows as "12" with no
                ' separators or decimals.
                Me.Quantity.Text = formattedValue

            Else

                ' A new record, or a stored one with no quantity, shows the column default in the
                ' same "G" format.
                Me.Quantity.Text = Order_DetailsTable.Quantity.Format(Order_DetailsTable.Quantity.DefaultValue, "G")

            End If
        End Sub

        ''' <summary>
        ''' Same precedence as SetQuantity; the price uses a two-part currency pattern so stored and
        ''' default values look alike.
        ''' </summary>
        Public Overridable Sub SetUnitPrice()

            ' AutoPostBack drives UnitPrice_TextChanged, which refreshes the extended price and
            ' the parent table's formulas.
            Me.UnitPrice.AutoPostBack = True
            
            
            ' If the UnitPrice has a valid value, and we did not retrieve it from the Session, then use it.

            If Me.PreviousUIData.ContainsKey(Me.UnitPrice.ID) Then
                ' Populate the TextBox with the data previously entered by the user.
                Me.UnitPrice.Text = Me.PreviousUIData(Me.UnitPrice.ID).ToString()
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
                ' Read the data from database and populate the control. 

                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                
                ' As a .NET custom numeric format, "$#,##0.00;($#,##0.00)" shows 1234.5 as
                ' "$1,234.50" and -12 as "($12.00)".
                Me.UnitPrice.Text = formattedValue

            Else

                ' The default price goes through the same pattern, so a default of 0 shows as
                ' "$0.00".
                Me.UnitPrice.Text = Order_DetailsTable.UnitPrice.Format(Order_DetailsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")

            End If
        End Sub

        ''' <summary>
        ''' Same precedence again; the discount is kept as a fraction and shown as a whole percent.
        ''' </summary>
        Public Overridable Sub SetDiscount()

            ' AutoPostBack drives Discount_TextChanged so the extended price follows each discount
            ' edit.
            Me.Discount.AutoPostBack = True
            
            
            ' If the Discount has a valid value, and we did not retrieve it from the Session, then use it.

            If Me.PreviousUIData.ContainsKey(Me.Discount.ID) Then
                ' Populate the TextBox with the data previously entered by the user.
                Me.Discount.Text = Me.PreviousUIData(Me.Discount.ID).ToString()
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.DiscountSpecified Then
                ' Read the data from database and populate the control. 

                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Discount, "P0")
                
                ' "P0" multiplies by 100 and rounds to no decimals, so a stored 0.15 shows as a
                ' percent value of 15.
                Me.Discount.Text = formattedValue

            Else

                ' The default discount uses the same "P0" format as a stored value.
                Me.Discount.Text = Order_DetailsTable.Discount.Format(Order_DetailsTable.Discount.DefaultValue, "P0")

            End If
        End Sub

        ''' <summary>
        ''' Extended price is UnitPrice times Quantity times (1 minus Discount), read from the
        ''' boxes' current text and formatted as currency.
        ''' </summary>
        Public Overridable Sub SetExtendedPrice()

                ' For example unit price 20, quantity 3 and discount 0.1 give 20 * 3 * 0.9 = 54,
                ' shown as currency; no data source is passed, so EvaluateFormula falls back to
                ' this row's record.
                Me.ExtendedPrice.Text = EvaluateFormula("FORMAT(PARSEDECIMAL(Order_DetailsTableControlRow.UnitPrice.Text) *PARSEDECIMAL(Order_DetailsTableControlRow.Quantity.Text) *(1 - PARSEDECIMAL(Order_DetailsTableControlRow.Discount.Text)), ""c"")", Nothing, Nothing)

        End Sub
        
        ''' <summary>
        ''' Runs a formula string with FormulaEvaluator against a record (this row's DataSource
        ''' unless another is given) and returns the result as text.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As New FormulaEvaluator()
            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            ' The evaluator is told which control it runs for, here this row.
            evaluator.CallingControl = Me
            Dim result As Object = evaluator.Evaluate(formula)
            ' A formula that yields Nothing gives an empty string, so callers such as Validate can
            ' test for "" without a null check.
            If result Is Nothing Then 
                Return ""
            End If
            ' A format is applied only when one is passed; otherwise the raw result's ToString is
            ' returned.
            If Not format Is Nothing Then
                return BaseFormulaUtils.Format(result, format)
            End If
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Empty hook called from Control_PreRender before any reload; a subclass can register
        ''' postback controls here.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
    
        End Sub


        ' The SaveData method is called by the Save button event handler of the
        '   table control to save the data to the database. 
        Public Overridable Sub SaveData()
          ' Reloading first means the edits below are applied to a fresh copy of the stored
          ' record, or to a new record when the row has no key.
          Me.LoadData()
            
            Dim recCtl As OrdersRecordControl
                        
            ' The parent order control is looked up by ID anywhere on the page, not among this
            ' row's ancestors.
            recCtl = CType(Me.Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)
            ' If the order control exists but has not loaded its record yet, it is loaded here so
            ' its OrderID can be read.
            If Not IsNothing(recCtl) AndAlso IsNothing(recCtl.DataSource) Then
              recCtl.LoadData()
            End If
          
            ' A detail row cannot be saved without a parent order record, so the save stops with a
            ' localized error.
            If IsNothing(recCtl) OrElse IsNothing(recCtl.DataSource) Then
              
              Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If
            
          ' The foreign key is set before Validate and GetUIData, so it is in place whatever the
          ' user entered.
          Me.DataSource.OrderID = recCtl.DataSource.OrderID
        
    
         
            ' Validate reads the text boxes through a formula, not the record, so it can run
            ' before GetUIData, and a failure throws before anything is parsed or saved.
            Me.Validate()
            ' Parses each control's value onto DataSource; the order follows GetUIData.
            Me.GetUIData
        
            
            ' Only a record with changed values is written, and only then is the parent table told
            ' to reload its rows.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).ResetData = True
            End If
            
            ' This row is always flagged, so Control_PreRender reloads and rebinds it even when
            ' nothing was saved.
            Me.DataChanged = True
            Me.ResetData = True
        
        End Sub

        ''' <summary>
        ''' Copies every input control back onto DataSource; ExtendedPrice is computed for display
        ''' only and is not read back.
        ''' </summary>
        Public Overridable Sub GetUIData()


            Me.GetProductID()
            Me.GetQuantity()
            Me.GetUnitPrice()
            Me.GetDiscount()
        End Sub

        
        Public Overridable Sub GetProductID()
          ' The product comes from the posted request value through
          ' MiscUtils.GetValueSelectedPageRequest and is parsed with the ProductID column's rules.
          Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(Me.ProductID), Order_DetailsTable.ProductID)
    
        End Sub

        Public Overridable Sub GetQuantity()
          ' The text is parsed with the Quantity column's rules, so a value the column cannot
          ' parse fails here, inside SaveData.
          Me.DataSource.Parse(Me.Quantity.Text, Order_DetailsTable.Quantity)
    
        End Sub

        Public Overridable Sub GetUnitPrice()
          Me.DataSource.Parse(Me.UnitPrice.Text, Order_DetailsTable.UnitPrice)
    
        End Sub

        Public Overridable Sub GetDiscount()
          Me.DataSource.Parse(Me.Discount.Text, Order_DetailsTable.Discount)
    
        End Sub
        
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        

        
            Return Nothing
        End Function

        ''' <summary>
        ''' Gathers formula-based errors into one message and throws it, which stops SaveData before
        ''' any write.
        ''' </summary>
        Public Overridable Sub Validate()
            Dim errMsg As String = ""
            Dim fieldError As String = ""
        
            ' Rule: when UnitPrice times Quantity is below 50, a discount of 0.2 or more is
            ' refused; e.g. 10 * 4 = 40 with discount 0.25 gives the message, while 10 * 6 = 60
            ' passes whatever the discount.
            fieldError = Me.EvaluateFormula("IF((PARSEDECIMAL(Order_DetailsTableControlRow.UnitPrice.Text)  * PARSEDECIMAL(Order_DetailsTableControlRow.Quantity.Text)) < 50,IF((PARSEDECIMAL(Order_DetailsTableControlRow.Discount.Text))>= .2,""Discount value must be less than 20 for purchases less than $50"", """"), """")", Me.DataSource)
            ' An empty result or the text "true" both count as passing.
            If fieldError <> "" AndAlso fieldError.ToLower <> "true" Then
              errMsg += fieldError & vbcrlf
            End If
            

            If errMsg <> "" Then
                ' Each error ends with a line break, and the joined text becomes the exception
                ' message.
                Throw New Exception(errMsg)
            End If
        End Sub

        ''' <summary>
        ''' Deletes this row's stored record by its key and tells the parent table to reload.
        ''' </summary>
        Public Overridable Sub Delete()
            ' A new row has no stored record and no key, so there is nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If
            
            ' RecordUniqueId holds the XML key written by DataBind, which is turned back into a
            ' KeyValue here.
            Dim pk As KeyValue = KeyValue.XmlToKey( Me.RecordUniqueId)
            ValraNix.Business.BaseOrder_DetailsTable.DeleteRecord(pk)

            ' notify table class to refresh
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).DataChanged = True
            ' Both flags are set so the parent table reloads its rows and drops this one.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).ResetData = True
        End Sub

     
        
        ''' <summary>
        ''' On PreRender, reloads and rebinds this row inside a transaction when something asks for
        ''' fresh data.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
               
                ' The reload runs inside a database transaction, and the Finally block always ends
                ' it.
                DbUtils.StartTransaction
                ' Any postback registration from a subclass happens before the rebind.
                Me.RegisterPostback()
                ' When the page already has an error, the reload is skipped so the user's input
                ' stays on screen; otherwise a page refresh, or DataChanged or ResetData from
                ' SaveData or a delete, triggers it.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OR Me.DataChanged OR Me.ResetData) Then
                    ' Re-load the data from the database so that any relation changes 
                    '   between the currently displayed records and the related records are visible.
                    
                     Me.LoadData
                     ' DataBind runs after LoadData so the controls show the record just read,
                     ' with PreviousUIData values still taking precedence.
                     Me.DataBind
                    
                End If
                
            Catch ex As Exception
                ' Load or bind errors are not thrown on; they are shown to the user as a
                ' JavaScript alert.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Runs on both success and failure so the transaction opened above is always
                ' closed.
                DbUtils.EndTransaction
            End Try
        End Sub

        ' Load the record state from Viewstate
        ' in a preceding page instance.
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            ' The base state is restored first, since it is what fills ViewState before the reads
            ' below.
            MyBase.LoadViewState(savedState)
            
            Dim str As String
            str = CType(Me.ViewState("IsNewRecord"), String)
            If Not str Is Nothing AndAlso Not str.Trim = "" Then
                ' The stored text comes from Boolean.ToString in SaveViewState ("True" or
                ' "False"), which Boolean.Parse reads back; a missing or blank entry keeps the
                ' default True.
                Me.IsNewRecord = Boolean.Parse(str)
            End If
            
            str = CType(Me.ViewState("CheckSum"), String)
            If Not str Is Nothing AndAlso Not str.Trim = "" Then
                ' CheckSum is restored only when a non-blank value was saved.
                Me.CheckSum = str
            End If
            
        End Sub

        ' Save the record state to ViewState in case the page is posted back.
        Protected Overrides Function SaveViewState() As Object
            ' Both entries are written before the base call, so they are part of the state it
            ' returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()
            
        End Function
        
        ' Generate the event handling functions for button, and links.
        
        ' event handler for DropDownList
        
        Public Overridable Function CreateWhereClause_ProductIDDropDownList() As BaseClasses.Data.WhereClause
        
        
            ' An empty WhereClause applies no filter, so the product list is limited only by the
            ' item cap; a subclass can override this to narrow it.
            Dim wc As WhereClause = New WhereClause()
        
            Return wc
        End Function
        
          
        ''' <summary>
        ''' Rebuilds the product list from scratch: placeholder first, then up to maxItems products
        ''' by name, then makes sure selectedValue is selected if it names a real product.
        ''' </summary>
        Protected Overridable Sub PopulateProductIDDropDownList(ByVal selectedValue As String, _
            ByVal maxItems As Integer)
        
    
            ' Clearing first keeps repeated binds on postback from stacking items.
            Me.ProductID.Items.Clear()
            ' The placeholder always sits at index 0, which is why ProductID_SelectedIndexChanged
            ' checks for more than one item.
            Me.ProductID.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            
            ' To customize, override this method or the CreateWhereClause_ProductIDDropDownList method in Order_DetailsTableControlRow.
            
            Dim wc As WhereClause
            
            
            ' Setup the WHERE clause and perform the query.
            wc = CreateWhereClause_ProductIDDropDownList()
            
            ' Retrieve the records and set the table control row data source.
            Dim orderBy as OrderBy = new OrderBy(false, true)
            
            ' Products are listed by name in ascending order.
            orderBy.Add(ValraNix.Business.ProductsTable.ProductName, OrderByItem.OrderDir.Asc)
            
            Dim recList() As ValraNix.Business.ProductsRecord = Nothing
            
            ' If the where clause says not to run the query, the list keeps only the placeholder.
            If wc.RunQuery Then
                Dim itemCount As Integer = 0
                Dim pageNum as Integer = 0
                Do
                    ' Pages of maxItems records are read in turn, starting at page 0.
                    recList = ValraNix.Business.ProductsTable.GetRecords(wc, orderBy, pageNum, maxItems)
                    For Each rec As ValraNix.Business.ProductsRecord In recList
                        Dim val As String = Nothing
                        Dim label As String = Nothing
                        
                        
                        ' Products with no ProductID are skipped, since they have no value to post
                        ' back.
                        If rec.ProductIDSpecified Then
                          val = rec.ProductID.ToString()
                            
                          
                          label = rec.Format(ProductsTable.ProductName)
                            
                          ' A blank product name falls back to the ID, so no item shows empty
                          ' text.
                          If (label Is Nothing OrElse label.Trim = "")  Then
                              label = val
                          End If
                            
                          Dim item As ListItem = New ListItem(label, val)
                          ' ListItemCollection.Contains compares both text and value, so an exact
                          ' duplicate is skipped and does not use up a slot under the cap.
                          If itemCount < maxItems AndAlso Not ProductID.Items.Contains(item) Then
                            ProductID.Items.Add(item)
                            itemCount = itemCount + 1
                          End If
                        End If
                    Next
                    ' Paging stops when a page comes back short (last page) or the cap is reached;
                    ' e.g. with a cap of 100 and 250 products, the first page fills all 100 slots
                    ' and the loop ends.
                    pageNum = pageNum + 1
                Loop While recList.Length = maxItems AndAlso itemCount < maxItems
            End If
            
            ' Set the selected value
            ' Check to see if selectedValue exists in the dropdown.
            If Not selectedValue Is Nothing AndAlso Not selectedValue.Trim = "" Then
                ' The value is matched first against item values, then against display text; only
                ' when both fail is the database checked.
                If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ProductID, selectedValue) AndAlso _
                   Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.ProductID, selectedValue) Then
        
                    ' The selected record was not in the data table.
                    ' Check if the record exists in the database.
                    
                    Dim compoundFilter As CompoundFilter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                    ' Filter: ProductID equals selectedValue, so a selection outside the first
                    ' maxItems products can still be shown.
                    Dim wcItem As WhereClause = new WhereClause()
                  
                    compoundFilter.AddFilter(New BaseClasses.Data.ColumnValueFilter(ValraNix.Business.ProductsTable.ProductID, selectedValue, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
                  
                    wcItem.AddFilter(compoundFilter, CompoundFilter.CompoundingOperators.And_Operator)
                  
                    Try
                      
                        ' At most one record is asked for; exactly one found means the product
                        ' exists.
                        Dim recItem() As ValraNix.Business.ProductsRecord = ValraNix.Business.ProductsTable.GetRecords(wcItem, New OrderBy(False, False), 0, 1)
                        If Not recItem Is Nothing AndAlso recItem.Length = 1 Then
                            ' The label comes from the ProductID column's own Format, falling back
                            ' to the raw value when blank.
                            Dim label As String = ValraNix.Business.Order_DetailsTable.ProductID.Format(selectedValue)
                            If (label Is Nothing OrElse label.Trim = "")  Then
                                label = selectedValue
                            End If
                            Dim item As ListItem = New ListItem(label, selectedValue)
                            item.Selected = True
                            ' The found product is appended after the sorted items and is the one
                            ' selected.
                            Me.ProductID.Items.Add(item)
                        End If
                        
                    Catch
                        ' Since the selected value could not be added to the list, ignore the Exception.
                    End Try
                End If
                
            End If
        End Sub
                
        ''' <summary>
        ''' Hides the row and, for a stored row, hands it to the parent table's deleted-record list;
        ''' no database delete happens here.
        ''' </summary>
        Public Overridable Sub Order_DetailsRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
                DbUtils.StartTransaction
                
                ' A refreshed page skips the work, so a resubmitted request does not queue the row
                ' twice.
                If Not Me.Page.IsPageRefresh Then
        
                    Dim parentTable As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me ,"Order_DetailsTableControl"), Order_DetailsTableControl)
                    If Not IsNothing(parentTable) Then
                        If Not Me.IsNewRecord Then
                            ' New rows are only hidden, since they have nothing stored to delete.
                            parentTable.AddToDeletedRecordIds(CType(Me, Order_DetailsTableControlRow))
                        End If
                        ' Hiding the row removes it from view at once, before any save runs.
                        Me.Visible = False
                        
                    End If
        
                End If
                
                ' The page commits, and on failure rolls back, with the clicked control as sender.
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                ' ErrorOnPage makes Control_PreRender skip its reload, so the page keeps the
                ' user's input along with the alert.
                Me.Page.ErrorOnPage = True
    
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
    
        ' event handler for DropDownList
        Protected Overridable Sub ProductID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) 
      
            ' Only runs when the list holds real products beyond the placeholder.
            If Me.ProductID.Items.Count > 1 Then
                ' The posted value is read from the request and re-selected, with the same value,
                ' text and database fallback as PopulateProductIDDropDownList.
                Dim selectedVal As String = BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(Me.ProductID)
                If Not selectedVal Is Nothing AndAlso Not selectedVal.Trim = "" Then
                    If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ProductID, selectedVal) AndAlso _
                     Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.ProductID, selectedVal) Then
            
                        ' The selected record was not in the data table.
                        ' Check if the record exists in the database.
                        
                        Dim compoundFilter As CompoundFilter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                        Dim wcItem As WhereClause = new WhereClause()
                      
                        compoundFilter.AddFilter(New BaseClasses.Data.ColumnValueFilter(ValraNix.Business.ProductsTable.ProductID, selectedVal, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
                      
                        wcItem.AddFilter(compoundFilter, CompoundFilter.CompoundingOperators.And_Operator)
                      
                        Try
                          
                            ' A single-record lookup confirms the posted product exists before it
                            ' is added and selected.
                            Dim recItem() As ValraNix.Business.ProductsRecord = ValraNix.Business.ProductsTable.GetRecords(wcItem, New OrderBy(False, False), 0, 1)
                            If Not recItem Is Nothing AndAlso recItem.Length = 1 Then
                                Dim label As String = ValraNix.Business.Order_DetailsTable.ProductID.Format(selectedVal)
                                If (label Is Nothing OrElse label.Trim = "")  Then
                                    label = selectedVal
                                End If
                                Dim item As ListItem = New ListItem(label, selectedVal)
                                item.Selected = True
                                Me.ProductID.Items.Add(item)
                            End If
                            
                        Catch
                            ' Since the selected value could not be added to the list, ignore the Exception.
                        End Try
                    End If
                End If
            End If
        
        End Sub
                    
                        
                            
        ' event handler for TextBox
        Protected Overridable Sub Quantity_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
            ' The three text handlers share one pattern: get the record, recompute the extended
            ' price from the new text, then refresh the parent table's formulas, all inside one
            ' transaction.
            Try
                DbUtils.StartTransaction()
            
                
                ' GetRecord returns the current DataSource, or refetches by key when it has not
                ' been loaded on this request.
                Me.DataSource = Me.GetRecord()
            
                
                ' The extended price is read from the boxes' text, so it follows the new quantity
                ' before anything is saved.
                Me.SetExtendedPrice()
            
        
                
                
                Dim parentTable As Order_DetailsTableControl = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                ' The parent table reloads and recomputes its formula controls, so table-level
                ' totals follow the edit.
                parentTable.LoadData()
                parentTable.SetFormulaControls()
                
                Page.CommitTransaction(sender)
                
            Catch ex As Exception
                ' On failure the transaction is rolled back and no alert is registered.
                Page.RollBackTransaction(sender)
        
                
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
                    
        ' event handler for TextBox
        Protected Overridable Sub UnitPrice_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
            Try
                DbUtils.StartTransaction()
            
                
                ' Same steps as Quantity_TextChanged, triggered by a unit-price edit.
                Me.DataSource = Me.GetRecord()
            
                
                Me.SetExtendedPrice()
            
        
                
                
                Dim parentTable As Order_DetailsTableControl = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                ' Parent totals are refreshed after the row's extended price.
                parentTable.LoadData()
                parentTable.SetFormulaControls()
                
                Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
        
                
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
                    
        ' event handler for TextBox
        Protected Overridable Sub Discount_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
            Try
                DbUtils.StartTransaction()
            
                
                ' Same steps as Quantity_TextChanged, triggered by a discount edit.
                Me.DataSource = Me.GetRecord()
            
                
                Me.SetExtendedPrice()
            
        
                
                
                Dim parentTable As Order_DetailsTableControl = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                ' Parent totals are refreshed after the row's extended price.
                parentTable.LoadData()
                parentTable.SetFormulaControls()
                
                Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
        
                
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
                  
        
        
        
                
        ''' <summary>
        ''' Maps a control ID to a value the user entered earlier; every Set method prefers these
        ''' entries over the record, so a rebind does not overwrite pending input.
        ''' </summary>
        Private  _PreviousUIData As  System.Collections.Hashtable = New  System.Collections.Hashtable() 
        Public Overridable Property PreviousUIData() As  System.Collections.Hashtable
            
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As  System.Collections.Hashtable)
                Me._PreviousUIData = value
            End Set
                        
        End Property
            
                          
        
        
        ''' <summary>
        ''' Starts True and is carried across postbacks through ViewState; DataBind sets it False
        ''' once the record exists in the database.
        ''' </summary>
        Private  _IsNewRecord As  Boolean = True
        Public Overridable Property IsNewRecord() As  Boolean
            
            Get
                Return Me._isNewRecord
            End Get
            Set(ByVal value As  Boolean)
                Me._IsNewRecord = value
            End Set
            
        End Property
                
           
           
        ''' <summary>
        ''' Set by SaveData and Delete to make Control_PreRender reload; it is not kept in
        ''' ViewState, so it lasts only for the current request.
        ''' </summary>
        Private  _DataChanged As  Boolean = False
        Public Overridable Property DataChanged() As  Boolean
            
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As  Boolean)
                Me._DataChanged = value
            End Set
            
        End Property
               
            
        ''' <summary>
        ''' Same lifetime as DataChanged; either flag alone triggers the reload in
        ''' Control_PreRender.
        ''' </summary>
        Private  _ResetData As  Boolean = False
        Public Overridable Property ResetData() As  Boolean
            
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As  Boolean)
                Me._ResetData = value
            End Set
            
        End Property
               
          
        ' Return the ID of the record displayed in this record control
        Public Property RecordUniqueId() As String
            Get
                ' Kept in ViewState so the row's record key survives postbacks; an empty or
                ' missing value means a new record.
                Return CType(Me.ViewState("BaseOrder_DetailsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseOrder_DetailsTableControlRow_Rec") = value
            End Set
        End Property
              
        ''' <summary>
        ''' Not kept in ViewState; LoadData or GetRecord rebuilds it on each request.
        ''' </summary>
        Public Property DataSource() As  ValraNix.Business.Order_DetailsRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As  ValraNix.Business.Order_DetailsRecord)
                Me._DataSource = value
            End Set
        End Property
              
        Private  _DataSource As  ValraNix.Business.Order_DetailsRecord 
            
        ''' <summary>
        ''' Carried across postbacks through ViewState by SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As  String
            
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As  String)
                Me._checkSum = value
            End Set
        End Property
            
        Private  _checkSum As  String 
            
        Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        
        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        
        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
                                               
        ' Controls

                
        Public ReadOnly Property Order_DetailsRecordRowSelection() As System.Web.UI.WebControls.CheckBox
            Get
                ' Each control property runs a recursive search under this row on every access and
                ' returns Nothing if the markup lacks that ID.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
         
        Public ReadOnly Property Order_DetailsRowDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
         
        Public ReadOnly Property ProductID() As System.Web.UI.WebControls.DropDownList
            Get
                ' The same search is repeated on each read, which happens many times in
                ' SetProductID and PopulateProductIDDropDownList.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
         
        Public ReadOnly Property Quantity() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Quantity"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
         
        Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPrice"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
         
        Public ReadOnly Property Discount() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Discount"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
         
        Public ReadOnly Property ExtendedPrice() As System.Web.UI.WebControls.Literal
            Get
                ' A Literal, so the extended price is display text only and is never posted back
                ' or parsed.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtendedPrice"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
         
          

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            ' Redirect URLs are expanded by the page, with this row given as the source of record
            ' values.
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Expands URL expressions against this row's record; a failed record lookup is ignored
        ''' unless the URL has "{" placeholders that need it.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As Order_DetailsRecord = Nothing

            Try
                  rec = Me.GetRecord()
               Catch
            End Try
    
            ' Without a record, a URL with placeholders cannot be filled, so a localized error is
            ' thrown instead of returning a half-expanded URL.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                   ' Localization.
                   Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
            
        ''' <summary>
        ''' Prefers the loaded DataSource, then reads the record by RecordUniqueId, and returns
        ''' Nothing for a new row with no key.
        ''' </summary>
        Public Overridable Function GetRecord() As ValraNix.Business.Order_DetailsRecord
            
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            
            If Not RecordUniqueId Is Nothing Then
                ' The record read here is not assigned to DataSource; callers such as the text
                ' handlers do that themselves.
                Return  ValraNix.Business.Order_DetailsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            Return Nothing
        
        End Function
        
        ''' <summary>
        ''' Shadows Page with the application page type so members like ErrorOnPage, IsPageRefresh
        ''' and GetResourceValue can be used; CType throws if the hosting page is not a
        ''' BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As    ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property
    
    End Class
    
#End Region

  
End Namespace
