Imports System.Collections.Generic
Imports System.Collections
Imports System.Text.RegularExpressions
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Client
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ReportTools.ReportCreator
Imports ReportTools.Shared
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls.ShowOrdersDetailTableBelow

''' <summary>
''' Table of order lines shown under the orders table. Its rows are filtered by the row selected in
''' OrdersTableControl. Sort, page and deferred deletions are kept in view state, and the table is
''' reloaded during PreRender whenever a handler sets DataChanged or ResetData.
''' </summary>
Public Class BaseOrder_DetailsTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Restores sort and paging handed over through session, with defaults when none were
        ''' saved.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init

                If Me.InSession(Me, "Order_By") Then
                  Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                  Me.CurrentSortOrder = New OrderBy(true, true)
        
                End If
            ' The defaults apply only when the key is absent. CInt throws when the stored text is
            ' not a number.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' Values saved to session are read once here and then removed. A later load without a
            ' fresh save starts from the defaults: 10 rows per page, the first page and the
            ' default sort. Clearing must come after the reads or nothing is restored.
            Me.ClearControlsFromSession()
        
         End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
              
          
           ' Show confirmation message on Click
             Me.SaveControlsToSession_Ajax()
            ' If the user cancels the dialog the script returns false, the page is not posted and
            ' the delete handler does not run.
            Me.Order_DetailsDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
            ' Handlers added with AddHandler are not kept between requests, so they are attached
            ' on every Load. They must be in place before ASP.NET raises postback events, which
            ' happens after Load.
            AddHandler Me.Order_DetailsPagination.FirstPage.Click, AddressOf Order_DetailsPagination_FirstPage_Click
            AddHandler Me.Order_DetailsPagination.LastPage.Click, AddressOf Order_DetailsPagination_LastPage_Click
            AddHandler Me.Order_DetailsPagination.NextPage.Click, AddressOf Order_DetailsPagination_NextPage_Click
            AddHandler Me.Order_DetailsPagination.PageSizeButton.Click, AddressOf Order_DetailsPagination_PageSizeButton_Click
            AddHandler Me.Order_DetailsPagination.PreviousPage.Click, AddressOf Order_DetailsPagination_PreviousPage_Click
            AddHandler Me.DiscountLabel.Click, AddressOf DiscountLabel_Click
            
            AddHandler Me.ProductIDLabel1.Click, AddressOf ProductIDLabel1_Click
            
            AddHandler Me.QuantityLabel.Click, AddressOf QuantityLabel_Click
            
            AddHandler Me.UnitPriceLabel1.Click, AddressOf UnitPriceLabel1_Click
            
            AddHandler Me.Order_DetailsDeleteButton.Click, AddressOf Order_DetailsDeleteButton_Click
            AddHandler Me.Order_DetailsExportCSVButton.Click, AddressOf Order_DetailsExportCSVButton_Click
            AddHandler Me.Order_DetailsExportExcelButton.Click, AddressOf Order_DetailsExportExcelButton_Click
            Me.Order_DetailsImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Order_Details"
            ' The script opens the import page in a centered 700 by 500 window and returns false,
            ' so the click does not post this page to PostBackUrl. The URL passes through
            ' EncryptUrlParameter before it is written into the script.
            Me.Order_DetailsImportButton.Attributes("onClick") = "window.open('" & (CType(Me.Page,BaseApplicationPage)).EncryptUrlParameter(Me.Order_DetailsImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
            AddHandler Me.Order_DetailsImportButton.Click, AddressOf Order_DetailsImportButton_Click
            AddHandler Me.Order_DetailsPDFButton.Click, AddressOf Order_DetailsPDFButton_Click
            AddHandler Me.Order_DetailsRefreshButton.Click, AddressOf Order_DetailsRefreshButton_Click
            AddHandler Me.Order_DetailsResetButton.Click, AddressOf Order_DetailsResetButton_Click
            AddHandler Me.Order_DetailsWordButton.Click, AddressOf Order_DetailsWordButton_Click
        
        End Sub

        ''' <summary>
        ''' Builds DataSource for the current page of the selected order, plus any blank rows for
        ''' adding. Any error is rethrown with the inner message appended.
        ''' </summary>
        Public Overridable Sub LoadData()
            
               ' Read data from database. Returns an array of records that can be assigned
               ' to the DataSource table control property.
               Try
                  
                  ' The WHERE clause will be empty when displaying all records in table.
                     Dim wc As WhereClause = CreateWhereClause()
                  ' RunQuery is False when no order is selected above. DataSource becomes an empty
                  ' array rather than Nothing, so DataBind still runs and binds zero rows. Blank
                  ' rows requested through AddNewRecord still appear.
                  If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                     ' Initialize an empty array of records
                     Dim alist As New ArrayList(0)
                     Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                     ' Add records to the list if needed.
                       Me.AddNewRecords()
                     Return
                  End If

                  ' Call OrderBy to determine the order, either from user clicking on a column 
                     ' to sort, or from the default sort order.
                     Dim orderBy As OrderBy = CreateOrderBy()

                  ' Get the pagesize from the pagesize control.
                     Me.GetPageSize()

                  ' Get the total number of records to be displayed.
                     Me.TotalRecords = Order_DetailsTable.GetRecordCount(wc)

                  ' Make sure PageIndex, which is zero-based, is within bounds.
                     If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                        ' PageIndex is zero-based. With 25 records and a page size of 10 there are
                        ' 3 pages, so a requested index of 5, or a Last Page click through
                        ' DisplayLastPage, becomes 2. With no records the index is 0. This clamp
                        ' is also what stops Next Page from running past the end, since its
                        ' handler increments without a bound.
                        Me.PageIndex = 0
                     ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                        Me.PageIndex = Me.TotalPages - 1
                     End If

                  'Get the records
                     If Me.TotalRecords <= 0 Then
                        ' No records matching query. Initialize an empty array of records
                       Dim alist As New ArrayList(0)
                       Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                     ElseIf Me.AddNewRecord > 0 Then
                       'Get the records of the first page alone as needed.
                       Dim recList As New ArrayList()
                       ' While blank rows are being added the page is not queried again. The
                       ' records already shown are kept, and each row's on-screen values are
                       ' captured with GetUIData, so unsaved edits survive the rebind. New rows
                       ' are skipped here because AddNewRecords puts them back.
                       For Each myOrder_DetailsTableControlRow As Order_DetailsTableControlRow In Me.GetRecordControls()
                        If (Not myOrder_DetailsTableControlRow.IsNewRecord) Then
                           myOrder_DetailsTableControlRow.DataSource = myOrder_DetailsTableControlRow.GetRecord()
                           myOrder_DetailsTableControlRow.GetUIData()
                           recList.Add(myOrder_DetailsTableControlRow.DataSource)
                          ' UIData is kept in the same order as DataSource. DataBind hands
                          ' UIData(i) to the row bound to DataSource(i).
                          Me.UIData.Add(myOrder_DetailsTableControlRow.PreservedUIData())
                        End If
                       Next
                       Me.DataSource = DirectCast(recList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                     Else 
                       ' Only the current page is fetched, so PageIndex must already be clamped.
                       Me.DataSource = Order_DetailsTable.GetRecords(wc, orderBy, Me.PageIndex, Me.PageSize)
                     End If
            
                  ' Add records to the list if needed.
                    Me.AddNewRecords()
                     ' The row check boxes are recreated by the rebind, so the select-all box is
                     ' cleared to match them.
                     Order_DetailsToggleAll.Checked = false 
               Catch ex As Exception
                  ' Report the error message to the end user
                  Dim msg As String = ex.Message
                  If ex.InnerException IsNot Nothing Then
                     msg = msg + " InnerException: " + ex.InnerException.Message
                  End If
                  ' The combined message is what the PreRender handler shows in its alert. The
                  ' inner exception is passed on as the new exception's inner exception.
                  Throw New Exception(msg, ex.InnerException)
               End Try

         End Sub

        ''' <summary>
        ''' Binds rows by index from DataSource and UIData, then pagination and formula controls.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the value in
            ' the corresponding data columns, so that they can be displayed to the end user.
            ' The DataBind method also sets the visibility of each record, depending
            ' on whether it is marked for deletion.

            
               ' The DataBind method does nothing if the control's DataSource property
               ' is set to nothing.
               MyBase.DataBind()
               If Me.DataSource Is Nothing Then Return
               
               ' Make sure that the DataSource is initialized.
               PreFetchForeignKeyValues()
             
               ' Setup the pagination controls.
               BindPaginationControls()

               ' Bind the repeater with the list of records to expand the UI.
               Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
               If rep Is Nothing Then Return
               ' Binding the repeater recreates the row controls. Each row is then bound to its
               ' record by the same index i, so repeater items and DataSource must stay in the
               ' same order.
               rep.DataSource = Me.DataSource
               rep.DataBind()

               ' Call the DataBind method of the query records for each row.
               Dim i As Integer = 0
               For Each row As RepeaterItem In rep.Items
                   
                  Dim myOrder_DetailsTableControlRow As Order_DetailsTableControlRow = DirectCast(row.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)

                '  Display the record, but only if the record has not
                '  been marked for deletion.
               myOrder_DetailsTableControlRow.DataSource = Me.DataSource(i)
               ' UIData can be shorter than the row count, for example after a plain paged query
               ' that collected no UI data. Rows past its end bind from the record alone.
               If Me.UIData.Count > i Then
                 'The call to DataBind will wipe out all the UIData, so set it up to be re-consumed in the call below.
                 myOrder_DetailsTableControlRow.PreviousUIData = Me.UIData(i)
               End If
               myOrder_DetailsTableControlRow.DataBind()
               ' Rows queued for deferred deletion are bound but hidden, so they stay in the
               ' repeater until SaveData deletes them.
               myOrder_DetailsTableControlRow.Visible = Not Me.InDeletedRecordIds(myOrder_DetailsTableControlRow)
                  i += 1
               Next
        
               ' Add formula columns
            SetDiscountLabel()
            ' The header and footer setters run only after every row is bound.
            SetExtendedPriceLabel()
            SetProductIDLabel1()
            SetQuantityLabel()
            SetTotalLabel()
            SetUnitPriceLabel1()
        

               'Call Format Formula Controls event
               Me.SetFormulaControls()
            
            
         End Sub

         Public Overridable Sub SetFormulaControls()
         
               'Insert code here to assign values to your formula controls.
            For Each myOrder_DetailsTableControlRow As Order_DetailsTableControlRow In Me.GetRecordControls()
         
            
            Next
            SetTotalQuantityOrdered()
            
            SetTotalExtendedPrice()
            
         End Sub

         Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then
               Return
            End If
            ' Runs over the whole DataSource array before the repeater binds. It is skipped when
            ' DataSource is Nothing.
            Page.PregetDfkaRecords(Order_DetailsTable.ProductID, Me.DataSource)
            
         End Sub

         Public Overridable Sub RegisterPostback()
            ' These four buttons write a file into the response, so they must cause a full
            ' postback, because a partial update cannot deliver a download. This runs on every
            ' PreRender.
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsExportCSVButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsExportExcelButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsPDFButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsWordButton"))
            
            
         End Sub

         Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate as BaseRecord = Nothing, optional ByVal format as String = Nothing) As String
            Dim eval As FormulaEvaluator = new FormulaEvaluator()
            eval.DataSource = dataSourceForEvaluate
            eval.CallingControl = me
            Dim result As Object = eval.Evaluate(formula)
            ' A formula that yields Nothing is shown as an empty string. Format is applied only
            ' when one is given.
            If (Result is Nothing) Then  
            return ""
            End If 
            If (Not format Is Nothing) Then
               return BaseFormulaUtils.Format(result, format)
            End If 
            return result.ToString()
            
         End Function

         Public Overridable Sub ResetControl()
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
               Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
               Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            ' ResetControl always returns to the first page.
            Me.PageIndex = 0

         End Sub

         Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.


            ' Bind the buttons for Order_DetailsTableControl pagination.

            Me.Order_DetailsPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' With no records TotalPages is 0, so PageIndex 0 differs from TotalPages - 1 = -1 and
            ' this line enables Last Page. The check below turns it off again, and Next Page is
            ' handled the same way.
            Me.Order_DetailsPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            
            If (Me.TotalPages = 0) Then
               Me.Order_DetailsPagination.LastPage.Enabled = false
            End If
               
            Me.Order_DetailsPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            
             If (Me.TotalPages = 0) Then
               Me.Order_DetailsPagination.NextPage.Enabled = false
            End If
              
            Me.Order_DetailsPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
            
            
            ' Bind the pagination labels.

            
            If Me.TotalPages > 0 Then
               Me.Order_DetailsPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
               Me.Order_DetailsPagination.CurrentPage.Text = "0"
               
            End If
            Me.Order_DetailsPagination.PageSize.Text = Me.PageSize.ToString()
            Me.Order_DetailsPagination.TotalItems.Text = Me.TotalRecords.ToString()
            Me.Order_DetailsPagination.TotalPages.Text = Me.TotalPages.ToString()
      
         End Sub

         ''' <summary>
         ''' Applies queued deletions and saves visible rows, then flags a reload.
         ''' </summary>
         Public Overridable Sub SaveData()
            ' Save the user interface controls values to the columns in the data store

            ' Save each row depending on whether it is marked for deletion or not.
            Dim myOrder_DetailsTableControlRow As Order_DetailsTableControlRow
            For Each myOrder_DetailsTableControlRow In Me.GetRecordControls()

               ' Rows queued for deletion are deleted even though they are hidden. Other hidden
               ' rows are neither saved nor deleted.
               If Me.InDeletedRecordIds(myOrder_DetailsTableControlRow) Then

                  myOrder_DetailsTableControlRow.Delete()
               ElseIf myOrder_DetailsTableControlRow.Visible Then
                  myOrder_DetailsTableControlRow.SaveData()
               End If
                  
            
            Next
            ' These flags make PreRender reload the table from the database after the save.
            Me.DataChanged = True
            Me.ResetData = True
            
            ' Reset IsNew for all rows
            For Each myOrder_DetailsTableControlRow In Me.GetRecordControls()
            
              ' After saving, every row counts as stored, so a second save updates rows instead of
              ' inserting them.
              myOrder_DetailsTableControlRow.IsNewRecord = false
            
            Next
            ' The queue is cleared so the same ids are not deleted again on the next save.
            Me.DeletedRecordIds = Nothing
            
         End Sub

         Public Overridable Function CreateOrderBy() As OrderBy
            
            Return Me.CurrentSortOrder
      
         End Function

         Public Overridable Function CreateWhereClause() As WhereClause
        
            ' Clearing the table instance's inner filter leaves only the OrderID condition built
            ' below.
            Order_DetailsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
                Dim keyVal As New KeyValue()
                Dim selectedOrderKey As KeyValue = Nothing
                Dim myOrdersTable As OrdersTableControl 
                myOrdersTable = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "OrdersTableControl"), OrdersTableControl)
                ' The filter comes from the row selected in OrdersTableControl, read from that
                ' control's session entry. With no selection, or no OrderID in the stored key,
                ' RunQuery is set False and callers show no lines.
                If (Me.GetFromSession(myOrdersTable, "selectedRowID", Nothing) IsNot Nothing) Then
                  selectedOrderKey = KeyValue.XmlToKey(Me.GetFromSession(myOrdersTable, "selectedRowID", Nothing))
                  If Not IsNothing(selectedOrderKey) _
                AndAlso selectedOrderKey.ContainsColumn(OrdersTable.OrderID) Then
                    
                    wc.iAND( Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, selectedOrderKey.GetColumnValue(OrdersTable.OrderID).ToString())
                        keyVal.AddElement(Order_DetailsTable.OrderID.InternalName, selectedOrderKey.GetColumnValue(OrdersTable.OrderID).ToString())
                  Else
                     wc.RunQuery = False
                    Return wc
                    
                  End If
                Else
                  wc.RunQuery = False
                  Return wc
                  
                End If

        ' The OrderID key is stored so the search overload of CreateWhereClause can rebuild the
        ' same filter from session.
        System.Web.HttpContext.Current.Session("Order_DetailsTableControlWhereClause") = keyVal.ToXmlString()

            Return (wc)
      
         End Function

         Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        
            Order_DetailsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
               
                Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
            ' When the session entry is missing or has no OrderID, the clause is returned with no
            ' OrderID condition and RunQuery unchanged.
            Dim s As String = DirectCast(System.Web.HttpContext.Current.Session("Order_DetailsTableControlWhereClause"), String)
            If Not s Is Nothing Then
            If KeyValue.IsXmlKey(s) Then
            
                Dim kv As KeyValue = KeyValue.XmlToKey(s)
                If Not IsNothing(kv) AndAlso kv.ContainsColumn(Order_DetailsTable.OrderID) Then
            

                    wc.iAND( Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, kv.GetColumnValue(Order_DetailsTable.OrderID).ToString())
            
                End If
            End If
            End If

            Return (wc)
      
         End Function

         ''' <summary>
         ''' Builds the display text for one type-ahead suggestion and adds it to resultList. The
         ''' prefix is matched without regard to case, using the current culture.
         ''' </summary>
         Public Overridable Function FormatSuggestions(ByVal prefixText as String, ByVal resultItem as String, _
                             ByVal columnLength as Integer, _
                             ByVal AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String, _
                             ByVal AutoTypeAheadWordSeparators as String, ByVal resultList as ArrayList) As Boolean
            ' matchIndex is -1 when the prefix does not occur in the item.
            Dim matchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim resultItemText as String = ""

            Dim foundWordsStartingWithPrefix as Boolean = false
            Dim added as Boolean = false

            ' Try finding prefix at beginning of column name
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") _
                   And Not matchIndex = 0) Then
               Dim startsWithRegex As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
               If (startsWithRegex.IsMatch(resultItem)) Then
                  matchIndex = startsWithRegex.Match(resultItem).Index
                  foundWordsStartingWithPrefix = True
               End If
               
               ' This condition added to account for when user types a space followed by their search string
               ' to specify that they want to search for a match only at the beginning of a word.
               If (resultItem(matchIndex).ToString() <> " ") Then
               ' Don't want to put the other regexp first because it would alwyas match the above condition
               ' if there is a word with mulitiple capitals in it.
               ' Look for any word boundaries, e.g., space, hyphen, quote, open parenthesis, 
               ' closing parenthesis, etc, in addition to capital letters that start a 'word' (e.g., this finds
               ' 'Form' in 'KevinForm,' 'code' in 'KEVIN_CODE'
                 Dim capsRegex As New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  If (capsRegex.IsMatch(resultItem)) Then
                     matchIndex = capsRegex.Match(resultItem).Index
                     foundWordsStartingWithPrefix = True
                  End If
               End If
            End If

            If (matchIndex = 0 _
                   Or foundWordsStartingWithPrefix _
                   Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
               If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                   Dim matchAnywhereRegex As New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") _
                         AndAlso matchAnywhereRegex.IsMatch(resultItem)) Then
                     matchIndex = matcHAnywhereRegex.Match(resultItem).Index
                     foundWordsStartingWithPrefix = True
                  End If

                  ' If the remaining part of the resultitem is less than the columnLength, use
                  ' the remaining length because that will display the ending of the resultitem,
                  ' e.g., if the end of the result item contains important differences
                  ' (such as file extensions, e.g., '.aspx' vs. '.ascx')
                  If Len(resultItem) - matchIndex <= columnLength Then
                     ' If match index = 0, no need to put ellipses
                     If (matchIndex = 0) Then
                        resultItemText = resultItem
                     Else
                        resultItemText = "..." + resultItem.Substring(matchIndex, Len(resultItem) - matchIndex)
                     End If
                  Else
                     ' If match index = 0, no need to put ellipses at beginning,
                     ' ellipses needed at end though because of limited column length
                     If (matchIndex = 0) Then
                        ' With columnLength 10 and a 16-character item, a match at 0 gives the
                        ' first 7 characters plus "...". A match at 4 gives "..." plus 4
                        ' characters plus "...". Both are 10 long. In this branch columnLength
                        ' must be at least 6 or Substring throws.
                        resultItemText = resultItem.Substring(matchIndex, columnLength - 3) + "..."
                     Else
                        resultItemText = "..." + resultItem.Substring(matchIndex, columnLength - 6) + "..."
                     End If
                  End If
               ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                  ' "/" divides as Double and the result is rounded to the nearest even integer
                  ' when stored: 30 gives 15, 5 gives 2, and 7 gives 4.
                  Dim halfColumnLength As Integer = columnLength / 2
                  ' Find the index of the matching string minus half the columnLength and display
                  ' the column text starting with that item
                  If (Len(resultItem) <= columnLength) Then
                     resultItemText = resultItem
                  Else
                     ' If the match is at almost at the end of the string, display as much as possible
                     If matchIndex + Len(prefixText) = columnLength Then
                        resultItemText = resultItem.Substring(0, columnLength) + "..."
                     ElseIf Len(resultItem) - matchIndex < halfColumnLength Then
                        resultItemText = "..." + resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                     ElseIf matchIndex <= halfColumnLength Then
                        resultItemText = resultItem.Substring(0, columnLength) + "..."
                     Else
                        resultItemText = "..." + resultItem.Substring(matchIndex - halfColumnLength, columnLength) + "..."
                     End If
                  End If
               ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                  ' The default is to display the AutoTypeAheadFoundText at the end of the matched string,
                  ' so find the end of the matched word, take the word and up to columnLength
                  ' characters preceding and display it
                  Dim theRest As Integer
                  Dim restOfStringRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)    
                  ' Finds the first whitespace after the match start, which ends the matched word.
                  ' For "red apple pie" with prefix "app", matchIndex is 4 and theRest is 9, so
                  ' with columnLength 20 the text becomes "red apple...".
                  If (restOfStringRegex.IsMatch(resultItem, matchIndex + 1)) Then
                     ' theRest is the rest of the string after the matched item, if any remains,
                     ' or the end of the resultitem if nothing remains after it
                     theRest = restOfStringRegex.Match(resultItem, matchIndex + 1).Index
                  Else
                     theRest = resultItem.Length
                  End If
                  ' If the end of the matching word is past the string, limit to end of string
                  If theRest > Len(resultItem) Then
                     theRest = Len(resultItem)
                  End If
                  ' If word ending index is less than columnlength, need to cut
                  ' off the string at end of the matched word
                  If theRest <= columnLength Then
                     If theRest = Len(resultItem) Then
                        resultItemText = resultItem.Substring(0, theRest)
                     Else
                        resultItemText = resultItem.Substring(0, theRest) + "..."
                     End If
                  ' Otherwise, cut it off at columnLength from the beginning of the matched word
                  ' to ensure the searched word is visible in its entirety
                  Else
                     If theRest = Len(resultItem) Then
                        ' Keeps the last columnLength - 3 characters up to the end of the word, so
                        ' the word stays whole.
                        resultItemText = "..." + resultItem.Substring(theRest - (columnLength - 3), columnLength - 3)
                     Else
                        resultItemText = "..." + resultItem.Substring(theRest - (columnLength - 6), columnLength - 6) + "..."
                     End If
                  End If
               End If

               ' Check if the autocompletetext has a newline in it and only retain the portion that is
               ' before the newline character.
               ' Some databases like MS SQL Server have carriage returns in the string,
               ' which cause JavaScript to produce an unterminated string constant error when setting
               ' the text of the textbox after we select an item from the list.
               Dim resultText As String = resultItemText
               ' Both newline searches start from the match. A newline after it cuts the tail and
               ' one before it cuts the head, so the matched text itself is kept.
               Dim indexOfResultInResultItem As Integer = resultItemText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
               ' Search from beginning of match text forwards to find newline
               ' so we can cut off at that point
               Dim newlineRegex As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
               Dim newLineEndPosition As Integer = -1 
         
               If indexOfResultInResultItem > -1 AndAlso newlineRegex.IsMatch(resultItemText, indexOfResultInResultItem)
                  newLineEndPosition = newlineRegex.Match(resultItemText, indexOfResultInResultItem).Index
               End If
               ' If a newline is found, then display only the portion of result 
               ' before the newline and don't display any string after the newline
               If newLineEndPosition > -1
                  ' If we had added '...' at the beginning of the string, then add it to the end of 
                  ' the string too because it is now cut off in the middle.
                  If resultItemText.StartsWith("...") Then
                     ' Add three dots and the start index is 0.
                     resultItemText = resultItemText.Substring(0, newLineEndPosition) + "..."
                  Else 
                     resultItemText = resultItemText.Substring(0, newLineEndPosition) 

                  End If
               End If
     
               ' Search from the end for a newline so we can cut off at that point
               Dim newLineStartPosition As Integer = -1
               Dim reverseNewlineRegex As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase OR RegexOptions.RightToLeft) 
               If indexOfResultInResultItem > -1 AndAlso reverseNewlineRegex.IsMatch(resultItemText, indexOfResultInResultItem)
                  newLineStartPosition = reverseNewlineRegex.Match(resultItemText, indexOfResultInResultItem).Index
               End If
               If newLineStartPosition > -1
                  If resultItemText.StartsWith("...")
                     ' Skips past the newline itself, which is one character or two for "\r\n".
                     resultItemText = "..." + resultItemText.Substring(newLineStartPosition + reverseNewlineRegex.Match(resultItemText, indexOfResultInResultItem).Length)
                  Else
                     resultItemText = resultItemText.Substring(newLineStartPosition + reverseNewlineRegex.Match(resultItemText, indexOfResultInResultItem).Length)
                  End If
               End If

               ' Do not add the result if it has already been added, e.g., if the
               ' matching text is repeated multiple times in the search column,
               ' only put the value into the resultList once.
               If (Not resultItemText Is Nothing AndAlso Not resultList.Contains("""" + resultItemText + """")) Then
                  ' Put quotes around the result item text to prevent
                  ' javascript errors when the text contains apostrophes
                  resultList.Add("""" + resultItemText + """")
                  ' Duplicates are skipped. The function returns True only when an entry was
                  ' added.
                  added = True
               End If
           
            End If
            Return added
         End Function

         Protected Overridable Sub GetPageSize()
            
            ' Get the pagesize from the pagesize control.
            
              If (Not Me.Order_DetailsPagination.PageSize.Text.Trim() = "") Then
                Try
                Catch ex As Exception
                End Try
              End If 
            
         End Sub

         Protected Overridable  Sub AddNewRecords()
            
                Dim newRecordList As ArrayList = New ArrayList()
                Dim newUIDataList As New List(Of Hashtable)()

                ' Loop though all the record controls and if the record control
                ' does not have a unique record id set, then create a record
                ' and add to the list.
                If Not Me.ResetData Then
                ' When ResetData is False, new rows already on screen are rebuilt from their text
                ' boxes so typed values survive a reload. Empty boxes are not parsed, and the
                ' record keeps its default for that column.
                Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then Return
             
                Dim rc As RepeaterItem
                For Each rc In rep.Items
           
                    ' Loop though all the record controls and if the record control
                    ' does not have a unique record id set, then create a record
                    ' and add to the list.
              
                        Dim recCtl As Order_DetailsTableControlRow = DirectCast(rc.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)

                        ' Hidden rows are skipped, so a new row removed by deferred deletion is
                        ' dropped for good.
                        If recCtl.Visible AndAlso recCtl.IsNewRecord() Then

                            Dim rec As New Order_DetailsRecord()

                            
                      If (recCtl.Discount.Text <> "") Then
                         rec.Parse(recCtl.Discount.Text, Order_DetailsTable.Discount)
                      End If
                      If (recCtl.ProductID.Text <> "") Then
                         rec.Parse(recCtl.ProductID.Text, Order_DetailsTable.ProductID)
                      End If
                      If (recCtl.Quantity.Text <> "") Then
                         rec.Parse(recCtl.Quantity.Text, Order_DetailsTable.Quantity)
                      End If
                      If (recCtl.UnitPrice.Text <> "") Then
                         rec.Parse(recCtl.UnitPrice.Text, Order_DetailsTable.UnitPrice)
                      End If
                            
                            newUIDataList.Add(recCtl.PreservedUIData())
                            newRecordList.Add(rec)
                        End If
                    
                    Next
                 End If

                 ' Add any new record to the list.
                For ctr As Integer = 1 To Me.AddNewRecord

                    ' Each requested blank row is inserted at position 0. Blank rows therefore sit
                    ' above the unsaved new rows, which sit above the stored records. UIData gets
                    ' a matching empty entry at the same index.
                    newRecordList.Insert(0, New Order_DetailsRecord())
                    newUIDataList.Insert(0, New Hashtable())
                
                Next
                ' The counter goes back to 0 so the next reload does not add the blank rows again.
                Me.AddNewRecord = 0

            
                ' Finally, add any new records to the DataSource.
                If newRecordList.Count > 0 Then
               
                    ' LoadData sets DataSource on every path before calling this, so the copy
                    ' always has a source array.
                    Dim finalList As New ArrayList(Me.DataSource)
                    finalList.InsertRange(0, newRecordList)

                    Me.DataSource = DirectCast(finalList.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                
                End If

                ' Add the existing UI data to this hash table
                If newUIDataList.Count > 0 Then
                    ' The entries go in at the front so they stay aligned with the records
                    ' inserted at the front of DataSource.
                    Me.UIData.InsertRange(0, newUIDataList)
                End If
             
            
         End Sub


        ' Create a ArrayList to store the Order_DetailsRecordRowIds of rows to
        'be deleted by ID.
        ' The actual deletion happens when the data is saved.
        Public Sub AddToDeletedRecordIds(ByVal rec As Order_DetailsTableControlRow)

            ' An unsaved row has no database row to delete, so it never enters the list. Hiding it
            ' is enough.
            If rec.IsNewRecord() Then
               Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' The list grows as "[a],[b],[c]". A comma is added only when the string already holds
            ' something, so the first id has no leading separator.
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
      
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As Order_DetailsTableControlRow) As Boolean

            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If

            ' Ids are matched with their brackets, so looking for row 1 searches for "[1]" and
            ' does not find it inside "[11],[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
     
        End Function

         Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
               Me._DeletedRecordIds = value   
            End Set
         End Property
         Private _DeletedRecordIds As String

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetDiscountLabel()
            
        End Sub

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetExtendedPriceLabel()
         
        End Sub

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetProductIDLabel1()
            
        End Sub

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetQuantityLabel()
         
        End Sub

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetTotalLabel()
            
            Me.TotalLabel.Text = Me.EvaluateFormula("""TOTAL""")
        End Sub

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetTotalQuantityOrdered()
            
            Me.TotalQuantityOrdered.Text = Me.EvaluateFormula("Order_DetailsTableControl.SUM(""Quantity"")")
        End Sub

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetUnitPriceLabel1()
         
        End Sub

        ' To customize the labels and style of the column specify it here.
        ' The labels are picked up from the application default language settings in the resource file.
        Public Overridable Sub SetTotalExtendedPrice()
            
            ' "c" is the .NET currency format, so the total is written in the current culture's
            ' currency style.
            Me.TotalExtendedPrice.Text = Me.EvaluateFormula("FORMAT(Order_DetailsTableControl.SUM(""ExtendedPrice""), ""c"")")
        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            
            Try
                ' Loading and binding run inside one transaction, which is closed in Finally even
                ' if LoadData throws.
                DbUtils.StartTransaction
                Me.RegisterPostback()
               
                ' Nothing is reloaded when a handler flagged an error, so the rows are not rebuilt
                ' after a failed action. Otherwise the table reloads on a browser refresh or after
                ' any handler set DataChanged or ResetData.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                   ' Re-load the data (in case the page is being refreshed or
                   ' some other event resulted in the data being changed).
                   
                      Me.LoadData()
                      Me.DataBind()
                End If

           
            Catch ex As Exception
               ' Errors here do not propagate. They are shown to the user as a script alert.
               Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               DbUtils.EndTransaction
            End Try

         End Sub

         ' SaveControlsToSession_Ajax() method to be called instead wherever possible
        Protected Overrides Sub SaveControlsToSession()
            ' Control_Init reads back the values written here and then removes them from session.
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
          
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
         
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
         
        End Sub
       
        Protected Sub SaveControlsToSession_Ajax()
           
            ' The search overload of CreateWhereClause reads this path back from session.
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
            
        End Sub
 
         ' Clear any values for this control stored in the session.
        Protected Overrides  Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
          
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
         
            Me.RemoveFromSession(Me, "DeletedRecordIds")
         
         End Sub


         Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' The sort is restored from its own view-state key. A missing or blank value falls
            ' back to the default order.
            Dim orderByStr As String = CType(ViewState("Order_DetailsTableControl_OrderBy"), String)
            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
               Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
               Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, True)
            End If
       
            Dim pageIndex As String = CType(ViewState("Page_Index"), String)
            If pageIndex IsNot Nothing Then
               ' SaveViewState stores the page values as Integers, and they are converted back
               ' here. A missing entry leaves the value read at Init.
               Me.PageIndex = CInt(pageIndex)
            End If

            Dim pageSize As String = CType(ViewState("Page_Size"), String)
            If pageSize IsNot Nothing Then
               Me.PageSize = CInt(pageSize)
            End If

            ' Deferred deletions live in view state, so hidden rows stay queued across postbacks
            ' until SaveData or Refresh clears them.
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
         
         End Sub

         Protected Overrides Function SaveViewState() As Object
           
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("Order_DetailsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
             
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
         
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
         
            ' The base call serializes ViewState, so the entries above must be written before it.
            Return MyBase.SaveViewState()
         End Function

        
         Public Overridable Sub Order_DetailsPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               
           Me.PageIndex = 0
         
            Me.DataChanged = True
            
            Catch ex As Exception
               
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
            End Try  
         End Sub
           
         Public Overridable Sub Order_DetailsPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               
            ' The real page number is resolved in LoadData, which moves to TotalPages - 1.
            Me.DisplayLastPage = True
         
            Me.DataChanged = True
            
            Catch ex As Exception
               
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
            End Try  
         End Sub
           
         Public Overridable Sub Order_DetailsPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               
            ' There is no upper bound here. LoadData clamps an index past the last page.
            Me.PageIndex += 1
         
            Me.DataChanged = True
            
            Catch ex As Exception
               
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
            End Try  
         End Sub
           
         Public Overridable Sub Order_DetailsPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            
            Try
               
         ' DataChanged is set before parsing. If parsing fails, ErrorOnPage is set and PreRender
         ' skips the reload anyway.
         Me.DataChanged = True
            Me.PageSize = Integer.Parse(Me.Order_DetailsPagination.PageSize.Text)
            ' The pager shows pages 1-based and the stored index is zero-based, so page 3 becomes
            ' index 2. Out-of-range values are clamped by LoadData.
            Me.PageIndex = Integer.Parse(Me.Order_DetailsPagination.CurrentPage.Text) - 1
         
            Catch ex As Exception
               
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
            End Try  
         End Sub
           
         Public Overridable Sub Order_DetailsPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               
               ' On the first page nothing changes and no reload is requested.
               If (Me.PageIndex > 0) Then
            Me.PageIndex -= 1
            Me.DataChanged = True
        End If
         
            Catch ex As Exception
               
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
            End Try  
         End Sub
           
        Public Overridable Sub DiscountLabel_Click (ByVal sender as Object, ByVal args as EventArgs)
        
            ' Clicking a column not in the sort replaces the whole sort with that column
            ' ascending. Clicking it again flips its direction. The other header links behave the
            ' same way.
            Dim oby As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.Discount)
            If oby Is Nothing Then
               ' First time for this field
               Me.CurrentSortOrder.Reset()
               Me.CurrentSortOrder.Add(Order_DetailsTable.Discount, OrderByItem.OrderDir.Asc)
            Else
               oby.Reverse()
            End If
         
            Me.DataChanged = True
            
          End Sub
        
        Public Overridable Sub ProductIDLabel1_Click (ByVal sender as Object, ByVal args as EventArgs)
        
            Dim oby As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.ProductID)
            If oby Is Nothing Then
               ' First time for this field
               Me.CurrentSortOrder.Reset()
               Me.CurrentSortOrder.Add(Order_DetailsTable.ProductID, OrderByItem.OrderDir.Asc)
            Else
               oby.Reverse()
            End If
         
            Me.DataChanged = True
            
          End Sub
        
        Public Overridable Sub QuantityLabel_Click (ByVal sender as Object, ByVal args as EventArgs)
        
            Dim oby As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.Quantity)
            If oby Is Nothing Then
               ' First time for this field
               Me.CurrentSortOrder.Reset()
               Me.CurrentSortOrder.Add(Order_DetailsTable.Quantity, OrderByItem.OrderDir.Asc)
            Else
               oby.Reverse()
            End If
         
            Me.DataChanged = True
            
          End Sub
        
        Public Overridable Sub UnitPriceLabel1_Click (ByVal sender as Object, ByVal args as EventArgs)
        
            Dim oby As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.UnitPrice)
            If oby Is Nothing Then
               ' First time for this field
               Me.CurrentSortOrder.Reset()
               Me.CurrentSortOrder.Add(Order_DetailsTable.UnitPrice, OrderByItem.OrderDir.Asc)
            Else
               oby.Reverse()
            End If
         
            Me.DataChanged = True
            
          End Sub
        
        Public Overridable Sub Order_DetailsDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               
            DbUtils.StartTransaction
         
         ' A browser refresh can post the last delete again. This check stops it deleting a second
         ' time, while the transaction is still committed.
         If Not Me.Page.IsPageRefresh Then
            
               
            ' False deletes the rows immediately inside this transaction instead of queueing them
            ' for SaveData.
            Me.DeleteSelectedRecords(false)
            
         End If
            Me.Page.CommitTransaction(sender)
         
            Catch ex As Exception
               
               ' ErrorOnPage keeps PreRender from reloading, and the alert shows the error after
               ' the rollback.
               Me.Page.RollBackTransaction(sender)
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
               DbUtils.EndTransaction
            End Try   
         End Sub
          
        Public Overridable Sub Order_DetailsExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               DbUtils.StartTransaction

               ' The export uses the table's OrderID filter and sort but is not paged, so it holds
               ' every line of the selected order.
               Dim wc As WhereClause = Me.CreateWhereClause
               Dim orderBy As OrderBy = Nothing
               
               orderBy = Me.CreateOrderBy()
              Dim columns() As BaseColumn = {Order_DetailsTable.ProductID, Order_DetailsTable.UnitPrice, Order_DetailsTable.Quantity, Order_DetailsTable.Discount, Nothing}

               Dim exportData As ExportDataToCSV = New ExportDataToCSV(Order_DetailsTable.Instance, wc, orderBy, columns)
               ' The file is written into the response. RegisterPostback makes this click arrive
               ' as a full postback.
               exportData.Export(Me.Page.Response)
               
               Me.Page.CommitTransaction(sender)
            Catch ex As Exception
               Me.Page.RollBackTransaction(sender) 
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
               DbUtils.EndTransaction
            End Try

         End Sub
           
        Public Overridable Sub Order_DetailsExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               DbUtils.StartTransaction

               Dim wc As WhereClause = Me.CreateWhereClause
               Dim orderBy As OrderBy = Nothing
               
               orderBy = Me.CreateOrderBy()
              
               Dim exportData as ExportDataToExcel = New ExportDataToExcel(Order_DetailsTable.Instance, wc, orderBy)
               exportData.AddColumn(New ExcelColumn(Order_DetailsTable.ProductID, "Default"))
               ' These are Excel number formats. Unit price is currency with two decimals and
               ' negatives in parentheses, so -12.5 shows as ($12.50). Quantity shows as a whole
               ' number.
               exportData.AddColumn(New ExcelColumn(Order_DetailsTable.UnitPrice, "$#,##0.00;($#,##0.00)"))
               exportData.AddColumn(New ExcelColumn(Order_DetailsTable.Quantity, "0"))
               exportData.AddColumn(New ExcelColumn(Order_DetailsTable.Discount, "Standard"))
            
               exportData.Export(Me.Page.Response)

               Me.Page.CommitTransaction(sender)
            Catch ex As Exception
               Me.Page.RollBackTransaction(sender) 
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
               DbUtils.EndTransaction
            End Try

         End Sub
           
        Public Overridable Sub Order_DetailsImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               DbUtils.StartTransaction

               
               Me.Page.CommitTransaction(sender)
            Catch ex As Exception
               Me.Page.RollBackTransaction(sender)
               Me.Page.ErrorOnPage = True

               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

               DbUtils.EndTransaction

            End Try
          End Sub
          
        Public Overridable Sub Order_DetailsPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
              
               DbUtils.StartTransaction

               
               ' Create a PDFReport structure.
               Dim myReport As PDFReport = new PDFReport()
               ' Specific Report File Name where the Page Header & Footer is defined using Crystal Report.
               myReport.SpecificReportFileName = Page.Server.MapPath("ShowOrdersDetailTableBelow.Order_DetailsPDFButton.report")
               
               ' Add report title.
               myReport.Title = "Order Details"
               
               
               ' Adding Columns Information.
               myReport.AddColumn(Order_DetailsTable.ProductID.Name, ReportEnum.Align.Left, "${ProductID}", ReportEnum.Align.Left, 28)
               myReport.AddColumn(Order_DetailsTable.UnitPrice.Name, ReportEnum.Align.Right, "${UnitPrice}", ReportEnum.Align.Right, 20)
               myReport.AddColumn(Order_DetailsTable.Quantity.Name, ReportEnum.Align.Right, "${Quantity}", ReportEnum.Align.Right, 15)
               myReport.AddColumn(Order_DetailsTable.Discount.Name, ReportEnum.Align.Right, "${Discount}", ReportEnum.Align.Right, 15)
               
               ' Records are read in rounds of 5000, with iteration used as the page index. For
               ' 12000 lines that is three rounds of 5000, 5000 and 2000, after which recordsSoFar
               ' reaches totalRecords and the loop ends.
               Dim recordsPerRound As Integer = 5000
               Dim recordsSoFar As Integer = 0
               ' Set Page Text, e.g., Page 1 of n
               myReport.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
               myReport.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)

               
               ' Get the WhereClause and the OrderBy clauses.
               Dim wc As WhereClause = Me.CreateWhereClause
            
               Dim orderBy As OrderBy = Me.CreateOrderBy()
               Dim iteration As Integer = 0
            
               Dim totalRecords As Integer = Order_DetailsTable.GetRecordCount(wc)
               Dim columnList As ColumnList = Order_DetailsTable.GetColumnList()
               
               Dim myRecords() As Order_DetailsRecord = Nothing
               ' Looping through the records
               Do
                  ' Get the  records. 
                  myRecords = Order_DetailsTable.GetRecords(wc, orderBy, iteration, recordsPerRound)

                  ' With no order selected, RunQuery is False. No rows are written and the loop
                  ' ends after one fetch, so the report holds only its column headers.
                  If (Not myRecords Is Nothing) AndAlso (myRecords.Length > 0) AndAlso wc.RunQuery Then
                              
                     ' Put the data in the report
                     For Each record As Order_DetailsRecord In myRecords
                        myReport.AddData("${ProductID}", record.Format(Order_DetailsTable.ProductID), ReportEnum.Align.Left, 100)
                        myReport.AddData("${UnitPrice}", record.Format(Order_DetailsTable.UnitPrice), ReportEnum.Align.Right, 100)
                        myReport.AddData("${Quantity}", record.Format(Order_DetailsTable.Quantity), ReportEnum.Align.Right, 100)
                        myReport.AddData("${Discount}", record.Format(Order_DetailsTable.Discount), ReportEnum.Align.Right, 100)

                        ' Write the row to the report.
                        myReport.WriteRow
                     Next
                     ' Increment the iteration.
                     iteration = iteration + 1

                     recordsSoFar += myRecords.Length
                  End If

               Loop While (Not myRecords Is Nothing) AndAlso (recordsSoFar < totalRecords) AndAlso wc.RunQuery
            
               ' Closing the report.
               myReport.Close()

               ' Asking the browser to handle the report.
               NetUtils.WriteResponseBinaryAttachment(Page.Response, myReport.Title + ".pdf", myReport.ReportInByteArray, 0, true)
               
               Me.Page.CommitTransaction(sender)
               
            Catch ex As Exception
               Me.Page.RollBackTransaction(sender)
               Me.Page.ErrorOnPage = True

               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               DbUtils.EndTransaction

            End Try
          End Sub
          
        Public Overridable Sub Order_DetailsRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
              
            
        'Cast to DBSourcedCtrl for DatChanged and ResetData Lifetime
        Dim myOrder_DetailsTableControl As Order_DetailsTableControl = DirectCast(Me.Page.FindControlRecursively("Order_DetailsTableControl"), Order_DetailsTableControl)
        
        ' Refresh resets both tables. Deferred deletions queued in either one are dropped from
        ' view state and session, and ResetData makes each reload from the database.
        myOrder_DetailsTableControl.ResetData = True
        myOrder_DetailsTableControl.RemoveFromSession(myOrder_DetailsTableControl, "DeletedRecordIds")
        myOrder_DetailsTableControl.DeletedRecordIds = Nothing
        
         

         'Cast to DBSourcedCtrl for DatChanged and ResetData Lifetime
         Dim myOrdersTableControl As OrdersTableControl = DirectCast(Me.Page.FindControlRecursively("OrdersTableControl"), OrdersTableControl)
         
         ' This needs OrdersTableControl on the page. If it is not found this line throws, and the
         ' handler shows the error as an alert.
         myOrdersTableControl.ResetData = True
         myOrdersTableControl.RemoveFromSession(myOrdersTableControl, "DeletedRecordIds")
         myOrdersTableControl.DeletedRecordIds = Nothing
         
               
            Catch ex As Exception
               
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
            End Try  
         End Sub
           
        Public Overridable Sub Order_DetailsResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
               
           ' The sort goes back to the one held in session, or to the default order. The page
           ' index is left as it is.
           Me.CurrentSortOrder.Reset()
           If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
           Else
                Me.CurrentSortOrder = New OrderBy(True, True)
    
           End If
           Me.DataChanged = True
            
            Catch ex As Exception
               
               Me.Page.ErrorOnPage = True
               
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               
            End Try  
         End Sub
           
        Public Overridable Sub Order_DetailsWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
              
               DbUtils.StartTransaction
               ' Create the Word Report object.
               
               ' Create a Word Report structure
               Dim report as New WordReport()
               ' Specific Report File Name where the Page Header & Footer is defined using Crystal Report or MS-Word.
               report.SpecificReportFileName = Page.Server.MapPath("ShowOrdersDetailTableBelow.Order_DetailsWordButton.word")
               
               ' Add report title.
               report.Title = "Order Details"
               
               ' Define the column names and widths the way you want them displayed.
               report.AddColumn(Order_DetailsTable.ProductID.Name, ReportEnum.Align.Left, "${ProductID}", ReportEnum.Align.Left, 28)
               report.AddColumn(Order_DetailsTable.UnitPrice.Name, ReportEnum.Align.Right, "${UnitPrice}", ReportEnum.Align.Right, 20)
               report.AddColumn(Order_DetailsTable.Quantity.Name, ReportEnum.Align.Right, "${Quantity}", ReportEnum.Align.Right, 15)
               report.AddColumn(Order_DetailsTable.Discount.Name, ReportEnum.Align.Right, "${Discount}", ReportEnum.Align.Right, 15)

               ' Get the WhereClause and the OrderBy clauses.
               Dim wc As WhereClause = Me.CreateWhereClause
               Dim orderBy As OrderBy = Me.CreateOrderBy()

               
               ' Same batching as the PDF export: rounds of 5000 rows with iteration as the page
               ' index.
               Dim recordsPerRound As Integer = 5000
               Dim iteration As Integer = 0
               Dim recordsSoFar As Integer = 0
               Dim totalRecords As Integer = Order_DetailsTable.GetRecordCount(wc)

               ' Set Page Text
               report.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
               report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)

               ' Get the selected records.
               Dim columnList As ColumnList = Order_DetailsTable.GetColumnList()
               Dim myRecords() As Order_DetailsRecord = Nothing
               ' Looping through the records
               Do
                  ' Get the  records. 
                  myRecords = Order_DetailsTable.GetRecords(wc, orderBy, iteration, recordsPerRound)

                  If ((myRecords IsNot Nothing) AndAlso (myRecords.Length > 0) AndAlso wc.RunQuery) Then
                              
                     ' Put the data in the report
                     For Each record As Order_DetailsRecord In myRecords
                    
                      report.AddData("${ProductID}", record.Format(Order_DetailsTable.ProductID), ReportEnum.Align.Left, 100)
                      report.AddData("${UnitPrice}", record.Format(Order_DetailsTable.UnitPrice), ReportEnum.Align.Right, 100)
                      report.AddData("${Quantity}", record.Format(Order_DetailsTable.Quantity), ReportEnum.Align.Right, 100)
                      report.AddData("${Discount}", record.Format(Order_DetailsTable.Discount), ReportEnum.Align.Right, 100)
                        
               report.WriteRow
            
                     Next
                     ' Increment the iteration.
                     iteration = iteration + 1

                     recordsSoFar += myRecords.Length
                  End If

               Loop while((Not myRecords Is Nothing) AndAlso (recordsSoFar < totalRecords) AndAlso wc.RunQuery)

               ' Automatically save the report
               report.save()

               
               NetUtils.WriteResponseBinaryAttachment(Page.Response, report.Title + ".doc", report.ReportInByteArray, 0, true)
            
               Me.Page.CommitTransaction(sender)
            Catch ex As Exception
               Me.Page.RollBackTransaction(sender)
               Me.Page.ErrorOnPage = True

               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

               DbUtils.EndTransaction
            End Try
          End Sub
          
        Public Property UIData() As List(Of Hashtable)
            Get
                Return Me._UIData
            End Get
            Set(ByVal value As List(Of Hashtable))
               Me._UIData = value
            End Set
         End Property
         ''' <summary>
         ''' One entry per row, in DataSource order. The list starts empty on each request.
         ''' </summary>
         Private _UIData As List(Of Hashtable) =  new List(Of Hashtable)()

         Public Property PageSize() As Integer
            Get
               Return Me._PageSize
            End Get
            Set(ByVal value As Integer)
               Me._PageSize = value
            End Set
         End Property
         Private _PageSize As Integer

         Public Property PageIndex() As Integer
            Get
               Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
               Me._PageIndex = value
            End Set
         End Property
         Private _PageIndex As Integer

         Public Property TotalRecords() As Integer
            Get
               Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
               ' TotalPages is derived here, so PageSize must be set before TotalRecords. With 25
               ' records and a page size of 10, 25 / 10 = 2.5 rounds up to 3 pages, and 0 records
               ' gives 0 pages. A page size of 0 or less leaves TotalPages at its previous value.
               If (Me.PageSize > 0) Then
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
            Set(ByVal value As Integer)
               Me._TotalPages = value
            End Set
         End Property
         Private _TotalPages As Integer

         Public Property DisplayLastPage() As Boolean
            Get
               Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
               Me._DisplayLastPage = value
            End Set
         End Property
         Private _DisplayLastPage As Boolean

         Public Property DataChanged() As Boolean
            Get
               Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
               Me._DataChanged = value
            End Set
         End Property
         Private _DataChanged As Boolean  = False

         Public Property ResetData() As Boolean
            Get
               Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
               Me._ResetData = value
            End Set
         End Property
         Private _ResetData As Boolean  = False

         Public Property AddNewRecord() As Integer
            Get
               Return Me._AddNewRecord
            End Get
            Set(ByVal value As Integer)
               Me._AddNewRecord = value
            End Set
         End Property
         Private _AddNewRecord As Integer  = 0

         Public Property CurrentSortOrder() As OrderBy
            Get
               Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
               Me._CurrentSortOrder = value
            End Set
         End Property
         ''' <summary>
         ''' Set at Init, from view state, and by the sort and reset handlers. CreateOrderBy returns
         ''' this same object, so changes to it affect the next query.
         ''' </summary>
         Private _CurrentSortOrder As OrderBy  = Nothing

         Public Property DataSource() As Order_DetailsRecord()
            Get
               Return Me._DataSource
            End Get
            Set(ByVal value As Order_DetailsRecord())
               Me._DataSource = value
            End Set
         End Property
         ''' <summary>
         ''' This stays Nothing until LoadData runs, and DataBind returns early while it is Nothing.
         ''' </summary>
         Private _DataSource As Order_DetailsRecord()  = Nothing

         
         Public ReadOnly Property DiscountLabel() As System.Web.UI.WebControls.LinkButton
            Get
               ' Each access runs a recursive control search, so keep the result in a local when
               ' using it repeatedly.
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscountLabel"), System.Web.UI.WebControls.LinkButton)
            End Get
         End Property
         
         Public ReadOnly Property ExtendedPriceLabel() As System.Web.UI.WebControls.Label
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtendedPriceLabel"), System.Web.UI.WebControls.Label)
            End Get
         End Property
         
         Public ReadOnly Property Order_DetailsDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
         End Property
         
         Public ReadOnly Property Order_DetailsExportCSVButton() As System.Web.UI.WebControls.ImageButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsExportCSVButton"), System.Web.UI.WebControls.ImageButton)
            End Get
         End Property
         
         Public ReadOnly Property Order_DetailsExportExcelButton() As System.Web.UI.WebControls.ImageButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsExportExcelButton"), System.Web.UI.WebControls.ImageButton)
            End Get
         End Property
         
         Public ReadOnly Property Order_DetailsImportButton() As System.Web.UI.WebControls.ImageButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsImportButton"), System.Web.UI.WebControls.ImageButton)
            End Get
         End Property
         
         Public ReadOnly Property Order_DetailsPagination() As IPagination
            Get
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsPagination"), IPagination)
            End Get
         End Property
         
         Public ReadOnly Property Order_DetailsPDFButton() As System.Web.UI.WebControls.ImageButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsPDFButton"), System.Web.UI.WebControls.ImageButton)
            End Get
         End Property
         
         Public ReadOnly Property Order_DetailsRefreshButton() As System.Web.UI.WebControls.ImageButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsRefreshButton"), System.Web.UI.WebControls.ImageButton)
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
         
         Public ReadOnly Property Order_DetailsWordButton() As System.Web.UI.WebControls.ImageButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsWordButton"), System.Web.UI.WebControls.ImageButton)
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
         
         Public ReadOnly Property TotalQuantityOrdered() As System.Web.UI.WebControls.Literal
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TotalQuantityOrdered"), System.Web.UI.WebControls.Literal)
            End Get
         End Property
         
         Public ReadOnly Property UnitPriceLabel1() As System.Web.UI.WebControls.LinkButton
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel1"), System.Web.UI.WebControls.LinkButton)
            End Get
         End Property
         
         Public ReadOnly Property TotalExtendedPrice() As System.Web.UI.WebControls.Literal
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TotalExtendedPrice"), System.Web.UI.WebControls.Literal)
            End Get
         End Property
      

         Public Overrides Function ModifyRedirectUrl(ByVal url as String, ByVal arg as String, ByVal bEncrypt as Boolean) As String
             Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
             
         End Function

         Public Overrides Function EvaluateExpressions(ByVal url as String, ByVal arg as String, ByVal bEncrypt as Boolean) as String
             ' URLs with no parameters meant for this control are returned unchanged.
             Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
             If (needToProcess) Then
               Dim recCtl As Order_DetailsTableControlRow = Me.GetSelectedRecordControl()
               ' A URL with "{" placeholders needs a selected row to fill them, so with none
               ' selected a localized error is thrown. A URL without placeholders is evaluated
               ' with no record.
               If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                  ' Localization.
                  Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
               End If
               Dim rec As Order_DetailsRecord = Nothing
               if (Not recCtl Is Nothing) Then
                  rec = recCtl.GetRecord()
               End If
               Return EvaluateExpressions(url, arg, rec, bEncrypt)
             End If
             Return url
         
         End Function

          
        ''' <summary>
            ''' Returns the zero based index of the selected record control.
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
               ' -1 means no row is checked. The count includes hidden rows.
               Return -1
            End Function

            ''' <summary>
            ''' Returns the selected record control.
            ''' </summary>
            Public Overridable Function GetSelectedRecordControl() As Order_DetailsTableControlRow
              
               Dim selectedList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls()
               If selectedList.Length = 0 Then
                  Return Nothing
               End If
               
               ' With several rows checked, the first in repeater order is returned.
               Return selectedList(0)

            End Function

            ''' <summary>
            ''' Returns a list of the selected record controls.
            ''' </summary>
            Public Overridable Function GetSelectedRecordControls() As Order_DetailsTableControlRow()
                               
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
            ''' Deletes the selected rows by physically removing them from the database.
           ''' In a web farm, ensure that the machines are synchronized such that the
           ''' cache on all the machines are cleared and reloaded.
            ''' </summary>
            Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
              
               Dim recList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls()
               ' Calling this with nothing checked throws a localized error, which the delete
               ' handler shows as an alert.
               If recList.Length = 0 Then
                   ' Localization.
                  Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
               End If
              
               Dim recCtl As Order_DetailsTableControlRow
               For Each recCtl In  recList
                  If deferDeletion Then
                     ' Deferred mode only hides and unchecks the rows. Stored rows are queued in
                     ' DeletedRecordIds and removed later by SaveData.
                     If Not recCtl.IsNewRecord Then
                  
                        Me.AddToDeletedRecordIds(recCtl)
                  
                     End If 
                     recCtl.Visible = False
               
                      recCtl.Order_DetailsRecordRowSelection.Checked = False
                
                  Else
                   
                     recCtl.Delete()
                     
                      ' Setting the DataChanged to True results in the page being refreshed with
                      ' the most recent data from the database. This happens in PreRender event
                      ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    ' ResetData makes the reload skip rebuilding unsaved new rows in
                    ' AddNewRecords, so they are dropped.
                    Me.ResetData = True
                  End If
               Next
               
            End Sub

         Public Function GetRecordControls() As Order_DetailsTableControlRow()
            
               Dim recList As ArrayList = New ArrayList()
               Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
               ' This returns Nothing, not an empty array, when the repeater is missing.
               If rep Is Nothing Then Return Nothing
               Dim rc As RepeaterItem
               For Each rc In rep.Items
              
                  Dim recControl As Order_DetailsTableControlRow = DirectCast(rc.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
                  recList.Add(recControl)
               Next

               Return DirectCast(recList.ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
            
         End Function
         Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' DirectCast throws if the hosting page is not a BaseApplicationPage.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
         End Property
         
End Class

End Namespace
