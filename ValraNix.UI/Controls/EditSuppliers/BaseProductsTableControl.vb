#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

Namespace Controls.EditSuppliers

#Region "Section 1: Do not modify this section."

''' <summary>
''' Paged, sortable grid of one supplier's products. Sort order, page index, page size and pending
''' deletes live in view state across postbacks, and in session across a redirect and back.
''' </summary>
Public Class BaseProductsTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Setup the filter and sorting events.

            
                      If InSession(Me, "Order_By") Then
          ' Session values exist only if SaveControlsToSession ran on an earlier request, for
          ' example before the Edit redirect.
          CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
          CurrentSortOrder = New OrderBy(True, True)

		          
		        
                End If
                ' The defaults are 10 rows on page 0. On a postback, LoadViewState runs after Init
                ' and replaces these values.
                PageSize = CType(GetFromSession(Me, "Page_Size", "10"), Integer)
                PageIndex = CType(GetFromSession(Me, "Page_Index", "0"), Integer)
            ' Cleared right after being read, so the saved sort and paging are restored only once.
            ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

                  ' Records the page's app-relative path in session on every load.
                  SaveControlsToSession_Ajax()
        
            ' Show confirmation message on Click
            Me.ProductsDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
                  ' Setup the pagination events.
        AddHandler Me.ProductsPagination.FirstPage.Click, AddressOf ProductsPagination_FirstPage_Click

        AddHandler Me.ProductsPagination.LastPage.Click, AddressOf ProductsPagination_LastPage_Click

        AddHandler Me.ProductsPagination.NextPage.Click, AddressOf ProductsPagination_NextPage_Click

        AddHandler Me.ProductsPagination.PageSizeButton.Click, AddressOf ProductsPagination_PageSizeButton_Click

        AddHandler Me.ProductsPagination.PreviousPage.Click, AddressOf ProductsPagination_PreviousPage_Click

            ' Setup the sorting events.
        AddHandler CategoryIDLabel1.Click, AddressOf CategoryIDLabel1_Click

        AddHandler DiscontinuedLabel.Click, AddressOf DiscontinuedLabel_Click

        AddHandler ProductNameLabel1.Click, AddressOf ProductNameLabel1_Click

        AddHandler QuantityPerUnitLabel.Click, AddressOf QuantityPerUnitLabel_Click

        AddHandler ReorderLevelLabel.Click, AddressOf ReorderLevelLabel_Click

        AddHandler UnitPriceLabel.Click, AddressOf UnitPriceLabel_Click

        AddHandler UnitsInStockLabel.Click, AddressOf UnitsInStockLabel_Click

        AddHandler UnitsOnOrderLabel.Click, AddressOf UnitsOnOrderLabel_Click


            ' Setup the button events.
        AddHandler ProductsAddButton.Click, AddressOf ProductsAddButton_Click

        AddHandler ProductsDeleteButton.Click, AddressOf ProductsDeleteButton_Click

        AddHandler ProductsEditButton.Click, AddressOf ProductsEditButton_Click

        AddHandler ProductsResetButton.Click, AddressOf ProductsResetButton_Click

        End Sub

		           
        ''' <summary>
        ''' Fills DataSource for the current page and keeps PageIndex within range. Blank rows
        ''' requested by AddNewRecord are merged in at the front.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery False means no supplier was found. An empty typed array is bound
                ' instead of querying.
                If wc IsNot Nothing AndAlso wc.RunQuery = False Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Return
                End If

                ' Call OrderBy to determine the order for the SQL sort.
                Dim sortOrder As OrderBy = CreateOrderBy()
				          
				    
                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' Get the total number of records to be displayed.
                Me.TotalRecords = ProductsTable.GetRecordCount(wc)

                ' Make sure PageIndex, which is zero based, is within the valid range.
                If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                    ' A negative index or zero pages always falls back to page 0.
                    Me.PageIndex = 0
                ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                    ' Clamps to the last page, for example PageIndex 5 with 3 pages becomes 2.
                    ' This also makes the Last button work, and stops Next from running past the
                    ' end, since neither handler checks the bound itself.
                    Me.PageIndex = Me.TotalPages - 1
                End If

                ' Retrieve the records and set the table DataSource.
                ' Only PageSize records are fetched starting at PageIndex (zero based).
                If Me.TotalRecords <= 0 Then
                    ' No records matching query.
                    Dim alist As New ArrayList(0)
                                DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
                ElseIf Me.AddNewRecord > 0 Then
                    ' Get the currently entered data from the ui and save into an ArrayList
                    Dim postdata As New ArrayList()
                    ' When a blank row is being added, the page is rebuilt from the rows already
                    ' shown instead of being re-queried, so unsaved edits survive. New rows are
                    ' skipped here because AddNewRecords adds them back from the repeater.
                    For Each rc As ProductsTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            postdata.Add(rc.DataSource)
                            ' UIData is filled in the same order as postdata, so UIData(i) stays
                            ' paired with DataSource(i) when DataBind runs.
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    ' Read the data for the page from the database and then copy the 
                    ' previously entered data on top of it so the previously entered data
                    ' is no lost.
                    DataSource = DirectCast(postdata.ToArray(GetType(ProductsRecord)), ProductsRecord())
                Else
                    
                    ' Only one page of rows is fetched: PageSize rows starting at page PageIndex.
                    DataSource = ProductsTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
                
                End If

                ' Runs on every path, including the empty ones, so blank rows requested by the Add
                ' button still appear when the query returns nothing.
                Me.AddNewRecords()

                ' The rows are new after a reload, so the select-all box is cleared to match them.
                Me.ProductsToggleAll.Checked = False

            Catch ex As Exception
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If
                ' The inner message is folded into the text, because the PreRender handler shows
                ' only ex.Message in its alert.
                Throw New Exception(msg, ex.InnerException)
            Finally
            
            End Try
        End Sub

        ''' <summary>
        ''' Binds each repeater row to the DataSource entry at the same index. It also restores the
        ''' preserved input in UIData and hides rows queued for deletion.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the database record for each row in the table.  To do this, it calls the
            ' DataBind for each of the rows.  It also sets the pagination labels and
            ' the rowcount label.
            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no DataSource, neither the pagination nor the rows are rebound.
                Return
            End If

            ' Pre fetch any foreign key values needed for this page
            Me.PreFetchForeignKeyValues()

            ' Set the pagination controls
            BindPaginationControls()

            ' Bind the repeater with the list of records to expand the UI.
          
      Dim repItems As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      If repItems Is Nothing Then Return
      repItems.DataSource = Me.DataSource
      repItems.DataBind()
		  

            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In repItems.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As ProductsTableControlRow = CType(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
                recControl.DataSource = Me.DataSource(index)
            ' UIData can be shorter than DataSource. Rows with no preserved entry bind from the
            ' record alone.
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
                recControl.DataBind()
                ' Rows queued for deferred deletion stay bound but hidden until SaveData deletes
                ' them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' Call the Set methods for each controls on the panel
            Call SetCategoryIDLabel1()
            Call SetDiscontinuedLabel()
            Call SetProductNameLabel1()
            Call SetQuantityPerUnitLabel()
            Call SetReorderLevelLabel()
            Call SetUnitPriceLabel()
            Call SetUnitsInStockLabel()
            Call SetUnitsOnOrderLabel()

            ' setting the state of the expand/collapse buttons for formulas
            Call SetFormulaControls()

        End Sub

        Public Overridable Sub SetFormulaControls()
        
    End Sub
       
        Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Exit Sub
        End If

       	    ' Display values for CategoryID are fetched for the whole page in one call before the
       	    ' rows bind.
       	    Me.Page.PregetDfkaRecords(ProductsTable.CategoryID, Me.DataSource)
    
    End Sub

        Public Overridable Sub RegisterPostback()
           
    End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

            Dim fe As New FormulaEvaluator()
            fe.DataSource = dataSourceForEvaluate
            fe.CallingControl = Me
            Dim result As Object = fe.Evaluate(formula)

            ' A formula that evaluates to Nothing renders as an empty string. A format string is
            ' applied only when one is supplied.
            If result Is Nothing Then
                Return ""
            Else
                If format IsNot Nothing Then
                    Return BaseFormulaUtils.Format(result, format)
                Else
                    Return result.ToString()
                End If
            End If

        End Function

        '''  <summary>
        '''  Reset the control.
        '''  </summary>
        Public Overridable Sub ResetControl()
        
            ' The current order is cleared, then the session order is restored if present,
            ' otherwise the default. The page index goes back to the first page.
            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
            CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
               CurrentSortOrder = New OrderBy(True, True)
            End If
            Me.PageIndex = 0
            
        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for ProductsTableControl pagination.

            Me.ProductsPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' With zero pages, PageIndex 0 does not equal TotalPages - 1 (which is -1), so Last
            ' and Next would stay enabled without the explicit checks below.
            Me.ProductsPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)

        If Me.TotalPages = 0 Then
            Me.ProductsPagination.LastPage.Enabled = False
        End If

            Me.ProductsPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)

        If Me.TotalPages = 0 Then
            Me.ProductsPagination.NextPage.Enabled = False
        End If

            Me.ProductsPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

            ' Bind the pagination labels.

            If Me.TotalPages > 0 Then
                Me.ProductsPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                ' With no pages, "0" is shown instead of the 1-based page number.
                Me.ProductsPagination.CurrentPage.Text = "0"
            End If
            Me.ProductsPagination.PageSize.Text = Me.PageSize.ToString()
            Me.ProductsPagination.TotalItems.Text = Me.TotalRecords.ToString()
            Me.ProductsPagination.TotalPages.Text = Me.TotalPages.ToString()
        End Sub

        ''' <summary>
        ''' Applies the queued deletes and saves the visible rows, then flags the grid for a fresh
        ''' reload.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the entire table.  Calls the SaveData for
            ' each row in the table.

            For Each recCtl As ProductsTableControlRow In Me.GetRecordControls()

                ' Queued deletes run first. Hidden rows that are not queued, which are new rows
                ' removed by deferred delete, are neither deleted nor saved.
                If Me.InDeletedRecordIds(recCtl) Then
                    ' Delete any pending deletes.
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If

            Next

            Me.DataChanged = True
            ' ResetData makes the PreRender reload skip collecting unsaved new rows, since they
            ' are now stored.
            Me.ResetData = True
        
            For Each recControl As ProductsTableControlRow In Me.GetRecordControls()
                ' Rows just saved are no longer new. Otherwise a later deferred delete would only
                ' hide them instead of queuing their ids.
                recControl.IsNewRecord = False
            Next

            ' The queue is emptied once it has been applied, so the next save does not delete the
            ' same ids again.
            Me.DeletedRecordIds = Nothing
            
        End Sub


        Public Overridable Function CreateOrderBy() As OrderBy
            ' Override this function to provide your own sorting clause.
            Return Me.CurrentSortOrder
            
        End Function
        
                
         ''' <summary>
        ''' Override this function to provide your web where clause to filter the display records.
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function CreateWhereClause() As WhereClause
           ' The table Instance is shared, so any inner filter left by an earlier query is cleared
           ' before building this one.
           ProductsTable.Instance.InnerFilter = Nothing
               Dim wc As WhereClause = new WhereClause()
               Dim _key As KeyValue = New KeyValue()
               
              ' The supplier comes from the SuppliersRecordControl on the same page. The grid
              ' lists only that supplier's products.
              Dim suppliersrecordcontrolSuppliersRecordControl As SuppliersRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "SuppliersRecordControl"), SuppliersRecordControl)
              If Not IsNothing(suppliersrecordcontrolSuppliersRecordControl) AndAlso _
                 Not IsNothing(suppliersrecordcontrolSuppliersRecordControl.GetRecord()) AndAlso _
                 Not IsNothing(suppliersrecordcontrolSuppliersRecordControl.GetRecord().SupplierID) Then
                  
                         wc.iAND(ProductsTable.SupplierID, BaseFilter.ComparisonOperator.EqualsTo, suppliersrecordcontrolSuppliersRecordControl.GetRecord().SupplierID.ToString())
                         _key.AddElement(ProductsTable.SupplierID.InternalName, suppliersrecordcontrolSuppliersRecordControl.GetRecord().SupplierID.ToString())
                    Else
                        ' With no supplier record, the query is skipped and LoadData shows an
                        ' empty grid plus any requested blank rows.
                        wc.RunQuery = False
                    Return wc
              End If

            ' The supplier key is kept in session so the other CreateWhereClause overload can
            ' rebuild the same supplier filter without the page controls.
            HttpContext.Current.Session("ProductsTableControlWhereClause") = _key.ToXmlString()
            Return wc
        End Function
        
                       
         ''' <summary>
        ''' Creates the where clause for this page in order to populate the records that fulfill the where clause criteria.
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            
            ProductsTable.Instance.InnerFilter = Nothing
               Dim wc As WhereClause = new WhereClause()
               Dim relativeAppPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        Dim relativePath As String

        relativePath = CType(HttpContext.Current.Session("ProductsTableControlWhereClause"), String)
        ' The session value is used only if it parses as a key. Without it, the clause carries no
        ' supplier condition.
        If relativePath IsNot Nothing AndAlso KeyValue.IsXmlKey(relativePath) Then
            Dim relationshipKey As BaseClasses.Data.KeyValue = KeyValue.XmlToKey(relativePath)
                              If Not IsNothing(relationshipKey) AndAlso relationshipKey.ContainsColumn(ProductsTable.SupplierID) Then
                     wc.iAND(ProductsTable.SupplierID, BaseFilter.ComparisonOperator.EqualsTo, relationshipKey.GetColumnValue(ProductsTable.SupplierID).ToString())
                End If
                                End If

            Return wc

            
        End Function
          
                
        ''' <summary>
        ''' Override this function to provide the text for the AutoFill type functionality in the search box.
        ''' </summary>
        ''' <param name="prefixText">The matching tokens should start with this text.</param>
        ''' <param name="resultItem">One of the items found srting with the prefixText.</param>
        ''' <param name="columnLength">For displaying the size of the text to be displayed as the match.</param>
        ''' <returns></returns>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' The prefix position is found with culture-aware upper-casing, and is -1 when the
            ' prefix is absent.
            Dim firstIndexOfWord As Integer = resultItem.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(system.Threading.Thread.CurrentThread.CurrentCulture))
               Dim autoFillString As String = ""
            Dim recreateRegex As Boolean = False
            Dim added As Boolean = False
                                                  
            ' applying the wordsstartingwithsearchstring logic as per the desired.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And firstIndexOfWord <> 0 Then
                ' For the word-start mode, the match is searched again just after a word
                ' separator, so the position points at a word start rather than at a mid-word hit.
                Dim regex As New Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                If (regex.IsMatch(resultItem)) Then
                    firstIndexOfWord = regex.Match(resultItem).Index
                    recreateRegex = True
                End If

                ' Have to eliminate the cases which fall in the category of the logic because of the regular expression
                If Not resultItem(firstIndexOfWord).ToString = " " Then
                    Dim regex1 As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (regex1.IsMatch(resultItem)) Then
                        firstIndexOfWord = regex1.Match(resultItem).Index
                        recreateRegex = True
                    End If

                End If
            End If

            ' Following are some of the cases that the result item needs to be evaluated further to get the desired result item to be returned from this function.
            If firstIndexOfWord = 0 Or recreateRegex Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    Dim regex1 As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex1.IsMatch(resultItem)) Then
                        firstIndexOfWord = regex1.Match(resultItem).Index
                        recreateRegex = True
                    End If

                    ' Get the sub-string from the whole string.
                    If (Len(resultItem) - firstIndexOfWord) <= columnLength Then
                        If firstIndexOfWord = 0 Then
                            autoFillString = resultItem
                        Else
                            autoFillString = "..." & resultItem.Substring(firstIndexOfWord, Len(resultItem) - firstIndexOfWord)
                        End If
                    Else
                        If firstIndexOfWord = 0 Then
                            autoFillString = resultItem.Substring(firstIndexOfWord, columnLength - 3) & "..."
                        Else
                            autoFillString = "..." & resultItem.Substring(firstIndexOfWord, columnLength - 6) & "..."
                        End If
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' Halves are rounded away from zero, so a width of 25 gives 13 (from 12.5) and
                    ' a width of 27 gives 14 (from 13.5).
                    Dim half As Integer = CInt(Math.Round(CDbl(columnLength / 2), MidpointRounding.AwayFromZero))

                    ' Get the sub-string from the whole string.
                    If Len(resultItem) <= columnLength Then
                        autoFillString = resultItem
                    Else
                        ' Longer items are windowed around the match: the tail if the match is
                        ' near the end, otherwise the head or a centred slice, with ellipses
                        ' marking the cut sides.
                        If (firstIndexOfWord + Len(prefixText)) = columnLength Then
                            autoFillString = resultItem.Substring(0, columnLength) & "..."
                        ElseIf (Len(resultItem) - firstIndexOfWord) < half Then
                            autoFillString = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                        Else
                            If (firstIndexOfWord <= half) Then
                                autoFillString = resultItem.Substring(0, columnLength) & "..."
                            Else
                                ' For example, a 40-character item with a width of 20 and the
                                ' match at 15: half is 10, so characters 5 to 24 are shown between
                                ' ellipses.
                                autoFillString = "..." & resultItem.Substring(firstIndexOfWord - half, columnLength) & "..."
                            End If
                        End If
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    Dim regex1 As New Regex("\s", RegexOptions.IgnoreCase)
                    ' The position moves to the first whitespace after the match start, which is
                    ' the end of the matched word, or to the end of the item if there is none. For
                    ' example, "Chef Anton's Cajun" with the match at 5 moves to 12 and shows
                    ' "Chef Anton's...".
                    If regex1.IsMatch(resultItem, firstIndexOfWord + 1) Then
                        firstIndexOfWord = regex1.Match(resultItem, firstIndexOfWord + 1).Index
                    Else
                        firstIndexOfWord = resultItem.Length
                    End If
                    If firstIndexOfWord > Len(resultItem) Then
                        firstIndexOfWord = Len(resultItem)
                    End If
                    ' Get the sub-string from the whole string.
                    If firstIndexOfWord <= columnLength Then
                        If (firstIndexOfWord = Len(resultItem)) Then
                            autoFillString = resultItem.Substring(0, firstIndexOfWord)
                        Else
                            autoFillString = resultItem.Substring(0, firstIndexOfWord) & "..."
                        End If
                    Else
                        If (firstIndexOfWord = Len(resultItem)) Then
                            ' The window ends at the word end and keeps the last width-3 (or
                            ' width-6) characters, so the total stays at the column width.
                            autoFillString = "..." & resultItem.Substring(firstIndexOfWord - (columnLength - 3), columnLength - 3)
                        Else
                            autoFillString = "..." & resultItem.Substring(firstIndexOfWord - (columnLength - 6), columnLength - 6) & "..."
                        End If
                    End If
                End If

                ' Applied a logic to get the string in case of cases like scenario 1 mentioned in 402884 defect.
                Dim firstIndexOfNewLine As Integer = autoFillString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                ' The text is cut at the first line break after the prefix, keeping a trailing
                ' "..." if there was one.
                Dim regex2 As New Regex("(" + vbCr + vbLf + "|" + vbLf + ")", RegexOptions.IgnoreCase)
                Dim newLineBeforeSearchTextindex As Integer = -1
                If firstIndexOfNewLine >= 0 AndAlso regex2.IsMatch(autoFillString, firstIndexOfNewLine) Then
                    newLineBeforeSearchTextindex = regex2.Match(autoFillString, firstIndexOfNewLine).Index
                End If
                If newLineBeforeSearchTextindex > -1 Then
                    If autoFillString.EndsWith("...") Then
                        autoFillString = autoFillString.Substring(0, newLineBeforeSearchTextindex) & "..."
                    Else
                        autoFillString = autoFillString.Substring(0, newLineBeforeSearchTextindex)
                    End If
                End If
                ' RightToLeft searches back from the prefix position, so this finds the last line
                ' break before the prefix. Everything up to and including it is dropped.
                Dim regex3 As New Regex("(" + vbCr + vbLf + "|" + vbLf + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim newLineAfterSearchTextindex As Integer = -1
                If firstIndexOfNewLine >= 0 AndAlso regex3.IsMatch(autoFillString, firstIndexOfNewLine) Then
                    newLineAfterSearchTextindex = regex3.Match(autoFillString, firstIndexOfNewLine).Index
                End If
                If newLineAfterSearchTextindex > -1 Then
                    If autoFillString.StartsWith("...") Then
                        autoFillString = "..." & autoFillString.Substring(newLineAfterSearchTextindex + regex3.Match(autoFillString, firstIndexOfNewLine).Length)
                    Else
                        autoFillString = autoFillString.Substring(newLineAfterSearchTextindex + regex3.Match(autoFillString, firstIndexOfNewLine).Length)
                    End If
                End If

                ' Finally adds the item to the arraylist containing the results.
                If autoFillString IsNot Nothing AndAlso Not resultList.Contains("""" & autoFillString & """") Then
                    ' Entries are stored wrapped in double quotes.
                    resultList.Add("""" & autoFillString & """")
                    added = True
                End If
            End If
            ' True only when this call added an entry to resultList.
            Return added
        End Function

        Protected Overridable Sub GetPageSize()
        
			            Dim val As String = Me.ProductsPagination.PageSize.Text.Trim()
            If val <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
            
        End Sub

       Protected Overridable Sub AddNewRecords()

            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New Generic.List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
              

	          Dim repItems As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      If repItems Is Nothing Then Return
	      
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In repItems.Items
                
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As ProductsTableControlRow = CType(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)

                ' Rows hidden by deferred delete are dropped here. Only visible new rows are
                ' rebuilt from their posted values.
                If recControl.Visible AndAlso recControl.IsNewRecord() Then

                    Dim rec As ProductsRecord = New ProductsRecord()

                    ' Empty inputs are left unset rather than parsed, so blank fields stay
                    ' unassigned on the new record.
                    If MiscUtils.IsValueSelected(recControl.CategoryID) Then
                        rec.Parse(recControl.CategoryID.SelectedItem.Value, ProductsTable.CategoryID)
                    End If
                rec.Discontinued = recControl.Discontinued.Checked
                    If recControl.ProductName.Text <> "" Then
                        rec.Parse(recControl.ProductName.Text, ProductsTable.ProductName)
                    End If
                    If recControl.QuantityPerUnit.Text <> "" Then
                        rec.Parse(recControl.QuantityPerUnit.Text, ProductsTable.QuantityPerUnit)
                    End If
                    If recControl.ReorderLevel.Text <> "" Then
                        rec.Parse(recControl.ReorderLevel.Text, ProductsTable.ReorderLevel)
                    End If
                    If recControl.UnitPrice.Text <> "" Then
                        rec.Parse(recControl.UnitPrice.Text, ProductsTable.UnitPrice)
                    End If
                    If recControl.UnitsInStock.Text <> "" Then
                        rec.Parse(recControl.UnitsInStock.Text, ProductsTable.UnitsInStock)
                    End If
                    If recControl.UnitsOnOrder.Text <> "" Then
                        rec.Parse(recControl.UnitsOnOrder.Text, ProductsTable.UnitsOnOrder)
                    End If
              newUIDataList.Add(recControl.PreservedUIData())

                    newRecordList.Add(rec)
                End If
            Next
            
            End If
            
            ' Add any new record to the list.

            Dim index As Integer = 0
            ' Blank records go to the front, so new rows show at the top of the grid. An empty
            ' Hashtable is inserted for each one, so UIData stays aligned with DataSource.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New ProductsRecord())
          newUIDataList.Insert(0, new Hashtable())
            Next
            ' Cleared so that a later LoadData in the same request does not add the blank rows a
            ' second time.
            Me.AddNewRecord = 0

      ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(ProductsRecord)), ProductsRecord())
            
            End If

            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
			End If

        End Sub

		 Public Sub AddToDeletedRecordIds(ByVal rec As ProductsTableControlRow)
            ' New rows have no unique id yet, so nothing is queued for them. Hiding them is enough
            ' to drop them.
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are stored in brackets and joined by commas, for example "[7],[12]". Because of
            ' the brackets, the lookup for "[1]" does not match inside "[12]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As ProductsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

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
        
        Public Overridable Sub SetCategoryIDLabel1()
    
        End Sub
        Public Overridable Sub SetDiscontinuedLabel()
    
        End Sub
        Public Overridable Sub SetProductNameLabel1()
    
        End Sub
        Public Overridable Sub SetQuantityPerUnitLabel()
    
        End Sub
        Public Overridable Sub SetReorderLevelLabel()
    
        End Sub
        Public Overridable Sub SetUnitPriceLabel()
    
        End Sub
        Public Overridable Sub SetUnitsInStockLabel()
    
        End Sub
        Public Overridable Sub SetUnitsOnOrderLabel()
    
        End Sub
        
              
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                ' The reload runs inside a transaction that is always ended in Finally. Errors are
                ' shown as an alert and are not rethrown.
                DbUtils.StartTransaction
                
        Me.RegisterPostback()

                ' The reload is skipped after an error, so the user's posted values stay on
                ' screen. It runs only when something changed or the page was refreshed.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data from the database and update the user interface research.
                    ' Loading the data again is necessary in case any records are modified and
                    ' need to be resorted, or we are showing the last page of a set and
                    ' another user deletes some records (thus changing the index of the first
                    ' record on the last page.
                                            Dim addedRecord As Boolean = AddNewRecord > 0
                    Me.LoadData()
                    Me.DataBind()
                                            If addedRecord Then
                            SetFocusToAddedRow()
                        End If
                                    End If
            Catch ex As Exception
                ' Any failure during the reload is reported to the user here and does not
                ' propagate.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        

         Protected Overridable Sub SetFocusToAddedRow()
            Dim repItems As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), System.Web.UI.WebControls.Repeater)

      If repItems IsNot Nothing Then
        If repItems.Items.Count = 0 Then
            Exit Sub
        End If

         ' Focus scripts are registered for every item until the first new row is reached.
         For Each repItem As System.Web.UI.WebControls.RepeaterItem In repItems.Items

                ' Call LoadFocusScripts for each repeater item so that new row is scrolled into view
                Page.LoadFocusScripts(repItem)

                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As ProductsTableControlRow = CType(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
                ' When we find the record we are adding, set focus to the first visible/editable control on that record
                If recControl.IsNewRecord Then
                    Dim firstVisible As Control 
                    For Each firstVisible In recControl.Controls
                        If firstVisible.Visible AndAlso Me.Page.IsControlEditable(firstVisible, False) Then
                            ' Set the focus
                            firstVisible.Focus()
                            ' The panel is refreshed so that the focus takes effect during a
                            ' partial postback.
                            Dim firstVisibleUpdatePanel As UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                            If firstVisibleUpdatePanel IsNot Nothing Then
                                firstVisibleUpdatePanel.Update()
                            End If
                            Return
                        End If
                    Next ' recControl
                    ' Stops at the first new row even when none of its controls are editable.
                    Return
                End If
            Next ' repItem
      End If

        End Sub

        Protected Overrides Sub SaveControlsToSession()
            ' Save filter controls to values to session.
                  
            MyBase.SaveControlsToSession()
          
            If Not Me.CurrentSortOrder Is Nothing Then
                SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            ' Pending deletes travel with the sort and paging state, so they survive the redirect.
            SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

        End Sub
        
        Protected Sub SaveControlsToSession_Ajax()
            ' Save filter controls to values to session.

                      HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath

        
        End Sub
		
              
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
                  
            RemoveFromSession(Me, "Order_By")
            RemoveFromSession(Me, "Page_Index")
            RemoveFromSession(Me, "Page_Size")

            RemoveFromSession(Me, "DeletedRecordIds")
            
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("ProductsTableControl_OrderBy"), String)

                 ' A missing or blank stored order falls back to the default order.
                 If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                CurrentSortOrder = New OrderBy(true, true)
            End If
                                   
            Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
            If pageIndexText IsNot Nothing Then
                Me.PageIndex = CType(pageIndexText, Integer)
            End If
            Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
            If pageSizeText IsNot Nothing Then
                    Me.PageSize = CType(pageSizeText, Integer)
            End If

            ' Pending deletes are carried across postbacks through view state until SaveData runs.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
                  
        End Sub

        Protected Overrides Function SaveViewState() As Object

            ' The values are written before the base call so they are part of the saved state.
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("ProductsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds

			Return MyBase.SaveViewState()

                  
        End Function

                
        ' Generate the event handling functions for pagination events.

        ' event handler for ImageButton
        Public Overridable Sub ProductsPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
              
                  

              Me.PageIndex = 0
              Me.DataChanged = True
              Return
            
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              
            End Try
            
        End Sub
        
        ' event handler for ImageButton
        Public Overridable Sub ProductsPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
              
                    

                  ' LoadData turns this flag into PageIndex = TotalPages - 1 once the record count
                  ' is known.
                  Me.DisplayLastPage = True
                  Me.DataChanged = True
                  Return
             
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              
            End Try
            
        End Sub
        
        ' event handler for ImageButton
        Public Overridable Sub ProductsPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
              
                    
            ' No upper bound is checked here. LoadData clamps the index to the last page.
            Me.PageIndex += 1
                  Me.DataChanged = True
                  Return
            
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              
            End Try
            
        End Sub
        
        ' event handler for LinkButton
        Public Overridable Sub ProductsPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
            Try
              
                    
            Me.DataChanged = True
            Me.PageSize = Integer.Parse(Me.ProductsPagination.PageSize.Text)
            ' The page box is 1-based and PageIndex is 0-based. If the text is not a number, Parse
            ' throws and the error is shown as an alert.
            Me.PageIndex = Integer.Parse(Me.ProductsPagination.CurrentPage.Text) - 1
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              
            End Try
            
        End Sub
        
        ' event handler for ImageButton
        Public Overridable Sub ProductsPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
              
                    
              ' Guarded so the index never goes below 0.
              If Me.PageIndex > 0 Then
                  Me.PageIndex -= 1
                  Me.DataChanged = True
              End If
              Return
             
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              
            End Try
            
        End Sub
        

        ' Generate the event handling functions for sorting events.
        
        ' event handler for FieldSort
        Public Overridable Sub CategoryIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        ' Clicking the sorted column reverses its direction. Clicking any other column replaces
        ' the whole order with that column ascending.
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.CategoryID)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.CategoryID, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            ' Marks the grid for a reload in PreRender with the new order.
            Me.DataChanged = True
       
        End Sub
        
        ' event handler for FieldSort
        Public Overridable Sub DiscontinuedLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.Discontinued)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.Discontinued, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            Me.DataChanged = True
       
        End Sub
        
        ' event handler for FieldSort
        Public Overridable Sub ProductNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.ProductName)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.ProductName, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            Me.DataChanged = True
       
        End Sub
        
        ' event handler for FieldSort
        Public Overridable Sub QuantityPerUnitLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.QuantityPerUnit)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.QuantityPerUnit, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            Me.DataChanged = True
       
        End Sub
        
        ' event handler for FieldSort
        Public Overridable Sub ReorderLevelLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.ReorderLevel)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.ReorderLevel, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            Me.DataChanged = True
       
        End Sub
        
        ' event handler for FieldSort
        Public Overridable Sub UnitPriceLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.UnitPrice)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.UnitPrice, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            Me.DataChanged = True
       
        End Sub
        
        ' event handler for FieldSort
        Public Overridable Sub UnitsInStockLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.UnitsInStock)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.UnitsInStock, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            Me.DataChanged = True
       
        End Sub
        
        ' event handler for FieldSort
        Public Overridable Sub UnitsOnOrderLabel_Click(ByVal sender As Object, ByVal args As EventArgs) 
            
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.UnitsOnOrder)

        ' If the sort is currently applied to this column then just reverse
        ' the sort direction. Otherwise, set the new sort and direction as ascending.
        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.UnitsOnOrder, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

            Me.DataChanged = True
       
        End Sub
        
        ' Generate the event handling functions for button events.
             
        ' event handler for ImageButton
        Public Overridable Sub ProductsAddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
              
                 DbUtils.StartTransaction

                 ' Only a request for one blank row is made here. The row is created when
                 ' PreRender reloads the grid.
                 Me.AddNewRecord = 1
                 Me.DataChanged = True

                 Me.Page.CommitTransaction(sender)
            
            Catch ex As Exception
                ' Roll back the transaction.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              DbUtils.EndTransaction
            End Try
            
        End Sub
       
      
        ' event handler for ImageButton
        Public Overridable Sub ProductsDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
              
                  DbUtils.StartTransaction
                  ' A refresh resubmits the same form, so the delete is not queued a second time.
                  If Not Me.Page.IsPageRefresh Then
                      ' True defers the delete: rows are only hidden and queued until SaveData
                      ' runs.
                      Me.DeleteSelectedRecords(True)
                  End If 
                  Me.Page.CommitTransaction(sender)
            
            Catch ex As Exception
                ' Roll back the transaction.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              DbUtils.EndTransaction
            End Try
            
        End Sub
        
        ' event handler for ImageButton
        Public Overridable Sub ProductsEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
                      ' The {PK} placeholder is filled from the selected row by ModifyRedirectUrl.
                      ' If no row is selected, the evaluation throws.
                      Dim url As String = "../Products/EditProducts.aspx?Products={PK}"
            Dim shouldRedirect As Boolean = True
            Dim targetKey As String = Nothing
                      Try
                DbUtils.StartTransaction
			                url = Me.ModifyRedirectUrl(url, "",false)
			                url = Me.Page.ModifyRedirectUrl(url, "",false)        
			                Me.Page.CommitTransaction(sender)
            
            Catch ex As Exception
                ' Roll back the transaction.
                Me.Page.RollBackTransaction(sender)
                ' No redirect happens after an error, so the alert can be shown on this page.
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              DbUtils.EndTransaction
            End Try
            If shouldRedirect Then
                ' Sort and paging are saved to session, so Control_Init restores them when the
                ' user comes back.
                Me.Page.ShouldSaveControlsToSession = True
                    Me.Page.Response.Redirect(url)
		    ElseIf targetKey IsNot Nothing AndAlso Not shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
                  
        End Sub
        
        ' event handler for ImageButton
         Public Overridable Sub ProductsResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            
            Try
              
                    
            Me.CurrentSortOrder.Reset()
              ' Same restore as ResetControl, except the page index is kept.
              If InSession(Me, "Order_By") Then
            CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                 CurrentSortOrder = New OrderBy(True, True)
            End If
            Me.DataChanged = True
            Return
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              
            End Try
            
        End Sub
      

		''' <summary>
		''' Preserved input per row, with index i belonging to DataSource(i). New rows are inserted
		''' at the front to keep this pairing.
		''' </summary>
		private _UIData As New Generic.List(Of Hashtable)()

        Public Property UIData() As Generic.List(Of Hashtable)
            Get 
                Return _UIData
            End Get
            Set (ByVal value As Generic.List(Of Hashtable))
                _UIData = value
            End Set
        End Property
		
        ' Get the pagination properties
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
                    If Me.PageSize > 0 Then
                        ' TotalPages is derived here, so PageSize must be set before TotalRecords.
                        ' For example, 23 records at a page size of 10 give Ceiling(2.3) = 3
                        ' pages. With a PageSize of 0 or less, TotalPages keeps its previous
                        ' value.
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
                Set(ByVal Value As Integer)
                    Me._TotalPages = Value
                End Set
            End Property
            Private _TotalPages As Integer

            Public Property DisplayLastPage() As Boolean
                Get
                    Return Me._DisplayLastPage
                End Get
                Set(ByVal Value As Boolean)
                    Me._DisplayLastPage = Value
                End Set
            End Property
            Private _DisplayLastPage As Boolean

            Public Property DataChanged() As Boolean
                Get
                    Return Me._DataChanged
                End Get
                Set(ByVal Value As Boolean)
                    Me._DataChanged = Value
                End Set
            End Property
            Private _DataChanged As Boolean = False

            Public Property ResetData() As Boolean
                Get
                    Return Me._ResetData
                End Get
                Set(ByVal Value As Boolean)
                    Me._ResetData = Value
                End Set
            End Property
            Private _ResetData As Boolean = False

            ''' <summary>
            ''' The number of blank rows to add at the next LoadData. The Add button sets it to 1.
            ''' </summary>
            Public Property AddNewRecord() As Integer
                Get
                    Return Me._AddNewRecord
                End Get
                Set(ByVal Value As Integer)
                    Me._AddNewRecord = Value
                End Set
            End Property
            Private _AddNewRecord As Integer = 0

       ' Get and Set the Sort Order
          Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
              Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As BaseClasses.Data.OrderBy)
              Me._CurrentSortOrder = value
            End Set
          End Property
          Private _CurrentSortOrder As OrderBy = Nothing
          
        ' Get or set the data.
        Public Property DataSource() As ProductsRecord()
            Get

                Return Me._DataSource
            End Get
            Set(ByVal value() As ProductsRecord)
                Me._DataSource = value
            End Set
        End Property
        Private _DataSource() As ProductsRecord = Nothing


        
        ''' <summary>
        ''' Each control property searches the control tree on every access and returns Nothing when
        ''' no control has that id.
        ''' </summary>
        Public ReadOnly Property CategoryIDLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoryIDLabel1"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property DiscontinuedLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscontinuedLabel"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ProductNameLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductNameLabel1"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ProductsAddButton() As System.Web.UI.WebControls.ImageButton
            Get
            
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsAddButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property ProductsDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
            
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsDeleteButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property ProductsEditButton() As System.Web.UI.WebControls.ImageButton
            Get
            
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsEditButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property ProductsPagination() As IPagination
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsPagination"), IPagination)
            End Get
        End Property
        
        Public ReadOnly Property ProductsResetButton() As System.Web.UI.WebControls.ImageButton
            Get
            
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsResetButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property ProductsToggleAll() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsToggleAll"),  System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        
        Public ReadOnly Property QuantityPerUnitLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnitLabel"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property ReorderLevelLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevelLabel"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property UnitPriceLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property UnitsInStockLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStockLabel"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
        
        Public ReadOnly Property UnitsOnOrderLabel() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrderLabel"),  System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
      

        ' Generate the event handling functions for others.
        

        Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
                 return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
          
        End Function
          
        Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

            If AreAnyUrlParametersForMe(url, arg) Then 
                Dim rc As ProductsTableControlRow = GetSelectedRecordControl()
                ' The missing-selection error is raised only when the URL contains a placeholder.
                ' Otherwise a Nothing record is passed on.
                If rc Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As ProductsRecord = Nothing                
                If rc IsNot Nothing Then
                    rec = rc.GetRecord()
                End If

                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
			Return url

                  
        End Function
       

        ' Get selected records information for a table.
        ''' <summary>
        ''' Returns the index of the currently selected records.
        ''' </summary>
        ''' <returns>Returns -1 if nothing is selected. Otherwise, returns the index of the selected record.</returns>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            
            ' The count covers every row in page order, including hidden ones.
            Dim counter As Integer = 0
            Dim recControl As ProductsTableControlRow
              
            For Each recControl In Me.GetRecordControls()
            If recControl.ProductsRecordRowSelection.Checked Then
                Return counter
            End If
              
            counter += 1
        

        Next

            Return -1
        
        End Function
        
        ''' <summary>
        ''' Returns the currently selected records. In case of error, returns null.
        ''' </summary>
        ''' <returns>Array of selected records. In case of error, returns null.</returns>
        Public Overridable Function GetSelectedRecordControl() As ProductsTableControlRow
        
            Dim selectedList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            ' If several rows are checked, the first in page order wins.
            Return selectedList(0)
          
        End Function

        ''' <summary>
        ''' Returns an array of all the currently selected records. Returns null in case of error.
        ''' </summary>       
        ''' <returns>Array of selected records. In case of error, returns null.</returns>
        Public Overridable Function GetSelectedRecordControls() As ProductsTableControlRow()
        
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As ProductsTableControlRow
              
            For Each recControl In Me.GetRecordControls()
            If recControl.ProductsRecordRowSelection.Checked Then
                selectedList.Add(recControl)
            End If
              
        Next
              
            Return DirectCast(selectedList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
        
        End Function
        
        ''' <summary>
        ''' Deletes the currently selected records and reloads the grid.
        '''     The validation for this is performed in the shared EditButton_Command.
        ''' </summary>       
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            
            Dim recList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
            ' Deleting with nothing selected is reported as an error rather than ignored.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If

            For Each recCtl As ProductsTableControlRow In recList
                ' With deferral, only existing rows are queued. New rows are simply hidden, and
                ' AddNewRecords and SaveData then drop them.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    recCtl.Visible = False
                
                    recCtl.ProductsRecordRowSelection.Checked = False
                
                Else
                
                    ' The immediate path deletes each row now and sets the flags that make
                    ' PreRender reload from the database.
                    recCtl.Delete()
                    
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database.  This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                
                End If
            Next
        End Sub
		
        ''' <summary>
        '''  Returns a sorted array of record controls based on the order they appear in the page.
        ''' </summary>
        ''' <returns>Array of record controls.</returns>
        Public Function GetRecordControls() As ProductsTableControlRow()
        
    
            Dim recList As ArrayList = New ArrayList()
                  
            Dim repItems As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                  
            If repItems Is Nothing Then
                ' Returns Nothing, not an empty array, when the repeater is absent.
                Return Nothing 
            End If

            Dim repItem As System.Web.UI.WebControls.RepeaterItem
            For Each repItem in repItems.Items
            Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
            recList.Add(recControl)
              
            Next
    
                  
            Return DirectCast(recList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
        
        End Function
       
        ''' <summary>
        ''' Typed access to the host page. DirectCast throws if the control sits on any other page
        ''' type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        

    End Class

#End Region


End Namespace
