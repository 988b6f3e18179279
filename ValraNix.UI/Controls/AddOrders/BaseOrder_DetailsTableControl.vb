' Drives a paged, sortable, editable grid of order detail rows held in a repeater, filtered to the
' order shown by an OrdersRecordControl found on the same page. Click handlers for paging,
' sorting, adding, deleting and resetting only change state, such as the page index, sort order,
' AddNewRecord and DeletedRecordIds, and set DataChanged. Control_PreRender then calls LoadData,
' which counts and fetches the current page and puts unsaved new rows at the front, and DataBind,
' which binds each repeater row and the footer total. Sort order, page index, page size and
' pending deletes carry across postbacks through view state and the session. Deletes are held back
' as a bracketed id list until SaveData runs. FormatSuggestions builds a trimmed, quoted display
' snippet around a type-ahead match.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Imports ValraNix.Business
Imports ValraNix.Data
Imports System.Text
Imports System.Text.RegularExpressions

#End Region

  
Namespace Controls.AddOrders

#Region "Class BaseOrder_DetailsTableControl"

''' <summary>
''' The BaseOrder_DetailsTableControl class is generated
''' to provide the "Page code behind" for the Order_DetailsTableControl control.
''' </summary>
Public class BaseOrder_DetailsTableControl
        Inherits BaseApplicationTableControl
  
#Region "Member Variables"

''' <summary>
''' Comma-separated "[id]" entries for saved rows hidden by a deferred delete, for example
''' "[5],[7]". SaveData deletes those rows and then clears the list.
''' </summary>
Private _DeletedRecordIds As String

''' <summary>
''' One hashtable of preserved UI values per displayed row, in the same order as DataSource.
''' DataBind hands entry i to row i.
''' </summary>
Private _UIData as List(Of Hashtable) = New List(Of Hashtable)

Private _PageSize As Integer
Private _PageIndex As Integer 

''' <summary>
''' Assigning TotalRecords through its property also recomputes TotalPages from PageSize.
''' </summary>
Private _TotalRecords As Integer
Private _TotalPages As Integer
''' <summary>
''' Set by the last-page button. LoadData then moves PageIndex to the final page once TotalPages is
''' known.
''' </summary>
Private _DisplayLastPage As Boolean   

''' <summary>
''' Either DataChanged or ResetData makes Control_PreRender reload and rebind. ResetData also makes
''' AddNewRecords ignore the values posted in new rows.
''' </summary>
Private _DataChanged As Boolean = False
Private _ResetData As Boolean = False
''' <summary>
''' Number of blank rows that the next AddNewRecords call puts at the top. That call sets it back to
''' zero.
''' </summary>
Private _AddNewRecord As Integer = 0
Private _CurrentSortOrder As OrderBy = Nothing     

''' <summary>
''' Records bound to the repeater, in display order. New unsaved records come first.
''' </summary>
Private _DataSource() As Order_DetailsRecord = Nothing        
#End Region
  
#Region "Properties"

Public Property DeletedRecordIds() As String
    Get
        Return Me._DeletedRecordIds
    End Get
    Set(ByVal value As String)
        Me._DeletedRecordIds = value
    End Set
End Property

''' <summary>
''' Overridable hook with no body. DataBind calls it, together with the other Set...Label methods,
''' after all rows are bound.
''' </summary>
Public Overridable Sub SetDiscountLabel()

    
End Sub

Public Overridable Sub SetExtendedPriceLabel()

    
End Sub

Public Overridable Sub SetProductIDLabel1()

    
End Sub

Public Overridable Sub SetQuantityLabel()

    
End Sub

Public Overridable Sub SetTotalLabel()

        
            ' The formula is a quoted literal, so it evaluates to the plain text Total for the
            ' footer label.
            Me.TotalLabel.Text = Me.EvaluateFormula("""Total""", nothing, nothing)
        
    
End Sub

Public Overridable Sub SetUnitPriceLabel1()

    
End Sub


Public Overridable Sub SetTotal()

        
                ' The formula sums the ExtendedPrice column through the table-level Total function
                ' and formats the result with the "c" currency format for the footer literal.
                Me.Total.Text = Me.EvaluateFormula("FORMAT( Order_DetailsTableControl.Total(""ExtendedPrice""), ""c"")", nothing, nothing)
            
End Sub
          
''' <summary>
''' Restores the sort order, page size and page index that SaveControlsToSession stored. The
''' defaults are page size 10 and the first page. Those session entries are then cleared, so they
''' are used only at this initialization.
''' </summary>
Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
    ' Control Initializations.
    ' Initialize the table's current sort order.
    
    If (InSession(Me, "Order_By")) Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
    Else
        Me.CurrentSortOrder = New OrderBy(true, true)
    End If   

    ' Setup default pagination settings.
    Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
    Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
    
    
    ' Removing save control from the session - do this only when the form initializes.
    Me.ClearControlsFromSession()  
End Sub

''' <summary>
''' Handlers added with AddHandler do not survive between requests, so they are attached again on
''' every load. The page path is also stored in the session for the CreateWhereClause overload that
''' reads it.
''' </summary>
Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    Me.SaveControlsToSession_Ajax()
      
    ' Show confirmation message on Click
    Me.Order_DetailsDeleteButton.Attributes.Add("onClick", "return (confirm('" + (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") + "'));")
  
        ' Setup the pagination events.
        
          AddHandler Me.Order_DetailsPagination.FirstPage.Click, AddressOf Order_DetailsPagination_FirstPage_Click
        
          AddHandler Me.Order_DetailsPagination.LastPage.Click, AddressOf Order_DetailsPagination_LastPage_Click
        
          AddHandler Me.Order_DetailsPagination.NextPage.Click, AddressOf Order_DetailsPagination_NextPage_Click
        
          AddHandler Me.Order_DetailsPagination.PageSizeButton.Click, AddressOf Order_DetailsPagination_PageSizeButton_Click
        
          AddHandler Me.Order_DetailsPagination.PreviousPage.Click, AddressOf Order_DetailsPagination_PreviousPage_Click
        

      
        ' Setup the sorting events.
        
          AddHandler Me.DiscountLabel.Click, AddressOf DiscountLabel_Click
        
          AddHandler Me.ProductIDLabel1.Click, AddressOf ProductIDLabel1_Click
        
          AddHandler Me.QuantityLabel.Click, AddressOf QuantityLabel_Click
        
          AddHandler Me.UnitPriceLabel1.Click, AddressOf UnitPriceLabel1_Click
        

    ' Setup the button events.
    
          AddHandler Me.Order_DetailsAddButton.Click, AddressOf Order_DetailsAddButton_Click
        
          AddHandler Me.Order_DetailsDeleteButton.Click, AddressOf Order_DetailsDeleteButton_Click
        
          AddHandler Me.Order_DetailsResetButton.Click, AddressOf Order_DetailsResetButton_Click
        
End Sub

#End Region

   
#Region "Current Record"

    ' This only includes the methods for dealing with single records.  Methods for dealing with multiple records are defined in the 
    ' DataHandler class.
    
''' <Summary>
''' Loads the data source for this control.
''' </Summary>
Public Overridable Sub LoadData()
    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
    Try
 
        ' The WHERE clause will be empty when displaying all records in table.
        Dim wc As WhereClause = CreateWhereClause()      
        ' Call to WhereClause.RunQuery should return False if well known to return zero records. For e.g. the utility 
        ' classes can set the value of "RunQuery" to false on the Where Clause programmatically.
        If wc IsNot Nothing AndAlso wc.RunQuery = False Then          
            ' Initialize an empty array of records 
            Dim alist0 As New ArrayList(0)
            ' CreateWhereClause sets RunQuery to False when no order is selected. In that case no
            ' count or fetch runs, and the grid shows only the blank rows requested through
            ' AddNewRecord.
            Me.DataSource = DirectCast(alist0.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())      
            ' Add records to the list if needed.
            Me.AddNewRecords()
            Return
        End If
        
        ' Call OrderBy property passing in the sort columns. This can be modified by the developer to include custom sorting logic.
        Dim orderBy As OrderBy = CreateOrderBy()
        
        GetPageSize()     
        
        ' The TotalRecords setter divides by PageSize, so PageSize must already be set here. For
        ' example, 23 records at page size 10 gives Ceiling(2.3) = 3 pages.
        Me.TotalRecords = BaseOrder_DetailsTable.GetRecordCount(wc)
        
        ' Clamps the page index into range. With 3 pages, a stored index of 5 or a last-page
        ' request becomes 2. With zero pages, or a negative index, it becomes 0.
        If (Me.TotalPages <= 0 OrElse Me.PageIndex < 0) Then
            Me.PageIndex = 0
        ElseIf (Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages) Then
            Me.PageIndex = Me.TotalPages - 1
        End If
        
        ' When the query matches nothing, DataSource becomes an empty array rather than Nothing,
        ' so DataBind still binds the pager and footer.
        If Me.TotalRecords <= 0  Then
            ' No records matching query. Initialize an empty array of records.
            Dim alist As New ArrayList(0)
            Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())                     
         ElseIf AddNewRecord > 0 Then
            ' When a blank row is being added, the database is not queried again. Existing rows
            ' are rebuilt from their posted values so unsaved edits survive, and their UI state
            ' goes into UIData in the same order.
            Dim postdata As New ArrayList()
            Dim rc As Order_DetailsTableControlRow
            For Each rc In Me.GetRecordControls()
                ' New rows are skipped here because AddNewRecords adds them again from their input
                ' fields.
                If Not rc.IsNewRecord Then
                    rc.DataSource = rc.GetRecord()
                    rc.GetUIData()
                    postdata.Add(rc.DataSource)
                    
                    Me.UIData.Add(rc.PreservedUIData())
                End If
            Next
            Me.DataSource = DirectCast(postdata.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
        Else
            ' Get the records from the database
            Me.DataSource = BaseOrder_DetailsTable.GetRecords(wc, orderBy, Me.PageIndex, Me.PageSize)
        End If   

      
        ' Add records to the list if needed.
        Me.AddNewRecords()
        
        ' The toggle-all checkbox is cleared after every reload, because the row selections it
        ' stood for no longer apply.
        Me.Order_DetailsToggleAll.Checked = False
        
        
  
    Catch ex As Exception
        ' Report the error message to the end user
        Dim msg As String = ex.Message
        If ex.InnerException IsNot Nothing Then
          msg += " InnerException: " + ex.InnerException.Message
        End If
        ' The rethrown exception's message joins the outer and inner messages. Its inner exception
        ' is ex.InnerException, not ex.
        Throw New Exception(msg, ex.InnerException)
    End Try
End Sub


'   Bind Data to the Table Control
    Public Overrides Sub DataBind()
        ' The base control binds first, then this method binds the pager, repeater rows, header
        ' hooks and formulas.
        MyBase.DataBind()
        '   Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' DataSource is Nothing until LoadData has run, and in that case nothing here is
            ' bound.
            Return
        End If

        ' Called with the ProductID column and the whole DataSource before any row is bound.
        Me.PreFetchForeignKeyValues()       

        ' Setup the pagination controls.
        BindPaginationControls()

        ' Bind the repeater with the list of records.
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then
            Return
        End If
        rep.DataSource = Me.DataSource
        ' The repeater is bound to the same array used below, so repeater item i corresponds to
        ' DataSource(i).
        rep.DataBind()

        ' Call the Set methods for each controls on the panel
      
        Dim index as integer = 0
        Dim recCtl As Order_DetailsTableControlRow         
        For Each item As RepeaterItem In rep.Items
            recCtl = CType(item.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)     
            recCtl.DataSource = Me.DataSource(index)                         
              
            ' UIData can be shorter than the row list. Rows past its end get no previous UI data.
            If Me.UIData.Count > index Then
                recCtl.PreviousUIData = Me.UIData(index)
            End If           
       
            recCtl.DataBind()
            ' Rows pending deletion stay bound but hidden, so SaveData can still find them and
            ' delete them.
            recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)     
            index += 1
         Next 
      
    
        Me.SetDiscountLabel
            
        Me.SetExtendedPriceLabel
            
        Me.SetProductIDLabel1
            
        Me.SetQuantityLabel
            
        Me.SetTotalLabel
            
        Me.SetUnitPriceLabel1
            
        Me.SetFormulaControls()

    End Sub


    ''' <summary>
    ''' Runs after the rows are bound and updates the footer Total.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()
  
        Dim recCtl As Order_DetailsTableControlRow
        For Each recCtl In Me.GetRecordControls()
        Next
    
        Me.SetTotal
            
    End Sub

    ''' <summary>
    ''' Returns early when there is no data to prefetch for.
    ''' </summary>
    Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If
        Page.PregetDfkaRecords(BaseOrder_DetailsTable.ProductID, Me.DataSource)
    End Sub

  
    ''' <summary>
    ''' Overridable hook with no body, called at the start of Control_PreRender.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
  
        
    End Sub
  
  ''' <summary>
  ''' Evaluates a formula with this control as the calling control and an optional record as its
  ''' data source. A Nothing result becomes "". With a format string the result goes through
  ''' BaseFormulaUtils.Format; otherwise ToString is used. The Set methods pass Nothing for the
  ''' format.
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                   Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, _
                                   Optional format As String = Nothing) As String
    Dim eval As New FormulaEvaluator()
    eval.DataSource = dataSourceForEvaluate
    eval.CallingControl = Me  
    Dim result As Object = eval.Evaluate(formula)
    If result Is Nothing Then
      Return ""    
    End If
    If format IsNot Nothing Then
      Return BaseFormulaUtils.Format(result, format)
    End If
    Return result.ToString()
  End Function

#End Region
  
#Region "Reset Control"

''' <summary>
''' Restores the session sort order, or a new default, and returns to the first page. The page size
''' is left unchanged.
''' </summary>
Public Overridable Sub ResetControl()
    
    ' Control Initializations.
    ' Initialize the table's current sort order.
    
    Me.CurrentSortOrder.Reset()
    
    If (InSession(Me, "Order_By")) Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
    Else
        Me.CurrentSortOrder = New OrderBy(true, true)
    End If 

    ' Setup default pagination settings.

    
    Me.PageIndex = 0
    

   
End Sub

#End Region

#Region "Pagination Related"

    ' Bind the pagination controls.
    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        ' Bind the buttons for Order_DetailsTableControl pagination.

        
          Me.Order_DetailsPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
          ' LastPage and NextPage are off on the final page. With zero pages, TotalPages - 1 is
          ' -1, which a clamped PageIndex never equals, so they are switched off explicitly.
          Me.Order_DetailsPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
          If Me.TotalPages = 0 Then
              Me.Order_DetailsPagination.LastPage.Enabled = False
          End If
        
          Me.Order_DetailsPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
          If Me.TotalPages = 0 Then
              Me.Order_DetailsPagination.NextPage.Enabled = False
          End If
        
          ' FirstPage and PreviousPage are off whenever the first page is shown.
          Me.Order_DetailsPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
          
        ' Bind the pagination labels.
        
          If Me.TotalPages > 0 Then
            ' The page number is shown one-based, so index 2 displays as "3". With no pages it
            ' displays as "0".
            Me.Order_DetailsPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
          Else 
            Me.Order_DetailsPagination.CurrentPage.Text = "0"
          End If
          Me.Order_DetailsPagination.PageSize.Text = Me.PageSize.ToString()
          Me.Order_DetailsPagination.TotalItems.Text = Me.TotalRecords.ToString()
          Me.Order_DetailsPagination.TotalPages.Text = Me.TotalPages.ToString()
        
    End Sub
#End Region
  
#Region "Events"

    
'   Save the data of all records and carry out any pending deletes.
Public Overridable Sub SaveData()
    ' Get all of the records on the currently-displayed record page.
    Dim recList As Order_DetailsTableControlRow()  = Me.GetRecordControls()
    
    ' Save data for each record
    Dim recCtl As Order_DetailsTableControlRow      
    ' Rows pending deletion are deleted, and visible rows are saved. Hidden new rows, deleted
    ' before they were ever saved, are neither saved nor deleted.
    For Each recCtl In recList
        If Me.InDeletedRecordIds(recCtl) Then
            ' Delete any pending deletes
            recCtl.Delete()      
        ElseIf (recCtl.Visible) Then
            recCtl.SaveData()
        End If
    Next

  
    ' Update any affected data.
  
    Me.DataChanged = True
    ' Both flags are set, so PreRender reloads from the database and AddNewRecords ignores the
    ' values that were posted.
    Me.ResetData = True
  
    
    For Each recCtl In Me.GetRecordControls()
        
        ' After saving, every row counts as existing, so a later deferred delete records its id
        ' instead of only hiding it.
        recCtl.IsNewRecord = False
        
    Next

    ' Clean out the list of ids marked for deletion
    Me.DeletedRecordIds = Nothing  
End Sub

#End Region

#Region "Helper Properties"
  
    ''' <summary>
    ''' Returns the live CurrentSortOrder object itself, so a caller that changes it changes the
    ''' table's sort.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy 
        ' Order the records in this table by the current sort order.
        
        Return Me.CurrentSortOrder            
    End Function  

    
    ''' <summary>
    ''' Filters to the OrderID of the OrdersRecordControl record found anywhere on the page. If that
    ''' control, its record or its OrderID is Nothing, RunQuery is set to False and LoadData skips
    ''' the query. On success the key is stored as XML in the session for the other overload.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' When adding any new tables here, be sure to also add them to the
        ' overload of CreateWhereClause below.
        
          Order_DetailsTable.Instance.InnerFilter = Nothing
          
        Dim An_OrdersSearchRecordControl0 As OrdersRecordControl
        Dim wc As WhereClause = New WhereClause()
        ' We want to return only the records where the joined table is related to the currently selected record in the 
        ' OrdersRecordControl.
        Dim keySet As New KeyValue()  
          ' The search starts at the page, not at this control, so the orders control can sit
          ' anywhere in the page tree.
          An_OrdersSearchRecordControl0 = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page,  "OrdersRecordControl"), OrdersRecordControl)
          
          If Not (IsNothing(An_OrdersSearchRecordControl0)) AndAlso Not(IsNothing(An_OrdersSearchRecordControl0.GetRecord())) AndAlso  _
            Not (IsNothing(CType(An_OrdersSearchRecordControl0.GetRecord(), BaseOrdersRecord).OrderID)) Then 
            
          ' The same OrderID string goes into both the filter and the key set saved below.
          wc.iAND(BaseOrder_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, CType(An_OrdersSearchRecordControl0.GetRecord(), BaseOrdersRecord).OrderID.ToString)
          keySet.AddElement(BaseOrder_DetailsTable.OrderID.InternalName, CType(An_OrdersSearchRecordControl0.GetRecord(), BaseOrdersRecord).OrderID.ToString)
          Else
            
                wc.RunQuery = False
                Return wc
          End If
        ' The session is written only when an order was found. Otherwise an earlier key remains in
        ' place.
        System.Web.HttpContext.Current.Session("Order_DetailsTableControlWhereClause") = keySet.ToXmlString()
      
        Return wc
  End Function

  ''' <summary>
  ''' Rebuilds the OrderID filter from the XML key that the parameterless overload stored in the
  ''' session. Without a valid key, or without an OrderID column in it, the WhereClause is returned
  ''' with no conditions and RunQuery untouched.
  ''' </summary>
  Public Overridable Function CreateWhereClause(ByVal searchText As String, fromSearchControl as String, AutoTypeAheadSearch as String, AutoTypeAheadWordSeparators as String) As WhereClause
        Order_DetailsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
    
    
         ' Get the currently selected records from the WhereClauseRedirect    
                                                                                                                                      
          Dim selectedRecordKeyValue As String
          Dim dvParentSelectedValues as string          
          dvParentSelectedValues = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
          selectedRecordKeyValue = DirectCast(System.Web.HttpContext.Current.Session("Order_DetailsTableControlWhereClause"), String)  
                                                                                                                                              
          ' IsXmlKey checks the session string before XmlToKey parses it.
          If selectedRecordKeyValue IsNot Nothing AndAlso KeyValue.IsXmlKey(selectedRecordKeyValue) Then
                                                                                                                                    
            Dim selectedKeyValue As KeyValue = KeyValue.XmlToKey(selectedRecordKeyValue)
                                                                                                                                              
            If Not IsNothing(selectedKeyValue) AndAlso (selectedKeyValue.ContainsColumn(BaseOrder_DetailsTable.OrderID)) Then 
                                                                                                                                                    
              wc.iAND(BaseOrder_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, selectedKeyValue.GetColumnValue(BaseOrder_DetailsTable.OrderID).ToString)
                                                                                                                                              
            End If
                                                                                                                                    
          End If
                  
        Return wc
  End Function


  ''' <summary>
  ''' Finds prefixText in resultItem, ignoring case under the current culture, and decides whether
  ''' it counts as a match for the search mode. It then cuts a snippet of about columnLength
  ''' characters, marked with "..." according to the display mode, and trims it to the matched line.
  ''' The quoted snippet is added to resultList unless already there, and the function returns True
  ''' only when it added one.
  ''' </summary>
  Public Overridable Function FormatSuggestions(prefixText as String, resultItem as String, columnLength as Integer, AutoTypeAheadDisplayFoundText as String, autoTypeAheadSearch as String, AutoTypeAheadWordSeparators as String, resultList as System.Collections.ArrayList) as Boolean
  
      Dim indexOf As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))      
      Dim buffFoundText As String = ""
      Dim found As Boolean = False
      Dim addToList as Boolean = False
   
      ' In word-start mode, a match that is not at position 0 counts only when it follows a word
      ' separator. AutoTypeAheadWordSeparators is regex pattern text; prefixText is matched literally.
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOf <> 0 Then
        ' The separator pattern is followed by the escaped prefix, so the match index lands on the
        ' separator. For example, separators "[ ]" and prefix "app" in "red apple" match at index
        ' 3.
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If re.IsMatch(resultItem) Then
        	indexOf = re.Match(resultItem).Index
        	found = True
        End If
        
        ' When the matched separator is not a space, "\S*" moves the index back to the start of
        ' the run of non-space characters containing it. For example, "x-apple" with separator "-"
        ' gives index 0.
        If not resultItem.Chars(indexOf).ToString = " " Then
            Dim re1 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)           
            If re1.IsMatch(resultItem) Then
            	indexOf = re1.Match(resultItem).Index    
            	found = True
            End If
        End If
      End If
      
      ' A match counts when it is at position 0, when the word-start search found one, or in
      ' anywhere-in-string mode.
      If indexOf = 0 Or found = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
    
    
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          Dim reFoundText As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso reFoundText.IsMatch(resultItem) Then
	        	' In anywhere mode the index moves back to the start of the word containing the
	        	' match. For example, prefix "app" in "redapple" gives index 0.
	        	indexOf = reFoundText.Match(resultItem).Index
	        	found = True
	      End If
	      
          ' For example, with columnLength 10 and "red apple pie" matched at index 4, the 9
          ' remaining characters fit, giving "...apple pie". Matched at index 0, the text is cut
          ' to "red app...", which is 10 characters.
          If Len(resultItem)-indexOf <= columnLength Then
            If indexOf = 0 Then
              buffFoundText = resultItem
            Else
              buffFoundText = "..." & resultItem.Substring(indexOf, Len(resultItem)-indexOf)
            End If
          Else
            If indexOf = 0 Then
              buffFoundText = resultItem.Substring(indexOf, columnLength-3) & ("...")
            Else 
              ' A match in the middle of a long item reserves 6 characters for the two ellipses.
              buffFoundText = "..." & resultItem.Substring(indexOf, columnLength-6) & ("...") 
            End If
          End If
          
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          ' Assigning the Double result to an Integer rounds half to even, so 15 gives 7.5,
          ' rounded to 8, and 10 gives 5.
          Dim halfColumnLength As Integer = columnLength / 2
          If Len(resultItem) <= columnLength Then
            buffFoundText = resultItem 
          ElseIf indexOf +Len(prefixText) = columnLength Then
            buffFoundText = resultItem.Substring(0, columnLength) & "..."
          ElseIf Len(resultItem)-indexOf < halfColumnLength Then
            ' When fewer than half a column of characters follows the match, the last columnLength
            ' characters are shown.
            buffFoundText = "..." & resultItem.Substring(Len(resultItem)-columnLength, columnLength)                
          ElseIf indexOf <= halfColumnLength Then
            buffFoundText = resultItem.Substring(0, columnLength) & "..."
          Else          
            ' This centres the match: the window starts halfColumnLength characters before it and is
            ' columnLength characters long.
            buffFoundText = "..." & resultItem.Substring(indexOf-halfColumnLength, columnLength) & "..."
          End If
              
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          Dim reWord As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          ' Moves the index to the first whitespace after the match start, or to the end of the
          ' item. For example, "red apple pie" matched at 4 gives index 9.
          If reWord.IsMatch(resultItem, indexOf+1) Then
          	indexOf = reWord.Match(resultItem, indexOf+1).Index
          Else
          	indexOf = resultItem.Length  
          End If
              
          If indexOf > Len(resultItem) Then
            indexOf = Len(resultItem)
          End If
              
          ' When the word end is within one column, the text runs from the start to that point.
          ' For example, with columnLength 10 this gives "red apple...". Otherwise the characters
          ' just before the word end are shown.
          If indexOf <= columnLength Then
            If indexOf = Len(resultItem) Then
              buffFoundText = resultItem.Substring(0, indexOf)
            Else
              buffFoundText = resultItem.Substring(0, indexOf) & "..."
            End If
          Else
            If indexOf = Len(resultItem) Then
              buffFoundText = "..." & resultItem.Substring(indexOf-(columnLength-3), columnLength-3)                      
            Else 
              buffFoundText = "..." & resultItem.Substring(indexOf-(columnLength-6), columnLength-6) & "..."                      
            End If
          End If
        End If
    
        ' Finds the prefix again inside the snippet, because the snippet's positions differ from
        ' resultItem's.
        Dim indexOfSearchText As Integer = buffFoundText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

        Dim reFront As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)                 
        Dim indexOfFront As Integer = -1
        ' Finds the first line break at or after the match. The snippet is cut there, keeping a
        ' trailing "..." if it had one, so multi-line values show only the matched line.
        If indexOfSearchText >= 0 AndAlso reFront.IsMatch(buffFoundText, indexOfSearchText) Then
        	indexOfFront = reFront.Match(buffFoundText, indexOfSearchText).Index
        End If

        If (indexOfFront > -1) Then
          If (buffFoundText.EndsWith("...")) Then
            buffFoundText = buffFoundText.Substring(0, indexOfFront) & ("...") 
          Else 
            buffFoundText = buffFoundText.Substring(0, indexOfFront) 
          End If

        End If
            
        ' RightToLeft searches backward from the match for the nearest earlier line break. The
        ' text after that break is kept, along with any leading "...".
        Dim reBack As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)            
        Dim indexOfBack As Integer = -1
        If indexOfSearchText >= 0 AndAlso reBack.IsMatch(buffFoundText, indexOfSearchText) Then
        	indexOfBack = reBack.Match(buffFoundText, indexOfSearchText).Index
        End If
            
        If (indexOfBack > -1) Then
          If (buffFoundText.StartsWith("...")) Then
            buffFoundText = "..." & buffFoundText.Substring(indexOfBack + reBack.Match(buffFoundText, indexOfSearchText).Length)
          Else 
            buffFoundText = buffFoundText.Substring(indexOfBack + reBack.Match(buffFoundText, indexOfSearchText).Length) 
          End If
        End If
            
        ' Duplicates are checked in the quoted form, the same form that is added.
        If ((buffFoundText IsNot Nothing) AndAlso (Not resultList.Contains("""" & buffFoundText & """"))) Then 
          resultList.Add("""" & buffFoundText & """")
          addToList = True
        End If
            
      End If
      
    Return addToList
  
  End Function
  
#End Region

#Region "Utility functions"

    ' Check the page size entered in the pagination control.
    Protected Overridable Sub GetPageSize()
        
        If Me.Order_DetailsPagination.PageSize.Text.Trim <> "" Then
            Try
            Catch ex As Exception
            End Try
        End If
          
    End Sub
    
    ' Add inserted/updated records in the pending data change list.
    Protected Overridable Sub AddNewRecords()
        
        Dim sv As Integer 
        ' Get the currently submitted data, which will include any inserted/updated
        ' records, and append them to the display list.
        
        Dim newRecordList As ArrayList = new ArrayList()
        Dim newUIDataList as List(Of Hashtable) = new List(Of Hashtable)   
        ' Unless ResetData is set, each visible new row is rebuilt as a record from its Discount,
        ' ProductID, Quantity and UnitPrice inputs. Blank inputs are left unset.
        If Not Me.ResetData Then
          Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
          If rep Is Nothing Then
            Return
          End If
          Dim recCtl As RepeaterItem
          For Each recCtl In rep.Items        
          
          Dim rc As Order_DetailsTableControlRow = CType(recCtl.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
          ' Hidden new rows, removed before ever being saved, are dropped here.
          If rc.Visible AndAlso rc.IsNewRecord Then
            
            Dim rec As New Order_DetailsRecord()
              
            If rc.Discount.Text <> "" Then
              rec.Parse(rc.Discount.Text, BaseOrder_DetailsTable.Discount)
            End If
            ' ProductID is parsed only when the dropdown has a value selected.
            If Utils.MiscUtils.IsValueSelected(rc.ProductID) Then
              rec.Parse(rc.ProductID.SelectedItem.Value, BaseOrder_DetailsTable.ProductID)
            End If
            If rc.Quantity.Text <> "" Then
              rec.Parse(rc.Quantity.Text, BaseOrder_DetailsTable.Quantity)
            End If
            If rc.UnitPrice.Text <> "" Then
              rec.Parse(rc.UnitPrice.Text, BaseOrder_DetailsTable.UnitPrice)
            End If
            ' UI data is collected in step with the records, so both lists keep the same order.
            newUIDataList.Add(rc.PreservedUIData())
            newRecordList.Add(rec)
            
          End If
        Next
        End If

        ' Add any new record to the list.
        
        For sv = 1 To AddNewRecord
          ' Each blank row goes to index 0. With AddNewRecord 1 and two posted rows A and B, the
          ' list becomes blank, A, B.
          newRecordList.Insert(0, New Order_DetailsRecord())
          newUIDataList.Insert(0, New Hashtable())
        Next
        
        ' Reset so that a single add request produces only one blank row.
        AddNewRecord = 0
        
        ' Finally, add any new records to the DataSource.
        
        If newRecordList.Count > 0 Then
          ' LoadData always sets DataSource before calling this method, so the ArrayList
          ' constructor gets a non-Nothing array.
          Dim finalList As ArrayList = new ArrayList(Me.DataSource)
          finalList.InsertRange(0, newRecordList)
          Me.DataSource = DirectCast(finalList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord()) 
        End If
        
        If newUIDataList.Count > 0 Then
          ' Inserted at the front, so UIData indices match the new rows at the front of
          ' DataSource.
          Me.UIData.InsertRange(0, newUIDataList)
        End If
        
    End Sub
    
    ''' <summary>
    ''' New rows have no database row to delete, so they are ignored here. Ids are appended with a
    ''' comma, so the list goes from "" to "[5]" to "[5],[7]".
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As Order_DetailsTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As Order_DetailsTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' The brackets stop a partial match, so id 1 looks for "[1]" and does not match inside
        ' "[12]".
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function


#End Region

  
#Region "Custom Properties"

  
    ''' <summary>
    ''' Each accessor searches the control tree on every call. A control that is not found gives
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property DiscountLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscountLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ExtendedPriceLabel() As System.Web.UI.WebControls.Label
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtendedPriceLabel"), System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property Order_DetailsAddButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsAddButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property Order_DetailsDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    ''' <summary>
    ''' The pager is reached through the IPagination interface for its buttons and text boxes.
    ''' </summary>
    Public ReadOnly Property Order_DetailsPagination() As IPagination
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsPagination"), IPagination)
        End Get
    End Property

    Public ReadOnly Property Order_DetailsResetButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsResetButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property Order_DetailsToggleAll() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsToggleAll"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    Public ReadOnly Property ProductIDLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductIDLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property QuantityLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuantityLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property TotalLabel() As System.Web.UI.WebControls.Label
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TotalLabel"), System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property UnitPriceLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
  
    Public ReadOnly Property Total() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Total"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
  
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ' Hands URL expression evaluation to the page, passing this control as the context.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
  
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String        
        ' Acts only when the URL has parameters for this control. If no row is selected and the
        ' URL contains "{", a localized error is thrown. Otherwise the first selected row's
        ' record, or Nothing, is used for substitution.
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As Order_DetailsTableControlRow = Me.GetSelectedRecordControl()
            
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            Dim rec As Order_DetailsRecord = Nothing
            
            If Not recCtl Is Nothing Then
                rec = recCtl.GetRecord()
            End If
            
            Return EvaluateExpressions(url, arg, rec, bEncrypt)            
        End If
        Return url
    End Function
    
    ''' <summary>
    ''' Returns the position of the first checked row among all repeater rows, hidden ones included,
    ''' or -1 when none is checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordIndex() As Integer
        Dim counter As Integer = 0
        Dim recControl As Order_DetailsTableControlRow
        For Each recControl In Me.GetRecordControls()
            If recControl.Order_DetailsRecordRowSelection.Checked Then
              Return counter
            End If
          counter += 1
        Next
        
        Return -1
    End Function
  
    Public Overridable Function GetSelectedRecordControl() As Order_DetailsTableControlRow
        ' Returns the first checked row, or Nothing when no row is checked.
        Dim selectedList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls()
        If selectedList.Length = 0 Then
            Return Nothing
        End If
        
        Return selectedList(0)
              
    End Function
    
    Public Overridable Function GetSelectedRecordControls() As Order_DetailsTableControlRow()
        
        ' 25 is only the starting capacity; the list grows as needed.
        Dim selectedList As ArrayList = New ArrayList(25)
        Dim recControl As Order_DetailsTableControlRow
        For Each recControl In Me.GetRecordControls()
            If recControl.Order_DetailsRecordRowSelection.Checked Then
              selectedList.Add(recControl)
            End If
        Next
        Return DirectCast(selectedList.ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
    End Function
    
            
    ''' <summary>
    ''' Throws a localized error when nothing is selected. With deferral, saved rows are added to
    ''' DeletedRecordIds, and every selected row is hidden and unchecked until SaveData runs.
    ''' Without deferral, each row is deleted at once and both flags are set to force a reload.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)        
        Dim recList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
          
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If
        
        Dim recCtl As Order_DetailsTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                  
                    Me.AddToDeletedRecordIds(recCtl)
                  
                End If
                recCtl.Visible = False
            
                recCtl.Order_DetailsRecordRowSelection.Checked = False
              
            Else
              
                recCtl.Delete()
                
                ' Setting the DataChanged to True results in the page being refreshed with
                ' the most recent data from the database.  This happens in PreRender event
                ' based on the current sort, search and filter criteria.
                Me.DataChanged = True
                Me.ResetData = True
              
            End If
        Next
    
    End Sub
    
    Public Function GetRecordControls() As Order_DetailsTableControlRow()
        Dim recList As ArrayList = New ArrayList()
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then
            ' When the repeater is missing this returns Nothing, not an empty array.
            Return Nothing
        End If
        Dim recCtl As RepeaterItem
        For Each recCtl In rep.Items
            Dim listItem As Order_DetailsTableControlRow = CType(recCtl.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
            recList.Add(listItem)
        Next

        Return DirectCast(recList.ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
    End Function

    Public Property UIData() As List(Of Hashtable)
        Get
            return _UIData
        End Get
        Set(ByVal value As List(Of Hashtable))
            _UIData = value
        End Set
    End Property
    
    Public Property PageSize() As Integer
        Get
            return _PageSize     
        End Get
        Set(ByVal value As Integer)
            _PageSize = value                   
        End Set
    End Property

    Public Property PageIndex() As Integer
        Get
            return _PageIndex    
        End Get
        Set(ByVal value As Integer)
            _PageIndex  = value                   
        End Set
    End Property

	''' <summary>
	''' TotalPages is recalculated only while PageSize is above zero; otherwise it keeps its
	''' previous value. For example, 0 records gives 0 pages, and 20 records at size 10 gives 2.
	''' </summary>
	Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)                                 
            If (Me.PageSize > 0) Then                
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            _TotalRecords = value                   
        End Set
	End Property
  
	Public Property TotalPages() As Integer
          Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value                   
        End Set
	End Property
	
	Public Property DisplayLastPage() As Boolean
		Get
            Return _DisplayLastPage
		End Get
		Set(ByVal value As Boolean)
            _DisplayLastPage = value           
		End Set
	End Property

	Public Property DataChanged() As Boolean
        Get
            Return _DataChanged
        End Get
        Set(ByVal value As Boolean)        
            _DataChanged = value
        End Set
	End Property

	Public Property ResetData() As Boolean
        Get
            Return _ResetData
        End Get
        Set(ByVal value As Boolean)
            _ResetData = value
        End Set
    End Property
    
    Public Property AddNewRecord() As Integer
        Get
            Return _AddNewRecord
        End Get
        Set(ByVal value As Integer)        
                    
                    _AddNewRecord = value
        End Set
    End Property
 
    Public Property CurrentSortOrder() As OrderBy
		Get
            Return Me._CurrentSortOrder
		End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property

    Public Property DataSource() As Order_DetailsRecord ()
		Get
            Return Me._DataSource
		End Get
		Set(ByVal value() As Order_DetailsRecord )
            Me._DataSource = value
		End Set
    End Property
  
#End Region

#Region "Helper Functions"

  ''' <summary>
  ''' Casts the base page to BaseApplicationPage, which supplies resources, transactions, focus
  ''' scripts and the error flag used here.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

#Region "Events"

          
' Handle the Click Event.
Public Overridable Sub Order_DetailsPagination_FirstPage_Click(sender As Object, args As ImageClickEventArgs)            
    ' Paging handlers only change state and set DataChanged. Errors set ErrorOnPage, which stops
    ' the PreRender reload, and are shown as a script alert.
    Try
    
        Me.PageIndex = 0
            Me.DataChanged = True
        
    Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        
    End Try
End Sub
  
' Handle the Click Event.
Public Overridable Sub Order_DetailsPagination_LastPage_Click(sender As Object, args As ImageClickEventArgs)            
    Try
    
        ' Only a flag is set here, because the last index depends on TotalPages, which LoadData
        ' computes.
        Me.DisplayLastPage = True
            Me.DataChanged = True
        
    Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        
    End Try
End Sub
  
' Handle the Click Event.
Public Overridable Sub Order_DetailsPagination_NextPage_Click(sender As Object, args As ImageClickEventArgs)            
    Try
    
        ' There is no upper bound here, because LoadData clamps an index past the end back to the
        ' last page.
        Me.PageIndex +=  1
            Me.DataChanged = True
        
    Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        
    End Try
End Sub
  
' Handle the PageSize Click Event.
Public Overridable Sub Order_DetailsPagination_PageSizeButton_Click(sender As Object, args As EventArgs)
    Try
    
        Me.DataChanged = True
            ' Both pager text boxes are parsed. The current-page box is one-based, hence the minus
            ' 1. DataChanged is already True if parsing fails, but the ErrorOnPage flag set in
            ' that case prevents the reload.
            Me.PageSize = Integer.Parse(Me.Order_DetailsPagination.PageSize.Text)
        
        Me.PageIndex = Integer.Parse(Me.Order_DetailsPagination.CurrentPage.Text) - 1
    Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        
    End Try
End Sub
    
' Handle the Click Event.
Public Overridable Sub Order_DetailsPagination_PreviousPage_Click(sender As Object, args As ImageClickEventArgs)            
    Try
    
        ' The index never goes below 0, and the table is not reloaded when already on the first
        ' page.
        If PageIndex > 0 Then
            Me.PageIndex -=  1
                        Me.DataChanged = True
        End If
        
    Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        
    End Try
End Sub
  
' Handle the Sort event.
Public Overridable Sub DiscountLabel_Click(sender As Object, args As EventArgs)
      
    ' Clicking a column that is not in the sort replaces the whole sort with that column
    ' ascending. Clicking it again reverses its direction.
    Dim sd As OrderByItem =  Me.CurrentSortOrder.Find(BaseOrder_DetailsTable.Discount)
    If sd Is Nothing Then
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(BaseOrder_DetailsTable.Discount, OrderByItem.OrderDir.Asc)
    Else
        sd.Reverse()
    End If
            
        Me.DataChanged = True
   
End Sub
  
' Handle the Sort event.
Public Overridable Sub ProductIDLabel1_Click(sender As Object, args As EventArgs)
      
    ' Same toggle as DiscountLabel_Click, for ProductID.
    Dim sd As OrderByItem =  Me.CurrentSortOrder.Find(BaseOrder_DetailsTable.ProductID)
    If sd Is Nothing Then
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(BaseOrder_DetailsTable.ProductID, OrderByItem.OrderDir.Asc)
    Else
        sd.Reverse()
    End If
            
        Me.DataChanged = True
   
End Sub
  
' Handle the Sort event.
Public Overridable Sub QuantityLabel_Click(sender As Object, args As EventArgs)
      
    ' Same toggle as DiscountLabel_Click, for Quantity.
    Dim sd As OrderByItem =  Me.CurrentSortOrder.Find(BaseOrder_DetailsTable.Quantity)
    If sd Is Nothing Then
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(BaseOrder_DetailsTable.Quantity, OrderByItem.OrderDir.Asc)
    Else
        sd.Reverse()
    End If
            
        Me.DataChanged = True
   
End Sub
  
' Handle the Sort event.
Public Overridable Sub UnitPriceLabel1_Click(sender As Object, args As EventArgs)
      
    ' Same toggle as DiscountLabel_Click, for UnitPrice.
    Dim sd As OrderByItem =  Me.CurrentSortOrder.Find(BaseOrder_DetailsTable.UnitPrice)
    If sd Is Nothing Then
        Me.CurrentSortOrder.Reset()
        Me.CurrentSortOrder.Add(BaseOrder_DetailsTable.UnitPrice, OrderByItem.OrderDir.Asc)
    Else
        sd.Reverse()
    End If
            
        Me.DataChanged = True
   
End Sub
               
' Handle the Click Event.
Public Overridable Sub Order_DetailsAddButton_Click(sender As Object, args As ImageClickEventArgs)            
    Try
        DbUtils.StartTransaction
        
        ' Setting AddNewRecord to 1 makes PreRender put one blank row at the top and focus it. No
        ' record is written here.
        Me.AddNewRecord  = 1
            Me.DataChanged = True
        
        Me.Page.CommitTransaction(sender)
    Catch ex As Exception
        Me.Page.RollBackTransaction(sender)

        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
    End Try
End Sub
  
' Handle the Delete event.
Public Overridable Sub Order_DetailsDeleteButton_Click(sender As Object, args As ImageClickEventArgs)            
    Try
        DbUtils.StartTransaction
        
        ' The IsPageRefresh check keeps a browser refresh from repeating the delete. Deletion is
        ' deferred, so nothing reaches the database until SaveData runs.
        If Not Me.Page.IsPageRefresh Then
          Me.DeleteSelectedRecords(True)
        End If
        Me.Page.CommitTransaction(sender)
    Catch ex As Exception
        Me.Page.RollBackTransaction(sender)

        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
    End Try
End Sub
          
' Handle the Click Event.
Public Overridable Sub Order_DetailsResetButton_Click(sender As Object, args As ImageClickEventArgs)            
    Try
    
        ' Restores the session sort or a new default. The page index and page size stay as they
        ' are.
        Me.CurrentSortOrder.Reset()
        
        If (InSession(Me, "Order_By")) Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(true, true)
        End If 
        
            Me.DataChanged = True
        
    Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        
    End Try
End Sub
  

#End Region

   
#Region "Page Life Cycle"     
          
Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
    ' Called just before page is rendered.
    ' Read the data for all controls on the page.
    ' To change the sequence, override the Page_Load method to perform necessary tasks before calliing MyBase.Page_Load.
    ' Do not put code here unless you must.
    
    Try
        DbUtils.StartTransaction
        Me.RegisterPostback()
        ' Reloads only when no error occurred and a refresh, change or reset is pending.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then                	
            ' Captured before LoadData, because AddNewRecords inside it resets AddNewRecord to 0.
            Dim adding As boolean = (Me.AddNewRecord > 0)
            
            Me.LoadData()
            
            
            Me.DataBind()
            ' Focus the newly added row.
            if adding Then
              SetFocusToAddedRow()
            End if
        End If       
        
    Catch ex As Exception  
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
    End Try       
End Sub

''' <summary>
''' Walks the rows in order, loading focus scripts for each, until it reaches the first new row,
''' which is the newly added blank row at the top. It focuses that row's first visible editable
''' control and refreshes UpdatePanel1 if present. It stops at that row even if nothing there can
''' take focus.
''' </summary>
Protected Overridable Sub SetFocusToAddedRow()
    Dim rep As Repeater =  CType(Me.FindControl("Order_DetailsTableControlRepeater"), Repeater)
    If rep Is Nothing OrElse rep.Items.Count = 0 Then Return
         
    Dim repItem As RepeaterItem
    For Each repItem In rep.Items
      Page.LoadFocusScripts(repItem)
      Dim rowControl As Order_DetailsTableControlRow = CType(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
      If rowControl.IsNewRecord Then
        Dim ctl As Control
        For Each ctl In rowControl.Controls
          If ctl.Visible AndAlso Page.IsControlEditable(ctl, False) Then
            ctl.Focus()
            Dim utl As UpdatePanel = CType(Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
            'We need to manually update so that we can focus on a control - 
            'normally the AJAX control (whichever it is) will run update.
            If utl IsNot Nothing Then
              utl.Update()
            End If
            Return
          End If
        Next
        Return
      End If
    Next

End Sub

#End Region

   
#Region "State Management"

  ''' <summary>
  ''' Writes the sort XML, page index, page size and deleted ids to the session. Control_Init reads
  ''' the first three back.
  ''' </summary>
  Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()
  
    ' Save table control properties.
    If Not Me.CurrentSortOrder Is Nothing Then
        MyBase.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
    End If

        
    MyBase.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())

        
    MyBase.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

    MyBase.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
  End Sub
    
  ''' <summary>
  ''' CreateWhereClause(searchText, ...) reads this session value.
  ''' </summary>
  Protected Sub SaveControlsToSession_Ajax()
      ' Save Session data.
      System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
  End Sub

  
  ''' <summary>
  ''' Removes the same four session keys that SaveControlsToSession writes.
  ''' </summary>
  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()
  
    ' Clear table properties from the session.
    MyBase.RemoveFromSession(Me, "Order_By")

    MyBase.RemoveFromSession(Me, "Page_Index")

    MyBase.RemoveFromSession(Me, "Page_Size")

    MyBase.RemoveFromSession(Me, "DeletedRecordIds")
  End Sub

  ''' <summary>
  ''' Restores the table state from view state. The sort is stored under a key that differs from the
  ''' session key. A missing or blank sort becomes a new default, and missing page values leave the
  ''' current values unchanged.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)    
    MyBase.LoadViewState(savedState)
  
    Dim orderByStr As String = CType(ViewState("Order_DetailsTableControl_OrderBy"), String)

    If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
    Else
        Me.CurrentSortOrder = New OrderBy(true, true)
    End If

        
    ' SaveViewState stores integers, which CType turns back into String before CInt.
    Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
    If pageIndexStr IsNot Nothing Then
        Me.PageIndex = CInt(pageIndexStr)
    End If

        
    Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
    If pageSizeStr IsNot Nothing Then
        Me.PageSize = CInt(pageSizeStr)
    End If
  
    Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
  
  End Sub
  
  ''' <summary>
  ''' The values are written before MyBase.SaveViewState, so they are included in the state it
  ''' returns.
  ''' </summary>
  Protected Overrides Function SaveViewState() As Object
    
    ' Save view state of table properties
    If Me.CurrentSortOrder IsNot Nothing Then
        Me.ViewState("Order_DetailsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
    End If

        
    Me.ViewState("Page_Index") = Me.PageIndex

        
    Me.ViewState("Page_Size") = Me.PageSize

    Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

  
    Return MyBase.SaveViewState()

  End Function

#End Region    

End Class

#End Region

End Namespace
