' Drives an editable, paged and sortable grid of order-detail rows tied to the master order
' control found elsewhere on the page. Init restores the sort and paging state from session, and
' Load wires the pagination, sort-header and button handlers. Those handlers only change state
' such as PageIndex, CurrentSortOrder, AddNewRecord and DeletedRecordIds, and they set
' DataChanged. PreRender then runs LoadData and DataBind inside a transaction. Deletes are
' deferred: row ids build up in DeletedRecordIds, which is carried in view state, and those rows
' stay hidden until SaveData deletes them and saves the visible rows.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.EditOrders

#Region "Section 1: Do not modify this section."
   
  ''' <summary>
  ''' Holds the per-request table state (page, sort, data source, pending deletes, per-row UI data,
  ''' reload flags) in plain properties. View state and session carry that state from one postback
  ''' to the next.
  ''' </summary>
  Public Class BaseOrder_DetailsTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Reads the sort order, page size and page index that SaveControlsToSession stored, then
        ''' removes those entries so they are used only once. On a postback, LoadViewState runs
        ''' after Init, so any values found in view state replace these.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            If Me.InSession(Me, "Order_By") Then
              ' The session holds the sort as the XML produced by OrderBy.ToXmlString, and
              ' FromXmlString rebuilds the object from it.
              Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
              Me.CurrentSortOrder = New OrderBy(true, true)
            End If

            ' Defaults apply when nothing was saved: page size 10 and page index 0. CInt throws if
            ' the stored text is not numeric.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' Clearing here means that a later visit without a fresh save falls back to the
            ' defaults above.
            Me.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Dynamically added handlers do not survive a postback, so they are attached again on
        ''' every Load. Postback events are raised after Load, so the handlers are in place before
        ''' the click events fire.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
            ' Stores the page's app-relative path in session, where the search overload of
            ' CreateWhereClause reads it.
            SaveControlsToSession_Ajax()
            ' Show confirmation message on Click
            Me.Order_DetailsDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
            ' Setup the pagination events.
            
              AddHandler Me.Order_DetailsPagination.FirstPage.Click, AddressOf Order_DetailsPagination_FirstPage_Click
              
              ' Each pagination handler only adjusts PageIndex, PageSize or DisplayLastPage and
              ' sets DataChanged; the reload itself happens in PreRender.
              AddHandler Me.Order_DetailsPagination.LastPage.Click, AddressOf Order_DetailsPagination_LastPage_Click
              
              AddHandler Me.Order_DetailsPagination.NextPage.Click, AddressOf Order_DetailsPagination_NextPage_Click
              
              AddHandler Me.Order_DetailsPagination.PageSizeButton.Click, AddressOf Order_DetailsPagination_PageSizeButton_Click
              
              AddHandler Me.Order_DetailsPagination.PreviousPage.Click, AddressOf Order_DetailsPagination_PreviousPage_Click
              
        
          ' Setup the sorting events.
          
          AddHandler Me.DiscountLabel.Click, AddressOf DiscountLabel_Click
        
          ' Every sort header follows the same toggle-or-replace pattern shown in
          ' DiscountLabel_Click.
          AddHandler Me.ProductIDLabel1.Click, AddressOf ProductIDLabel1_Click
        
          AddHandler Me.QuantityLabel.Click, AddressOf QuantityLabel_Click
        
          AddHandler Me.UnitPriceLabel1.Click, AddressOf UnitPriceLabel1_Click
        
          ' Setup the button events.
          
          AddHandler Me.Order_DetailsAddButton.Click, AddressOf Order_DetailsAddButton_Click
          
          ' Deletion from this button is deferred: selected rows are hidden and recorded, and they
          ' are removed from the database only when SaveData runs.
          AddHandler Me.Order_DetailsDeleteButton.Click, AddressOf Order_DetailsDeleteButton_Click
          
          AddHandler Me.Order_DetailsResetButton.Click, AddressOf Order_DetailsResetButton_Click
          
    
      End Sub

      ''' <summary>
      ''' Fills DataSource for the current page. It builds the master filter, counts the matching
      ''' rows, clamps PageIndex, and then chooses one of three sources: an empty array, the rows
      ''' already on the page, or a page read from the database. New rows are prepended last.
      ''' PreRender calls it just before DataBind.
      ''' </summary>
      Public Overridable Sub LoadData()
      
        Try
          ' Read data from database. Returns an array of records that can be assigned
          ' to the DataSource table control property.
          Dim wc As WhereClause = CreateWhereClause()
          
          ' RunQuery is False when CreateWhereClause found no master order, so the grid shows only
          ' blank rows that the user is adding.
          If wc IsNot Nothing AndAlso Not wc.RunQuery Then
            ' Initialize an empty array of records
            Dim alist As New ArrayList(0)
            ' An empty typed array gives AddNewRecords and DataBind a non-null DataSource to copy
            ' and bind.
            Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
            ' Add records to the list if needed.
            AddNewRecords()
            ' Returning here skips the count, so TotalRecords and TotalPages keep the values they
            ' already had.
            Return
          End If
          

          ' Call OrderBy to determine and set the sort order.
          Dim sortOrder As OrderBy = CreateOrderBy()

          ' PageSize must be final before TotalRecords is assigned below, because the TotalRecords
          ' setter derives TotalPages from PageSize.
          Me.GetPageSize()

          ' Get the total number of records to be displayed.
          Me.TotalRecords = Business.Order_DetailsTable.GetRecordCount(wc)

          ' Make sure PageIndex and TotalRecords are within bounds.
          If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
            ' With no pages (TotalRecords 0 gives TotalPages 0), or with a negative index, the
            ' table shows the first page.
            Me.PageIndex = 0
          ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
            ' Example: 23 records at page size 10 give TotalPages 3. A requested PageIndex of 5,
            ' or a LastPage click (DisplayLastPage), becomes index 2.
            Me.PageIndex = Me.TotalPages - 1
          End If

          ' No records match the master filter, so only new blank rows, if any, are shown.
          If Me.TotalRecords <= 0 Then
            ' No records matching query. Initialize an empty array of records
            Dim alist As New ArrayList(0)
            Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
          ElseIf Me.AddNewRecord > 0 Then
            ' Get previously entered data when adding new records on the current page
            Dim postdata As New ArrayList  
            ' When a row is being added, the rows already on screen are reused instead of being
            ' read again, so unsaved edits to them survive. New rows are skipped here because
            ' AddNewRecords collects them from their controls.
            For Each rc As Order_DetailsTableControlRow In Me.GetRecordControls()
              If Not rc.IsNewRecord Then
                ' The row's record, with GetUIData applied to it, becomes that row's data, so the
                ' values typed on this postback are kept.
                rc.DataSource = rc.GetRecord()
                rc.GetUIData()
                postdata.Add(rc.DataSource)
                ' UIData entries line up by position with the records in postdata, and DataBind
                ' pairs them by that index.
                UIData.Add(rc.PreservedUIData())
              End If
            Next
            ' This path keeps the on-screen rows in their current order and does not apply
            ' sortOrder or PageIndex.
            Me.DataSource = DirectCast(postdata.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
          Else
            'Get the records from the database
            Me.DataSource = Business.Order_DetailsTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
          End If

          ' Add any new records.
          AddNewRecords()

          ' uncheck the toggle all checkbox
          Me.Order_DetailsToggleAll.Checked = False
          
        Catch ex As Exception
          ' Report the error message to the end user
          Dim msg as String = ex.Message
          ' The inner exception's message is appended to the outer one. PreRender catches the
          ' rethrown exception and shows its message as a script alert.
          If ex.InnerException IsNot Nothing Then
            msg = msg & " InnerException: " & ex.InnerException.Message
          End If
          ' The new exception carries the original inner exception, so callers can still inspect
          ' the root cause.
          Throw New Exception(msg, ex.InnerException)
        End Try
      End Sub

      ''' <summary>
      ''' The order of steps matters. Foreign-key values are prefetched before the rows bind. Header
      ''' and pagination controls are set, then the repeater is bound so that one item exists per
      ''' record. Each row then gets its record and saved UI data. The footer formulas run last,
      ''' after every row is bound.
      ''' </summary>
      Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values
        ' from the database record for each row in the table.  To do this, it
        ' calls the DataBind for each of the rows.
        ' It also populates any foreign key and foreign key display columns.
        
        MyBase.DataBind()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
          ' DataSource stays Nothing only if LoadData was not run, so there is nothing to bind.
          Return
        End If

        ' Passes the ProductID column and the whole record array to the page's PregetDfkaRecords
        ' once, before any row binds.
        Me.PreFetchForeignKeyValues()

        ' Setup the pagination controls.
        BindPaginationControls()

        ' Call the Set methods for each controls on the panel
        
            SetDiscountLabel()
            SetExtendedPriceLabel()
            SetProductIDLabel1()
            SetQuantityLabel()
            SetTotalLabel()
            SetUnitPriceLabel1()
            
      
      
        ' Bind the repeater with the list of records to expand the UI.
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        ' Without the repeater no rows are bound, and the footer formulas are not set either.
        If rep Is Nothing Then Return
        ' Binding the repeater creates one RepeaterItem per record, and the loop below hands each
        ' row the record with the same index.
        rep.DataSource = Me.DataSource
        rep.DataBind()

        Dim index As Integer = 0
        For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
          ' Loop through all rows in the table, set its DataSource and call DataBind().
          Dim recControl As Order_DetailsTableControlRow = DirectCast(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
          ' Example: DataSource [blank, record A, record B] gives item 0 the blank record, item 1
          ' A and item 2 B.
          recControl.DataSource = Me.DataSource(index)
          ' UIData can be shorter than DataSource. After one Add click on a normal page, UIData
          ' holds only the blank row's entry at index 0, and the database rows after it get no
          ' previous UI data.
          If Me.UIData.Count > index Then
            recControl.PreviousUIData = Me.UIData(index)
          End If
          recControl.DataBind()
          ' Rows whose id is in DeletedRecordIds stay hidden on every rebind until SaveData
          ' deletes them.
          recControl.Visible = Not Me.InDeletedRecordIds(recControl)
          index += 1
        Next

        ' The totals are computed after every row is bound.
        SetFormulaControls()

      End Sub

      ''' <summary>
      ''' Fills the footer totals. DataBind calls it as its final step.
      ''' </summary>
      Public Overridable Sub SetFormulaControls()
        
        Dim formulaColumnRec As Order_DetailsTableControlRow 
        
        For Each formulaColumnRec in Me.GetRecordControls()
        
                  
        Next

        ' Call the Set methods for each controls on the panel
          SetTotalQuantityOrdered()
          ' The Total footer shows the ExtendedPrice sum with the currency format code "c".
          SetTotal()
      End Sub
      
        ''' <summary>
        ''' Does nothing when DataSource is Nothing. Otherwise it passes all current records and the
        ''' ProductID column to the page in one call.
        ''' </summary>
        Public  Sub PreFetchForeignKeyValues()
          If IsNothing(Me.DataSource) Then Return
          Me.Page.PregetDfkaRecords(Order_DetailsTable.ProductID, Me.DataSource)
          
        End Sub        

      ''' <summary>
      ''' An overridable hook that PreRender calls at the start of every request. It has no body
      ''' here.
      ''' </summary>
      Public Overridable Sub RegisterPostback()
        
      End Sub
      
      ''' <summary>
      ''' Builds a new FormulaEvaluator for each call, gives it the optional record and this control
      ''' as context, and evaluates the formula text. A Nothing result becomes an empty string. When
      ''' a format code is given, BaseFormulaUtils.Format applies it; otherwise the value's ToString
      ''' is returned.
      ''' </summary>
      Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format as String = Nothing) As String
        ' Lets create a formula evaluator
        Dim ev As New FormulaEvaluator
        ev.DataSource = dataSourceForEvaluate
        ev.CallingControl = Me
        Dim val As Object = ev.Evaluate(formula)
        If val Is Nothing
          Return ""
        End If
        If Not format Is Nothing 
          Return BaseFormulaUtils.Format(val, format)
        Else
          Return val.ToString()
        End If
        End Function

      ''' <summary>
      ''' Restores the sort from session, or the default OrderBy, and returns to the first page.
      ''' Unlike the Reset button, it also sets PageIndex back to 0.
      ''' </summary>
      Public Overridable Sub ResetControl()
        Me.CurrentSortOrder.Reset()
          If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
          Else
            Me.CurrentSortOrder = New OrderBy(true, true)
          End If
        Me.PageIndex = 0
        
      End Sub

      ''' <summary>
      ''' Enables the navigation buttons and fills the page labels from PageIndex, TotalPages,
      ''' PageSize and TotalRecords, so LoadData must set those first.
      ''' </summary>
      Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        ' Bind the buttons for Order_DetailsTableControl pagination.

        Me.Order_DetailsPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        Me.Order_DetailsPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        ' When TotalPages is 0, the test PageIndex = TotalPages - 1 compares 0 with -1 and would
        ' leave Last enabled, so it is disabled explicitly. Next gets the same treatment below.
        If Me.TotalPages = 0 Then
            Me.Order_DetailsPagination.LastPage.Enabled = False
        End If
        Me.Order_DetailsPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.Order_DetailsPagination.NextPage.Enabled = False
        End If

        Me.Order_DetailsPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        ' Bind the pagination labels.
        
          If Me.TotalPages > 0 Then
            ' The label is one-based: PageIndex 2 shows as "3".
            Me.Order_DetailsPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
          Else
            ' An empty table shows page "0", which matches TotalPages "0".
            Me.Order_DetailsPagination.CurrentPage.Text = "0"
          End If
        
        ' These labels are the same text boxes that the PageSizeButton handler parses back on the
        ' next postback.
        Me.Order_DetailsPagination.PageSize.Text = Me.PageSize.ToString()
        Me.Order_DetailsPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.Order_DetailsPagination.TotalPages.Text = Me.TotalPages.ToString()
              
      End Sub

      ''' <summary>
      ''' First pass: rows marked for deletion are deleted and visible rows are saved. A hidden row
      ''' that is not in the list, such as a new row removed before saving, is neither saved nor
      ''' deleted. After saving, the reload flags are set, new-row marks are cleared and the
      ''' pending-delete list is emptied.
      ''' </summary>
      Public Overridable Sub SaveData()
        ' Save the data from rows into the DataSource, and then
        ' call the Save functions of the rows to save the data into the 
        ' database.  While saving rows, this function checks to see if
        ' any of the rows have a value change. 
        
        Dim recCtl As Order_DetailsTableControlRow 
        For Each recCtl In Me.GetRecordControls()
          If Me.InDeletedRecordIds(recCtl) Then
            ' Delete on the row control removes the record that was marked by
            ' AddToDeletedRecordIds.
            recCtl.Delete()
          
          ElseIf recCtl.Visible Then
            
            recCtl.SaveData()
          End If
        
        Next

        ' Set DataChanged to True to specify that the data has been changed.
        Me.DataChanged = true
        ' ResetData makes AddNewRecords skip collecting new rows from their controls during the
        ' reload, so rows just saved are not added again as unsaved records.
        Me.ResetData = true
        
        
        
        For Each recCtl In Me.GetRecordControls()
          ' After a save, no row on the page still counts as new, so DeleteSelectedRecords and
          ' AddToDeletedRecordIds treat them as stored records.
          recCtl.IsNewRecord = false
        Next
        ' All pending deletions were carried out in the loop above.
        Me.DeletedRecordIds = Nothing
      End Sub

      ''' <summary>
      ''' Returns the CurrentSortOrder object itself, so the changes the sort-header handlers make
      ''' to it are what LoadData passes to GetRecords.
      ''' </summary>
      Public Overridable Function CreateOrderBy() As OrderBy
        ' Create an instance of OrderBy with the current sort expression and direction.

        Return Me.CurrentSortOrder
      End Function

      ''' <summary>
      ''' Clears the table's shared InnerFilter, then looks up the master OrdersRecordControl
      ''' anywhere on the page and filters details to its OrderID. The master key is also written to
      ''' session so the search overload can rebuild the same filter.
      ''' </summary>
      Public Overridable Function CreateWhereClause() As WhereClause
        
        ' This CreateWhereClause is used for loading the data.
        Order_DetailsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        
    
        
        Dim masterKey As New KeyValue
        
          Dim ctlMasterTable As OrdersRecordControl 
          ' FindControlRecursively searches the whole page by ID. If the control is not there, or
          ' its record or OrderID is Nothing, no rows are loaded.
          ctlMasterTable = CType(MiscUtils.FindControlRecursively(Me.Page,"OrdersRecordControl"), OrdersRecordControl)
          If Not IsNothing(ctlMasterTable) AndAlso _
           Not IsNothing(ctlMasterTable.GetRecord()) AndAlso Not IsNothing(ctlMasterTable.GetRecord().OrderID) Then
          ' OrderID is compared as its string form.
          wc.iAND(Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EQUAL_TO,ctlMasterTable.GetRecord().OrderID.ToString())
          masterKey.AddElement(Order_DetailsTable.OrderID.InternalName, ctlMasterTable.GetRecord().OrderID.ToString())
          Else
            ' Retrieve no records, since the master record is not available
            wc.RunQuery = False
            ' Returning here skips the session write below, so the session keeps whatever master
            ' key was stored earlier.
            Return wc
          End If
        
        ' The search overload of CreateWhereClause reads this key later.
        System.Web.HttpContext.Current.Session("Order_DetailsTableControlWhereClause") = masterKey.ToXmlString()
            Return wc
      End Function

      ''' <summary>
      ''' Builds the search-time filter only from the master key that the other overload stored in
      ''' session. This limits rows to the same OrderID without reaching the master control.
      ''' </summary>
      Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

        ' This CreateWhereClause is used when a search is performed.
        Order_DetailsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
    
        Dim appRelativeVirtualPath As String = Ctype(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"),String)
        
        
        Dim masterKeyXmlString as String = CType(System.Web.HttpContext.Current.Session("Order_DetailsTableControlWhereClause"),String)
        ' Only text that KeyValue.IsXmlKey accepts is parsed. Without a usable key the clause has
        ' no condition.
        If masterKeyXmlString IsNot Nothing AndAlso KeyValue.IsXmlKey(masterKeyXmlString) Then
          Dim masterKey As KeyValue = KeyValue.XmlToKey(masterKeyXmlString)
          If Not IsNothing(masterKey) AndAlso masterKey.ContainsColumn(Order_DetailsTable.OrderID) Then
            ' The OrderID value from the stored key is applied as an equality filter, just as in
            ' the loading overload.
            wc.iAND(Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EQUAL_TO, masterKey.GetColumnValue(Order_DetailsTable.OrderID).ToString())
          End If
        End If
        
        Return wc
      End Function
      
      ''' <summary>
      ''' Builds a snippet of resultItem around the match of prefixText, no longer than about
      ''' columnLength characters and marked with "..." where text was cut. The snippet is added to
      ''' resultList in double quotes unless it is already there. autoTypeAheadSearch chooses how a
      ''' match is found, AutoTypeAheadDisplayFoundText chooses where the snippet is cut, and the
      ''' return value says whether anything was added.
      ''' </summary>
      Public Overridable function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
        ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
        ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
        ByVal resultList As ArrayList) As Boolean
         
        ' Case-insensitive position under the current culture: 0 means the item starts with the
        ' prefix, and -1 means it is absent.
        Dim index as integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
          
        Dim relSearchItem As String = ""
        Dim foundWordStartingWith As Boolean = false
        Dim addedToResult As Boolean = false

        
        ' In word-start mode, a match that is not at position 0 must follow a word separator. The
        ' separator pattern comes from AutoTypeAheadWordSeparators.
        If  (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (index<>0)  Then
            ' AutoTypeAheadWordSeparators is read as regular-expression syntax; prefixText is
            ' escaped, so it matches literally.
            Dim regExp As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If (regExp.IsMatch(resultItem)) Then
                ' index moves to the start of the separator match, not to the prefix itself.
                index = regExp.Match(resultItem).Index
                foundWordStartingWith = True
            End If
            
            ' If the matched character is not a space, the second pattern extends the match left
            ' over non-space characters. Example with separator "-" and prefix "cd" in "ab-cd":
            ' the first match is at 2 ('-'), and "\S*-cd" matches at 0, so index becomes 0.
            If (resultItem(index).ToString() <> " ") Then
              Dim regExp2 As New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
              If (regExp2.IsMatch(resultItem)) Then
                  index = regExp2.Match(resultItem).Index
                  foundWordStartingWith = True
              End If
            End If

            

        End If

        ' A snippet is produced when the prefix starts the item, when a word start was found, or
        ' in anywhere-in-string mode.
        If index = 0 Or foundWordStartingWith Or (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))  Then
          If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
              Dim expression2 As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
              If ((BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso (expression2.IsMatch(resultItem))) Then
                ' In anywhere mode the index moves back to the start of the word containing the
                ' match. Example: "xyzabc" with prefix "abc" moves from 3 to 0.
                index = expression2.Match(resultItem).Index	
                foundWordStartingWith = True
              End If

              ' Breaks the string into required number of characters, starting from the first occurrence of the search string
              If ((Len(resultItem) - index) <= columnLength) Then
                  ' The rest of the text from index fits within columnLength, so it is taken
                  ' whole, with a leading "..." only when index is not 0.
                  If index = 0 Then
                      relSearchItem = resultItem
                  Else
                      relSearchItem = "..." + resultItem.Substring(index, Len(resultItem) - index)
                  End If
              ElseIf index <> 0 Then
                  ' Example: columnLength 20, item length 30, index 5. Then 30 - 5 = 25 > 20, so
                  ' the snippet is "..." plus 14 characters plus "...", 20 characters in all.
                  relSearchItem = "..." + resultItem.Substring(index, columnLength - 6) + "..."
              Else
                  ' With the match at the start, 17 characters plus "..." gives 20 for
                  ' columnLength 20.
                  relSearchItem = resultItem.Substring(index, columnLength - 3) + "..."
              End If
          ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
              ' Breaks the string into required number of characters, with the first occurrence of the search string at the center.
              Dim strSearchStringSize As Integer = CType(columnLength / 2, Integer)
              ' Short items are shown whole. The other branches handle a match ending exactly at
              ' the window edge, a match near the end, or a window centred on the match.
              If (Len(resultItem) <= columnLength) Then
                  relSearchItem = resultItem
              ElseIf ((index + Len(prefixText)) = columnLength) Then
                  relSearchItem = resultItem.Substring(0, columnLength) + "..."
              ElseIf ((Len(resultItem) - index) < strSearchStringSize) Then
                  ' Example: length 50, columnLength 20, index 45. Since 50 - 45 = 5 < 10, the
                  ' last 20 characters are shown after "...".
                  relSearchItem = "..." + resultItem.Substring(Len(resultItem) - columnLength, columnLength)
              Else
                  If (index <= strSearchStringSize) Then
                      relSearchItem = resultItem.Substring(0, columnLength) + "..."
                  Else
                      ' Example: length 50, columnLength 20, index 30. The half window is 10, so
                      ' characters 20 to 39 are shown between two "..." markers.
                      relSearchItem = "..." + resultItem.Substring(index - strSearchStringSize, columnLength) + "..."
                  End If
              End If
          ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
              ' In end mode the snippet ends at the first whitespace after the match, so the
              ' matched word is shown whole at the right.
              Dim expression2 As New Regex("\s", RegexOptions.IgnoreCase)
              ' Break the string into required number of characters, with the last occurrence of the search string at the end.
              If (expression2.IsMatch(resultItem, index + 1)) Then
                  ' This becomes the end position of the snippet.
                  index = expression2.Match(resultItem, index + 1).Index
              Else
                  index = resultItem.Length
              End If

              If index > Len(resultItem) Then
                  ' Keeps the end position within the string before the Substring calls below.
                  index = Len(resultItem)
              End If

              ' Example: columnLength 20, end position 12, length 40. The snippet is the first 12
              ' characters plus "...".
              If (index <= columnLength) Then
                  If index = Len(resultItem) Then
                      relSearchItem = resultItem.Substring(0, index)
                  Else
                      relSearchItem = resultItem.Substring(0, index) + "..."
                  End If
              Else
                  If index = Len(resultItem) Then
                      relSearchItem = "..." + resultItem.Substring(index - (columnLength - 3), columnLength - 3)
                  Else
                      ' Example: columnLength 20, end position 30, length 40. The snippet is "..."
                      ' plus Substring(16, 14) plus "...".
                      relSearchItem = "..." + resultItem.Substring(index - (columnLength - 6), columnLength - 6) + "..."
                  End If
              End If
          End If

          ' Finds the match again inside the snippet, ignoring case under the current culture. The
          ' paragraph trimming below works from this position.
          Dim paraIndex As Integer = relSearchItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
          'These code are used to skip selected item to go upto next Paragraph
          Dim start_AddIndex As Integer = Nothing
          ' Matches either a CRLF or a bare LF line break.
          Dim expression As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
          start_AddIndex = -1
          ' Searching forward from the match finds the end of the paragraph that holds it.
          If paraIndex >= 0 AndAlso expression.IsMatch(relSearchItem, paraIndex) Then
            start_AddIndex = expression.Match(relSearchItem, paraIndex).Index
          End If
          If start_AddIndex > -1 Then
          
            If (relSearchItem.EndsWith("...")) Then
              ' The text is cut at the break, and a trailing "..." marker is kept if the snippet
              ' had one.
              relSearchItem = relSearchItem.Substring(0, start_AddIndex) & "..."
              
            Else
              relSearchItem = relSearchItem.Substring(0, start_AddIndex)
            End If
          
          End If

          Dim start_subIndex As Integer = Nothing
          ' RightToLeft makes Match, starting at paraIndex, search leftward for the nearest break
          ' before the match. This stays valid after the earlier cut, because that cut only
          ' removed text after the match.
          Dim expression1 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
          
          start_subIndex = -1
          If paraIndex >= 0 AndAlso expression1.IsMatch(relSearchItem, paraIndex) Then
            ' Everything up to and including the previous break is dropped, so the snippet starts
            ' at the matched paragraph.
            start_subIndex = expression1.Match(relSearchItem, paraIndex).Index
          End If
          If start_subIndex > -1 Then
          
            If (relSearchItem.StartsWith("...")) Then
              ' Match is run again to get the break's length (one or two characters), and the
              ' leading "..." marker is kept.
              relSearchItem = "..." & relSearchItem.Substring((start_subIndex + expression1.Match(relSearchItem, paraIndex).Length))
              
            Else
              relSearchItem = relSearchItem.Substring((start_subIndex + expression1.Match(relSearchItem, paraIndex).Length))
            End If
          
          End If
          'End of skipping to new paragraph

          If Not relSearchItem Is Nothing Then
            ' The duplicate test uses the same quoted form that is stored. A duplicate adds
            ' nothing and makes the function return False.
            If Not resultList.Contains("""" & relSearchItem & """") Then
              resultList.Add("""" & relSearchItem & """")
              addedToResult = True
            End If
          End If
        End If

        return addedToResult
      End Function

      ''' <summary>
      ''' An overridable hook that LoadData calls before TotalRecords is assigned.
      ''' </summary>
      Protected Overridable Sub GetPageSize()
        ' Retrieve the page size from the pagesize control.
        
          If Not Me.Order_DetailsPagination.PageSize.Text.Trim = "" Then
            Try
            Catch ex As Exception
            End Try
          End If
        
      End Sub

      ''' <summary>
      ''' Unless ResetData is set, rebuilds records for the visible new rows from their posted
      ''' control values. It then prepends AddNewRecord blank records and puts all of them in front
      ''' of DataSource, with UIData kept in the same order. Example: one Add click, one pending new
      ''' row and 10 loaded records give [blank, pending, 10 records].
      ''' </summary>
      Protected Overridable Sub AddNewRecords()
        
        Dim newRecordList As ArrayList = new ArrayList()
        Dim newUIDataList As List(of Hashtable) = new List(Of Hashtable)()
        
        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
        ' The repeater still holds the rows from the previous request here, which is where the new
        ' rows' typed values come from.
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then Return
        
        For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
          Dim recControl As Order_DetailsTableControlRow = DirectCast(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)

          ' New rows hidden by a deferred delete are dropped, because they were never stored.
          If recControl.Visible AndAlso recControl.IsNewRecord() Then
            
            Dim rec As Order_DetailsRecord = new Order_DetailsRecord()
            
                
            ' Only inputs that have a value are parsed into the record, each into its own column.
            If MiscUtils.IsValueSelected(recControl.ProductID) Then
                rec.Parse(recControl.ProductID.SelectedItem.Value, Order_DetailsTable.ProductID)
            End If
            If recControl.Quantity.Text <> "" Then
                rec.Parse(recControl.Quantity.Text, Order_DetailsTable.Quantity)
            End If
            If recControl.UnitPrice.Text <> "" Then
                rec.Parse(recControl.UnitPrice.Text, Order_DetailsTable.UnitPrice)
            End If
            If recControl.Discount.Text <> "" Then
                rec.Parse(recControl.Discount.Text, Order_DetailsTable.Discount)
            End If
            
            ' The UI data is added in the same order as the records, keeping the index pairing
            ' that DataBind relies on.
            newUIDataList.Add(recControl.PreservedUIData())
            newRecordList.Add(rec)
          End If
        Next

        End If

        ' Add any new record to the list.
        Dim index As Integer = 0
        
        ' Runs AddNewRecord times, with each blank inserted at position 0. A value of 0 adds none.
        For index = 1 To Me.AddNewRecord
        
          newRecordList.Insert(0, new Order_DetailsRecord())
          newUIDataList.Insert(0, New ControlRowUIData())
        Next
        ' Finally, add any new records to the DataSource.
        Me.AddNewRecord = 0
        
          
        ' The combined list is built only when something was added, so otherwise DataSource keeps
        ' its original array.
        If newRecordList.Count > 0 Then
          Dim finalList As ArrayList = new ArrayList(Me.DataSource)
          finalList.InsertRange(0, newRecordList)

          Me.DataSource = DirectCast(finalList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
        End If
        

        
        
        If newUIDataList.Count > 0 Then
          ' Inserting at the front keeps UIData aligned with the records just prepended to
          ' DataSource.
          Me.UIData.InsertRange(0, newUIDataList)
        End If
      End Sub

      ''' <summary>
      ''' Appends the row's unique id in brackets, comma-separated, giving for example "[5],[9]".
      ''' New rows are skipped because they have no stored record to delete.
      ''' </summary>
      Public Sub AddToDeletedRecordIds(rec As Order_DetailsTableControlRow)
        If rec.IsNewRecord() Then
          Return
        End If
   
        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
          Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
      End Sub

      Protected Overridable Function InDeletedRecordIds(rec As Order_DetailsTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
          Return False
        End If

        ' The brackets keep ids from matching partially: "[1]" is not found in "[12]".
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
      End Function

      ''' <summary>
      ''' A comma-separated list of bracketed row ids waiting for deletion. It is saved in view
      ''' state and session, and SaveData clears it.
      ''' </summary>
      Public Property DeletedRecordIds() As String
        Get
          Return Me._DeletedRecordIds
        End Get
        Set
          Me._DeletedRecordIds = value
        End Set
      End Property
      Private _DeletedRecordIds As String

      
          Public Overridable Sub SetDiscountLabel()
        
        End Sub
        
          Public Overridable Sub SetExtendedPriceLabel()
        
        End Sub
        
          Public Overridable Sub SetProductIDLabel1()
        
        End Sub
        
          Public Overridable Sub SetQuantityLabel()
        
        End Sub
        
          Public Overridable Sub SetTotalLabel()
        
        End Sub
        
          Public Overridable Sub SetTotalQuantityOrdered()
        
            ' The formula text sums the Quantity column for this table control and fills the
            ' TotalQuantityOrdered literal.
            TotalQuantityOrdered.Text = EvaluateFormula("Order_DetailsTableControl.SUM(""Quantity"")", Nothing, Nothing)
        
        End Sub
        
          Public Overridable Sub SetUnitPriceLabel1()
        
        End Sub
        
          Public Overridable Sub SetTotal()
        
            ' Wraps the ExtendedPrice sum in FORMAT with the currency code "c".
            Total.Text = EvaluateFormula("FORMAT(Order_DetailsTableControl.SUM(""ExtendedPrice""), ""c"")", Nothing, Nothing)
        
        End Sub
        
        

      ' Create Set, WhereClause, and Populate Methods
      Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' 1. Load the data
        ' 2. Set the pagination control
        ' 3. Bind the data to the UI

        Try
        
          ' Every PreRender opens a transaction, and the Finally block always ends it.
          DbUtils.StartTransaction
          
          Me.RegisterPostback()

          ' A handler that failed sets ErrorOnPage, which skips the reload so the user's posted
          ' values stay on screen.
          If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
            ' Re-load the data in the table control if any of the following is true:
            ' 1. if the page is being refreshed.
            ' 2. if the data has been modified. This would be true if a button was clicked,
            '   or if one of the events created by the databinder control fired.
            
            Dim newRecordAdded As Boolean = Me.AddNewRecord > 0
            
            ' LoadData must run before DataBind because DataBind binds whatever DataSource and
            ' UIData LoadData left behind.
            Me.LoadData()
            Me.DataBind()

            
            ' newRecordAdded was captured before LoadData because AddNewRecords resets
            ' AddNewRecord to 0.
            If newRecordAdded Then
              Me.SetFocusToAddedRow()
            End If
          End If

        Catch ex As Exception
          ' Exceptions from loading or binding are shown to the user as a script alert and are not
          ' rethrown.
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction
        End Try
      End Sub

    
      ''' <summary>
      ''' Moves focus to the first visible, editable control of the first new row, which is the top
      ''' row because new records are prepended. UpdatePanel1 is then refreshed so the focus takes
      ''' effect on a partial postback.
      ''' </summary>
      Protected Overridable Sub SetFocusToAddedRow()
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)

        If rep IsNot Nothing Then
          If rep.Items.Count = 0 Then Return
        
          For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
            ' Focus scripts are loaded for every item visited, up to and including the new row.
            Me.Page.LoadFocusScripts(repItem)
            Dim recCtl As Order_DetailsTableControlRow = DirectCast(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
            If recCtl.IsNewRecord() Then
              ' Only the row's direct child controls are checked for a focus target.
              For Each c As System.Web.UI.Control In recCtl.Controls
                If c.Visible AndAlso Page.IsControlEditable(c,false) Then
                  c.Focus()
                  Dim updPanel1 as UpdatePanel = CType(Page.FindControlRecursively("UpdatePanel1"), UpdatePanel )
                  If updPanel1 IsNot Nothing Then
                    updPanel1.Update()
                  End If
                  Exit For
                End If
              Next
              ' Only the first new row gets focus.
              Exit For
            End If
          Next
        End If
      End Sub

      
    

      ' Save and Load ViewState
      Protected Overrides Sub SaveControlsToSession()
        ' Writes the sort order, page index, page size and pending deletes under this control's
        ' session keys. Control_Init reads the sort and paging values back and then clears them.
        MyBase.SaveControlsToSession()

              
        
      If Not Me.CurrentSortOrder Is Nothing Then
          Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        
          Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        
          Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
    End Sub

  Protected Sub SaveControlsToSession_Ajax()
    ' The search overload of CreateWhereClause reads this path from session.
    System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = (CType(Me.Page,TemplateControl)).AppRelativeVirtualPath
  End Sub
      ''' <summary>
      ''' Removes the same keys that SaveControlsToSession writes.
      ''' </summary>
      Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

      
        Me.RemoveFromSession(Me, "Order_By")
    
        Me.RemoveFromSession(Me, "Page_Index")
      
        Me.RemoveFromSession(Me, "Page_Size")
      
        Me.RemoveFromSession(Me, "DeletedRecordIds")
      
    End Sub

      ''' <summary>
      ''' On postback, restores the state that SaveViewState wrote. Because this runs after Init, it
      ''' replaces the values Init took from session.
      ''' </summary>
      Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState( savedState )

        ' The sort order is kept under its own key as XML, and a missing or blank value falls back
        ' to the default OrderBy.
        Dim orderByStr As String = CType(ViewState("Order_DetailsTableControl_OrderBy"), String)

        If  orderByStr IsNot Nothing AndAlso orderByStr.Trim <> ""  Then
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
          Me.CurrentSortOrder = New OrderBy(true, true)
        End If

        
        
        Dim pageIndexStr As String = CType(Me.ViewState("Page_Index"), String)
          
         ' A missing value leaves the page index that Init restored.
         If pageIndexStr IsNot Nothing Then
           Me.PageIndex = CInt(pageIndexStr)
         End If
        
        Dim pageSizeStr As String = CType(Me.ViewState("Page_Size"), String)
          
         If pageSizeStr IsNot Nothing Then
           Me.PageSize = CInt(pageSizeStr)
         End If
        
         
          ' Pending deletions survive postbacks through this entry until SaveData sets them to
          ' Nothing.
          Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
        
      End Sub

    ''' <summary>
    ''' The values are stored before MyBase.SaveViewState is called, so they are included in the
    ''' state it returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
      

        If Not Me.CurrentSortOrder Is Nothing Then
          Me.ViewState("Order_DetailsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        
        
        ' Stored as an Integer; LoadViewState converts it back through CType to String and then
        ' CInt.
        Me.ViewState("Page_Index") = Me.PageIndex
          
        Me.ViewState("Page_Size") = Me.PageSize
          
        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        
        Return MyBase.SaveViewState()
      End Function

    
      '' Generate the event handling functions for pagination events.
      
        ' event handler for ImageButton
        Public Overridable Sub Order_DetailsPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          ' Moves to page 0 and sets DataChanged so PreRender reloads the grid.
          Try
                 
            ' Set the PageIndex to the first page (i.e. 0).
                
            Me.PageIndex = 0

            ' Finally, setting the DataChanged to True results in the page being refreshed with
            ' the data displayed being Order_DetailsTableControl (after the pagination event due to post back).
            Me.DataChanged = True

          Catch ex As Exception
            ' Setting ErrorOnPage stops PreRender from reloading the data.
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
                   
          End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub Order_DetailsPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
                 
            ' The last page is not known until LoadData counts the records, so this flag asks
            ' LoadData to clamp PageIndex to TotalPages - 1.
            Me.DisplayLastPage = True

            ' Finally, setting the DataChanged to True results in the page being refreshed with
            ' the data displayed being Order_DetailsTableControl (after the pagination event due to post back).
            Me.DataChanged = True

          Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
                   
          End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub Order_DetailsPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
                 
            ' No upper bound is checked here, because LoadData clamps PageIndex to the last page
            ' once the count is known.
            Me.PageIndex += 1

            ' Finally, setting the DataChanged to True results in the page being refreshed with
            ' the data displayed being Order_DetailsTableControl (after the pagination event due to post back).
            Me.DataChanged = True

          Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
                   
          End Try
        End Sub

      
      
    
      ' event handler for LinkButton
      Public Overridable Sub Order_DetailsPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
          
          ' DataChanged is set before parsing, but a parse failure also sets ErrorOnPage, which
          ' stops the reload.
          Me.DataChanged = True
           
          Me.PageSize = Integer.Parse(Me.Order_DetailsPagination.PageSize.Text)
          ' The page box is one-based. Example: size "25" and page "2" give PageSize 25 and
          ' PageIndex 1.
          Me.PageIndex = Integer.Parse(Me.Order_DetailsPagination.CurrentPage.Text) - 1
           
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
    
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
                   
        End Try
      End Sub

      ' event handler for ImageButton
        Public Overridable Sub Order_DetailsPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
                      
            ' On the first page nothing changes and no reload is requested.
            If Me.PageIndex > 0 Then
              Me.PageIndex -= 1
              Me.DataChanged = True
            End If

          Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
                   
          End Try
        End Sub

      
    

      ' Generate the event handling functions for sorting events.
      
        ' event handler for LinkButton
        Public Overridable Sub DiscountLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
          ' If the column is not in the current sort, the sort is cleared and rebuilt as that
          ' column ascending. Otherwise its direction is reversed. Example: sorted by Quantity
          ' ascending, clicking Quantity gives descending, and clicking Discount gives Discount
          ' ascending alone.
          Dim sortItem As OrderByItem = CurrentSortOrder.Find(Order_DetailsTable.Discount)
          If sortItem Is Nothing Then
            CurrentSortOrder.Reset()
            CurrentSortOrder.Add(Order_DetailsTable.Discount, OrderByItem.OrderDir.Asc)
          Else
            sortItem.Reverse()
          End If
          
          ' Setting the DataChanged to True results in the page being refreshed with
          ' the data sorted by the column name (after sorting due to post back).
          Me.DataChanged = True
        End Sub
        
        ' event handler for LinkButton
        Public Overridable Sub ProductIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
          ' Same toggle-or-replace behaviour as DiscountLabel_Click, for the ProductID column.
          Dim sortItem As OrderByItem = CurrentSortOrder.Find(Order_DetailsTable.ProductID)
          If sortItem Is Nothing Then
            CurrentSortOrder.Reset()
            CurrentSortOrder.Add(Order_DetailsTable.ProductID, OrderByItem.OrderDir.Asc)
          Else
            sortItem.Reverse()
          End If
          
          ' Setting the DataChanged to True results in the page being refreshed with
          ' the data sorted by the column name (after sorting due to post back).
          Me.DataChanged = True
        End Sub
        
        ' event handler for LinkButton
        Public Overridable Sub QuantityLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
          ' Same toggle-or-replace behaviour, for the Quantity column.
          Dim sortItem As OrderByItem = CurrentSortOrder.Find(Order_DetailsTable.Quantity)
          If sortItem Is Nothing Then
            CurrentSortOrder.Reset()
            CurrentSortOrder.Add(Order_DetailsTable.Quantity, OrderByItem.OrderDir.Asc)
          Else
            sortItem.Reverse()
          End If
          
          ' Setting the DataChanged to True results in the page being refreshed with
          ' the data sorted by the column name (after sorting due to post back).
          Me.DataChanged = True
        End Sub
        
        ' event handler for LinkButton
        Public Overridable Sub UnitPriceLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
          ' Same toggle-or-replace behaviour, for the UnitPrice column.
          Dim sortItem As OrderByItem = CurrentSortOrder.Find(Order_DetailsTable.UnitPrice)
          If sortItem Is Nothing Then
            CurrentSortOrder.Reset()
            CurrentSortOrder.Add(Order_DetailsTable.UnitPrice, OrderByItem.OrderDir.Asc)
          Else
            sortItem.Reverse()
          End If
          
          ' Setting the DataChanged to True results in the page being refreshed with
          ' the data sorted by the column name (after sorting due to post back).
          Me.DataChanged = True
        End Sub
        
      

      ' Generate the event handling functions for button events.
      
        ' event handler for ImageButton
         Public Overridable Sub Order_DetailsAddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          ' Asks for one blank row. LoadData keeps the rows already on screen and AddNewRecords
          ' prepends the blank row.
          Try
            
            DbUtils.StartTransaction
                 
            Me.AddNewRecord = 1 

            ' Setting the DataChanged to True results in the page being refreshed with
            ' the blank record view displayed(after post back).
            Me.DataChanged = True  

            ' The page commits or rolls back using the sender, and the Finally block always ends
            ' the transaction.
            Me.Page.CommitTransaction(sender)
          Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            DbUtils.EndTransaction          
          End Try
        End Sub

      
        ' event handler for ImageButton
         Public Overridable Sub Order_DetailsDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
            
            DbUtils.StartTransaction
                 
            ' A page refresh re-posts the same click, so deletion is skipped on a refresh to avoid
            ' running it twice.
            If Not Me.Page.IsPageRefresh Then
              
              ' True defers the delete: rows are hidden and recorded until SaveData.
              Me.DeleteSelectedRecords(True)
              
            End If

            Me.Page.CommitTransaction(sender)
          Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            DbUtils.EndTransaction          
          End Try
        End Sub

      
    
        ' event handler for ImageButton
        Public Overridable Sub Order_DetailsResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          ' Restores the sort from session, or the default, and reloads. Unlike ResetControl it
          ' does not change PageIndex.
          Try
                 
            Me.CurrentSortOrder.Reset()
              If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
              Else
                Me.CurrentSortOrder = New OrderBy(true, true)
              End If
            Me.DataChanged = True
                   
          Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
                   
          End Try
        End Sub

      
    

      ''' <summary>
      ''' A list of per-row Hashtables, aligned by index with DataSource. LoadData and AddNewRecords
      ''' fill it, and DataBind hands each entry to its row as PreviousUIData.
      ''' </summary>
      Public Property UIData() As Global.System.Collections.Generic.List(Of Global.System.Collections.Hashtable)
        Get
          Return Me._UIData
        End Get
        Set
          Me._UIData = value
        End Set
      End Property
      Private _UIData As New List(Of Hashtable)()
      ' holds the UI values entered by the user

      Public Property PageSize() As Integer
        Get
          Return Me._PageSize
        End Get
        Set
          Me._PageSize = value
        End Set
      End Property
      Private _PageSize As Integer

      Public Property PageIndex() As Integer
        Get
          Return Me._PageIndex
        End Get
        Set
          Me._PageIndex = value
        End Set
      End Property
      Private _PageIndex As Integer

      ''' <summary>
      ''' Assigning this also sets TotalPages, so PageSize must already be set.
      ''' </summary>
      Public Property TotalRecords() As Integer
        Get
          Return Me._TotalRecords
        End Get
        Set
          ' Compute the total number of pages
          If Me.PageSize > 0 Then
            ' VB's / gives a Double, so Ceiling rounds up: 20 records at size 10 give 2 pages, and
            ' 21 give 3. When PageSize is 0, TotalPages keeps its previous value.
            Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Integer)
          End If
          Me._TotalRecords = value
        End Set
      End Property
      Private _TotalRecords As Integer

      Public Property TotalPages() As Integer
        Get
          Return Me._TotalPages
        End Get
        Set
          Me._TotalPages = value
        End Set
      End Property
      Private _TotalPages As Integer

      ''' <summary>
      ''' Not saved in view state, so it applies only to the request in which LastPage was clicked.
      ''' </summary>
      Public Property DisplayLastPage() As Boolean
        Get
          Return Me._DisplayLastPage 
        End Get
        Set
          Me._DisplayLastPage  = value
        End Set
      End Property
      Private _DisplayLastPage  As Boolean
      
      ''' <summary>
      ''' Any handler that changes what should be shown sets this, and PreRender then reloads and
      ''' rebinds.
      ''' </summary>
      Public Property DataChanged() As Boolean
        Get
          Return Me._DataChanged
        End Get
        Set
          Me._DataChanged = value
        End Set
      End Property
      Private _DataChanged As Boolean = False

      ''' <summary>
      ''' Set after saves and immediate deletes. It makes AddNewRecords skip gathering unsaved new
      ''' rows from the controls.
      ''' </summary>
      Public Property ResetData() As Boolean
        Get
          Return Me._ResetData
        End Get
        Set
          Me._ResetData = value
        End Set
      End Property
      Private _ResetData As Boolean = False

      
        ''' <summary>
        ''' The number of blank rows to prepend on the next load. AddNewRecords resets it to 0.
        ''' </summary>
        Public Property AddNewRecord() As Integer 
          Get
            return Me._AddNewRecord
          End Get
          Set
            Me._AddNewRecord = value
          End Set
        End Property
        Private _AddNewRecord As Integer = 0

      

      ''' <summary>
      ''' The sort used by LoadData. The sort-header handlers change it in place, and view state and
      ''' session persist it.
      ''' </summary>
      Public Property CurrentSortOrder() As OrderBy 
        Get
          Return Me._CurrentSortOrder
        End Get
        Set (ByVal value As OrderBy )
          Me._CurrentSortOrder = value
        End Set
      End Property
      Private _CurrentSortOrder As OrderBy  = Nothing

      ''' <summary>
      ''' The records for the current page. DataBind assigns them to the repeater rows by index.
      ''' </summary>
      Public Property DataSource() As Order_DetailsRecord()
        Get
          Return Me._DataSource
        End Get
        Set (ByVal value() As Order_DetailsRecord)
          Me._DataSource = value
        End Set
      End Property
      Private _DataSource() As Order_DetailsRecord = Nothing
  
    
#Region "Helper Properties"
    
        
        ''' <summary>
        ''' Each helper property searches this control's tree by ID on every access and returns
        ''' Nothing when no control has that ID.
        ''' </summary>
        Public ReadOnly Property DiscountLabel() As System.Web.UI.WebControls.LinkButton
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscountLabel"), System.Web.UI.WebControls.LinkButton)
          End Get
        End Property

        
        public ReadOnly Property ExtendedPriceLabel() As System.Web.UI.WebControls.Label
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
        ''' The pagination control is reached through the IPagination interface, which exposes the
        ''' navigation buttons and labels used above.
        ''' </summary>
        Public ReadOnly Property Order_DetailsPagination() As ValraNix.UI.IPagination
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsPagination"), ValraNix.UI.IPagination)
          End Get
        End Property

        
        Public ReadOnly Property Order_DetailsResetButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsResetButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property

        
        public ReadOnly Property Order_DetailsToggleAll() As System.Web.UI.WebControls.CheckBox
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

        
        public ReadOnly Property TotalLabel() As System.Web.UI.WebControls.Label
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TotalLabel"), System.Web.UI.WebControls.Label)
          End Get
        End Property

        
        public ReadOnly Property TotalQuantityOrdered() As System.Web.UI.WebControls.Literal
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TotalQuantityOrdered"), System.Web.UI.WebControls.Literal)
          End Get
        End Property

        
        Public ReadOnly Property UnitPriceLabel1() As System.Web.UI.WebControls.LinkButton
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel1"), System.Web.UI.WebControls.LinkButton)
          End Get
        End Property

        
        public ReadOnly Property Total() As System.Web.UI.WebControls.Literal
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Total"), System.Web.UI.WebControls.Literal)
          End Get
        End Property

        
        
#End Region  

  
#Region "Helper Functions"
    
        
        ''' <summary>
        ''' Delegates to the page's EvaluateExpressions, passing this control as the source.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, _
            arg As String, ByVal bEncrypt As Boolean) As String
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
  
        ''' <summary>
        ''' Only URLs with parameters meant for this control are processed. Their values come from
        ''' the first selected row's record, and other URLs are returned unchanged.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, _
            ByVal bEncrypt As Boolean)  As String
              
          
          Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
          If (needToProcess) Then
            Dim recCtl As Order_DetailsTableControlRow = Me.GetSelectedRecordControl()
            
            ' A URL containing "{" needs a record to fill it, so having no selected row raises the
            ' localized "no record selected" error.
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
              ' Localization.
              Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
            Dim rec As Order_DetailsRecord = Nothing
            If recCtl IsNot Nothing Then
              rec = recCtl.GetRecord()
            End If
            ' A Nothing record is passed on when no row is selected and the URL has no "{".
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
          End If
          Return url
        End Function
        
        ''' <summary>
        ''' Returns the position of the first checked row among all row controls, hidden ones
        ''' included, or -1 when none is checked.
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

        ''' <summary>
        ''' The first checked row in repeater order, or Nothing when none is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As Order_DetailsTableControlRow
          Dim selectedList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls()
          If selectedList.Length = 0 Then
            Return Nothing
          End If
          return selectedList(0)
        End Function

        ''' <summary>
        ''' The 25 is only the list's starting capacity. Every checked row is returned, hidden ones
        ''' included.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As Order_DetailsTableControlRow()
  
          Dim selectedList As ArrayList = New ArrayList(25)
          Dim recControl As Order_DetailsTableControlRow
          For Each recControl In Me.GetRecordControls()
            If recControl.Order_DetailsRecordRowSelection.Checked Then
              selectedList.Add(recControl)
            End If
          Next
          return DirectCast(selectedList.ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
        End Function

        ''' <summary>
        ''' An empty selection raises the localized error. In deferred mode each stored row is
        ''' marked in DeletedRecordIds and every selected row is hidden. In immediate mode each row
        ''' is deleted at once and a full reload is requested.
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
              
                ' Hidden rows are still returned by GetSelectedRecordControls, so unchecking them
                ' stops later selection-based actions from acting on deleted rows.
                recCtl.Order_DetailsRecordRowSelection.Checked = False
              
            Else
              
              recCtl.Delete()
              
              ' Setting the DataChanged to True results in the page being refreshed with
              ' the updated data (after post back).
              Me.DataChanged = True
              Me.ResetData = True
            End If
          Next
        End Sub
         
        ''' <summary>
        ''' Returns one row control per repeater item in display order, hidden rows included, or
        ''' Nothing when the repeater is missing.
        ''' </summary>
        Public Function GetRecordControls() As Order_DetailsTableControlRow()
          Dim recList as ArrayList = new ArrayList()
          Dim rep As Repeater = DirectCast(Me.FindControl("Order_DetailsTableControlRepeater"), Repeater)
          If rep Is Nothing Then Return Nothing
          
          For Each repItem As RepeaterItem In rep.Items
            Dim recControl As Order_DetailsTableControlRow
            recControl = DirectCast(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
            recList.Add(recControl)
          Next

          Return DirectCast(recList.ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
        End Function

      

      
    
#End Region
                
#Region "Helper Properties"
  
        ''' <summary>
        ''' Gives typed access to the application page. DirectCast throws InvalidCastException if
        ''' the hosting page is not that type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
          Get
            return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
          End Get
        End Property

#End Region
    End Class

#End Region
 End Namespace
