#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.AddOrders

#Region "Section 1: Do not modify this section."

Public Class BaseOrder_DetailsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Section 2: You may modify the code in this section."

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' Setup the filter and search events.
            
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Page.LoadFocusScripts(Me)            
            ' If the user cancels the browser confirm, no postback happens and the click handler
            ' never runs.
            Me.Order_DetailsRowDeleteButton.Attributes.Add("onClick", "return (confirm('" + Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") + "'));")
    ' Handlers added with AddHandler are not kept across postbacks, so they are attached again on
    ' every Load.
    AddHandler Order_DetailsRowDeleteButton.Click, AddressOf Order_DetailsRowDeleteButton_Click
     AddHandler ProductID.SelectedIndexChanged, AddressOf ProductID_SelectedIndexChanged
     AddHandler Discount.TextChanged, AddressOf Discount_TextChanged
     AddHandler Quantity.TextChanged, AddressOf Quantity_TextChanged
     AddHandler UnitPrice.TextChanged, AddressOf UnitPrice_TextChanged
        End Sub

        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = Order_DetailsTable.GetRecord(Me.RecordUniqueId, True)
                Exit Sub
            End If
            
            Me.DataSource = New Order_DetailsRecord()
            
        End Sub

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to values from database.
            ' The Bind<ColumnName> methods are automatically generated to bind data to specific
            ' user interface control. These methods call Set<ColumnName>Bound and
            ' Set<ColumnName>Initialized methods.
            ' If you want to setup the user interface controls or initialize the code before
            ' or after the controls are bound, modify the Set<ColumnName>Bound or
            ' Set<ColumnName>Initialized methods, respectively.
            ' These methods take a String parameter Style on web user controls, which
            ' can be used to specify if this control has to be data bound or setup.
            
            MyBase.DataBind()

            ' With no DataSource the controls keep whatever state they already have.
            If Me.DataSource Is Nothing Then Exit Sub
            ' Call the Set methods for each controls on the panel

            Me.SetDiscount()
            Me.SetProductID()
            Me.SetQuantity()
            Me.SetUnitPrice()
            ' This must run after SetDiscount, SetQuantity and SetUnitPrice, because the formula
            ' reads their Text values. Run earlier, it would total the previous values.
            Me.SetExtendedPrice()
            ' IsNewRecord starts as True and becomes False only for a record that exists in the
            ' database. Delete and the delete button rely on this flag.
            Me.IsNewRecord = True
            
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' The ID is stored in ViewState so that LoadData and Delete can find the record on
                ' the next postback.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
                    
            Dim shouldResetControl As Boolean = False
    
        End Sub

        Public Overridable Sub SetDiscount()
            ' Called from BaseOrder_DetailsTableControlRow.DataBind to perform databinding for the UI control Discount.
            Discount.AutoPostBack = True


            
            ' Values from PreviousUIData take priority over the record, and the record takes
            ' priority over the column default. The same order applies in every Set method.
            If Me.PreviousUIData.ContainsKey(Discount.ID) Then
                Discount.Text = Me.PreviousUIData(Discount.ID).ToString()
                Exit Sub
            End If

            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DiscountSpecified Then
                
                ' With the P0 format, a stored 0.05 displays as 5 percent with no decimal places.
                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Discount, "P0")
                Discount.Text = formattedValue
                Exit Sub
            End If
            
            Discount.Text = Order_DetailsTable.Discount.Format(Order_DetailsTable.Discount.DefaultValue, "P0")
        End Sub

        Public Overridable Sub SetProductID()
            ' Called from BaseOrder_DetailsTableControlRow.DataBind to perform databinding for the UI control ProductID.
            ProductID.AutoPostBack = True


            If Me.PreviousUIData.ContainsKey(ProductID.ID) Then
                ' A stored Nothing means the list is filled with no selection, not with the column
                ' default.
                If Me.PreviousUIData(ProductID.ID) Is Nothing Then
                  PopulateProductIDDropDownList(Nothing, 100)
                  Exit Sub
                End If
                PopulateProductIDDropDownList(Me.PreviousUIData(ProductID.ID).ToString(), 100)
                Exit Sub
            End If
            

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ProductIDSpecified Then
                
                
                PopulateProductIDDropDownList(Me.DataSource.ProductID.ToString(), 100)
                Exit Sub
            End If
            
            
            ' A created record with no ProductID shows no selection. Only a new record gets the
            ' column default.
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                PopulateProductIDDropDownList(Nothing, 100)
                Exit Sub
            End If

            
            
            PopulateProductIDDropDownList(Order_DetailsTable.ProductID.DefaultValue, 100)
            
        End Sub

        Public Overridable Sub SetQuantity()
            ' Called from BaseOrder_DetailsTableControlRow.DataBind to perform databinding for the UI control Quantity.
            Quantity.AutoPostBack = True


            
            If Me.PreviousUIData.ContainsKey(Quantity.ID) Then
                Quantity.Text = Me.PreviousUIData(Quantity.ID).ToString()
                Exit Sub
            End If

            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.QuantitySpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Quantity, "G")
                Quantity.Text = formattedValue
                Exit Sub
            End If
            
            Quantity.Text = Order_DetailsTable.Quantity.Format(Order_DetailsTable.Quantity.DefaultValue, "G")
        End Sub

        Public Overridable Sub SetUnitPrice()
            ' Called from BaseOrder_DetailsTableControlRow.DataBind to perform databinding for the UI control UnitPrice.
            UnitPrice.AutoPostBack = True


            
            If Me.PreviousUIData.ContainsKey(UnitPrice.ID) Then
                UnitPrice.Text = Me.PreviousUIData(UnitPrice.ID).ToString()
                Exit Sub
            End If

            Dim formattedValue As String
            ' A saved line keeps its stored unit price. Only a line that has not yet been created
            ' takes its price from the formula on the selected product.
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                formattedValue = Me.DataSource.Format(Order_DetailsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                UnitPrice.Text = formattedValue
                Exit Sub
            End If
            
            ' The "--PLEASE_SELECT--" string must match the placeholder value added in
            ' PopulateProductIDDropDownList. If it changes in only one place, the placeholder
            ' would be passed to PARSEDECIMAL instead of yielding 0.
            UnitPrice.Text = Me.EvaluateFormula("IF(Order_DetailsTableControlRow.ProductID.SelectedValue = ""--PLEASE_SELECT--"",0, GETCOLUMNVALUE(""Products"", PARSEDECIMAL(Order_DetailsTableControlRow.ProductID.SelectedValue), ""UnitPrice""))", Me.DataSource, "$#,##0.00;($#,##0.00)")
        End Sub

        Public Overridable Sub SetExtendedPrice()
            ' Called from BaseOrder_DetailsTableControlRow.DataBind to perform databinding for the UI control ExtendedPrice.
            ExtendedPrice.Text = Me.EvaluateFormula("FORMAT(PARSEDECIMAL(Order_DetailsTableControlRow.UnitPrice.Text) *PARSEDECIMAL(Order_DetailsTableControlRow.Quantity.Text) *(1 - PARSEDECIMAL(Order_DetailsTableControlRow.Discount.Text)), ""c"")")
        End Sub

        ''' <summary>
        ''' The result is "" when the formula evaluates to Nothing. The format is applied only when
        ''' one is given. With no record passed in, the row's own DataSource is used.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As New FormulaEvaluator()
            If dataSourceForEvaluate Is Nothing Then
               evaluator.DataSource = Me.DataSource
            Else
               evaluator.DataSource = dataSourceForEvaluate
            End If
            evaluator.CallingControl = Me

            Dim value = evaluator.Evaluate(formula)
            If value Is Nothing Then
               Return ""
            ElseIf format IsNot Nothing Then
               Return BaseFormulaUtils.Format(value, format)
            Else
               Return value.ToString()
            End If
        End Function

        Public Overridable Sub RegisterPostback()
            ' Register controls used to update other controls.
            
        End Sub

        Public Overridable Sub SaveData()
            ' Save data into database.
            Me.LoadData()
            
            ' The parent order is searched for anywhere on the page. If it exists but is unloaded,
            ' it is loaded first. With no parent order the save is refused, because the line needs
            ' its OrderID.
            Dim Parent_OrdersRecordControl As OrdersRecordControl = CType(Me.Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)
            If Not IsNothing(Parent_OrdersRecordControl) AndAlso IsNothing(Parent_OrdersRecordControl.DataSource) Then Parent_OrdersRecordControl.LoadData()
            If (IsNothing(Parent_OrdersRecordControl) OrElse IsNothing(Parent_OrdersRecordControl.DataSource)) Then
               Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If
            Me.DataSource.OrderID = Parent_OrdersRecordControl.DataSource.OrderID

            ' Validate runs before GetUIData, so an override sees the stored values, not those
            ' typed on the form.
            Me.Validate()

            Me.GetUIData()
            
            ' The database is written only when some field changed. Both this row and its table
            ' are then flagged to rebind in PreRender.
            If Me.DataSource.IsAnyValueChanged Then
                
                Me.DataSource.Save()
                Dim parentctl As Order_DetailsTableControl = CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                parentctl.DataChanged = True
                parentctl.ResetData = True
            End If
  
            ' The row always rebinds after a save, even when nothing was written.
            Me.DataChanged = True
            Me.ResetData = True
            
        End Sub

        Public Overridable Sub GetUIData()
            ' Retrieve data from form.

            Me.GetDiscount()
            Me.GetProductID()
            Me.GetQuantity()
            Me.GetUnitPrice()
        End Sub

        Public Overridable Sub GetDiscount()
            ' Retrieve data from user interface and save the data to the Discount field
            Me.DataSource.Parse(Discount.Text, Order_DetailsTable.Discount)

        End Sub

        Public Overridable Sub GetProductID()
            ' Retrieve data from user interface and save the data to the ProductID field
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ProductID), Order_DetailsTable.ProductID)

        End Sub

        Public Overridable Sub GetQuantity()
            ' Retrieve data from user interface and save the data to the Quantity field
            Me.DataSource.Parse(Quantity.Text, Order_DetailsTable.Quantity)

        End Sub

        Public Overridable Sub GetUnitPrice()
            ' Retrieve data from user interface and save the data to the UnitPrice field
            Me.DataSource.Parse(UnitPrice.Text, Order_DetailsTable.UnitPrice)

        End Sub

        Public Overridable Function CreateWhereClause() As WhereClause
            Return Nothing
        End Function

        Public Overridable Sub Validate()
            ' Add custom validation code here.
            
        End Sub

        ''' <summary>
        ''' A new record has nothing in the database, so it is skipped. Otherwise RecordUniqueId
        ''' must hold the XML key set in DataBind.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Delete data from the database.
            If Me.IsNewRecord Then Exit Sub

            Dim pkValue As KeyValue = KeyValue.XmlToKey( Me.RecordUniqueId)
            Order_DetailsTable.DeleteRecord(pkValue)
            
            Dim parentctl As Order_DetailsTableControl = CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
            parentctl.DataChanged = True
            parentctl.ResetData = True
        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' During the PreRender event, there are two possibilities.
            ' If the page was posted back an one or more event handlers
            ' have set the DataChanged or ResetData properties to true,
            ' the DataBind method on this control will be called. Alternately,
            ' if the control has not been bound by now, bind it with any
            ' cached data.
            Try
                DbUtils.StartTransaction
                
                Me.RegisterPostback()
                
                ' Rebinding is skipped when an error is on the page, so the user's entries stay on
                ' screen. The rebind runs inside a transaction because LoadData, the drop-down
                ' queries and the formulas all read the database.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                
                    ' Re-load the data in the drop-down filters, etc.
                    Me.LoadData()
                    
                    'Refresh the data in the droplists, lookups, datagrid (in case of TWO and MULT subtypes-refresh tables datagrid), and  component tables.
                    Me.DataBind()
                End If
                
            Catch ex As Exception
                ' Errors are shown as a browser alert, and the transaction is still ended in
                ' Finally.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
               
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            ' A blank or missing entry leaves the defaults in place: True for IsNewRecord and
            ' Nothing for CheckSum.
            If Not (isNewRecordValue Is Nothing OrElse isNewRecordValue.Trim = "") Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
    
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If Not (myCheckSum Is Nothing OrElse myCheckSum.Trim = "") Then
                Me.CheckSum = myCheckSum
            End If
    
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' IsNewRecord is stored as "True" or "False" so that Boolean.Parse in LoadViewState
            ' can read it back.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
    
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Function CreateWhereClause_ProductIDDropDownList() As WhereClause
        Dim wc As WhereClause = New WhereClause()
            ' Add additional where clauses to restrict items in the DropDownList.

            Return wc
        End Function

        Protected Overridable Sub PopulateProductIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Setup the WHERE clause and perform other custom modification for this populating drop-down list.
            ProductID.Items.Clear()
            ' The placeholder is always the first item. ProductID_SelectedIndexChanged treats a
            ' list with only this item as not yet populated.
            ProductID.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            ' Create the where clause
            Dim wc As WhereClause = CreateWhereClause_ProductIDDropDownList()
            
                
            ' Create the OrderBy clause to order the items
            Dim orderByClause As OrderBy = New OrderBy(False, True)
            orderByClause.Add(ProductsTable.ProductName, OrderByItem.OrderDir.Asc)
            
            ' Get the table records
            Dim items() As ProductsRecord = Nothing

            ' When the where clause does not run its query, the list holds only the placeholder
            ' and any selected value appended below.
            If wc.RunQuery Then

               Dim foundItemCount As Integer = 0
               Dim nextCount As Integer = 0

               ' Keep querying the database until
               '    1. We've found as many items as we want to display in the drop-down list
               '    OR
               '    2. We've run out of items that match the where clause
               Do

                  ' nextCount is a page index and maxItems is the page size. The loop stops when a
                  ' page comes back short, which means the table is exhausted, or when maxItems
                  ' items have been added. Duplicates are skipped and not counted, so more pages
                  ' can be fetched than maxItems alone suggests.
                  items = ProductsTable.GetRecords(wc, orderByClause, nextCount, maxItems)
                  ' Populate the drop-down list
                  For Each itemValue As ProductsRecord In items
                     Dim value As String = Nothing
            Dim text As String = Nothing
                     ' Products without an ID are left out of the list.
                     If (itemValue.ProductIDSpecified) Then
                        value = itemValue.ProductID.ToString()
                        text = itemValue.Format(ProductsTable.ProductName)
                        If (text Is Nothing OrElse text.Trim() = "") Then text = value
                        
                        ' Create the item and add to the list
                        Dim newItem As New ListItem(text, value)
                        ' Make sure that the value is not already in the list
                        If foundItemCount < maxItems AndAlso Not ProductID.Items.Contains(newItem) Then
                           ProductID.Items.Add(newItem)
                           foundItemCount += 1
                        End If
                     End If

                  Next
                  nextCount += 1

               Loop While items.Length = maxItems AndAlso foundItemCount < maxItems
            End If

            ' If the selected value was provided, then...
            If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" _
                AndAlso Not MiscUtils.SetSelectedValue(ProductID, selectedValue) _
                AndAlso Not MiscUtils.SetSelectedDisplayText(ProductID, selectedValue) Then

               ' Make sure that it is in the list, if it is in the database

               Dim filter As New CompoundFilter()
               ' A selected product that is not among the first maxItems loaded is looked up by ID
               ' and appended. This keeps a saved choice visible past the first page. If the
               ' lookup fails, the exception is swallowed and the list is left with no selection.
               Dim filterWhereClause As New WhereClause()
                  filter.AddFilter(New ColumnValueFilter(ProductsTable.ProductID, selectedValue))
                  filterWhereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
                  
               ' Determine if the item is in the database
               Try
                  items = ProductsTable.GetRecords(filterWhereClause, New OrderBy(False, False), 0, 1)

                  ' If the item is in the database, add it to the list
                  If Not items Is Nothing AndAlso items.Length = 1 Then

                     ' The display text falls back to the raw ID when formatting yields nothing.
                     Dim value As String = Order_DetailsTable.ProductID.Format(selectedValue)

                     If (value Is Nothing OrElse value.Trim() = "") Then  value = selectedValue
                  
                     Dim item As New ListItem(value, selectedValue)
                     item.Selected = True
                     ProductID.Items.Add(item)

                  End If
               Catch
               End Try

            End If

        End Sub

        Public Overridable Sub Order_DetailsRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
            Try
                DbUtils.StartTransaction
                ' Any code placed here will be inside a transaction.
            if not page.IsPageRefresh then
        
                Dim parentCtl As Order_DetailsTableControl = _
                    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                If Not IsNothing(parentCtl) Then

                     ' An unsaved row has no record, so it is only hidden. A saved row's ID is
                     ' queued with the parent table. This handler itself deletes nothing from the
                     ' database.
                     If Not Me.IsNewRecord Then    
                        parentCtl.AddToDeletedRecordIds(CType(CObj(Me), Order_DetailsTableControlRow)) 
                     End If

                     Me.Visible = False
                  End If
            End if
            
            Page.CommitTransaction( sender)
            
            Catch ex As Exception 
                ' Upon error, rollback the transaction
                Page.RollBackTransaction( sender)
                Page.ErrorOnPage = True    
    
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Protected Overridable Sub ProductID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            
        ' Lazy Load: get the selected value of ProductID and populate 
        ' the control with only this value and its corresponding display text.
        ' The remaining values will be added to the control in a 
        ' non-postback call to DataBind() using a deferred query.
        If ProductID.Items.Count > 1 Then
            ' Only populate the list control if it has not been populated. 
            Dim value As String = MiscUtils.GetValueSelectedPageRequest(ProductID)

            ' A posted value that is missing from the list is fetched by ID and appended as the
            ' selected item. This means a value from beyond the first page of items is not lost.
            If Not value Is Nothing AndAlso value.Trim <> "" _
             AndAlso Not MiscUtils.SetSelectedValue(ProductID, value) _
             AndAlso Not MiscUtils.SetSelectedDisplayText(ProductID, value) Then

                ' The value should always be in the list, if it is in the database

                ' Determine if the item is in the database                
                Dim filter As New CompoundFilter()
                Dim filterWhereClause As New WhereClause()
                filter.AddFilter(New ColumnValueFilter(ProductsTable.ProductID, value))
                filterWhereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)

                Try
                    Dim items As ProductsRecord() = ProductsTable.GetRecords(filterWhereClause, New OrderBy(False, False), 0, 1)
                    
                    ' if the item is in the database, add it to the list
                    If Not items Is Nothing AndAlso items.Length = 1 Then
                        Dim text As String = Order_DetailsTable.ProductID.Format(value)
                        If text Is Nothing OrElse text.Trim = "" Then
                            text = value
                        End If
                        Dim item As New ListItem(text, value)
                        item.Selected = True
                        ProductID.Items.Add(item)
                    End If
                    
                Catch ' Trap Potential ArgumentOutOfRange exception 
                End Try
            End If
        End If
    
        ' Lastly perform any calculations and update the data source
        Try
            DbUtils.StartTransaction
            Me.DataSource = Me.GetRecord()
            
            ' On a saved line SetUnitPrice shows the stored price. Picking another product
            ' therefore refreshes the price only on unsaved lines, or when PreviousUIData holds a
            ' UnitPrice entry.
            Me.SetUnitPrice()
            Me.SetExtendedPrice()
                        Dim parentControl As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
             ' Reload the calculated fields since the dependencies might have changed in the sved grid control
            parentControl.LoadData()
            parentControl.SetFormulaControls()

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
        Finally
            DbUtils.EndTransaction
        End Try
        End Sub

        Protected Overridable Sub Discount_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
            ' Lastly perform any calculations and update the data source
            Try
                DbUtils.StartTransaction
                Me.DataSource = Me.GetRecord()
                
                Me.SetExtendedPrice()
                            Dim parentControl As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                 ' Reload the calculated fields since the dependencies might have changed in the sved grid control
                parentControl.LoadData()
                parentControl.SetFormulaControls()

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                ' Any failure rolls back silently. The row keeps the ExtendedPrice already set, if
                ' any.
                Me.Page.RollBackTransaction(sender)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Protected Overridable Sub Quantity_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
            ' Lastly perform any calculations and update the data source
            Try
                DbUtils.StartTransaction
                Me.DataSource = Me.GetRecord()
                
                Me.SetExtendedPrice()
                            Dim parentControl As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                 ' Reload the calculated fields since the dependencies might have changed in the sved grid control
                parentControl.LoadData()
                parentControl.SetFormulaControls()

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Protected Overridable Sub UnitPrice_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
            ' Lastly perform any calculations and update the data source
            Try
                DbUtils.StartTransaction
                Me.DataSource = Me.GetRecord()
                
                Me.SetExtendedPrice()
                            Dim parentControl As Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
                 ' Reload the calculated fields since the dependencies might have changed in the sved grid control
                parentControl.LoadData()
                parentControl.SetFormulaControls()

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Public Overridable Property PreviousUIData() As Hashtable
            
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
            
        End Property
        
        ''' <summary>
        ''' Values from the form, keyed by control ID, that the Set methods show in preference to
        ''' the record.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()

        Public Overridable Property IsNewRecord() As Boolean
            
            Get
                Return _IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                _IsNewRecord = value
            End Set
            
        End Property
        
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

        ''' <summary>
        ''' Kept in ViewState so it survives postbacks. DataSource is a plain field and is empty at
        ''' the start of each request, which is why LoadData and GetRecord re-read it.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseOrder_DetailsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseOrder_DetailsTableControlRow_Rec") = value
            End Set
        End Property

        Public Property DataSource() As Order_DetailsRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As Order_DetailsRecord)
                Me._DataSource = value
            End Set
        End Property

        Private _DataSource As Order_DetailsRecord
    
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
            
        End Property
        
        Private _checkSum As String

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _DisplayLastPage As Boolean

        ''' <summary>
        ''' The control is searched for on every access, not cached.
        ''' </summary>
        Public ReadOnly Property Discount() As TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Discount"), TextBox)
            End Get
        End Property

        Public ReadOnly Property Order_DetailsRecordRowSelection() As CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Order_DetailsRecordRowSelection"), CheckBox)
            End Get
        End Property

        Public ReadOnly Property Order_DetailsRowDeleteButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Order_DetailsRowDeleteButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property ProductID() As DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ProductID"), DropDownList)
            End Get
        End Property

        Public ReadOnly Property Quantity() As TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Quantity"), TextBox)
            End Get
        End Property

        Public ReadOnly Property UnitPrice() As TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UnitPrice"), TextBox)
            End Get
        End Property

        Public ReadOnly Property ExtendedPrice() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ExtendedPrice"), Literal)
            End Get
        End Property

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As Order_DetailsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            ' A failed record read is ignored unless the URL holds a "{" placeholder that needs
            ' record values.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' This returns the record held in this request if there is one, and otherwise re-reads it
        ''' by RecordUniqueId. The result is Nothing for a row that was never saved.
        ''' </summary>
        Public Overridable Function GetRecord() As Order_DetailsRecord
        
            If Me.DataSource IsNot Nothing Then
               Return Me.DataSource
            End If

            If Me.RecordUniqueId IsNot Nothing Then
               Return Order_DetailsTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return Nothing
        End Function

        Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property

#End Region

  
End Class

#End Region

End Namespace
