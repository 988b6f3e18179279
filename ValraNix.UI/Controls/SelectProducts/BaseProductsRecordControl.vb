' Shows one product at a time from a filtered, sorted Products query, with multi-select category
' and supplier filters, a free-text search, one-record-per-page paging, and buttons that redirect
' to add, copy or edit pages or delete the shown record. Filter selections, search text, sort
' order and page index travel between requests through session and view state. Event handlers only
' adjust PageIndex, DisplayLastPage, DataChanged or ResetData. Control_PreRender then runs
' LoadData, which builds the where clause and picks the record, and DataBind, which writes it into
' the literals. A second CreateWhereClause overload and FormatSuggestions serve search
' autocompletion from session copies of the filters.
#Region "Imports statements"

#If Config = "Debug" And ShowTrace = "True" Then
#Const TRACEBUILD = "DEBUG"
#End If

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Diagnostics
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Collections.Generic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports Resources


#End Region

  
Namespace Controls.SelectProducts

#Region "Class BaseProductsRecordControl"

''' <summary>
''' The base class for the ProductsRecordControl control on the SelectProducts page.
''' Do not modify this class. Instead override any method in ProductsRecordControl.
''' </summary>

Public Class BaseProductsRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Runs before view state and posted values are applied. On the first request it seeds the
        ''' two filter list boxes, the search box and the sort order from values a previous visit
        ''' left in session. It then removes the filter, search and page-index entries, so each
        ''' stored value is used once.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Setup the filter and search events.
            
          
            AddHandler Me.CategoryIDFilter.SelectedIndexChanged, AddressOf CategoryIDFilter_SelectedIndexChanged
            ' Both filter list boxes set DataChanged when their selection changes, which makes
            ' Control_PreRender reload and rebind the record after the postback events have run.
            AddHandler Me.SupplierIDFilter.SelectedIndexChanged, AddressOf SupplierIDFilter_SelectedIndexChanged

            If Not Me.Page.IsPostBack Then
                Dim MyKeys As String() 
                Dim key As String
                Dim MyKeysList As String
                Dim CategoryIDFilterItem As ListItem
                Dim MyKeysCountOpt As String = ""
            
                ' set CategoryIDFilter's selected items based on url
                If (Me.InSession(Me.CategoryIDFilter)) Then
                ' The stored value is the comma-joined string written by SaveControlsToSession,
                ' which begins with a comma. For example, categories 2 and 5 are stored as ",2,5".
                MyKeysCountOpt = GetFromSession(Me.CategoryIDFilter)
                End If
                
                If MyKeysCountOpt <> "" Then
                MyKeysList = CType(MyKeysCountOpt, String)

                ' ",2,5" splits into "", "2" and "5". An empty piece is skipped only while nothing
                ' has been added yet, so the leading empty piece is dropped and "2" and "5" become
                ' items. PopulateCategoryIDFilter later clears and rebuilds the list with real
                ' names during DataBind.
                MyKeys = MyKeysList.Split(","c)
                Dim MyKeysindex1 As Integer = 0
                With CategoryIDFilter
                    For Each key In MyKeys
                        If MyKeysindex1 = 0 AndAlso key.ToString.Equals("") Then
                            Continue For
                        End If
                        .Items.Add(key)
                        .Items(MyKeysindex1).Selected = True
                        MyKeysindex1 += 1
                    Next key
                End With
                ' Every item just added is marked selected. This lets the list box carry the
                ' restored selection after ClearControlsFromSession removes the session entry at
                ' the end of this method.
                For Each CategoryIDFilterItem In CategoryIDFilter.Items
                    CategoryIDFilterItem.Selected = True
                Next CategoryIDFilterItem
                  End If
            End If
           
            If Not Page.IsPostBack Then
                
                 ' set the value of ProductsSearch from the PageState
                 Dim ProductsSearchString As String = ""
                ' The search text is restored only when a non-empty value was stored. An empty
                ' stored string leaves whatever text the markup gave the box.
                If (Me.InSession(ProductsSearch)) Then
                    ProductsSearchString = GetFromSession(ProductsSearch)
                End If
            
                If (ProductsSearchString <> "") Then
                    ProductsSearch.Text = CType(ProductsSearchString, String)

                End If
                
            End If
            
           
            If Not Me.Page.IsPostBack Then
                Dim MyKeysCountOpt As String = ""
                Dim MyKeys As String()
                Dim key As String
                Dim MyKeysindex As Integer = 0
                Dim MyKeysList As String
                Dim SupplierIDFilterItem As ListItem
               
                
                ' set SupplierIDFilter's selected items based on url
                If (Me.InSession(Me.SupplierIDFilter)) Then
                MyKeysCountOpt = GetFromSession(Me.SupplierIDFilter)
                End If
               
                ' Same restore as for CategoryIDFilter above, using the same ",a,b" format and the
                ' same rule of skipping the leading empty piece.
                If MyKeysCountOpt <> "" Then
                MyKeysList = CType(MyKeysCountOpt, String)

                MyKeys = MyKeysList.Split(","c)
                With SupplierIDFilter
                    For Each key In MyKeys
                        If MyKeysindex = 0 AndAlso key.ToString.Equals("") Then
                            Continue For
                        End If
                        .Items.Add(key)
                        .Items(MyKeysindex).Selected = True
                        MyKeysindex += 1
                    Next key
                End With
                   
                For Each SupplierIDFilterItem In SupplierIDFilter.Items
                    SupplierIDFilterItem.Selected = True
                Next SupplierIDFilterItem
                  End If
            End If
           

            ' Set the sort order from the session
            If Me.InSession(Me,"Order_By") Then
                ' The sort order is kept in session as XML; without a stored value, a new
                ' OrderBy(True, True) is used. On postbacks, LoadViewState runs after Init and
                ' replaces this value with the view-state copy, and CreateOrderBy returns
                ' whichever value is current.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By",Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True,True)
            End If
            
            ' Get the current page index from the session.
            Me.PageIndex = CType(Me.GetFromSession(Me, "Page_Index", "0"), Integer)

            ' Removes the filters, the search text and the page index from session but not
            ' Order_By, so the sort order still outlives the visit. A later visit starts
            ' unfiltered unless a redirect button saves the controls again before leaving.
            Me.ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
                        ' Runs first on every request so that the _Ajax session copies of the
                        ' filter selections and search text, plus the page path, are current. Any
                        ' autocomplete request then builds its where clause from these copies.
                        Me.SaveControlsToSession_Ajax()
            

            'Setup the button events.
            
            Me.ProductsDeleteButton.Attributes.Add("onClick", "return (confirm('" & CType(Me.Page,BaseApplicationPage).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
            
            ' Each paging handler only changes PageIndex or DisplayLastPage and sets DataChanged.
            ' The actual reload and range clamping happen later, in LoadData, called from
            ' Control_PreRender.
            AddHandler Me.ProductsPagination.FirstPage.Click, AddressOf ProductsPagination_FirstPage_Click
            AddHandler Me.ProductsPagination.LastPage.Click, AddressOf ProductsPagination_LastPage_Click
            AddHandler Me.ProductsPagination.NextPage.Click, AddressOf ProductsPagination_NextPage_Click
            AddHandler Me.ProductsPagination.PageSizeButton.Click, AddressOf ProductsPagination_PageSizeButton_Click
            AddHandler Me.ProductsPagination.PreviousPage.Click, AddressOf ProductsPagination_PreviousPage_Click
            AddHandler Me.ProductsCopyButton.Click, AddressOf ProductsCopyButton_Click
            AddHandler Me.ProductsDeleteButton.Click, AddressOf ProductsDeleteButton_Click
            AddHandler Me.ProductsEditButton.Click, AddressOf ProductsEditButton_Click
            AddHandler Me.ProductsNewButton.Click, AddressOf ProductsNewButton_Click
            AddHandler Me.ProductsRefreshButton.Click, AddressOf ProductsRefreshButton_Click
            AddHandler Me.ProductsResetButton.Click, AddressOf ProductsResetButton_Click
               
            ' The Filter and Search buttons are theme wrappers, so their click handlers are
            ' attached to the inner Button rather than the wrapper.
            AddHandler Me.ProductsFilterButton.Button.Click, AddressOf ProductsFilterButton_Click
            AddHandler Me.ProductsSearchButton.Button.Click, AddressOf ProductsSearchButton_Click
        End Sub

        ''' <summary>
        ''' Builds the where clause and stores the match count in TotalPages, because each page
        ''' shows exactly one record. It then fetches one batch of matches in the current sort
        ''' order, clamps PageIndex into that batch, and re-reads the chosen row by its key so
        ''' DataSource holds a freshly loaded record.
        ''' </summary>
        Public Overridable Sub LoadData() 
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Dim wc As WhereClause = Me.CreateWhereClause()
            
            ' Only one record is displayed for the whole table. If the
            ' table is empty, it is completely hidden (including its header and footer).
            Dim panel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsRecordControlPanel"), Panel)
            ' The panel is shown by default and hidden again below whenever there is no record to
            ' display.
            If panel IsNot Nothing Then
                panel.Visible = True
            End If
            
            ' When there is no clause, or its RunQuery is False, DataSource becomes an empty
            ' ProductsRecord and the panel is hidden. DataBind therefore still gets a non-null
            ' record, and SaveData returns early because the panel is invisible.
            If wc Is Nothing OrElse not wc.RunQuery Then
                Me.DataSource = New ProductsRecord()
                If panel IsNot Nothing Then
                    panel.Visible = false
                
                End If
                Return
            End If

            ' Get the total number of records to be displayed.
            Me.TotalPages = BaseProductsTable.GetRecordCount(wc)
                        
	    ' Display the last page
            If (Me.DisplayLastPage) Then
		' DisplayLastPage is set by the Last button. For example, with 12 matches PageIndex
		' becomes 11 before the clamp below.
		Me.PageIndex = Me.TotalPages - 1
            End If
            
            ' Created the order by value
            Dim orderBy As OrderBy = CreateOrderBy()

                        ' Get the record according to the page index and page size.
            Dim recordList As ProductsRecord() = BaseProductsTable.GetRecords(wc, orderBy, BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE )
           
            
            ' With no matches, the page index and RecordUniqueId are reset. This prevents
            ' GetRecord, Delete and the redirect buttons from acting on a stale key left from an
            ' earlier request.
            If recordList.Length = 0
                Me.PageIndex = 0
                Me.DataSource = New ProductsRecord()
                Me.RecordUniqueId = Nothing
                If panel IsNot Nothing Then
                    panel.Visible = false
                
                End If
                               Return
            End If
                          
            ' if the page index is less than the total pages and greater than or equal to transfer to new page. Else, transfer to old new page
            If Me.PageIndex >= recordList.Length
                ' Clamps the index into the fetched batch. With 3 records fetched and PageIndex 5
                ' (for example, after repeated Next clicks), the index becomes 2; a negative index
                ' becomes 0. The bound is the length of the fetched batch, not TotalPages.
                Me.PageIndex = recordList.Length - 1
                
            ElseIf Me.PageIndex < 0 
                Me.PageIndex = 0
            End If 
                                
                        ' Set the DataSource to the appropriate value.
            Me.DataSource = BaseProductsTable.GetRecord(recordList(Me.PageIndex).GetID().ToXmlString(), True)
        End Sub

        ''' <summary>
        ''' Binds the paging controls and every field literal from DataSource, then records whether
        ''' the shown row exists in the database. It is normally reached through Control_PreRender
        ''' right after LoadData.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to actual data from the
            ' DataSource, which was typically set in the LoadData method.

            MyBase.DataBind()
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' LoadData puts an empty ProductsRecord in place of Nothing, so this exit is taken
                ' only when no LoadData ran before this call.
                Exit Sub
            End If

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Call the Set methods for each controls on the panel
            
            SetCategoryID()																
		' SetCategoryIDFilter and SetSupplierIDFilter rebuild both filter lists from the database
		' on every bind, re-applying the current selection each time.
		SetCategoryIDFilter()
		SetCategoryIDLabel()
		SetCategoryIDLabel1()
		SetDiscontinued()																
		SetDiscontinuedLabel()
		SetProductName()																
		SetProductNameLabel()
		SetProductsSearch()
		SetQuantityPerUnit()																
		SetQuantityPerUnitLabel()
		SetReorderLevel()																
		SetReorderLevelLabel()
		SetSupplierID()																
		SetSupplierIDFilter()
		SetSupplierIDLabel()
		SetSupplierIDLabel1()
		SetUnitPrice()																
		SetUnitPriceLabel()
		SetUnitsInStock()																
		SetUnitsInStockLabel()
		SetUnitsOnOrder()																
		SetUnitsOnOrderLabel()
		' IsNewRecord starts as True and becomes False only for a record that IsCreated. That
		' record's key XML then goes into RecordUniqueId in view state, where GetRecord, Delete
		' and redirect URL tokens find it on later postbacks.
		Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                IsNewRecord = false
              
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
	
        End Sub
                
        
        ''' <summary>
        ''' A specified value is formatted and then HTML-encoded because a Literal writes its text
        ''' as raw markup. Otherwise the column's default value is formatted. A null or blank result
        ''' becomes a non-breaking space so the cell still renders content. Every field setter below
        ''' follows this same pattern with its own format string.
        ''' </summary>
        Public Overridable Sub SetCategoryID()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CategoryIDSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.CategoryID)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.CategoryID.Text = formattedValue
            Else
                
                Me.CategoryID.Text = BaseProductsTable.CategoryID.Format(BaseProductsTable.CategoryID.DefaultValue)
            End If
            
            If Me.CategoryID.Text Is Nothing OrElse Me.CategoryID.Text.Trim = "" Then
                Me.CategoryID.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetDiscontinued()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.DiscontinuedSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.Discontinued, "Yes,No")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.Discontinued.Text = formattedValue
            Else
                
                Me.Discontinued.Text = BaseProductsTable.Discontinued.Format(BaseProductsTable.Discontinued.DefaultValue, "Yes,No")
            End If
            
            If Me.Discontinued.Text Is Nothing OrElse Me.Discontinued.Text.Trim = "" Then
                Me.Discontinued.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetProductName()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ProductNameSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.ProductName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.ProductName.Text = formattedValue
            Else
                
                Me.ProductName.Text = BaseProductsTable.ProductName.Format(BaseProductsTable.ProductName.DefaultValue)
            End If
            
            If Me.ProductName.Text Is Nothing OrElse Me.ProductName.Text.Trim = "" Then
                Me.ProductName.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetQuantityPerUnit()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.QuantityPerUnitSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.QuantityPerUnit)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.QuantityPerUnit.Text = formattedValue
            Else
                
                Me.QuantityPerUnit.Text = BaseProductsTable.QuantityPerUnit.Format(BaseProductsTable.QuantityPerUnit.DefaultValue)
            End If
            
            If Me.QuantityPerUnit.Text Is Nothing OrElse Me.QuantityPerUnit.Text.Trim = "" Then
                Me.QuantityPerUnit.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetReorderLevel()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ReorderLevelSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.ReorderLevel, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.ReorderLevel.Text = formattedValue
            Else
                
                Me.ReorderLevel.Text = BaseProductsTable.ReorderLevel.Format(BaseProductsTable.ReorderLevel.DefaultValue, "G")
            End If
            
            If Me.ReorderLevel.Text Is Nothing OrElse Me.ReorderLevel.Text.Trim = "" Then
                Me.ReorderLevel.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetSupplierID()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.SupplierIDSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.SupplierID)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.SupplierID.Text = formattedValue
            Else
                
                Me.SupplierID.Text = BaseProductsTable.SupplierID.Format(BaseProductsTable.SupplierID.DefaultValue)
            End If
            
            If Me.SupplierID.Text Is Nothing OrElse Me.SupplierID.Text.Trim = "" Then
                Me.SupplierID.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetUnitPrice()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UnitPriceSpecified Then
                    
                ' Read as a .NET custom numeric format, this pattern has a positive section and a
                ' negative section. For example, 1234.5 shows as $1,234.50 and -3 shows as
                ' ($3.00).
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.UnitPrice.Text = formattedValue
            Else
                
                Me.UnitPrice.Text = BaseProductsTable.UnitPrice.Format(BaseProductsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            
            If Me.UnitPrice.Text Is Nothing OrElse Me.UnitPrice.Text.Trim = "" Then
                Me.UnitPrice.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetUnitsInStock()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UnitsInStockSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.UnitsInStock, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.UnitsInStock.Text = formattedValue
            Else
                
                Me.UnitsInStock.Text = BaseProductsTable.UnitsInStock.Format(BaseProductsTable.UnitsInStock.DefaultValue, "G")
            End If
            
            If Me.UnitsInStock.Text Is Nothing OrElse Me.UnitsInStock.Text.Trim = "" Then
                Me.UnitsInStock.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetUnitsOnOrder()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UnitsOnOrderSpecified Then
                    
                Dim formattedValue As String = Me.DataSource.Format(BaseProductsTable.UnitsOnOrder, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.UnitsOnOrder.Text = formattedValue
            Else
                
                Me.UnitsOnOrder.Text = BaseProductsTable.UnitsOnOrder.Format(BaseProductsTable.UnitsOnOrder.DefaultValue, "G")
            End If
            
            If Me.UnitsOnOrder.Text Is Nothing OrElse Me.UnitsOnOrder.Text.Trim = "" Then
                Me.UnitsOnOrder.Text = "&nbsp;"
            End If
        End Sub
		
		
        ''' <summary>
        ''' The label setters are empty hooks. The labels keep whatever text the markup gives them
        ''' unless a subclass overrides these methods.
        ''' </summary>
        Public Overridable Sub SetCategoryIDLabel()
        
        End Sub
        Public Overridable Sub SetCategoryIDLabel1()
        
        End Sub
        Public Overridable Sub SetDiscontinuedLabel()
        
        End Sub
        Public Overridable Sub SetProductNameLabel()
        
        End Sub
        Public Overridable Sub SetQuantityPerUnitLabel()
        
        End Sub
        Public Overridable Sub SetReorderLevelLabel()
        
        End Sub
        Public Overridable Sub SetSupplierIDLabel()
        
        End Sub
        Public Overridable Sub SetSupplierIDLabel1()
        
        End Sub
        Public Overridable Sub SetUnitPriceLabel()
        
        End Sub
        Public Overridable Sub SetUnitsInStockLabel()
        
        End Sub
        Public Overridable Sub SetUnitsOnOrderLabel()
        
        End Sub
		
  		
	        ''' <summary>
	        ''' Clears both filter selections, the search text and the record key, and returns to
	        ''' the first record. No reload is requested here; the caller must set DataChanged or
	        ''' ResetData if it wants PreRender to rebind.
	        ''' </summary>
	        Public Overridable Sub ResetControl()
      
      Me.CategoryIDFilter.ClearSelection
      Me.SupplierIDFilter.ClearSelection
      Me.ProductsSearch.Text = ""
      RecordUniqueId = Nothing
      Me.PageIndex = 0
      
        End Sub

    ''' <summary>
    ''' Evaluates a formula against a record, by default this control's DataSource, with this
    ''' control as the calling context. A null result returns an empty string. A non-null result is
    ''' formatted with the given pattern, or with ToString when no format is passed.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String=Nothing) As String
      Dim eval As New FormulaEvaluator()
      If dataSourceForEvaluate Is Nothing Then
          eval.DataSource = Me.DataSource
      Else
          eval.DataSource = dataSourceForEvaluate
      End If
      eval.CallingControl = Me
      Dim result As Object
      result = eval.Evaluate(formula)
      If (result Is Nothing) Then
          Return ""
      End If
      If format IsNot Nothing Then
          Return BaseFormulaUtils.Format(result, format)
      Else
          Return result.ToString()
      End If
          
    End Function

    
        ''' <summary>
        ''' Empty hook that Control_PreRender calls on every request, including when the reload is
        ''' skipped.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub

        ''' <summary>
        ''' Enables or disables the paging buttons from PageIndex and TotalPages, and shows a
        ''' 1-based current page.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for ProductsRecordControl pagination.

            
            Me.ProductsPagination.FirstPage.Enabled = _
                        Not (Me.PageIndex = 0)
            Me.ProductsPagination.LastPage.Enabled = _
                        Not (Me.PageIndex = Me.TotalPages - 1)
            ' With no matches, TotalPages - 1 is -1, which never equals a PageIndex of 0. Without
            ' this check, Last and Next would stay enabled on an empty result.
            If Me.TotalPages = 0 Then
                Me.ProductsPagination.LastPage.Enabled = False
            End If
        
            Me.ProductsPagination.NextPage.Enabled = _
                        Not (Me.PageIndex = Me.TotalPages - 1)
            If Me.TotalPages = 0 Then
                Me.ProductsPagination.NextPage.Enabled = False
            End If
        
            Me.ProductsPagination.PreviousPage.Enabled = _
                        Not (Me.PageIndex = 0)

            ' Bind the pagination labels.
            If (Me.TotalPages > 0) Then
                ' The display is 1-based: PageIndex 0 shows as 1. When there are no pages, "0" is
                ' shown instead of 1.
                Me.ProductsPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.ProductsPagination.CurrentPage.Text = "0"
            End If
            Me.ProductsPagination.TotalPages.Text = Me.TotalPages.ToString()

        End Sub
    
        ''' <summary>
        ''' Reloads the current record, runs Validate and GetUIData on it, and saves it only if some
        ''' value changed. It then flags the control so PreRender reloads and rebinds it.
        ''' </summary>
        Public Overridable Sub SaveData() 
            ' LoadData runs first so that DataSource matches the current filters and page index
            ' before any UI values are copied into it.
            LoadData()
                                    
            Dim panel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsRecordControlPanel"), Panel)
            If Not IsNothing(panel) AndAlso Not(panel.Visible) Then
				Return 
            End If

            If (IsNothing(Me.DataSource)) Then
		    Return 
		End If

            Validate()
            GetUIData()
            ' The per-field Get methods are empty in this class. Without overrides, no UI values
            ' are copied into the record before this changed-value check.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If
                                    
            ' These two flags make Control_PreRender call LoadData and DataBind again, so the
            ' literals show the saved values.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' Calls each field getter in a fixed order. All of them are empty hooks here, kept for
        ''' subclasses that add editable fields.
        ''' </summary>
        Public Overridable Sub GetUIData() 
            
                           GetCategoryID()											
			GetDiscontinued()											
			GetProductName()											
			GetQuantityPerUnit()											
			GetReorderLevel()											
			GetSupplierID()											
			GetUnitPrice()											
			GetUnitsInStock()											
			GetUnitsOnOrder()											
        End Sub

        
        Public Overridable Sub GetCategoryID() 
		
		
        End Sub
        Public Overridable Sub GetDiscontinued() 
		
		
        End Sub
        Public Overridable Sub GetProductName() 
		
		
        End Sub
        Public Overridable Sub GetQuantityPerUnit() 
		
		
        End Sub
        Public Overridable Sub GetReorderLevel() 
		
		
        End Sub
        Public Overridable Sub GetSupplierID() 
		
		
        End Sub
        Public Overridable Sub GetUnitPrice() 
		
		
        End Sub
        Public Overridable Sub GetUnitsInStock() 
		
		
        End Sub
        Public Overridable Sub GetUnitsOnOrder() 
		
		
        End Sub
                
     
      ''' <summary>
      ''' Returns the sort order that Control_Init or LoadViewState established. LoadData passes it
      ''' unchanged to GetRecords.
      ''' </summary>
      Public Overridable Function CreateOrderBy() As OrderBy
          Return CurrentSortOrder
      End Function
    
        ''' <summary>
        ''' Combines the category filter, the search text and the supplier filter with AND, each
        ''' internally joined with OR. If none of these is in use, the clause instead selects the
        ''' single product named in the "Products" query string, if one is given.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        
            ' Clears any inner filter left on the shared ProductsTable instance so that only the
            ' conditions built here apply to the query.
            ProductsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' CreateWhereClause() Event Handler Start
            Dim countOpt As Integer = 0
             ' CategoryIDFilter Category Field Event Handler Start
            If MiscUtils.IsValueSelected(CategoryIDFilter) Then
                ' This first pass counts the selected items. The count decides whether the
                ' placeholder entries are dropped, and it also feeds countOpt for the 50-item
                ' limit below.
                Dim categoryItemCount As Integer = 0
                For Each li As ListItem In CategoryIDFilter.Items
                    If li.Selected Then
                        categoryItemCount += 1
                        countOpt += 1
                    End If
                Next
                Dim catDisjWhereClause As WhereClause = New WhereClause
                For Each li As ListItem In CategoryIDFilter.Items
                    If li.Selected Then
                        ' When more than one entry is selected, the "--ANY--" and
                        ' "--PLEASE_SELECT--" placeholders are deselected so they do not become
                        ' literal equality tests. For example, selecting All, 2 and 5 gives
                        ' CategoryID = 2 OR CategoryID = 5.
                        If (li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--") AndAlso categoryItemCount > 1 Then
                            li.Selected = False
                        End If
                    End If
                    If (li.Selected) Then
                        catDisjWhereClause.iOR(BaseProductsTable.CategoryID, BaseFilter.ComparisonOperator.EQUALS, li.Value, False, False)
                    End If
                Next
                ' The OR group is ANDed onto the main clause, so a product must match one selected
                ' category as well as the later conditions.
                wc.iAND(catDisjWhereClause)
            End If
                '** CategoryIDFilter Handler End

            
            ' ProductsSearch SearchText Start

            If MiscUtils.IsValueSelected(ProductsSearch) Then
                
                Dim str As String 
                ' Suggestions from FormatSuggestions can start or end with "...". These are
                ' stripped back into the text box, so picking "...Chai..." searches for "Chai".
                If ProductsSearch.Text.StartsWith("...") Then
                    ProductsSearch.Text = ProductsSearch.Text.Substring(3, ProductsSearch.Text.Length - 3)
                End If
                If ProductsSearch.Text.EndsWith("...") Then
                    ProductsSearch.Text = ProductsSearch.Text.Substring(0, ProductsSearch.Text.Length - 3)
                End If
                str = MiscUtils.GetSelectedValue(ProductsSearch,GetFromSession(ProductsSearch))
                    
                If MiscUtils.IsValueSelected(ProductsSearch) Then
                    Dim ProductsSearchWhereClause As New WhereClause()
                    
                    ' The same case-insensitive Contains test is ORed over ProductName, SupplierID
                    ' and CategoryID, so the text may match any one of the three columns.
                    ProductsSearchWhereClause.iOR(BaseProductsTable.ProductName, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(ProductsSearch,GetFromSession(ProductsSearch)),True, False)          
                    ProductsSearchWhereClause.iOR(BaseProductsTable.SupplierID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(ProductsSearch,GetFromSession(ProductsSearch)),True, False)          
                    ProductsSearchWhereClause.iOR(BaseProductsTable.CategoryID, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(ProductsSearch,GetFromSession(ProductsSearch)),True, False)          
                    wc.iAND(ProductsSearchWhereClause)
                End If
            End If
             ' ProductsSearch SearchText End

            ' SupplierIDFilter Category Field Event Handler Start
            If MiscUtils.IsValueSelected(SupplierIDFilter) Then
                ' Same logic as the category filter above, applied to SupplierID. Its selected
                ' count is added to the same countOpt.
                Dim categoryItemCount As Integer = 0
                For Each li As ListItem In SupplierIDFilter.Items
                    If li.Selected Then
                        categoryItemCount += 1
                        countOpt += 1
                    End If
                Next
                Dim catDisjWhereClause As WhereClause = New WhereClause
                For Each li As ListItem In SupplierIDFilter.Items
                    If li.Selected Then
                        If (li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--") AndAlso categoryItemCount > 1 Then
                            li.Selected = False
                        End If
                    End If
                    If (li.Selected) Then
                        catDisjWhereClause.iOR(BaseProductsTable.SupplierID, BaseFilter.ComparisonOperator.EQUALS, li.Value, False, False)
                    End If
                Next
                wc.iAND(catDisjWhereClause)
            End If
                '** SupplierIDFilter Handler End

            ' Only 50 filter items may be selected in total
            If countOpt > 50 Then
                ' countOpt counts selections before the placeholders are removed. For example, 30
                ' categories plus 25 suppliers gives 55, which throws with {Limit} replaced by 50
                ' and {SelectedCount} by 55.
                Throw New Exception(Me.Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix").Replace("{Limit}", "50").Replace("{SelectedCount}", countOpt.ToString()))
            End If
            
            ' Any filter or search value, whether current or still in session, counts as an
            ' in-page search. In that case, the query-string product selector is ignored.
            Dim searchInPage As Boolean = False
            
            If MiscUtils.IsValueSelected(CategoryIDFilter) OrElse Me.InSession(CategoryIDFilter) Then
                searchInPage = True
            End If
            If MiscUtils.IsValueSelected(ProductsSearch) OrElse Me.InSession(ProductsSearch) Then
                searchInPage = True
            End If
            If MiscUtils.IsValueSelected(SupplierIDFilter) OrElse Me.InSession(SupplierIDFilter) Then
                searchInPage = True
            End If
            If searchInPage = True Then
                Return wc
            End If

            ' When no filters are in use, a non-blank "Products" query-string value restricts the
            ' result to that one product.
            Dim selectorValue As String = Me.Page.Request.QueryString("Products")
            If (Not selectorValue Is Nothing AndAlso not selectorValue.Trim = "") Then
                ' The selector is copied to session because the autocomplete overload of
                ' CreateWhereClause has no request query string to read from.
                HttpContext.Current.Session("QueryString in SelectProducts") = selectorValue
                ' The value may be an XML key, whose ProductID column value is extracted, or a raw
                ' value compared directly with ProductID.
                If KeyValue.IsXmlKey(selectorValue)
                    Dim key As KeyValue = KeyValue.XmlToKey(selectorValue)
                   wc.iAND(BaseProductsTable.ProductID, BaseFilter.ComparisonOperator.EQUALS, key.GetColumnValue(BaseProductsTable.ProductID).ToString())
                Else
                   wc.iAND(BaseProductsTable.ProductID, BaseFilter.ComparisonOperator.EQUALS, selectorValue) 
                End If
                Return wc
            Else
                Return wc
            End If  
          End Function
          ''' <summary>
          ''' Builds the where clause for autocomplete requests. Filter selections come from the
          ''' _Ajax session copies saved in Control_Load, not from the controls. Unlike the other
          ''' overload, the stored query-string selector is applied even when filters are in use.
          ''' </summary>
          Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        
            ProductsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' The page path stored by SaveControlsToSession_Ajax forms part of each session key,
            ' together with the session ID and the filter name.
            Dim appRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"),String)
            Dim CategoryIDFilterItemsList As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "CategoryIDFilter_Ajax"),String)
            ' The stored list uses the ",2,5" form. The leading empty piece is skipped the same
            ' way as in Control_Init, and each remaining ID is ORed into one group.
            If MiscUtils.IsValueSelected(CategoryIDFilterItemsList) AndAlso Not IsNothing(CategoryIDFilterItemsList) Then
                Dim MyKeys As String() = CategoryIDFilterItemsList.Split(","c)
                Dim key As String
                Dim MyKeysindex As Integer = 0
                Dim CatDisjWhereClause As WhereClause = New WhereClause
                For Each key In MyKeys
                    If MyKeysindex = 0 AndAlso key.ToString.Equals("") Then
                        Continue For
                        
                    End If
                    CatDisjWhereClause.iOR(BaseProductsTable.CategoryID, BaseFilter.ComparisonOperator.EQUALS, key, False, False)
                    MyKeysindex += 1
                Next key
                wc.iAND(CatDisjWhereClause)
            End If  
            Dim searchString As String = Nothing
            ' The search text is used only when the request came from the ProductsSearch box. For
            ' other sources, searchString stays Nothing and no search condition is added.
            If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "ProductsSearch" Then
                searchString = searchText
                If searchText.StartsWith("...") Then
                    searchString = searchText.Substring(3, searchText.Length - 3)
                End If
                If searchString.EndsWith("...") Then
                    searchString = searchString.Substring(0, searchString.Length - 3)
                End If
                ' Dots are stripped before trimming. For example, "...ch... " becomes "ch" after
                ' the dots are removed and the text is trimmed.
                searchString = searchString.Trim()
            
            If MiscUtils.IsValueSelected(searchString) Then
                
                Dim ProductsSearchWhereClause As New WhereClause()
               
                ' In words-starting mode, each column matches when it begins with the text, or
                ' when it contains the word-separator argument immediately followed by the text.
                ' The separator string is concatenated exactly as the caller passed it.
                If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                    ProductsSearchWhereClause.iOR(BaseProductsTable.ProductName, BaseFilter.ComparisonOperator.Starts_With, searchString,True, False)       
                    ProductsSearchWhereClause.iOR(BaseProductsTable.ProductName, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchString,True, False)      
                    
                    ProductsSearchWhereClause.iOR(BaseProductsTable.SupplierID, BaseFilter.ComparisonOperator.Starts_With, searchString,True, False)       
                    ProductsSearchWhereClause.iOR(BaseProductsTable.SupplierID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchString,True, False)      
                    
                    ProductsSearchWhereClause.iOR(BaseProductsTable.CategoryID, BaseFilter.ComparisonOperator.Starts_With, searchString,True, False)       
                    ProductsSearchWhereClause.iOR(BaseProductsTable.CategoryID, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchString,True, False)      
                    
                Else
                    ' In any other mode, a plain Contains test on the three columns is used, the
                    ' same as in the page search of the other overload.
                    ProductsSearchWhereClause.iOR(BaseProductsTable.ProductName, BaseFilter.ComparisonOperator.Contains, searchString,True, False)          
                    ProductsSearchWhereClause.iOR(BaseProductsTable.SupplierID, BaseFilter.ComparisonOperator.Contains, searchString,True, False)          
                    ProductsSearchWhereClause.iOR(BaseProductsTable.CategoryID, BaseFilter.ComparisonOperator.Contains, searchString,True, False)          
                    
                End If               
                wc.iAND(ProductsSearchWhereClause)
            End If
            End If
            ' Same handling as the category list above, applied to the supplier session copy and
            ' ANDed onto the clause.
            Dim SupplierIDFilterItemsList As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "SupplierIDFilter_Ajax"),String)
            If MiscUtils.IsValueSelected(SupplierIDFilterItemsList) AndAlso Not IsNothing(SupplierIDFilterItemsList) Then
                Dim MyKeys As String() = SupplierIDFilterItemsList.Split(","c)
                Dim key As String
                Dim MyKeysindex As Integer = 0
                Dim CatDisjWhereClause As WhereClause = New WhereClause
                For Each key In MyKeys
                    If MyKeysindex = 0 AndAlso key.ToString.Equals("") Then
                        Continue For
                        
                    End If
                    CatDisjWhereClause.iOR(BaseProductsTable.SupplierID, BaseFilter.ComparisonOperator.EQUALS, key, False, False)
                    MyKeysindex += 1
                Next key
                wc.iAND(CatDisjWhereClause)
            End If  
            ' Reads the selector stored by the other overload, so autocomplete stays limited to
            ' the product named in the page's query string.
            Dim selectorValue As String = CType(HttpContext.Current.Session("QueryString in SelectProducts"), String)
            If (Not selectorValue Is Nothing AndAlso not selectorValue.Trim = "") Then
               If KeyValue.IsXmlKey(selectorValue)
                    Dim key As KeyValue = KeyValue.XmlToKey(selectorValue)
                   wc.iAND(BaseProductsTable.ProductID, BaseFilter.ComparisonOperator.EQUALS, key.GetColumnValue(BaseProductsTable.ProductID).ToString())
                Else
                   wc.iAND(BaseProductsTable.ProductID, BaseFilter.ComparisonOperator.EQUALS, selectorValue) 
                End If
                Return wc
            Else
                Return wc
            End If  
          End Function
  		 ''' <summary>
  		 ''' Returns up to count sorted suggestion strings for the search box. It scans at most five
  		 ''' pages of 100 matching records, which is 500 rows in total.
  		 ''' </summary>
  		 Public Overridable Function GetAutoCompletionList_ProductsSearch(ByVal prefixText As String, ByVal count As Integer) As String()
              Dim items As New ArrayList
              Dim tempItems As New ArrayList
              Dim pageNum As Integer = 0

              ' Always asks for words-starting matching. FormatSuggestions then enforces word
              ' boundaries on the text it returns.
              Dim wc As WhereClause = CreateWhereClause(prefixText, "ProductsSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
              While items.Count < count AndAlso pageNum < 5
                  Dim records() As ProductsRecord = BaseProductsTable.GetRecords(wc, Nothing, pageNum, 100)
                  Dim record As ProductsRecord = Nothing

                  Dim str As String = ""
                  For Each record In records
                      ' Stops adding once count suggestions exist. The outer While loop then ends
                      ' on its own condition.
                      If (items.Count >= count) Then
                          Exit For
                      End If

                      ' The columns are tried in the order ProductName, SupplierID, CategoryID.
                      ' The first column that adds a new suggestion ends the work for that record,
                      ' so each record contributes at most one suggestion.
                      str = record.Format(BaseProductsTable.ProductName)
                      ' This is a case-insensitive containment check using the current culture. It
                      ' also ensures that FormatSuggestions only receives text that contains the
                      ' prefix.
                      If Not str Is Nothing AndAlso str.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                          Dim resultDataFound2 As Boolean = FormatSuggestions(prefixText, str, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", items)
                          If resultDataFound2 Then
                              Continue For
                          End If
                      End If
                      
                      str = record.Format(BaseProductsTable.SupplierID)
                      If Not str Is Nothing AndAlso str.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                          Dim resultDataFound2 As Boolean = FormatSuggestions(prefixText, str, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", items)
                          If resultDataFound2 Then
                              Continue For
                          End If
                      End If
                      
                      str = record.Format(BaseProductsTable.CategoryID)
                      If Not str Is Nothing AndAlso str.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                          Dim resultDataFound2 As Boolean = FormatSuggestions(prefixText, str, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", items)
                          If resultDataFound2 Then
                              Continue For
                          End If
                      End If
                      
                  Next

                  ' A page shorter than 100 means the query is exhausted, so no further page is
                  ' requested.
                  If records.Length < 100 Then
                      Exit While
                  End If

                  pageNum += 1

              End While

              ' The suggestions are sorted alphabetically before being returned, regardless of
              ' which page or column they came from.
              items.Sort()

              ' With no items the upper bound is -1, which in VB yields an empty array rather than
              ' an error.
              Dim result(items.Count - 1) As String
              Array.Copy(items.ToArray, result, items.Count)

              Return result
          End Function
          
        'FormatSuggestions function is used to format suggestions in a selective manner when the handles multiple columns. SearchString starting characters will be searched  in the each column and whichever matches first will be considered and remaining columns data will be ignored.
        
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                ByVal columnLength As Integer, _
                                ByVal AutoTypeAheadDisplayFoundText As String, _
                                ByVal autoTypeAheadSearch As String, _
                                ByVal AutoTypeAheadWordSeparators As String, _
                                ByVal resultList As ArrayList) As Boolean
        ' This is the case-insensitive position of the prefix. Callers pass only items that
        ' contain the prefix, so the value is not -1 when it is later used as an index.
        Dim firstIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim finalFormatting As String = ""
        Dim foundMatch As Boolean = False
        Dim resultDataFound As Boolean = False

        'this section will handle it if WordsStartingWithSearchString is specified.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And firstIndex <> 0 Then
            ' Looks for a separator immediately followed by the prefix. The match index points at
            ' the separator. For example, in "Sir Rodney's" with prefix "rod", the match is " Rod"
            ' at index 3.
            Dim re2 As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If re2.IsMatch(resultItem) Then
                firstIndex = re2.Match(resultItem).Index
                foundMatch = True
            End If

            ' When the character at the match is not a space, a second pattern allows any run of
            ' non-space characters before the separator and prefix.
            If resultItem(firstIndex).ToString <> " " Then
                'this means that it did not match the separator, but might be found to match the "<start of search word>"
                'SEARCHWORD will match any word that starts with SEARCHWORD
                Dim re3 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (re3.IsMatch(resultItem)) Then
                    firstIndex = re3.Match(resultItem).Index
                    foundMatch = True
                End If
            End If
        End If

        ' In words-starting mode, a match only inside a word produces no suggestion. For example,
        ' "Chartreuse" with prefix "art" returns False, so the caller tries the next column.
        If firstIndex = 0 Or foundMatch = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' re4 moves the start back to the beginning of the matched word, but only in
                ' anywhere-in-string mode.
                Dim re4 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso re4.IsMatch(resultItem)) Then
                    firstIndex = re4.Match(resultItem).Index
                    foundMatch = True
                End If
                ' Fits within columnLength. In the example above, 12 - 3 = 9, which is at most 50,
                ' so the result is "... Rodney's".
                If Len(resultItem) - firstIndex <= columnLength Then
                    If firstIndex = 0 Then
                        finalFormatting = resultItem
                    Else
                        'the match is in the middle of the string. The 3 dots should precede the new resultString
                        finalFormatting = "..." & resultItem.Substring(firstIndex, Len(resultItem) - firstIndex)
                    End If
                Else
                    'the result is longer than the column and we need to truncate the record
                    If firstIndex = 0 Then
                         ' For a long text matched at the start, 47 characters plus "..." give
                         ' exactly 50. A middle match gives "..." plus 44 characters plus "...",
                         ' also 50.
                         finalFormatting = resultItem.Substring(firstIndex, columnLength - 3) & "..."
                    Else
                         finalFormatting = "..." & resultItem.Substring(firstIndex, columnLength - 6) & "..."
                    End If
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' GetAutoCompletionList_ProductsSearch passes AtBeginningOfMatchedString, so this
                ' branch and the atendofmatchedstring branch run only for other callers or
                ' overrides. With columnLength 50, remainder is 25.
                Dim remainder As Integer = columnLength / 2
                If Len(resultItem) <= columnLength Then
                    'if the length of the resultString is less than the limit, then there is nothing to do
                    finalFormatting = resultItem
                ElseIf firstIndex + Len(prefixText) = columnLength Then
                    'if the index falls at the end of the column, do the special case of str + "..."
                    finalFormatting = resultItem.Substring(0, columnLength) & "..."
                ElseIf Len(resultItem) - firstIndex < remainder Then
                        'if there is not enough left to support the window.. do the ending of string special case "..." + str1 + "..."
                        finalFormatting = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                ElseIf firstIndex <= remainder Then
                        'if the index falls in the beginning of the column, do the special case of str + "..."
                        finalFormatting = resultItem.Substring(0, columnLength) & "..."
                    Else
                        ' the regular case where search term is in the middle. do "..." + ... + "..."
                        finalFormatting = "..." & resultItem.Substring(firstIndex - remainder, columnLength) & "..."
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' this will match any whitespace character and include the returned string
                Dim re As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' Extends the cut to the next whitespace after the match, or to the end of the
                ' text. The text is then trimmed from the left, with "..." added, when longer than
                ' columnLength.
                If re.IsMatch(resultItem, firstIndex + 1) Then
                    firstIndex = re.Match(resultItem, firstIndex + 1).Index
                Else
                    firstIndex = resultItem.Length
                End If
                If firstIndex > Len(resultItem) Then
                    firstIndex = Len(resultItem)
                End If
                If firstIndex <= columnLength Then
                    If firstIndex = Len(resultItem) Then
                        finalFormatting = resultItem.Substring(0, firstIndex)
                    Else
                        finalFormatting = resultItem.Substring(0, firstIndex) & "..."
                    End If

                Else
                    If firstIndex = Len(resultItem) Then
                        finalFormatting = "..." & resultItem.Substring(firstIndex - (columnLength - 3), columnLength - 3)
                    Else
                        finalFormatting = "..." & resultItem.Substring(firstIndex - (columnLength - 6), columnLength - 6) & "..."
                    End If

                End If

            End If
            ' Finds the prefix again inside the shortened text. The line-break trimming below is
            ' anchored on this position.
            Dim secondIndex As Integer = finalFormatting.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            Dim re1, re5 As System.Text.RegularExpressions.Regex
            Dim cutIndex1, cutIndex2 As Integer

            ' remove line breaks after the prefixText
            re1 = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            cutIndex1 = -1
            ' Finds the first line break at or after the prefix. For example, in "Line1\nChai
            ' tea\nmore" with prefix "chai", secondIndex is 6 and the break at 14 cuts the text to
            ' "Line1\nChai tea".
            If (secondIndex > -1 AndAlso re1.IsMatch(finalFormatting, secondIndex)) Then
                cutIndex1 = re1.Match(finalFormatting, secondIndex).Index
            End If

            If (cutIndex1 > -1) Then
                If (finalFormatting.EndsWith("...")) Then
                    ' A trailing "..." added by the truncation above is put back after the cut, so
                    ' the display still shows that text continues.
                    finalFormatting = finalFormatting.Substring(0, cutIndex1) & "..."
                Else
                    finalFormatting = finalFormatting.Substring(0, cutIndex1)
                End If
            End If
            ' remove line breaks before the prefixText
            re5 = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            cutIndex2 = -1
            ' Right-to-left from the prefix, this finds the nearest earlier break, at index 5,
            ' leaving "Chai tea". A leading "..." is kept in the same way as the trailing one.
            If (secondIndex > -1 AndAlso re5.IsMatch(finalFormatting, secondIndex)) Then
                cutIndex2 = re5.Match(finalFormatting, secondIndex).Index
            End If

            If (cutIndex2 > -1) Then
                If (finalFormatting.StartsWith("...")) Then
                    finalFormatting = "..." & finalFormatting.Substring(cutIndex2 + re5.Match(finalFormatting, secondIndex).Length)
                Else
                    finalFormatting = finalFormatting.Substring(cutIndex2 + re5.Match(finalFormatting, secondIndex).Length)
                End If
            End If
            If Not finalFormatting Is Nothing Then
                ' A text already in the list is not added again. Returning False in that case lets
                ' the caller try the record's next column.
                If Not resultList.Contains(finalFormatting) Then
                    resultList.Add(finalFormatting)
                    resultDataFound = True
                End If

            End If
        End If
        Return resultDataFound
    End Function
  
        
        ''' <summary>
        ''' Collects the session-stored selection and rebuilds the list box. The session entry is
        ''' normally cleared in Control_Init, so on later requests the selection comes from the list
        ''' box's own selected items as passed to GetSelectedValueList.
        ''' </summary>
        Public Overridable Sub SetCategoryIDFilter()
            Dim selectedValue As String = Nothing

            Dim selectedValues As New ArrayList
            selectedValue = Nothing
            If (Me.InSession(Me.CategoryIDFilter)) Then
                selectedValue = GetFromSession(Me.CategoryIDFilter)
            End If

            If (selectedValue IsNot Nothing) Then
                ' The ",2,5" form also yields an empty first piece here, which is passed along
                ' with the real IDs.
                Dim MyKeys As String() = selectedValue.Split(","c)
                Dim key As String
                For Each key In MyKeys
                    selectedValues.Add(key)
                Next key

            End If

            ' At most 500 categories are loaded into the list box.
            Me.PopulateCategoryIDFilter(MiscUtils.GetSelectedValueList(Me.CategoryIDFilter,selectedValues), 500)				
        End Sub
        
        Public Overridable Sub SetProductsSearch()
        
        End Sub
        Public Overridable Sub SetSupplierIDFilter()
            Dim selectedValue As String = Nothing

            Dim selectedValues As New ArrayList
            selectedValue = Nothing
            If (Me.InSession(Me.SupplierIDFilter)) Then
                selectedValue = GetFromSession(Me.SupplierIDFilter)
            End If

            If (selectedValue IsNot Nothing) Then
                Dim MyKeys As String() = selectedValue.Split(","c)
                Dim key As String
                For Each key In MyKeys
                    selectedValues.Add(key)
                Next key

            End If

            Me.PopulateSupplierIDFilter(MiscUtils.GetSelectedValueList(Me.SupplierIDFilter,selectedValues), 500)				
        End Sub
				
		
		
        ' Get the filters' data for CategoryIDFilter
        Protected Overridable Sub PopulateCategoryIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)		
            ' Clears the list and rebuilds it with an "All" entry (value "--ANY--") first,
            ' followed by up to maxItems categories sorted by name. It then re-applies the
            ' selection, falling back to "All" when nothing is selected.
            CategoryIDFilter.Items.Clear
                                    
            Dim records As CategoriesRecord() = Nothing
            Dim orderBy As OrderBy
            Dim wc As WhereClause = CreateWhereClause_CategoryIDFilter()

            orderBy = New OrderBy(false, true)	' Compute SortExpression based on the DisplayFields specified in the Relationships
            ' Options are sorted by the display name, so list order does not follow CategoryID.
            orderBy.Add(BaseCategoriesTable.CategoryName, OrderByItem.OrderDir.Asc)
            
             ' Adds the un-selected/default values to the dropdown list
            CategoryIDFilter.Items.Insert(0, new ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
            Dim otherItem As String = Me.Page.GetResourceValue("Txt:Other", "ValraNix")
            
            records = Nothing			
            ' Records are fetched only when the option where clause allows a query. Otherwise, the
            ' list holds just the "All" entry.
            If wc.runQuery Then
                ' Make call to GetRecords() only when sure that where clause will create valid sql syntax. 
                ' And Create the where clause 
                ' Get the selected columns in an arraylist			
                Dim selectedCount As Integer = 0
                ' cursor is a page number passed to GetRecords, with maxItems as the page size.
                Dim cursor As Integer = 0
                
				Do
                    records = BaseCategoriesTable.GetRecords(wc, orderBy, cursor, maxItems)
    
                    Dim record As CategoriesRecord
                    For Each record In records
                        Dim dataValueFieldString As String = Nothing
                        Dim dataTextField As String = Nothing

                        ' Records without a CategoryID are skipped, because the ID is the item
                        ' value that CreateWhereClause compares against.
                        If record.CategoryIDSpecified
                            dataValueFieldString = record.CategoryID.ToString()
                    
                            dataTextField = record.Format(BaseCategoriesTable.CategoryName)
                            ' A blank category name falls back to the ID, so every item has
                            ' visible text.
                            If dataTextField Is Nothing OrElse dataTextField.Trim = "" Then
                                dataTextField = dataValueFieldString
                            End If

                            Dim item As New ListItem(dataTextField, dataValueFieldString)
                            
                            ' An item equal to one already in the list is skipped. selectedCount
                            ' counts the items added and caps the list at maxItems.
                            If selectedCount < maxItems AndAlso Not CategoryIDFilter.Items.Contains(item)
                                
                                Me.CategoryIDFilter.Items.Add(item)
                                selectedCount += 1								
                            End If
                        End If
                    Next
				    ' Another page is fetched only after a full page and while under the cap. For
				    ' example, with 1200 categories and a cap of 500, the first page fills the
				    ' list and the loop stops.
				    cursor += 1
				Loop While records.Length = maxItems AndAlso selectedCount < maxItems
        	End If
            
			MiscUtils.SetSelectedValue(Me.CategoryIDFilter, selectedValue)
			
			' With no selection, or an empty selection list, "All" becomes the selected entry.
			If Me.CategoryIDFilter.SelectedValue Is Nothing OrElse IsNothing(selectedValue) OrElse selectedValue.Count=0 Then
                Me.CategoryIDFilter.SelectedValue = "--ANY--"
            End If
        End Sub

        ' Get the filters' data for SupplierIDFilter
        Protected Overridable Sub PopulateSupplierIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)		
            ' Same rebuild as PopulateCategoryIDFilter above, using suppliers sorted by company
            ' name, with SupplierID as the item value.
            SupplierIDFilter.Items.Clear
                                    
            Dim records As SuppliersRecord() = Nothing
            Dim orderBy As OrderBy
            Dim wc As WhereClause = CreateWhereClause_SupplierIDFilter()

            orderBy = New OrderBy(false, true)	' Compute SortExpression based on the DisplayFields specified in the Relationships
            orderBy.Add(BaseSuppliersTable.CompanyName, OrderByItem.OrderDir.Asc)
            
             ' Adds the un-selected/default values to the dropdown list
            SupplierIDFilter.Items.Insert(0, new ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))
            Dim otherItem As String = Me.Page.GetResourceValue("Txt:Other", "ValraNix")
            
            records = Nothing			
            If wc.runQuery Then
                ' Make call to GetRecords() only when sure that where clause will create valid sql syntax. 
                ' And Create the where clause 
                ' Get the selected columns in an arraylist			
                Dim selectedCount As Integer = 0
                Dim cursor As Integer = 0
                
				Do
                    records = BaseSuppliersTable.GetRecords(wc, orderBy, cursor, maxItems)
    
                    Dim record As SuppliersRecord
                    For Each record In records
                        Dim dataValueFieldString As String = Nothing
                        Dim dataTextField As String = Nothing

                        If record.SupplierIDSpecified
                            dataValueFieldString = record.SupplierID.ToString()
                    
                            dataTextField = record.Format(BaseSuppliersTable.CompanyName)
                            If dataTextField Is Nothing OrElse dataTextField.Trim = "" Then
                                dataTextField = dataValueFieldString
                            End If

                            Dim item As New ListItem(dataTextField, dataValueFieldString)
                            
                            If selectedCount < maxItems AndAlso Not SupplierIDFilter.Items.Contains(item)
                                
                                Me.SupplierIDFilter.Items.Add(item)
                                selectedCount += 1								
                            End If
                        End If
                    Next
				    cursor += 1
				Loop While records.Length = maxItems AndAlso selectedCount < maxItems
        	End If
            
			MiscUtils.SetSelectedValue(Me.SupplierIDFilter, selectedValue)
			
			If Me.SupplierIDFilter.SelectedValue Is Nothing OrElse IsNothing(selectedValue) OrElse selectedValue.Count=0 Then
                Me.SupplierIDFilter.SelectedValue = "--ANY--"
            End If
        End Sub	
		
	
		
        ''' <summary>
        ''' Empty hook. A subclass can add conditions here to restrict which categories appear in
        ''' the filter list.
        ''' </summary>
        Public Overridable Function CreateWhereClause_CategoryIDFilter() As WhereClause		
            Dim wc As WhereClause = New WhereClause()
            ' Add additional where clauses to restrict set of records displayed in the list.
            Return wc
        End Function
        
        Public Overridable Function CreateWhereClause_SupplierIDFilter() As WhereClause		
            Dim wc As WhereClause = New WhereClause()
            ' Add additional where clauses to restrict set of records displayed in the list.
            Return wc
        End Function

        ''' <summary>
        ''' Empty hook, called by SaveData before GetUIData.
        ''' </summary>
        Public Overridable Sub Validate() 
            
        End Sub

        ''' <summary>
        ''' Deletes the shown row using the key stored in RecordUniqueId. A record flagged as new is
        ''' left alone, because it has no stored key.
        ''' </summary>
        Public Overridable Sub Delete() 
         ' If this record is a new record then do not delete.
          If (Me.IsNewRecord) Then
            Return
          End If

          ' RecordUniqueId holds the key XML written by DataBind. It survives postbacks through
          ' view state.
          Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)

            BaseProductsTable.DeleteRecord(pkValue)
        End Sub
        

        ''' <summary>
        ''' Reloads and rebinds only when needed, inside a database transaction. Any failure is
        ''' reported as a browser alert instead of propagating, and the transaction is ended in
        ''' every case.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                                    
                ' The reload is skipped after an error elsewhere on the page, so the user's input
                ' and the error state stay visible. Otherwise it runs for a page refresh or when a
                ' handler set DataChanged or ResetData.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                      
                    ' Re-load the data and update data bound controls that 
                    ' reflect data
                    ' Only do this is this is a Page Refresh or something else
                    ' has changed. 
                    
                    Me.LoadData() 
                    Me.DataBind()
            
                End If
                                        
                Me.RegisterPostback()
                
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
		
        ''' <summary>
        ''' Stores the filter selections, the search text, the sort order and the page index so the
        ''' next visit can restore them in Control_Init. The redirect buttons request this by
        ''' setting ShouldSaveControlsToSession.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession() 
            MyBase.SaveControlsToSession()

                        ' Save filter controls to values to session.
            
             Dim CategoryIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(CategoryIDFilter, Nothing)
            Dim CategoryIDFilterSelectedValuesString As String = ""
			Dim sessionValue As String
            If (CategoryIDFilterSelectedValues IsNot Nothing) Then
               	For Each sessionValue In CategoryIDFilterSelectedValues
                    ' Each value is prefixed with a comma. For example, selections 2 and 5 produce
                    ' ",2,5", which is the form Control_Init and SetCategoryIDFilter split.
                    CategoryIDFilterSelectedValuesString += "," & sessionValue
                Next
            End If
        	Me.SaveToSession(Me.CategoryIDFilter, CategoryIDFilterSelectedValuesString)
        
            Me.SaveToSession(Me.ProductsSearch, Me.ProductsSearch.Text)
    
            Dim SupplierIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(SupplierIDFilter, Nothing)
            Dim SupplierIDFilterSelectedValuesString As String = ""
            If (SupplierIDFilterSelectedValues IsNot Nothing) Then
               	For Each sessionValue In SupplierIDFilterSelectedValues
                    SupplierIDFilterSelectedValuesString += "," & sessionValue
                Next
            End If
        	Me.SaveToSession(Me.SupplierIDFilter, SupplierIDFilterSelectedValuesString)
        

            If (CurrentSortOrder IsNot Nothing) Then
                ' The sort order is saved as XML, the same form that Control_Init reads back with
                ' OrderBy.FromXmlString.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
   
        End Sub
'AJAX Method to save Filter values to Session variables
        Protected Sub SaveControlsToSession_Ajax() 
            ' Save filter controls to values to session.
            
             Dim CategoryIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(CategoryIDFilter, Nothing)
            Dim CategoryIDFilterSelectedValuesString As String = ""
			Dim sessionValue As String
            If (CategoryIDFilterSelectedValues IsNot Nothing) Then
               	For Each sessionValue In CategoryIDFilterSelectedValues
                    CategoryIDFilterSelectedValuesString += "," & sessionValue
                Next
            End If
        	' These _Ajax copies are written on every Load. The autocomplete overload of
        	' CreateWhereClause reads them instead of the controls.
        	Me.SaveToSession("CategoryIDFilter_Ajax", CategoryIDFilterSelectedValuesString)
        
            Me.SaveToSession("ProductsSearch_Ajax", Me.ProductsSearch.Text)
    
            Dim SupplierIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(SupplierIDFilter, Nothing)
            Dim SupplierIDFilterSelectedValuesString As String = ""
            If (SupplierIDFilterSelectedValues IsNot Nothing) Then
               	For Each sessionValue In SupplierIDFilterSelectedValues
                    SupplierIDFilterSelectedValuesString += "," & sessionValue
                Next
            End If
        	Me.SaveToSession("SupplierIDFilter_Ajax", SupplierIDFilterSelectedValuesString)
        
        	' The page path goes into plain session, and the autocomplete overload uses it to
        	' build the _Ajax key names.
        	System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
        End Sub
        ''' <summary>
        ''' Removes only the values meant to be used once: the filters, the search text and the page
        ''' index. Order_By is kept, so the sort persists.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession() 
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
              
            Me.RemoveFromSession(Me.CategoryIDFilter)        
            Me.RemoveFromSession(Me.ProductsSearch)        
            Me.RemoveFromSession(Me.SupplierIDFilter)        
        
            Me.RemoveFromSession(Me, "Page_Index")
            
            
        End Sub

        ''' <summary>
        ''' Restores IsNewRecord, PageIndex and the sort order from view state. Because this runs
        ''' after Control_Init, these values take precedence over the session values on postbacks.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordStr As String = CStr(ViewState("IsNewRecord"))
            If (Not isNewRecordStr Is Nothing AndAlso not isNewRecordStr.Trim = "") Then
                IsNewRecord = Boolean.Parse(isNewRecordStr)
            End If
            
           ' Load view state for pagination control.
            
            Dim pageIndexStr As String = CStr(ViewState("Page_Index"))
            If (Not pageIndexStr Is Nothing) Then
                ' SaveViewState stores an Integer here. CStr followed by CInt converts it back,
                ' and a missing entry leaves PageIndex unchanged.
                Me.PageIndex = CInt(pageIndexStr)
            End If

            Dim orderByStr As String = CType(ViewState("ProductsRecordControl_OrderBy"), String)
            
            If (orderByStr IsNot Nothing AndAlso Not orderByStr.Trim = "") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                ' Without a saved sort, a new OrderBy(True, True) is used, matching Control_Init's
                ' default.
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
          
        End Sub

        ''' <summary>
        ''' Writes IsNewRecord, CheckSum, PageIndex and the sort XML into view state before the base
        ''' class serializes it.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
                        
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
								
            ' Save pagination state.
            
            ViewState("Page_Index") = Me.PageIndex

            If (Me.CurrentSortOrder IsNot Nothing) Then
                ViewState("ProductsRecordControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            Return MyBase.SaveViewState()
        End Function

    '   START ##### : Event handlers and methods for the Pagination Control
        
        Public Overridable Sub ProductsPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
                                        
                
                ' Resets to the first record. LoadData picks up the new index during PreRender.
                Me.PageIndex = 0
                Me.DataChanged = True


            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub
        
        Public Overridable Sub ProductsPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
                                        
                
                ' LoadData turns this flag into PageIndex = TotalPages - 1.
                Me.DisplayLastPage = True
                Me.DataChanged = True


            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub
        
        Public Overridable Sub ProductsPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
                                        
                
                ' No upper bound is checked here. LoadData clamps an index past the last fetched
                ' record back onto it.
                Me.PageIndex += 1
                Me.DataChanged = True


            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub
        
        Public Overridable Sub ProductsPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
            Try
                                        
                
                Me.DataChanged = True
                ' The current-page text is 1-based, so it is converted to a 0-based index.
                ' Non-numeric text throws, and the exception is shown as an alert.
                Me.PageIndex = Integer.Parse(Me.ProductsPagination.CurrentPage.Text) - 1


            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub
        
        Public Overridable Sub ProductsPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
                                        
                
                ' Stays on the first record without requesting a reload.
                If Me.PageIndex > 0 Then
                        Me.PageIndex -= 1
                    Me.DataChanged = True
                End If


            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub
        
        
    '   END ##### : Event handlers and methods for the Pagination Control
    
        Protected Overridable Sub CategoryIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub
        Protected Overridable Sub SupplierIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub
        

    '   START ##### : Event handlers and methods for the Button Controls.
        
        Public Overridable Sub ProductsCopyButton_Click(           ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            
            ' The {ProductsRecordControl:PK} token is replaced with the shown record's key by
            ' ModifyRedirectUrl, so the add page opens pre-filled from this product.
            Dim url As String = "../Products/AddProducts.aspx?Products={ProductsRecordControl:PK}"
            Dim shouldRedirect As Boolean = True
            Dim target As String = Nothing
            
            Dim errMsg As String = Nothing
            Dim previousCommand As String = Nothing
            Dim redirectClientID As String = Nothing

            Try
                
                ' URL evaluation runs inside a transaction. A failure rolls back, cancels the
                ' redirect and shows an alert.
                DbUtils.StartTransaction
	            
                ' This control replaces its own tokens first, then the page applies its own URL
                ' processing to the result.
                url = Me.ModifyRedirectUrl(url, "", false)
                url = Page.ModifyRedirectUrl(url, "", false)

                Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            
            ' Upon Success take the confirmed action and do the post processing.
            
            If shouldRedirect Then   
                Me.Page.ShouldSaveControlsToSession = True
                ' ShouldSaveControlsToSession is set before leaving, so the filters and paging can
                ' be restored on return.
                Me.Page.Response.Redirect(url)
            Else
                
				If target IsNot Nothing AndAlso Not shouldRedirect Then 
                    Me.Page.ShouldSaveControlsToSession = True
                    Me.Page.CloseWindow(True)
                End If         
            End If
           End Sub
  
        Public Overridable Sub ProductsDeleteButton_Click(           ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
                
                DbUtils.StartTransaction
                
                ' A page refresh re-posts the same click. Skipping the delete in that case avoids
                ' acting twice on one confirmation.
                If Not Me.Page.IsPageRefresh Then
                
                    ' GetRecord falls back to RecordUniqueId. With neither a record nor a key, the
                    ' localized NoRecSelected error is shown.
                    If IsNothing(Me.GetRecord) Then
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                    End If
				    
                    Me.Delete()
                    
                    Me.DataChanged = True
                    Me.ResetData = True
                
                End If
                
                Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
    
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction
            End Try

 End Sub
  
        Public Overridable Sub ProductsEditButton_Click(           ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            
            ' The {PK} token is resolved against this control's record by EvaluateExpressions, in
            ' the same way as the copy URL.
            Dim url As String = "../Products/EditProducts.aspx?Products={PK}"
            Dim shouldRedirect As Boolean = True
            Dim target As String = Nothing
            
            Dim errMsg As String = Nothing
            Dim previousCommand As String = Nothing
            Dim redirectClientID As String = Nothing

            Try
                
                DbUtils.StartTransaction
	            
                url = Me.ModifyRedirectUrl(url, "", false)
                url = Page.ModifyRedirectUrl(url, "", false)

                Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            
            ' Upon Success take the confirmed action and do the post processing.
            
            If shouldRedirect Then   
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            Else
                
				If target IsNot Nothing AndAlso Not shouldRedirect Then 
                    Me.Page.ShouldSaveControlsToSession = True
                    Me.Page.CloseWindow(True)
                End If         
            End If
           End Sub
  
        Public Overridable Sub ProductsNewButton_Click(           ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            
            ' The URL has no "{" token, so EvaluateExpressions does not require a current record
            ' for this button.
            Dim url As String = "../Products/AddProducts.aspx"
            Dim shouldRedirect As Boolean = True
            Dim target As String = Nothing
            
            Dim errMsg As String = Nothing
            Dim previousCommand As String = Nothing
            Dim redirectClientID As String = Nothing

            Try
                
                DbUtils.StartTransaction
	            
                url = Me.ModifyRedirectUrl(url, "", false)
                url = Page.ModifyRedirectUrl(url, "", false)

                Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            
            ' Upon Success take the confirmed action and do the post processing.
            
            If shouldRedirect Then   
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            Else
                
				If target IsNot Nothing AndAlso Not shouldRedirect Then 
                    Me.Page.ShouldSaveControlsToSession = True
                    Me.Page.CloseWindow(True)
                End If         
            End If
           End Sub
  
        Public Overridable Sub ProductsRefreshButton_Click(           ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            
            Try
                                                   

                ' Locates the ProductsRecordControl on the page and sets its ResetData flag, so
                ' PreRender reloads it from the database.
                Dim ProductsRecordControlControl As ProductsRecordControl = CType(Me.Page.FindControlRecursively("ProductsRecordControl"), ProductsRecordControl)
                ProductsRecordControlControl.ResetData = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub
  
        Public Overridable Sub ProductsResetButton_Click(           ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            
            Try
                                                   
                
        ' Clears both filters, the search text and the record key. Unlike ResetControl, PageIndex
        ' is left unchanged, and LoadData clamps it to the new results.
        Me.CategoryIDFilter.ClearSelection()
        Me.SupplierIDFilter.ClearSelection()
        Me.ProductsSearch.Text = ""
        Me.RecordUniqueId = Nothing
  
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub
  
        Public Overridable Sub ProductsFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                
                
                ' The filter and search values are already posted with the form, so the button
                ' only needs to request a reload.
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try

        End Sub
        Public Overridable Sub ProductsSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                
                
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try

        End Sub
        
    '   End #####: Event handlers and methods for the Button Controls.
   
    
        Public Overridable Property PreviousUIData() As Hashtable = New Hashtable()

        ''' <summary>
        ''' True until DataBind sees a record that IsCreated. Delete and SaveViewState rely on this
        ''' value.
        ''' </summary>
        Public Overloads Overridable Property IsNewRecord() As Boolean = True

        ''' <summary>
        ''' Set by event handlers and SaveData. Control_PreRender reloads the data when this flag is
        ''' True.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean = False

        ''' <summary>
        ''' Also triggers a reload in Control_PreRender. It is set by Refresh, by delete and by
        ''' SaveData.
        ''' </summary>
        Public Overridable Property ResetData() As Boolean = False

        
        ''' <summary>
        ''' Kept in view state so that the shown record's key survives postbacks after DataSource is
        ''' gone.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseProductsRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseProductsRecordControl_Rec") = value
            End Set
        End Property
		
        ''' <summary>
        ''' The record currently bound. It is not kept across requests, and LoadData sets it again
        ''' on each reload.
        ''' </summary>
        Public Property DataSource() As ProductsRecord
            Get
                Return _DataSource
            End Get
            Set(ByVal value As ProductsRecord)
                _DataSource = value
            End Set
        End Property
        Private _DataSource As ProductsRecord

        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
        Private _checkSum As String
        
        ' Pagination properties 
        ' This group of properties are used to configure the Pagination control. 
        
        Public Property TotalPages() As Integer 
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer
 
        ''' <summary>
        ''' The zero-based position of the shown record among the matches, since each page shows one
        ''' record.
        ''' </summary>
        Public Property PageIndex() As Integer 
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer
        
        ''' <summary>
        ''' Not read by LoadData, which pages one record at a time. It only affects the TotalRecords
        ''' setter.
        ''' </summary>
        Public Property PageSize() As Integer 
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property
        Private _PageSize As Integer
        
        ''' <summary>
        ''' When PageSize is positive, this also recomputes TotalPages. For example, 45 records with
        ''' PageSize 10 give Ceiling(4.5) = 5.
        ''' </summary>
        Public Property TotalRecords() As Integer 
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer

        ''' <summary>
        ''' A one-shot request from the Last button. LoadData consumes it by jumping to the final
        ''' index.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean 
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean
        
        Public Property CurrentSortOrder() As OrderBy 
            Get
                Return _CurrentSortOrder
            End Get
            Set(value As OrderBy)
                _CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing		

		
        ''' <summary>
        ''' Each control property below looks up its control by ID through the whole child tree on
        ''' every access; none of them caches the result.
        ''' </summary>
        Public ReadOnly Property CategoryID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"CategoryID"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property CategoryIDFilter() As System.Web.UI.WebControls.ListBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"CategoryIDFilter"), System.Web.UI.WebControls.ListBox) 
            End Get
        End Property		
        Public ReadOnly Property CategoryIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"CategoryIDLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property CategoryIDLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"CategoryIDLabel1"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property Discontinued() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"Discontinued"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property DiscontinuedLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"DiscontinuedLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property ProductName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductName"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property ProductNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductNameLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property ProductsCopyButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsCopyButton"), System.Web.UI.WebControls.ImageButton) 
            End Get
        End Property		
        Public ReadOnly Property ProductsDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsDeleteButton"), System.Web.UI.WebControls.ImageButton) 
            End Get
        End Property		
        Public ReadOnly Property ProductsEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsEditButton"), System.Web.UI.WebControls.ImageButton) 
            End Get
        End Property		
        ''' <summary>
        ''' Declared as a theme button interface. Control_Load attaches the click handler to its
        ''' inner Button.
        ''' </summary>
        Public ReadOnly Property ProductsFilterButton() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsFilterButton"), IThemeButton) 
            End Get
        End Property		
        Public ReadOnly Property ProductsNewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsNewButton"), System.Web.UI.WebControls.ImageButton) 
            End Get
        End Property		
        ''' <summary>
        ''' Provides the First, Previous, Next, Last and page-size buttons, plus the CurrentPage and
        ''' TotalPages labels, used by BindPaginationControls.
        ''' </summary>
        Public ReadOnly Property ProductsPagination() As IPaginationShort
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsPagination"), IPaginationShort) 
            End Get
        End Property		
        Public ReadOnly Property ProductsRefreshButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsRefreshButton"), System.Web.UI.WebControls.ImageButton) 
            End Get
        End Property		
        Public ReadOnly Property ProductsResetButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsResetButton"), System.Web.UI.WebControls.ImageButton) 
            End Get
        End Property		
        Public ReadOnly Property ProductsSearch() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsSearch"), System.Web.UI.WebControls.TextBox) 
            End Get
        End Property		
        Public ReadOnly Property ProductsSearchButton() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsSearchButton"), IThemeButton) 
            End Get
        End Property		
        Public ReadOnly Property ProductsTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ProductsTitle"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property QuantityPerUnit() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"QuantityPerUnit"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property QuantityPerUnitLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"QuantityPerUnitLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property ReorderLevel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ReorderLevel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property ReorderLevelLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"ReorderLevelLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property SupplierID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"SupplierID"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property SupplierIDFilter() As System.Web.UI.WebControls.ListBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"SupplierIDFilter"), System.Web.UI.WebControls.ListBox) 
            End Get
        End Property		
        Public ReadOnly Property SupplierIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"SupplierIDLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property SupplierIDLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"SupplierIDLabel1"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"UnitPrice"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property UnitPriceLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"UnitPriceLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property UnitsInStock() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"UnitsInStock"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property UnitsInStockLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"UnitsInStockLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property UnitsOnOrder() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"UnitsOnOrder"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		
        Public ReadOnly Property UnitsOnOrderLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"UnitsOnOrderLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property		

        
                ''' <summary>
                ''' Hands URL token replacement to the page, passing this control so that record
                ''' tokens resolve against it.
                ''' </summary>
                Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)

                End Function
                ''' <summary>
                ''' Resolves the URL against the current record. Errors raised while getting the
                ''' record are ignored here.
                ''' </summary>
                Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
         ' Check for ProductsRecordControl:

            Dim rec As ProductsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            ' A URL with a "{" token needs a record. For example, an edit URL with no record shown
            ' raises the localized NoRecSelected error.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Record could not be obtained. This is possibly cause the target row has been deleted.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            ' A URL without tokens is evaluated with a null record, which is how the New button
            ' works without a current product.
            Return Me.EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt)			                
        End Function
        
        ''' <summary>
        ''' Prefers the record already loaded in this request, then reloads it from its stored key,
        ''' and otherwise returns Nothing.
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

        ''' <summary>
        ''' Shadows the base Page property with the application page type, so resource lookups and
        ''' the transaction helpers can be called without casts.
        ''' </summary>
        Public ReadOnly Property [Page]() As BaseApplicationPage
            Get
                Return CType(MyBase.Page,BaseApplicationPage)
            End Get
        End Property
      
End Class
  
#End Region

  
End Namespace
