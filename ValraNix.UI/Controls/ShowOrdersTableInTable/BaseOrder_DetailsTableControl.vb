Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses.Data
Imports BaseClasses.Utils

Namespace Controls.ShowOrdersTableInTable

''' <summary>
''' Table control for the detail lines of one order, shown inside an OrdersTableControlRow. It keeps
''' sort, paging and pending deletions across postbacks in view state and passes sort and paging
''' between requests through session.
''' </summary>
Public Class BaseOrder_DetailsTableControl
        Inherits BaseApplicationTableControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
    
            ' Initialize the table's current sort order.
            If (Me.InSession(Me, "Order_By")) Then
                ' Sort and paging come from session values written by SaveControlsToSession and
                ' are cleared right after, so they apply to one load only. Later postbacks restore
                ' them from view state.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
  
            ' Setup default pagination settings.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            ' Defaults are 10 rows per page starting at page 0 when the session holds nothing.
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' Removes Order_By, Page_Index, Page_Size and DeletedRecordIds after they are read.
            Me.ClearControlsFromSession()
        End Sub
        
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e as EventArgs) Handles MyBase.Load
        
            ' Control Ajax Initializations.
            SaveControlsToSession_Ajax()

            ' Setup the sorting events.
            AddHandler Me.DiscountLabel.Click, AddressOf DiscountLabel_Click
            AddHandler Me.ProductIDLabel1.Click, AddressOf ProductIDLabel1_Click
            AddHandler Me.QuantityLabel.Click, AddressOf QuantityLabel_Click
            AddHandler Me.UnitPriceLabel1.Click, AddressOf UnitPriceLabel1_Click

        End Sub
        
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery false means no parent order row is available. The table then gets no
                ' stored lines, only any blank rows added by AddNewRecords.
                If Not wc Is Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Return
                End If
    
                ' Call OrderBy to determine the order - either use the user selected 
                ' criteria, or the default order.
                Dim orderByClause As OrderBy = CreateOrderBy()
    
                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()
                
                ' Get the total number of records to be displayed.
                Me.TotalRecords = Order_DetailsTable.GetRecordCount(wc)
                
                ' Make sure PageIndex (current page) is within bounds.
                If Me.TotalPages <= 0 OrElse PageIndex < 0 Then
                     ' Clamps PageIndex to the valid range. With no records, TotalPages is 0 and
                     ' the index is forced to 0.
                     PageIndex = 0
                ElseIf Me.DisplayLastPage OrElse PageIndex >= Me.TotalPages Then
                    ' Example: 23 records at 10 per page give 3 pages, so a stored index of 5
                    ' becomes 2. DisplayLastPage also jumps to 2.
                    PageIndex = Me.TotalPages - 1
                End If
              
                ' Retrieve the records and set the table DataSource.
                ' Only PageSize records are fetched starting at PageIndex (zero based).
                If (Me.TotalRecords <= 0) Then
                    ' No records matching query. Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                Else
                    
                    ' When blank rows are being added, the current page is rebuilt from the
                    ' existing row controls instead of being requeried, so values typed into
                    ' existing rows survive the postback.
                    If Me.AddNewRecord > 0 Then
                        ' Keep the existing records and their entered data.
                        Dim recList As ArrayList = New ArrayList()
                        Dim rc As Order_DetailsTableControlRow
                        For Each rc In Me.GetRecordControls()
                            ' New rows are skipped here. AddNewRecords collects them separately
                            ' and puts them in front.
                            If (Not rc.IsNewRecord) Then
                                rc.DataSource = rc.GetRecord()
                                rc.GetUIData()
                                
                                recList.Add(rc.DataSource)
                                ' UIData is appended in the same order as recList, so UIData(i)
                                ' belongs to DataSource(i) when DataBind runs.
                                Me.UIData.Add(rc.PreservedUIData())
                            End If
                        Next
                        Dim recArr() As Order_DetailsRecord = DirectCast(recList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                        Me.DataSource = recArr
                        
                    Else
                        'Otherwise, just get a new set of records.
                        Me.DataSource = Order_DetailsTable.GetRecords(wc, orderByClause, Me.PageIndex, Me.PageSize)
                    End If
                   
                End If
                
                ' Add the new records (if any) to the data source.
                Me.AddNewRecords()
            Catch ex As Exception
                Dim msg As string = ex.Message
                
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                 End If
                
                ' Rethrown with the inner message appended. The new exception wraps
                ' ex.InnerException, not ex, so ex's own stack trace is not attached.
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub
        
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to
            ' the values from the database record for each row in the table.
            
            MyBase.DataBind
            
            ' Following code makes sure the datasource is valid and pre-fetches related data if any.
            If Me.DataSource Is Nothing Then
                Return
            End If
            PreFetchForeignKeyValues()
            
            ' Setup the pagination controls.
            BindPaginationControls()
    
            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            ' Without the repeater no rows are bound, and the label and formula setters below are
            ' not called.
            If rep Is  Nothing Then Return
            rep.DataSource = Me.DataSource
            rep.DataBind()
    
            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In  rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As Order_DetailsTableControlRow = DirectCast(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
                recControl.DataSource = Me.DataSource(index)
                ' Rows beyond the end of UIData bind with no previous UI values.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows queued for deferred deletion stay in the repeater but are hidden until
                ' SaveData deletes them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next
    
            ' Load data for each record and table UI control.
            ' Ordering is important because child controls get 
            ' their parent ids from their parent UI controls.
            Me.SetDiscountLabel()
            Me.SetProductIDLabel1()
            Me.SetQuantityLabel()
            Me.SetUnitPriceLabel1()
          	
            ' Load data from each table's collection of all Formula fields.
            Me.SetFormulaControls()
	     
        End Sub
        
        ' ShowData methods for formula fields in table
        Public overridable Sub SetFormulaControls() 
             
        End Sub
        	  
        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then
                Return
            End If
            ' Done once for the whole DataSource before any row binds.
            Page.PregetDfkaRecords(Order_DetailsTable.ProductID, me.DataSource)
			
        End Sub
        
        Public Overridable Sub RegisterPostback()
          
        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim eval As FormulaEvaluator = new FormulaEvaluator
            eval.DataSource = dataSourceForEvaluate
            eval.CallingControl = Me
            Dim result As Object = eval.Evaluate(formula)
            ' A null result becomes an empty string. Format is applied only when one is given.
            If result Is Nothing Then 
                Return ""
            ElseIf Not format Is Nothing Then
                Return BaseFormulaUtils.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function

        Public Overridable Sub ResetControl()
      
            ' The session copy, when present, replaces the reset sort. The page always goes back
            ' to the first.
            Me.CurrentSortOrder.Reset()
            If (Me.InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
            Me.PageIndex = 0
            
        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.
            
        End Sub
        
        Public Overridable Sub SaveData()
            ' Save data from each row and table UI control.
            Dim recCtl As Order_DetailsTableControlRow
            For Each recCtl In Me.GetRecordControls()
                ' Deferred deletions are carried out only here. Rows listed in DeletedRecordIds
                ' are deleted even though they are hidden.
                If InDeletedRecordIds(recCtl)
                    recCtl.Delete()
                ' Use Recordcontrol's Visible property to determine if record is deleted or not.
                ElseIf recCtl.Visible 
                    recCtl.SaveData()
                End If
            Next
            ' Both flags make PreRender reload from the database, and ResetData also stops
            ' AddNewRecords from harvesting rows that were just saved.
            Me.DataChanged = True
            Me.ResetData = True
            ' Reached only after every row has saved. An exception above leaves the new-record
            ' flags and the delete list untouched.
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
            ' Cleared so the same ids are not deleted again on the next save.
            DeletedRecordIds = Nothing 
        End Sub
        
        Public Overridable Function CreateOrderBy() As OrderBy
            ' Return the OrderBy structure to be used when querying the table 
            ' (see LoadData() method above). 
            Return Me.CurrentSortOrder
  
        End Function
        
        Public Overridable Function CreateWhereClause() As WhereClause
            ' Clears any filter left on the shared table instance before building this query.
            Order_DetailsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Create a where clause for the filters above.
    		
            Dim searchCriteria As KeyValue = new KeyValue
            Dim val As KeyValue = Nothing
            
            Dim OrdersTableControlRow1 As OrdersTableControlRow = CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"), OrdersTableControlRow)
            
            If Not IsNothing(OrdersTableControlRow1) AndAlso Not IsNothing(OrdersTableControlRow1.GetRecord()) AndAlso Not IsNothing(CType(OrdersTableControlRow1.GetRecord(),BaseOrdersRecord).OrderID) Then
                ' Restricts lines to the OrderID of the enclosing OrdersTableControlRow.
                wc.iAND(Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EQUAL_TO, CType(OrdersTableControlRow1.GetRecord(),BaseOrdersRecord).OrderID.ToString())
                searchCriteria.AddElement(Order_DetailsTable.OrderID.InternalName, CType(OrdersTableControlRow1.GetRecord(),BaseOrdersRecord).OrderID.ToString())
            Else 
                ' Without a parent row or its OrderID, the query is marked not to run and LoadData
                ' shows an empty table.
                wc.RunQuery = false
                Return wc
            End If
            ' The search overload reads this session key back to rebuild its OrderID filter.
            HttpContext.Current.Session("Order_DetailsTableControlWhereClause") = searchCriteria.ToXmlString()
    
            Return wc
  
        End Function
        
        Public Overridable Function CreateWhereClause(ByVal searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause 
            Order_DetailsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()
            Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
            Dim sWhereClause As string = DirectCast(HttpContext.Current.Session("Order_DetailsTableControlWhereClause"), String)
            If (sWhereClause IsNot Nothing) AndAlso KeyValue.IsXmlKey(sWhereClause) Then
                Dim searchCriteria As KeyValue = KeyValue.XmlToKey(sWhereClause)
                If Not IsNothing(searchCriteria) AndAlso searchCriteria.ContainsColumn(Order_DetailsTable.OrderID) Then
                    wc.iAND(Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EQUAL_TO, searchCriteria.GetColumnValue(Order_DetailsTable.OrderID).ToString())
                End If
             End If
            Return wc
            
        End Function
    
        Public Overridable Function FormatSuggestions(ByVal prefixText as string, ByVal resultItem as string, ByVal columnLength as integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) as Boolean

            ' Scan result starting at search text position to correctly locate highlighted text			
            Dim pos As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).indexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            
            Dim result As String = ""
            Dim foundAndSkipped As Boolean = False
            Dim displayIt As Boolean = False
            Dim tmpPos As Integer = 0
            
            ' If the AutoTypeAheadSearch option is set to WordsStartingWithSearchString, then we use the specified
            '  word separators to figure out if any of the words in the resultItem begin with the search string. 
            ' If a match is found, then we set the position to this match and proceed like we had an anywhere search.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not pos = 0 Then 
                ' Separators are read as regex syntax, while prefixText is escaped to match literally.
                ' The match index points at the separator before the word, not at the word.
                Dim autoTypeRegexPattern = new System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If autoTypeRegexPattern.IsMatch(resultItem) Then
                    pos = autoTypeRegexPattern.Match(resultItem).Index
                    foundAndSkipped = True ' This ensures that things are executed in exactly the same way as if the whole string was searched.
                End If
                ' If the beginning of the first word does not match the prefixText, then check if the first word contains special characters. 
                ' If it does, then check if it matches regardless of these special characters.
                If Not resultItem(pos).ToString = " " Then
                    Dim autoTypeRegexPattern_withoutSpecialCharacters = new System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators &  System.Text.RegularExpressions.Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If autoTypeRegexPattern_withoutSpecialCharacters.IsMatch(resultItem) Then
                        pos = autoTypeRegexPattern_withoutSpecialCharacters.Match(resultItem).Index
                        foundAndSkipped = True ' This ensures that things are executed in exactly the same way as if the whole string was searched.
                    End If
                End If
            End If
            
            ' If the search string is found at the start of the resultItem, anywhere in the resultItem, or regardless of any special characters in the beginning,
            ' then do the following:
            If pos = 0 Or foundAndSkipped Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then 
                ' Append "..." at begin or end if required - depending on where the search string was found in the resultItem.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim autoTypeRegexPattern_withoutSpecialCharacters = new System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If autoTypeRegexPattern_withoutSpecialCharacters.IsMatch(resultItem) Then
                            pos = autoTypeRegexPattern_withoutSpecialCharacters.Match(resultItem).Index
                            foundAndSkipped = True ' This ensures that things are executed in exactly the same way as if the whole string was searched.
                        End If
                    End If
                    ' If searchString is close enough to end of resultItem so that it all fits, then display the entire resultItem
                    If Len(resultItem) - pos <=  ColumnLength Then
                        If pos = 0 Then
                            result = resultItem 'end result = resultItem
                        Else
                            result = "..." & resultItem.Substring(pos, Len(resultItem) - pos) 'end result = ...rest of resultItem starting with searchString (won't fit all of it)
                        End If
                    Else
                        ' The searchString is at the start of the resultItem or we are doing anywhere in string search.
                        If pos = 0 Then
                            ' Example: a 30-character item matched at 0 with ColumnLength 20 gives
                            ' its first 17 characters plus "...", 20 in all. Matched at 5, it
                            ' gives "..." plus 14 characters plus "...".
                            result = resultItem.Substring(pos, ColumnLength - 3) & "..." ' Append "..." at end 
                        Else
                            result = "..." & resultItem.Substring(pos, ColumnLength - 6) & "..." ' Append "..." at begin and end 
                        End If
                    End If
               
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CInt rounds half to even, so ColumnLength 25 gives 12 and 20 gives 10.
                    Dim length As Integer = CInt(ColumnLength / 2)
                    If Len(resultItem) <= ColumnLength Then
                        result = resultItem
                    Else ' Next, see if we have a near match for width of column as is
                        If pos + Len(prefixText) = ColumnLength Then
                            result = resultItem.Substring(0, ColumnLength) & "..."
                        Else
                            ' matched search text so close to end of string that there is less than half columnLength left?
                            If Len(resultItem) - pos < length Then
                                ' Example with ColumnLength 20 and a 50-character item: a match at
                                ' 45 leaves 5, under half the column, so the last 20 characters
                                ' are shown after "...".
                                result = "..." & resultItem.Substring(Len(resultItem) - ColumnLength, ColumnLength)
                            Else
                                ' is matched position found so close to start that there is less than half columnLength to left?
                                If pos <= length Then
                                    result = resultItem.Substring(0, ColumnLength) & "..." 
                                ' matched word found in middle.
                                Else
                                    ' With the same numbers, a match at 8 shows the first 20
                                    ' characters plus "...", and one at 25 shows characters 15 to
                                    ' 34 between dots. Unlike the other modes, these results run 3
                                    ' or 6 characters past ColumnLength.
                                    result = "..." & resultItem.Substring(pos - length, ColumnLength) & "..." 
                                End If
                            End If
                        End If
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then	
                    Dim autoTypeRegexPattern = new System.Text.RegularExpressions.Regex("\s", RegexOptions.IgnoreCase)
                    If autoTypeRegexPattern.IsMatch(resultItem, pos + 1) Then
                        ' Moves pos to the first whitespace after the match start so the whole
                        ' matched word is kept. With none, pos goes to the end of the item.
                        pos = autoTypeRegexPattern.Match(resultItem, pos + 1).Index
                        
                    Else
                        pos = resultItem.Length
                    End If
                    If pos > Len(resultItem) Then pos = Len(resultItem) 'if searchetext was last word in string
                    If pos <= ColumnLength Then
                        If pos = Len(resultItem) Then
                            result = resultItem.Substring(0, pos) 'user searchText matched at end of string and it fits
                        Else
                            result = resultItem.Substring(0, pos) & "..." 'searchText was matched somewhere in the middle of the string, so add dots after it.
                        End If
                    Else
                        If pos = Len(resultItem) Then
                            ' Example with ColumnLength 20: pos 30 at the end gives "..." plus
                            ' characters 13 to 29. Pos 30 mid-string gives "..." plus characters
                            ' 16 to 29 plus "...", 20 in all.
                            result = "..." & resultItem.Substring(pos - (ColumnLength - 3), ColumnLength - 3) 'searchText was matched at the end of the string ... so just add dots at beginning
                        Else
                            result = "..." & resultItem.Substring(pos - (ColumnLength - 6), ColumnLength - 6) & "..." 'searchText was matched somewhere in the middle of the string, so add dots at beginning and end.
                        End If
                    End If
                End If
                ' Retain search text - matched row converted to lower case. 
                tmpPos = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                
                ' Cuts the suggestion at the first line break after the match so only the matched
                ' line is shown, keeping a trailing "..." if there was one.
                Dim regex = new System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim crIndex = -1
                If tmpPos > -1 AndAlso regex.IsMatch(result, tmpPos)
                    crIndex = regex.Match(result, tmpPos).Index
                End If

                If (crIndex > -1) Then
                    If (result.EndsWith("...")) Then 
                        result = result.Substring(0, crIndex) & "..." 
                    Else 
                        result = result.Substring(0, crIndex) 
                    End If
                End If
                
                ' Scanning right to left from the match finds the nearest line break before it.
                ' Text up to and including that break is dropped.
                Dim regex1 = new System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim crIndex1 = -1
                If tmpPos > -1 AndAlso regex1.IsMatch(result, tmpPos)
                    crIndex1 = regex1.Match(result, tmpPos).Index
                End If

                If (crIndex1 > -1) Then
                    If (result.StartsWith("...")) Then 
                        result = "..." & result.Substring(crIndex1 + regex1.Match(result, tmpPos).Length) 
                    Else 
                        result = result.Substring(crIndex1 + regex1.Match(result, tmpPos).Length)
                    End If
                End If

                If Not result Is Nothing AndAlso Not resultList.Contains("""" & result & """") Then
                    ' Stored wrapped in double quotes. The function returns True only when an
                    ' entry is added here.
                    resultList.Add("""" & result & """")
                    displayIt = True
                End If
            End If
            Return displayIt 
        End Function
        
        Protected Overridable Sub GetPageSize()
        
        End Sub
        
        Protected Overridable Sub AddNewRecords()
            
            Dim newRecordList As ArrayList = New ArrayList()
            Dim UIDataList As List(Of Hashtable) = New List(Of Hashtable) ()
            
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                ' Skipped when ResetData is set, so rows just saved are not collected again as new
                ' ones.
                Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then Return
                              
                Dim repItem As System.Web.UI.WebControls.RepeaterItem
                For Each repItem In rep.Items
                    ' Loop through all rows in the table and collect the new records.
                    Dim recControl As Order_DetailsTableControlRow = DirectCast(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
    
                    ' Only visible new rows are harvested, so new rows hidden by a deferred delete
                    ' are dropped here.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then
                        
                        Dim rec As Order_DetailsRecord = New Order_DetailsRecord()
                        
                        ' Empty text leaves the field unset rather than parsing an empty value.
                        If recControl.Discount.Text <> "" Then
                            rec.Parse(recControl.Discount.Text, Order_DetailsTable.Discount)
                        End If
                        If recControl.ProductID.Text <> "" Then
                            rec.Parse(recControl.ProductID.Text, Order_DetailsTable.ProductID)
                        End If
                        If recControl.Quantity.Text <> "" Then
                            rec.Parse(recControl.Quantity.Text, Order_DetailsTable.Quantity)
                        End If
                        If recControl.UnitPrice.Text <> "" Then
                            rec.Parse(recControl.UnitPrice.Text, Order_DetailsTable.UnitPrice)
                        End If
                        UIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
                
            End If
            ' Finally, add any new records to the DataSource.
            Dim index As Integer
            
            ' Blank rows are inserted at index 0 one by one, so they end up ahead of the harvested
            ' new rows, which in turn come before the stored records.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New Order_DetailsRecord())
                UIDataList.Insert(0, New Hashtable())
            Next
            ' Reset so the requested blank rows are added only once per request.
            Me.AddNewRecord = 0
            
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
            End If
            
            ' Add data to UIData
            If UIDataList.Count > 0 Then
                ' Inserted at the front to match the new records put at the front of DataSource,
                ' keeping UIData(i) aligned with DataSource(i).
                Me.UIData.InsertRange(0, UIDataList)
            End If
            
        End Sub

        Public ReadOnly Property Page() As BaseApplicationPage
            Get
                ' The cast requires the hosting page to be a BaseApplicationPage.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

        ' Private members to hold property values
        
        Private _DeletedRecordIds As String
        
        '  Public property to access the DeletedRecordIds
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(Value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        
        Public Sub AddToDeletedRecordIds(rec As Order_DetailsTableControlRow)
            ' Rows never saved have no stored record to delete, so they are not queued. Hiding
            ' them is enough, because hidden new rows are neither saved nor harvested by
            ' AddNewRecords.
            If rec.IsNewRecord() Then
               Return 
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If
            
            ' The brackets around each id are what let InDeletedRecordIds match whole ids with a
            ' plain IndexOf.
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(rec As Order_DetailsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If 
        
            ' Ids are stored bracketed and comma-joined, e.g. "[12],[7]", so a search for "[1]"
            ' cannot match inside "[12]".
            Return DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
            
        End Function
        
        Public Overridable Sub SetDiscountLabel()
        
            ' Set user-defined expression for field Discount        
        End Sub
        
        Public Overridable Sub SetProductIDLabel1()
        
            ' Set user-defined expression for field ProductID        
        End Sub
        
        Public Overridable Sub SetQuantityLabel()
        
            ' Set user-defined expression for field Quantity        
        End Sub
        
        Public Overridable Sub SetUnitPriceLabel1()
        
            ' Set user-defined expression for field UnitPrice        
        End Sub
        
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' The PreRender event occurs just before the page is displayed.  By putting 
            ' the page load stuff here instead of the Page_Load method, you can write 
            ' override methods to add to or change these actions, plus you have the 
            ' option of not calling the base method in the override to totally change 
            ' this behavior.
            
            Try
                ' Load and bind run inside one transaction that is ended in Finally, even on
                ' error.
                DbUtils.StartTransaction 
                Me.RegisterPostback()
                ' Reloads only when there is no page error and fresh data was asked for: a page
                ' refresh, DataChanged from a sort, save or delete, or ResetData.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    LoadData()
                    DataBind()
                End If
            Catch ex As Exception
                ' Errors are shown to the user as a script alert instead of propagating.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction 
            End Try
            
        End Sub
        
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
      
            If Not Me.CurrentSortOrder Is Nothing Then
                ' Written here for Control_Init on the next request to read back.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
                
        End Sub

        Protected Sub SaveControlsToSession_Ajax()
            ' Page path saved in session for the type-ahead overload of CreateWhereClause, which
            ' reads this key.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub
        
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
      
            Dim orderByStr As String = CType(ViewState("Order_DetailsTableControl_OrderBy"), String)
            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                ' View state takes priority here. An empty or missing value falls back to the
                ' default sort rather than keeping the one Control_Init set.
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else 
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If  
            
            Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
            ' A missing Page_Index keeps the value set in Control_Init.
            If pageIndexStr IsNot Nothing Then
                Me.PageIndex =  CInt(pageIndexStr)
            End If
    
            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize =  CInt(pageSizeStr)
            End If
    
            Me.DeletedRecordIds = CStr(ViewState("DeletedRecordIds"))
        
        End Sub
    
        Protected Overrides Function SaveViewState() As Object
            ' Save view state for pagination control.
       
            If Me.CurrentSortOrder IsNot Nothing Then
                ViewState("Order_DetailsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If 
            
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState() 
        End Function
        
        ' Event handling functions for sort events.
            
        Public Overridable Sub DiscountLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
        
            ' A new column replaces the whole sort with that column ascending. Clicking the
            ' already sorted column flips its direction.
            Dim so As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.Discount)
            
            If so Is Nothing Then
                Me.CurrentSortOrder.Reset
                Me.CurrentSortOrder.Add(Order_DetailsTable.Discount, OrderByItem.OrderDir.Asc)
            Else
                so.Reverse
            End If
        
            ' Setting the DataChanged to true causes the page to be refreshed from the
            ' database.
            Me.DataChanged = True
            
        End Sub
                
        Public Overridable Sub ProductIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 
        
            Dim so As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.ProductID)
            
            If so Is Nothing Then
                Me.CurrentSortOrder.Reset
                Me.CurrentSortOrder.Add(Order_DetailsTable.ProductID, OrderByItem.OrderDir.Asc)
            Else
                so.Reverse
            End If
        
            ' Setting the DataChanged to true causes the page to be refreshed from the
            ' database.
            Me.DataChanged = True
            
        End Sub
                
        Public Overridable Sub QuantityLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
        
            Dim so As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.Quantity)
            
            If so Is Nothing Then
                Me.CurrentSortOrder.Reset
                Me.CurrentSortOrder.Add(Order_DetailsTable.Quantity, OrderByItem.OrderDir.Asc)
            Else
                so.Reverse
            End If
        
            ' Setting the DataChanged to true causes the page to be refreshed from the
            ' database.
            Me.DataChanged = True
            
        End Sub
                
        Public Overridable Sub UnitPriceLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 
        
            Dim so As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.UnitPrice)
            
            If so Is Nothing Then
                Me.CurrentSortOrder.Reset
                Me.CurrentSortOrder.Add(Order_DetailsTable.UnitPrice, OrderByItem.OrderDir.Asc)
            Else
                so.Reverse
            End If
        
            ' Setting the DataChanged to true causes the page to be refreshed from the
            ' database.
            Me.DataChanged = True
            
        End Sub
        
        Public Property UIData() As List(Of Hashtable) = New List(Of Hashtable)()
    
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(Value As Integer)
                Me._PageSize = value
            End Set
        End Property
        Private _PageSize As Integer
           
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(Value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(Value As Integer)
                If Me.PageSize > 0 Then
                    ' TotalPages rounds up, e.g. 23 records with PageSize 10 gives 3. When
                    ' PageSize is 0 or less, TotalPages keeps its previous value.
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer
           
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(Value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer
           
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(Value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean
           
        Public Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(Value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = false
           
        Public Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(Value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = false
           
        Public Property AddNewRecord() As Integer
            Get
                Return Me._AddNewRecord
            End Get
            Set(Value As Integer)
                Me._AddNewRecord = value
            End Set
        End Property
        Private _AddNewRecord As Integer = 0
           
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(Value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing
        
         Public Property DataSource() As Order_DetailsRecord()
           Get
               Return Me._DataSource
           End Get
           Set(Value As Order_DetailsRecord())
               Me._DataSource = value
           End Set
        End Property
        Private _DataSource As Order_DetailsRecord() = Nothing

        ' Control Declarations
        
        Public ReadOnly Property DiscountLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscountLabel"), System.Web.UI.WebControls.LinkButton)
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
        
        Public ReadOnly Property UnitPriceLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
  			
        ' Process the automatic URL parameters which are passed to the control via the URL.   
        ' Pass this info to the current page.
       Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
           Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
       End Function

       Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, bEncrypt As Boolean) As String
           Dim needToProcess As Boolean = Me.AreAnyUrlParametersForMe(url, arg)
           If (needToProcess) Then
               Dim recCtl As Order_DetailsTableControlRow = Me.GetSelectedRecordControl()
               ' A "{" in the url means it needs a selected row. In this class
               ' GetSelectedRecordControl returns Nothing, so such a url throws unless a subclass
               ' overrides it.
               If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                   ' Localization.
                   Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
               End If
               Dim rec As Order_DetailsRecord = Nothing
               If recCtl IsNot Nothing Then
                   rec = recCtl.GetRecord()
               End If
               Return EvaluateExpressions(url, arg, rec, bEncrypt)
           End If
           Return url
       End Function 

       Public Overridable Function GetSelectedRecordControl() As Order_DetailsTableControlRow
      
           Return Nothing
       
       End Function
	
       Public Overridable Function GetSelectedRecordControls() As Order_DetailsTableControlRow()
      
           Return DirectCast((new ArrayList()).ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
       
       End Function
	
       Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
           Dim recList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls() 
           ' GetSelectedRecordControls returns an empty array in this class, so this throws unless
           ' overridden.
           If recList.Length = 0 Then
               ' Localization.
               Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
           End If
    
           Dim recCtl As Order_DetailsTableControlRow
           For Each recCtl In  recList
             ' Deferred: saved rows are queued and every selected row is hidden until SaveData.
             ' Immediate: each row is deleted now and the table reloads.
             If deferDeletion Then
               If Not recCtl.IsNewRecord Then
                   
                   Me.AddToDeletedRecordIds(recCtl)
                   
               End If
               recCtl.Visible = False
                 
             Else
               
                 recCtl.Delete()
                 
                 ' Setting the DataChanged to True results in page refresh from database.
                 Me.DataChanged = True
                 Me.ResetData = True
               
             End If
           Next
       
       End Sub
      
       Public Function GetRecordControls() As Order_DetailsTableControlRow()
           Dim recList As ArrayList = New ArrayList()
           Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
           ' Returns Nothing, not an empty array, when the repeater is missing.
           If rep Is  Nothing Then Return Nothing
           Dim repItem As System.Web.UI.WebControls.RepeaterItem
           For Each repItem In  rep.Items
               Dim recControl As Order_DetailsTableControlRow = DirectCast(repItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
               recList.Add(recControl)
           Next
           Return DirectCast(recList.ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
       End Function
  
    End Class
    
End Namespace
