#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business


Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
#End Region

  
Namespace Controls.ShowSuppliersTable

#Region "Section 1: Do not modify this section."
''' <summary>
''' Table control for the products of the supplier selected in the suppliers grid. It keeps sort,
''' paging and deferred-deletion marks in view state and the session, and reloads in PreRender when
''' a handler sets DataChanged or ResetData.
''' </summary>
Public Class BaseProductsTableControl
        Inherits BaseApplicationTableControl

#End Region

#Region "Section 2: Do not modify this section."
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
        ' Initialize the table's current sort order.
              If (Me.InSession(Me, "Order_By")) Then
          ' The sort order is restored from the session when saved there; otherwise the default
          ' OrderBy is used.
          Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
              Else
          Me.CurrentSortOrder = New OrderBy(True, True)
              End If
      
        ' The defaults are 10 rows per page and the first page.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
      
              ' Sort and paging are read from the session once and then removed. A later Init
              ' starts from the defaults unless SaveControlsToSession has run again.
              Me.ClearControlsFromSession()
              
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    
        ' Stores the page's app-relative path in the session on every load, under the key the
        ' search overload of CreateWhereClause reads.
        Me.SaveControlsToSession_Ajax()
    
        ' Ask for a confirmation before deleting records.
        Me.ProductsDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
    
        '' Setup the pagination events.
        
              AddHandler Me.ProductsPagination.FirstPage.Click, AddressOf ProductsPagination_FirstPage_Click
              AddHandler Me.ProductsPagination.LastPage.Click, AddressOf ProductsPagination_LastPage_Click
              AddHandler Me.ProductsPagination.NextPage.Click, AddressOf ProductsPagination_NextPage_Click
              AddHandler Me.ProductsPagination.PageSizeButton.Click, AddressOf ProductsPagination_PageSizeButton_Click
              AddHandler Me.ProductsPagination.PreviousPage.Click, AddressOf ProductsPagination_PreviousPage_Click
        
        
              AddHandler Me.CategoryIDLabel1.Click, AddressOf CategoryIDLabel1_Click
              AddHandler Me.DiscontinuedLabel.Click, AddressOf DiscontinuedLabel_Click
              AddHandler Me.ProductNameLabel1.Click, AddressOf ProductNameLabel1_Click
              AddHandler Me.QuantityPerUnitLabel.Click, AddressOf QuantityPerUnitLabel_Click
              AddHandler Me.ReorderLevelLabel.Click, AddressOf ReorderLevelLabel_Click
              AddHandler Me.UnitPriceLabel.Click, AddressOf UnitPriceLabel_Click
              AddHandler Me.UnitsInStockLabel.Click, AddressOf UnitsInStockLabel_Click
              AddHandler Me.UnitsOnOrderLabel.Click, AddressOf UnitsOnOrderLabel_Click

              ' Setup the button events.
          AddHandler Me.ProductsCopyButton.Click, AddressOf ProductsCopyButton_Click
              AddHandler Me.ProductsDeleteButton.Click, AddressOf ProductsDeleteButton_Click
          AddHandler Me.ProductsEditButton.Click, AddressOf ProductsEditButton_Click
              AddHandler Me.ProductsExportCSVButton.Click, AddressOf ProductsExportCSVButton_Click
              AddHandler Me.ProductsExportExcelButton.Click, AddressOf ProductsExportExcelButton_Click
          ''' 
          '''            Popup window for ProductsImportButton in ProductsTableControl
          ''' 
          Me.ProductsImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Products"
          ' Opens the import page in a 700 by 500 popup centred on the screen, e.g. left = (1920 -
          ' 700) / 2 = 610 on a screen 1920 wide. "return false" keeps the button from posting
          ' back.
          Me.ProductsImportButton.Attributes("onClick") = "window.open('" & _
              Me.Page.EncryptUrlParameter(Me.ProductsImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
          AddHandler Me.ProductsImportButton.Click, AddressOf ProductsImportButton_Click
         
          AddHandler Me.ProductsNewButton.Click, AddressOf ProductsNewButton_Click
         
          AddHandler Me.ProductsPDFButton.Click, AddressOf ProductsPDFButton_Click
         
          AddHandler Me.ProductsRefreshButton.Click, AddressOf ProductsRefreshButton_Click
         
          AddHandler Me.ProductsResetButton.Click, AddressOf ProductsResetButton_Click
         
          AddHandler Me.ProductsWordButton.Click, AddressOf ProductsWordButton_Click
        
    End Sub

    ''' <summary>
    ''' Fills DataSource for the current page of the selected supplier's products. The sort order
    ''' and page size must be in place before TotalRecords is set, because its setter derives
    ''' TotalPages from PageSize.
    ''' </summary>
    Public Overridable Sub LoadData()
      
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try
                    
            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = Me.CreateWhereClause()
            ' RunQuery is False when no supplier row is selected. The grid then shows no stored
            ' rows, but AddNewRecords still runs so that requested blank rows appear.
            If Not wc Is Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                Me.DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
                ' Add records to the list if needed.
                Me.AddNewRecords()
                Return                
            End If
            
            ' Call OrderBy to determine the order.
            Dim sortOrder As OrderBy = Me.CreateOrderBy()

            Me.GetPageSize()
                      
      
            ' Get the total number of records to be displayed.
            Me.TotalRecords = ProductsTable.GetRecordCount(wc)
            
            ' Make sure PageIndex, which is the page number is within bounds.
            If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                ' When there are no pages (no matching records) or the index is negative, the
                ' first page is used.
                Me.PageIndex = 0
            ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                ' Example: with TotalPages 3, a PageIndex of 5 left by repeated Next clicks
                ' becomes 2. A Last click sets DisplayLastPage and lands on 2 the same way.
                Me.PageIndex = Me.TotalPages - 1
            End If
                      
            If (Me.TotalRecords <= 0) Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                Me.DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
            ElseIf Me.AddNewRecord > 0 Then
                ' Get the records from the record controls on the page
                Dim alist As New ArrayList
                ' While blank rows are being added, existing rows come from the controls on the
                ' page instead of the database, so unsaved edits survive. UIData gets one entry
                ' per kept row, keeping its index in step with DataSource.
                For Each recCtl As ProductsTableControlRow In Me.GetRecordControls()
                    ' New rows are skipped here. AddNewRecords puts them back at the front, taking
                    ' their values from the same controls.
                    If Not recCtl.IsNewRecord Then
                        recCtl.DataSource = recCtl.GetRecord()
                        recCtl.GetUIData()
                        alist.Add(recCtl.DataSource)
                        Me.UIData.Add(recCtl.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
            Else
                ' Get the records from the database
                Me.DataSource = ProductsTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
            End If
      
            ' Add records to the list if needed.
            Me.AddNewRecords()

            ' Turn off the ToggleAll checkbox
                    
            Me.ProductsToggleAll.Checked = False
                

        Catch ex As Exception
            Dim strError As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                strError = strError & " InnerException: " & ex.InnerException.Message
            End If
            ' Rethrows with the inner message appended, e.g. "Query failed InnerException:
            ' Timeout". The new exception's InnerException is ex.InnerException, not ex.
            Throw New Exception(strError, ex.InnerException)
        End Try

    End Sub
 
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values
        ' from the database record.  This must be done every time the web page
        ' loads.  The ASP.NET framework automatically preserves the controls
        ' between post backs.
        '
        ' Many other support methods are called from DataBind that you
        ' can look at for more information about how the web page works.
        ' - LoadData -- Reads the values from the database
        '
        ' To add additional data binding to your web page, override this
        ' method and call MyBase.DataBind(), get the data, and then 
        ' bind your data to your user interface controls.
        ' 
        ' Each row, ProductsTableControlRow, is bound to one record
        ' from the Products database table.  To access the database values for this
        ' record, use the DataSource property of the recCtl.
        
        MyBase.DataBind()
        
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no DataSource, the pagination, rows and header labels keep whatever they showed
            ' before.
            Return
        End If

        ' Runs before the rows bind, on the same DataSource array the rows will use.
        Me.PreFetchForeignKeyValues()
                        
        ' Setup the pagination controls.
        Me.BindPaginationControls()

        Dim recCount As Integer = 0
        Dim recCtl As ProductsTableControlRow
        Dim rep As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)
        If rep Is Nothing Then Return
        rep.DataSource = Me.DataSource
        rep.DataBind()
        
        For Each repItem As RepeaterItem In rep.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            recCtl = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
            ' Repeater items follow DataSource order, so row i binds record i. When UIData(i)
            ' exists, it restores that row's unsaved input.
            recCtl.DataSource = Me.DataSource(recCount)
            If Me.UIData.Count > recCount Then 
                recCtl.PreviousUIData = Me.UIData(recCount)
            End If
            recCtl.DataBind()
            ' Rows marked for deferred deletion are still bound but stay hidden until a save or a
            ' refresh.
            recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
            recCount += 1
        Next
        
        ' Call the Set methods for each controls on the panel
        
        Me.SetCategoryIDLabel1()
        Me.SetDiscontinuedLabel()
        Me.SetProductNameLabel1()
        Me.SetQuantityPerUnitLabel()
        Me.SetReorderLevelLabel()
        Me.SetUnitPriceLabel()
        Me.SetUnitsInStockLabel()
        Me.SetUnitsOnOrderLabel()
        Me.SetFormulaControls()
    End Sub
    
    ' Formulas used as Row Summaries
    Public Overridable Sub SetFormulaControls()
    
    End Sub
    
    Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
          Return
        End If
        
        Me.Page.PregetDfkaRecords(ProductsTable.CategoryID, Me.DataSource)
        
    End Sub
    
    ' Register the post back events.
    Public Overridable Sub RegisterPostback()
        ' These four buttons write a file into the response, so they are registered as full
        ' postback triggers.
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsExportCSVButton"))
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsExportExcelButton"))
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsPDFButton"))
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsWordButton"))
    End Sub
    
    ''' <summary>
    ''' Returns "" when the formula evaluates to Nothing. With a format string, the value goes
    ''' through BaseFormulaUtils.Format; otherwise ToString() is used.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
      
        ' Evaluate the formula.
        Dim dfe As New FormulaEvaluator()
        dfe.DataSource = dataSourceForEvaluate
        dfe.CallingControl = Me
        Dim value As Object = dfe.Evaluate(formula)
                
        If value Is Nothing Then
            Return ""
        End If
        
        If (Not format Is Nothing) Then
            Return ValraNix.Data.BaseFormulaUtils.Format(value, format)
        Else
            Return value.ToString()
        End If
        
    End Function
    
    ' Reset the sort expressions
    Public Overridable Sub ResetControl()
      ' The sort comes back from the session if saved there, or the default is used, and paging
      ' returns to the first page.
      Me.CurrentSortOrder.Reset()
              If (Me.InSession(Me, "Order_By")) Then
          Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
              Else
          Me.CurrentSortOrder = New OrderBy(True, True)
              End If
      Me.PageIndex = 0
    End Sub
    
    Protected Overridable Sub BindPaginationControls()
        
        ' Setup the pagination controls.
        
        ' Bind the buttons for ProductsTableControl pagination.
        Me.ProductsPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        ' When TotalPages is 0, PageIndex is 0 and TotalPages - 1 is -1, so this test alone would
        ' leave Last enabled. The check below switches it off.
        Me.ProductsPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.ProductsPagination.LastPage.Enabled = False
        End If
        ' Same case as Last: with no pages, the check below switches Next off.
        Me.ProductsPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.ProductsPagination.NextPage.Enabled = False
        End If
        Me.ProductsPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        
        ' Bind the pagination labels.
        If Me.TotalPages > 0 Then
            ' Shown 1-based, so PageIndex 2 displays as "3". "0" means there are no pages.
            Me.ProductsPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.ProductsPagination.CurrentPage.Text = "0"
        End If
        Me.ProductsPagination.PageSize.Text = Me.PageSize.ToString()
        Me.ProductsPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.ProductsPagination.TotalPages.Text = Me.TotalPages.ToString()
        
    End Sub
    
    
    Public Overridable Sub SaveData()
        ' Save the data.
        
        Dim recCtl As ProductsTableControlRow
        For Each recCtl In Me.GetRecordControls()
            ' Rows marked for deletion are removed from the database. Hidden rows that are not in
            ' the list (new rows removed on the page) are neither deleted nor saved.
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If
        Next
        
        ' Setting the DataChanged to True results in the page being refreshed with
        ' the most recent data from the database.
        Me.DataChanged = True
        ' Together these make PreRender reload from the database and make AddNewRecords drop rows
        ' typed on the page.
        Me.ResetData = True
        
        ' All the records have been saved, so none of them is new anymore.
        For Each recCtl In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next

        ' All the records have been persisted to the database so we need to
        ' clear out the DeletedRecordIds list.  The list should be repopulated
        ' on the client.
        Me.DeletedRecordIds =Nothing
    End Sub

    Public Overridable Function CreateOrderBy() As OrderBy
      Return Me.CurrentSortOrder
    End Function
    
    Public Overridable Function CreateWhereClause() As WhereClause
        
        ' Clears any InnerFilter on the shared ProductsTable instance before this clause is built.
        ProductsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = new WhereClause()
        ' This calls the base implementation in the base class.
        ' Modify the base implementation, or override this method.
        Dim kv As New KeyValue()
        Dim SuppliersSessionId As KeyValue = Nothing
        Dim SuppliersTableControlObj As SuppliersTableControl
        SuppliersTableControlObj = CType(MiscUtils.FindControlRecursively(Me.Page,"SuppliersTableControl"),SuppliersTableControl)
        ' The supplier key is read from the "selectedRowID" session entry kept for the suppliers
        ' grid.
        If Not Me.GetFromSession(SuppliersTableControlObj, "selectedRowID", Nothing) Is Nothing Then
          SuppliersSessionId = KeyValue.XmlToKey(Me.GetFromSession(SuppliersTableControlObj, "selectedRowID", Nothing))
          ' Without a selected supplier, or with a key that lacks SupplierID, RunQuery is set to
          ' False. LoadData then shows no stored rows, and the PDF and Word loops write none.
          If SuppliersSessionId IsNot Nothing AndAlso SuppliersSessionId.ContainsColumn(SuppliersTable.SupplierID) Then
            ' The supplier id is compared in its string form.
            wc.iAND(ProductsTable.SupplierID, BaseFilter.ComparisonOperator.EqualsTo, SuppliersSessionId.GetColumnValue(SuppliersTable.SupplierID).ToString())
            kv.AddElement( ProductsTable.SupplierID.InternalName, SuppliersSessionId.GetColumnValue(SuppliersTable.SupplierID).ToString())
          Else
            wc.RunQuery = False
            Return wc
          End If
        Else
          wc.RunQuery = False
          Return wc
        End If
    
        ' Written only when a supplier filter was built, and read back by the search overload of
        ' CreateWhereClause. On the RunQuery False paths, any value from an earlier request stays
        ' in place.
        HttpContext.Current.Session("ProductsTableControlWhereClause") = kv.ToXmlString()
        Return wc
    End Function

    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            
        ProductsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = new WhereClause()
        ' This calls the base implementation in the base class.
        ' Modify the base implementation, or override this method.
        Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
        ' Builds the supplier filter from the XML written by CreateWhereClause(), without looking
        ' up the suppliers grid. If the entry is missing or is not an XML key, the clause has no
        ' condition.
        Dim SuppliersId As String = DirectCast(System.Web.HttpContext.Current.Session("ProductsTableControlWhereClause"), String)
        If Not ((SuppliersId) Is Nothing) AndAlso BaseClasses.Data.KeyValue.IsXmlKey(SuppliersId) Then
          Dim SuppliersSessionId As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(SuppliersId)
          If Not IsNothing(SuppliersSessionId) AndAlso SuppliersSessionId.ContainsColumn(ProductsTable.SupplierID) Then
            wc.iAND(ProductsTable.SupplierID, BaseFilter.ComparisonOperator.EqualsTo, SuppliersSessionId.GetColumnValue(ProductsTable.SupplierID).ToString())
          End If
        End If
    
        Return wc
    End Function

    
    ''' <summary>
    ''' Builds one type-ahead suggestion from resultItem, cut to about columnLength characters with
    ''' "..." marking removed text, and adds it to resultList. Returns True only when an entry was
    ''' added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String,ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Dim displayString As String
        Dim startIndex As Integer
        Dim foundMatch As Boolean = False
        Dim addElement As Boolean
        Dim lastLineIndex As Integer
        Dim firstLineIndex As Integer
        displayString = ""
        ' Culture-aware, case-insensitive position of the prefix: -1 when absent, 0 when
        ' resultItem starts with it.
        startIndex = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        foundMatch = False
        addElement = False
        '''
        '''       specific handling of AutoTypeAheadSearch option "Words Starting with Search String"
        '''
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startIndex <> 0 Then
            '''
            '''         Look for the search string at the start of a word, using a regular expression
            '''         so that the word separators decide where a word begins.
            ''' 
            Dim wordStartRegex As System.Text.RegularExpressions.Regex
            ' AutoTypeAheadWordSeparators is used as regex pattern syntax, while prefixText is
            ' escaped so that its characters match literally.
            wordStartRegex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If wordStartRegex.IsMatch(resultItem) Then
                startIndex = wordStartRegex.Match(resultItem).Index
                foundMatch = True
            End If
            ' this substring shouldn't be necessary, but will leave just in case
            If Not resultItem.Chars(startIndex).ToString = " " Then
                Dim wordPrefixRegex As System.Text.RegularExpressions.Regex
                wordPrefixRegex = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If wordPrefixRegex.IsMatch(resultItem) Then
                    startIndex = wordPrefixRegex.Match(resultItem).Index
                    foundMatch = True
                End If
            End If
        End If


        '''
        '''     Only add the result if one of the following criteria is met.
        '''         (1)  the searchtext for the suggestions was found at the beginning of the entire string
        '''         (2)  the find has an option to match to the beginning of a word afer a space 
        '''                 and it found a case where it was the beginning of a word (not at the start of the 
        '''                 entire string
        '''         (3)  the find is setup to find anywhere in the string
        '''
        If startIndex = 0 Or foundMatch Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            '''
            '''   The AtBeginning option and InMiddle options attempt to show what was actually found, as does At End of Matched String
            '''       since this is most likely the expected text.
            '''       We may have then found something later in the string (not at the beginning), so we'll want to acquire
            '''       what is hiding before it.
            ''' 
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim startAtPartialWordMatch As System.Text.RegularExpressions.Regex
                startAtPartialWordMatch = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso startAtPartialWordMatch.IsMatch(resultItem) Then
                    startIndex = startAtPartialWordMatch.Match(resultItem).Index
                    foundMatch = True
                End If
                ' Example with columnLength 20 and a 30-character item: a match at 0 shows the
                ' first 17 characters plus "...", and a match at 5 shows "..." + 14 characters +
                ' "...", 20 in all. When the tail from startIndex fits, it is shown whole after
                ' "...".
                If Len(resultItem) - startIndex <= columnLength Then
                    If startIndex = 0 Then
                        displayString = resultItem
                    Else
                        displayString = "..." & resultItem.Substring(startIndex, Len(resultItem) - startIndex)
                    End If
                Else
                    If startIndex = 0 Then
                        displayString = resultItem.Substring(startIndex, columnLength - 3) & "..."
                    Else
                        displayString = "..." & resultItem.Substring(startIndex, columnLength - 6) & "..."
                    End If
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Dividing with / gives a Double, and assigning it to an Integer rounds half to
                ' even: columnLength 25 gives 12.5, stored as 12.
                Dim midpoint As Integer = columnLength / 2
                If Len(resultItem) <= columnLength Then
                    displayString = resultItem
                Else
                    If (startIndex + Len(prefixText)) = columnLength Then
                        displayString = resultItem.Substring(0, columnLength) & "..."
                    ElseIf Len(resultItem) - startIndex < midpoint Then 'show the end
                        displayString = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                    ElseIf startIndex <= midpoint Then
                        displayString = resultItem.Substring(0, columnLength) & "..."
                    Else 'startIndex is more than midpoint
                        ' Example with columnLength 20 (midpoint 10) and a match at 40: shows
                        ' "..." + characters 40 to 59 + "...". The first Substring argument is the
                        ' start index, so the 20 characters begin 10 before the match.
                        displayString = "..." & resultItem.Substring(startIndex - midpoint, columnLength) & "..."
                    End If
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim searchExp As System.Text.RegularExpressions.Regex
                searchExp = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)    ' \s stands for whitespace
                ' Extends the display to the end of the word holding the match, which is the next
                ' whitespace after startIndex or the end of the item. For example, "Chai tea bags"
                ' with "tea" at 5 gives "Chai tea..." when columnLength is 20.
                If searchExp.IsMatch(resultItem, startIndex + 1) Then
                    startIndex = searchExp.Match(resultItem, startIndex + 1).Index
                Else
                    startIndex = resultItem.Length
                End If
                If startIndex > Len(resultItem) Then
                    startIndex = Len(resultItem)
                End If
                If startIndex <= columnLength Then
                    If startIndex = Len(resultItem) Then
                        displayString = resultItem.Substring(0, startIndex)
                    Else
                        displayString = resultItem.Substring(0, startIndex) & "..."
                    End If
                Else
                    If startIndex = Len(resultItem) Then
                        ' When that word ends past columnLength, the characters before its end are
                        ' kept: columnLength - 3 of them after "...", or columnLength - 6 with
                        ' "..." on both sides.
                        displayString = "..." & resultItem.Substring(startIndex - (columnLength - 3), columnLength - 3)
                    Else
                        displayString = "..." & resultItem.Substring(startIndex - (columnLength - 6), columnLength - 6) & "..."
                    End If
                End If
            End If
            ' Keeps only the line holding the match. Text from the first line break after it is
            ' dropped, along with text up to the last break before it, and any "..." is put back.
            Dim midStartIndex As Integer = displayString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            Dim newLineSearchExp As System.Text.RegularExpressions.Regex
            newLineSearchExp = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            firstLineIndex = -1
            If (midStartIndex > -1 AndAlso newLineSearchExp.IsMatch(displayString, midStartIndex)) Then
                firstLineIndex = newLineSearchExp.Match(displayString, midStartIndex).Index
            End If
            If (firstLineIndex > -1) Then
                If displayString.EndsWith("...") Then
                    displayString = displayString.Substring(0, firstLineIndex) & "..."
                Else
                    displayString = displayString.Substring(0, firstLineIndex)
                End If
            End If
            Dim newLineSearchExpBeginning As System.Text.RegularExpressions.Regex
            newLineSearchExpBeginning = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            lastLineIndex = -1
            If (midStartIndex > -1 AndAlso newLineSearchExpBeginning.IsMatch(displayString, midStartIndex)) Then
                lastLineIndex = newLineSearchExpBeginning.Match(displayString, midStartIndex).Index
            End If
            If (lastLineIndex > -1) Then
                If displayString.StartsWith("...") Then
                    displayString = "..." & displayString.Substring(lastLineIndex + newLineSearchExpBeginning.Match(displayString, midStartIndex).Length)
                Else
                    displayString = displayString.Substring(lastLineIndex + newLineSearchExpBeginning.Match(displayString, midStartIndex).Length)
                End If
            End If
            '''
            ''' Only add the result (displayString), if it was found to actually be a valid element (not null) and
            ''' it is not equal to a displayString already in the list.
            '''
            If displayString IsNot Nothing AndAlso Not resultList.Contains("""" & displayString & """") Then
                ' Entries are stored wrapped in double quotes, e.g. Chai tea becomes "Chai tea".
                resultList.Add("""" & displayString & """")
                addElement = True
            End If
        End If
        Return addElement
    End Function


    
    ' Set the number of records to display on this page.
    Protected Overridable Sub GetPageSize()
    
        
        ' Get the pageSize from the pagesize control.
        
        If Me.ProductsPagination.PageSize.Text.Trim() <> "" Then
            Try
        	
            Catch ex As Exception ' Trap error if the value entered is not parsable.
            End Try
        End If
        
    End Sub

    
    ' Add empty records to the list of records.
    Protected Overridable Sub AddNewRecords()
                
        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As Generic.List(Of Hashtable) = New Generic.List(Of Hashtable)()
        
        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            ' Runs only when ResetData is False. After a save, a delete or a refresh, rows typed
            ' on the page are not carried over.
            Dim rep As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)

            If rep Is Nothing Then
                Return
            End If
            
            
            ' Include the code to add values to the newRecordList ArrayList
            ' from the UI.
            For Each repItem As RepeaterItem In rep.Items

                Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)

                ' Rows hidden by deferred deletion are not carried over.
                If Not recControl.Visible Then Continue For
                                
                If recControl.IsNewRecord() Then
                    
                    Dim rec As ProductsRecord = New ProductsRecord()
                                    
                    ' Empty boxes are not parsed, so those fields keep the values of a fresh
                    ' ProductsRecord.
                    If recControl.CategoryID.Text <> "" Then
                        rec.Parse(recControl.CategoryID.Text, ProductsTable.CategoryID)
                    End If
                    If recControl.Discontinued.Text <> "" Then
                        rec.Parse(recControl.Discontinued.Text, ProductsTable.Discontinued)
                    End If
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
        
        ' Each blank record is inserted at index 0. After this loop the list holds the blank rows
        ' first, then the new rows taken from the page in their page order.
        For index = 1 To Me.AddNewRecord
        
          newRecordList.Insert(0, New ProductsRecord())
          newUIDataList.Insert(0, New Hashtable())
        Next
        ' Reset so that the next LoadData does not add the same blank rows again.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            ' The final order is new records first, then the loaded rows. Every LoadData path sets
            ' DataSource before this call.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(ProductsRecord)), ProductsRecord())
        End If
        If newUIDataList.Count > 0 Then
            ' Inserted at the front in the same order as the records, so UIData(i) stays paired
            ' with DataSource(i) in DataBind.
            Me.UIData.InsertRange(0,newUIDataList)
        End If
        
    End Sub
    
    Public Sub AddToDeletedRecordIds(ByVal rec As ProductsTableControlRow)
        ' New rows have no database row to delete, so they are never listed. Hiding them is
        ' enough, because SaveData skips rows that are not Visible.
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        ' Ids are kept as "[id]" joined by commas, e.g. "[3],[12]". The brackets make the IndexOf
        ' test in InDeletedRecordIds exact, so looking for "[1]" does not match "[12]".
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub


    Protected Overridable Function InDeletedRecordIds(ByVal rec As ProductsTableControlRow) As Boolean
        ' A Nothing or blank list means no row is marked for deletion.
        If Me.DeletedRecordIds Is Nothing _
            OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    
    


    ' This property holds the record Ids for the records that were marked
    ' to be deleted.  When the Save button is clicked, these records are
    ' deleted from the database.  Note that since this property is preserved
    ' between posts to the web server using view state, the records are not
    ' deleted from the database until the data is saved.  This allows the
    ' end-user to delete and then undelete a record.  A record is deleted
    ' only when it is marked for deletion and the web page is saved.
    Private _DeletedRecordIds As String
    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set(ByVal value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property
    
    ''' <summary>
    ''' Preserved row input, index-aligned with DataSource; LoadData and AddNewRecords fill it in
    ''' the same order as the records.
    ''' </summary>
    Private _UIData As Generic.List(Of Hashtable) = New Generic.List(Of Hashtable)()
    Public Property UIData() As Generic.List(Of Hashtable)
      Get
        Return Me._UIData
      End Get
      Set(ByVal value As Generic.List(Of Hashtable))
        Me._UIData = value
      End Set
    End Property

    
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
        ' Control Preload logic
        Try
            ' One transaction covers loading and binding, and EndTransaction in Finally closes it
            ' even after an error.
            DbUtils.StartTransaction

            ' Register the Postback events for Import/Export control. 
            Me.RegisterPostback()
      
            ' Reloads only if no earlier handler reported an error, so a failed handler leaves the
            ' rows and input as posted. A refresh, a data change or a reset each trigger the
            ' reload.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data and update the web page if necessary.
                ' This is typically done during postbacks.  This is not done
                ' if the page has encountered errors.
            
                ' Load the data from the database.
                LoadData()
        
                ' Update the web page with the loaded data.
                DataBind()
            End If
            
        Catch ex As Exception
            ' Load and bind errors become a browser alert and are not rethrown.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    
        ' Save properties to the session.
        
              If Me.CurrentSortOrder IsNot Nothing Then 
          ' Paired with Control_Init, which reads these keys once and then clears them.
          Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
              End If
              
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
              
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    
    End Sub
    
    Protected Sub SaveControlsToSession_Ajax()
        ' Save properties to the session.
        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear properties from the session.
        
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        
        Me.RemoveFromSession(Me, "DeletedRecordIds")
    
    End Sub
    
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' Missing or blank view state falls back to the default sort.
        Dim orderByStr As String = CType(ViewState("ProductsTableControl_OrderBy"), String)
        
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If
        
        Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
        If pageIndexStr IsNot Nothing Then
          ' SaveViewState stores these values as integers. CType turns them into strings and CInt
          ' turns them back into integers.
          Me.PageIndex = CInt(pageIndexStr)
        End If

        Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
        If pageSizeStr IsNot Nothing Then
          Me.PageSize = CInt(pageSizeStr)
        End If

        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        
    End Sub

    Protected Overrides Function SaveViewState() As Object
    
        If Me.CurrentSortOrder IsNot Nothing Then
            ViewState("ProductsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
        
        ' Keeps deferred-deletion marks across postbacks until SaveData or a refresh clears them.
        ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        Return MyBase.SaveViewState()
    End Function

    
    Public Overridable Sub ProductsPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
               
        Try
            
            Me.PageIndex = 0
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Enter code that always needs to run when leaving this function.
        End Try
    End Sub
    
    Public Overridable Sub ProductsPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
               
        Try
            
            ' Resolved in LoadData once TotalPages is known.
            Me.DisplayLastPage = True
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Enter code that always needs to run when leaving this function.
        End Try
    End Sub
    
    Public Overridable Sub ProductsPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
               
        Try
            
            ' There is no upper bound here; LoadData clamps the index to TotalPages - 1.
            Me.PageIndex += 1
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Enter code that always needs to run when leaving this function.
        End Try
    End Sub
    
    Public Overridable Sub ProductsPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
               
        Try
            
            Me.DataChanged = True
            ' A non-numeric entry throws here. The Catch sets ErrorOnPage, so PreRender skips the
            ' reload even though DataChanged is already True.
            Me.PageSize = Integer.Parse(Me.ProductsPagination.PageSize.Text)                  
            ' CurrentPage is 1-based, e.g. "3" gives PageIndex 2. If only this parse fails, the
            ' new PageSize stays set. LoadData clamps the index against the page count for the new
            ' size.
            Me.PageIndex = Integer.Parse(Me.ProductsPagination.CurrentPage.Text) - 1
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Enter code that always needs to run when leaving this function.
        End Try
    End Sub
    
    Public Overridable Sub ProductsPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
               
        Try
            
            ' Stops at the first page, and no reload is flagged when already there.
            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                Me.DataChanged = True
            End If
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Enter code that always needs to run when leaving this function.
        End Try
    End Sub
    
    
    ''' <summary>
    ''' Clicking a column that is not in the sort replaces the whole sort with that column
    ''' ascending. Clicking it again flips its direction. The other header handlers follow the same
    ''' rule.
    ''' </summary>
    Public Overridable Sub CategoryIDLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.CategoryID)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.CategoryID, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        ' The reload in PreRender applies the new order; PageIndex is kept.
        Me.DataChanged = True

    End Sub

    Public Overridable Sub DiscontinuedLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.Discontinued)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.Discontinued, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        Me.DataChanged = True

    End Sub

    Public Overridable Sub ProductNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.ProductName)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.ProductName, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        Me.DataChanged = True

    End Sub

    Public Overridable Sub QuantityPerUnitLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.QuantityPerUnit)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.QuantityPerUnit, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        Me.DataChanged = True

    End Sub

    Public Overridable Sub ReorderLevelLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.ReorderLevel)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.ReorderLevel, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        Me.DataChanged = True

    End Sub

    Public Overridable Sub UnitPriceLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.UnitPrice)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.UnitPrice, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        Me.DataChanged = True

    End Sub

    Public Overridable Sub UnitsInStockLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.UnitsInStock)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.UnitsInStock, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        Me.DataChanged = True

    End Sub

    Public Overridable Sub UnitsOnOrderLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        ' Enter your code here.
        
        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(ProductsTable.UnitsOnOrder)
        if sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(ProductsTable.UnitsOnOrder, OrderByItem.OrderDir.Asc)
              Else
            sd.Reverse()
              End If
        Me.DataChanged = True

    End Sub

  
    Public Overridable Sub ProductsCopyButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        ' The page url to go to next.
        Dim url As String = "../Products/AddProducts.aspx?Products={PK}"
    ' Only the Catch sets this to False, and it decides whether the redirect runs after the
    ' transaction has ended.
    Dim bCommitTransactionOK As Boolean = True
    
        Dim refreshAfterAll As String = Nothing
        Dim arg As String = Nothing
        Dim primaryKey As String = Nothing

        Try
            DbUtils.StartTransaction
            
            ' "{PK}" is replaced by the key of the first checked row. With no row checked,
            ' EvaluateExpressions throws Err:NoRecSelected; the Catch shows it and the redirect is
            ' skipped.
            url = Me.ModifyRedirectUrl(url, "", False)
            url = Me.Page.ModifyRedirectUrl(url, "", False)
            
            Me.Page.CommitTransaction(sender)
        
            
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            bCommitTransactionOK = False
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
    
            DbUtils.EndTransaction
            
        End Try
        
        If bCommitTransactionOK Then
            ' Go to the next page once the transaction has been committed.
            Me.Page.ShouldSaveControlsToSession = True
            ' The redirect sits after the Try block because Response.Redirect(url) ends the
            ' response by aborting the request thread. Inside the Try, the Catch would take that
            ' abort for a failure, roll back and show an alert.
            Me.Page.Response.Redirect(url)
        ElseIf refreshAfterAll IsNot Nothing AndAlso Not bCommitTransactionOK Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
        End If

    End Sub
  
    Public Overridable Sub ProductsDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Try
            DbUtils.StartTransaction
            
            ' A browser refresh that reposts the click does not repeat the delete.
            If Not Me.Page.IsPageRefresh Then
          
                ' False deletes the checked rows at once instead of deferring until a save.
                Me.DeleteSelectedRecords(False)
                
                
            End If
            Me.Page.CommitTransaction(sender)
        
            
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
    
            DbUtils.EndTransaction
            
        End Try

    End Sub
  
    Public Overridable Sub ProductsEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        ' The page url to go to next.
        Dim url As String = "../Products/EditProducts.aspx?Products={PK}"
    Dim bCommitTransactionOK As Boolean = True
    
        Dim refreshAfterAll As String = Nothing
        Dim arg As String = Nothing
        Dim primaryKey As String = Nothing

        Try
            DbUtils.StartTransaction
            
            url = Me.ModifyRedirectUrl(url, "", False)
            url = Me.Page.ModifyRedirectUrl(url, "", False)
            
            Me.Page.CommitTransaction(sender)
        
            
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            bCommitTransactionOK = False
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
    
            DbUtils.EndTransaction
            
        End Try
        
        If bCommitTransactionOK Then
            ' Go to the next page once the transaction has been committed.
            Me.Page.ShouldSaveControlsToSession = True
            ' Kept outside the Try for the same reason as in ProductsCopyButton_Click:
            ' Response.Redirect aborts the request thread.
            Me.Page.Response.Redirect(url)
        ElseIf refreshAfterAll IsNot Nothing AndAlso Not bCommitTransactionOK Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
        End If

    End Sub
  
    Public Overridable Sub ProductsExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Try
            DbUtils.StartTransaction
            Dim wc As WhereClause = Me.CreateWhereClause()
            Dim sortOrder As OrderBy = Nothing

            sortOrder = Me.CreateOrderBy()

            Dim selectList As BaseClasses.Data.BaseColumn()
            ' The array order is the CSV column order.
            selectList = New BaseClasses.Data.BaseColumn() { ProductsTable.ProductName, ProductsTable.CategoryID, ProductsTable.QuantityPerUnit, ProductsTable.UnitPrice, ProductsTable.UnitsInStock, ProductsTable.UnitsOnOrder, ProductsTable.ReorderLevel, ProductsTable.Discontinued, Nothing  }

            Dim exportData As New ExportDataToCSV(ProductsTable.Instance, wc, sortOrder, selectList)
            ' Writes the file into the page response, which is why RegisterPostback makes this
            ' button a full postback.
            exportData.Export(Me.Page.Response)

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        

    End Sub
  
    Public Overridable Sub ProductsExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Try
            DbUtils.StartTransaction
            Dim wc As WhereClause = Me.CreateWhereClause()
            Dim sortOrder As OrderBy = Nothing

            sortOrder = Me.CreateOrderBy()

            Dim exportData As New ExportDataToExcel(ProductsTable.Instance, wc, sortOrder)
            exportData.AddColumn(New ExcelColumn(ProductsTable.ProductName, "Default"))
            exportData.AddColumn(New ExcelColumn(ProductsTable.CategoryID, "Default"))
            exportData.AddColumn(New ExcelColumn(ProductsTable.QuantityPerUnit, "Default"))
            ' Example: 1234.5 shows as $1,234.50 and -1234.5 as ($1,234.50).
            exportData.AddColumn(New ExcelColumn(ProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)"))
            ' Whole numbers, without thousands separators.
            exportData.AddColumn(New ExcelColumn(ProductsTable.UnitsInStock, "0"))
            exportData.AddColumn(New ExcelColumn(ProductsTable.UnitsOnOrder, "0"))
            exportData.AddColumn(New ExcelColumn(ProductsTable.ReorderLevel, "0"))
            exportData.AddColumn(New ExcelColumn(ProductsTable.Discontinued, "Default"))
            exportData.Export(Me.Page.Response)

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        

    End Sub
  
    Public Overridable Sub ProductsImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Try
            DbUtils.StartTransaction
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        

    End Sub
  
    Public Overridable Sub ProductsNewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        ' The page url to go to next.
        Dim url As String = "../Products/AddProducts.aspx"
    Dim bCommitTransactionOK As Boolean = True
    
        Dim refreshAfterAll As String = Nothing
        Dim arg As String = Nothing
        Dim primaryKey As String = Nothing

        Try
            DbUtils.StartTransaction
            
            url = Me.ModifyRedirectUrl(url, "", False)
            url = Me.Page.ModifyRedirectUrl(url, "", False)
            
            Me.Page.CommitTransaction(sender)
        
            
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            bCommitTransactionOK = False
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
    
            DbUtils.EndTransaction
            
        End Try
        
        If bCommitTransactionOK Then
            ' Go to the next page once the transaction has been committed.
            Me.Page.ShouldSaveControlsToSession = True
            ' Kept outside the Try for the same reason as in ProductsCopyButton_Click:
            ' Response.Redirect aborts the request thread.
            Me.Page.Response.Redirect(url)
        ElseIf refreshAfterAll IsNot Nothing AndAlso Not bCommitTransactionOK Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.CloseWindow(True)
        End If

    End Sub
  
    Public Overridable Sub ProductsPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Try
            DbUtils.StartTransaction
            Dim pdfReport As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
            ' A relative name passed to Server.MapPath resolves against the folder of the current
            ' request.
            pdfReport.SpecificReportFileName = Me.Page.Server.MapPath("ShowSuppliersTable.ProductsPDFButton.report")
            pdfReport.Title = "Products"
      
            ' Each "${...}" token must match the key passed to AddData for that column below.
            pdfReport.AddColumn(ProductsTable.ProductName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ProductName}", ReportTools.Shared.ReportEnum.Align.Left, 28)            
            pdfReport.AddColumn(ProductsTable.CategoryID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CategoryID}", ReportTools.Shared.ReportEnum.Align.Left, 15)            
            pdfReport.AddColumn(ProductsTable.QuantityPerUnit.Name, ReportTools.Shared.ReportEnum.Align.Left, "${QuantityPerUnit}", ReportTools.Shared.ReportEnum.Align.Left, 20)            
            pdfReport.AddColumn(ProductsTable.UnitPrice.Name, ReportTools.Shared.ReportEnum.Align.Right, "${UnitPrice}", ReportTools.Shared.ReportEnum.Align.Right, 20)            
            pdfReport.AddColumn(ProductsTable.UnitsInStock.Name, ReportTools.Shared.ReportEnum.Align.Right, "${UnitsInStock}", ReportTools.Shared.ReportEnum.Align.Right, 15)            
            pdfReport.AddColumn(ProductsTable.UnitsOnOrder.Name, ReportTools.Shared.ReportEnum.Align.Right, "${UnitsOnOrder}", ReportTools.Shared.ReportEnum.Align.Right, 15)            
            pdfReport.AddColumn(ProductsTable.ReorderLevel.Name, ReportTools.Shared.ReportEnum.Align.Right, "${ReorderLevel}", ReportTools.Shared.ReportEnum.Align.Right, 15)            
            pdfReport.AddColumn(ProductsTable.Discontinued.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Discontinued}", ReportTools.Shared.ReportEnum.Align.Left, 15) 
            ' Records are fetched 5000 at a time. For example, 12000 matching records take pages
            ' 0, 1 and 2, with 5000, 5000 and 2000 rows.
            Dim maxItemCount As Integer = 5000
        
            Dim totalItemCount As Integer = 0

            pdfReport.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
            pdfReport.ApplicationPath = Me.Page.MapPath(Page.Request.ApplicationPath)
            ' Get Where clause and Order by clause from the search and sort status.
            Dim iWhereClause As WhereClause = Me.CreateWhereClause()
            Dim iOrderBy As OrderBy = Me.CreateOrderBy()
            
            Dim pageNum As Integer = 0
            Dim recordCount As Integer = ProductsTable.GetRecordCount(iWhereClause)
            Dim selectList As ColumnList = ProductsTable.GetColumnList()
            Dim pageRecords As ProductsRecord() = Nothing

            ' Loop through the pages in the db to create the report.
            Do
                pageRecords = ProductsTable.GetRecords(iWhereClause, iOrderBy, pageNum, maxItemCount)

                ' With RunQuery False nothing is written, and the loop condition stops after the
                ' first pass.
                If pageRecords IsNot Nothing AndAlso pageRecords.Length > 0 AndAlso iWhereClause.RunQuery Then
                    For Each rec As ProductsRecord In pageRecords

                        pdfReport.AddData("${ProductName}", rec.Format(ProductsTable.ProductName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        pdfReport.AddData("${CategoryID}", rec.Format(ProductsTable.CategoryID), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        pdfReport.AddData("${QuantityPerUnit}", rec.Format(ProductsTable.QuantityPerUnit), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        pdfReport.AddData("${UnitPrice}", rec.Format(ProductsTable.UnitPrice), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        pdfReport.AddData("${UnitsInStock}", rec.Format(ProductsTable.UnitsInStock), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        pdfReport.AddData("${UnitsOnOrder}", rec.Format(ProductsTable.UnitsOnOrder), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        pdfReport.AddData("${ReorderLevel}", rec.Format(ProductsTable.ReorderLevel), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        pdfReport.AddData("${Discontinued}", rec.Format(ProductsTable.Discontinued), ReportTools.Shared.ReportEnum.Align.Left, 100)                
            
                        pdfReport.WriteRow
                    Next
            
                    pageNum += 1
                    totalItemCount += pageRecords.Length
        
                End If
            
            Loop While pageRecords IsNot Nothing AndAlso totalItemCount < recordCount AndAlso iWhereClause.RunQuery 

            ' The report is closed before its bytes are read for the attachment.
            pdfReport.Close
            ' Sent as "Products.pdf", built from the title set above.
            Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, pdfReport.Title & ".pdf", pdfReport.ReportInByteArray, 0, True)

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        

    End Sub
  
    Public Overridable Sub ProductsRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        Try
            ' Reset the data and the records marked for deletion
          Dim ctl As ProductsTableControl = CType(Me.Page.FindControlRecursively("ProductsTableControl"), ProductsTableControl)
          ' Both grids reload and drop rows marked for deletion. The marks are cleared from the
          ' session as well as from the property.
          ctl.ResetData = True
          ctl.RemoveFromSession(ctl, "DeletedRecordIds")
          ctl.DeletedRecordIds = Nothing
          
 ' Reset the data and the records marked for deletion
          Dim ctl1 As SuppliersTableControl = CType(Me.Page.FindControlRecursively("SuppliersTableControl"), SuppliersTableControl)
          ' The suppliers grid is reset the same way.
          ctl1.ResetData = True
          ctl1.RemoveFromSession(ctl1, "DeletedRecordIds")
          ctl1.DeletedRecordIds = Nothing
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Enter code that always needs to run when leaving this function.
        End Try

    End Sub
  
    Public Overridable Sub ProductsResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Try
            ' Restores the sort only; unlike ResetControl, the page index is kept.
            Me.CurrentSortOrder.Reset()
              If (Me.InSession(Me, "Order_By")) Then
          Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
              Else
          Me.CurrentSortOrder = New OrderBy(True, True)
              End If
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Enter code that always needs to run when leaving this function.
        End Try

    End Sub
  
    Public Overridable Sub ProductsWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Try
            DbUtils.StartTransaction
            Dim wordReport As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
            wordReport.SpecificReportFileName = Me.Page.Server.MapPath("ShowSuppliersTable.ProductsWordButton.word")
            wordReport.Title = "Products"        
            
            wordReport.AddColumn(ProductsTable.ProductName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ProductName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            wordReport.AddColumn(ProductsTable.CategoryID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CategoryID}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordReport.AddColumn(ProductsTable.QuantityPerUnit.Name, ReportTools.Shared.ReportEnum.Align.Left, "${QuantityPerUnit}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordReport.AddColumn(ProductsTable.UnitPrice.Name, ReportTools.Shared.ReportEnum.Align.Right, "${UnitPrice}", ReportTools.Shared.ReportEnum.Align.Right, 20)
            wordReport.AddColumn(ProductsTable.UnitsInStock.Name, ReportTools.Shared.ReportEnum.Align.Right, "${UnitsInStock}", ReportTools.Shared.ReportEnum.Align.Right, 15)
            wordReport.AddColumn(ProductsTable.UnitsOnOrder.Name, ReportTools.Shared.ReportEnum.Align.Right, "${UnitsOnOrder}", ReportTools.Shared.ReportEnum.Align.Right, 15)
            wordReport.AddColumn(ProductsTable.ReorderLevel.Name, ReportTools.Shared.ReportEnum.Align.Right, "${ReorderLevel}", ReportTools.Shared.ReportEnum.Align.Right, 15)
            wordReport.AddColumn(ProductsTable.Discontinued.Name, ReportTools.Shared.ReportEnum.Align.Left, "${Discontinued}", ReportTools.Shared.ReportEnum.Align.Left, 15)           
                          
            ' Get Where clause and Order by clause from the search and sort status.
            Dim iWhereClause As WhereClause = Me.CreateWhereClause()
            Dim iOrderBy As OrderBy = Me.CreateOrderBy()
              
            Dim maxItemCount As Integer = 5000
            Dim pageNum As Integer = 0
            Dim totalItemCount As Integer = 0
            Dim recordCount As Integer = ProductsTable.GetRecordCount(iWhereClause)
            wordReport.Page = Page.GetResourceValue("Txt:Page", "ValraNix")            
            wordReport.ApplicationPath = Me.Page.MapPath(Page.Request.ApplicationPath)
            Dim selectList As ColumnList = ProductsTable.GetColumnList()
            Dim pageRecords As ProductsRecord() = Nothing

            ' Loop through the pages in the db to create the report.
            Do
                ' Same paging as the PDF export: 5000 records per fetch until recordCount rows
                ' have been written.
                pageRecords = ProductsTable.GetRecords(iWhereClause, iOrderBy, pageNum, maxItemCount)
                
                If pageRecords IsNot Nothing AndAlso pageRecords.Length > 0 AndAlso iWhereClause.RunQuery Then
                    For Each rec As ProductsRecord In pageRecords

                        wordReport.AddData("${ProductName}", rec.Format(ProductsTable.ProductName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        wordReport.AddData("${CategoryID}", rec.Format(ProductsTable.CategoryID), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        wordReport.AddData("${QuantityPerUnit}", rec.Format(ProductsTable.QuantityPerUnit), ReportTools.Shared.ReportEnum.Align.Left, 100)
                        wordReport.AddData("${UnitPrice}", rec.Format(ProductsTable.UnitPrice), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        wordReport.AddData("${UnitsInStock}", rec.Format(ProductsTable.UnitsInStock), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        wordReport.AddData("${UnitsOnOrder}", rec.Format(ProductsTable.UnitsOnOrder), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        wordReport.AddData("${ReorderLevel}", rec.Format(ProductsTable.ReorderLevel), ReportTools.Shared.ReportEnum.Align.Right, 100)
                        wordReport.AddData("${Discontinued}", rec.Format(ProductsTable.Discontinued), ReportTools.Shared.ReportEnum.Align.Left, 100)                
            
                        wordReport.WriteRow
                    Next
            
                    pageNum += 1
                    totalItemCount += pageRecords.Length
        
                End If
        
            Loop While pageRecords IsNot Nothing AndAlso totalItemCount < recordCount AndAlso iWhereClause.RunQuery 

            wordReport.save()
            ' Sent as "Products.doc", built from the title set above.
            Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, wordReport.Title & ".doc", wordReport.ReportInByteArray, 0, True)

            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub
  
    
    Private _PageSize As Integer
    Public Property PageSize() As Integer
        Get
            Return Me._PageSize
        End Get
        Set(ByVal value As Integer)
            Me._PageSize = value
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
    
    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' Compute the total number of pages.
            If (Me.PageSize > 0) Then
                ' Rounds up: 23 records at PageSize 10 give 3 pages, and 0 records give 0 pages.
                ' With PageSize 0, TotalPages keeps its old value, so PageSize must be set before
                ' TotalRecords.
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
                  
            Me._TotalRecords = value
        End Set
    End Property
    
    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    
    ' If this flag is true then the last page will be displayed.
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    
    ' Indicates whether any of the records managed by this record
    ' list control have been updated.
    Private _DataChanged As Boolean = False
    Public Property DataChanged() As Boolean
        Get
            Return Me._DataChanged
        End Get
        Set(ByVal value As Boolean)
            Me._DataChanged = value
        End Set
    End Property
    
    ' Indicates whether the currently loaded data is stale and needs to be
    ' refreshed when this record list is processed.
    Private _ResetData As Boolean = False
    Public Property ResetData() As Boolean
        Get
            Return Me._ResetData
        End Get
        Set(ByVal value As Boolean)
            Me._ResetData = value
        End Set
    End Property
    
    ''' <summary>
    ''' The number of blank rows the next LoadData puts at the top; AddNewRecords sets it back to 0.
    ''' </summary>
    Private _AddNewRecord As Integer = 0
    Public Property AddNewRecord() As Integer
        Get
            Return Me._AddNewRecord
        End Get
        Set(ByVal value As Integer)
            Me._AddNewRecord = value
        End Set
    End Property

    ' Sort Expression
    ' The current sort order.
    Private _CurrentSortOrder As OrderBy = Nothing

    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property

    
    ''' <summary>
    ''' Records in display order. Entry i binds repeater row i, and UIData(i) holds that row's
    ''' preserved input.
    ''' </summary>
    Private _DataSource() As ProductsRecord = Nothing
    Public Property DataSource() As ProductsRecord ()
        Get
            Return Me._DataSource
        End Get
        Set(ByVal value() As ProductsRecord )
            Me._DataSource = value
        End Set
    End Property
#End Region
  
  
#Region "Convenience methods to get/set the values of fields/controls."
    

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property CategoryIDLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoryIDLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property DiscontinuedLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscontinuedLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductNameLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductNameLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsCopyButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsCopyButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsDeleteButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsEditButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsEditButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsExportCSVButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsExportCSVButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsExportExcelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsExportExcelButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsImportButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsImportButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsNewButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsNewButton"), ImageButton)
        End Get
    End Property

    ' This function gets the pagination control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsPagination() As IPagination
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsPagination"), IPagination)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsPDFButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsPDFButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsRefreshButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsRefreshButton"), ImageButton)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsResetButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsResetButton"), ImageButton)
        End Get
    End Property

    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsToggleAll() As System.Web.UI.WebControls.CheckBox
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsToggleAll"), CheckBox)
        End Get
    End Property

    ' This function gets the button control that is clicked by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ProductsWordButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsWordButton"), ImageButton)
        End Get
    End Property

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property QuantityPerUnitLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnitLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property ReorderLevelLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevelLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property UnitPriceLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property UnitsInStockLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStockLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    ' This read only (get only) property gets the value of the control
    ' displayed and selected by the user.
   
    ' This property provides direct access to the value of the user interface
    ' widget.  Using this property, your code can read or change the value
    ' of the widget directly without having to first access the Panel controls
    Public ReadOnly Property UnitsOnOrderLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrderLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

#End Region


      ' Evaluates the expressions in the url before a redirect.
      Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
      
      End Function
    
      ' This redirect is called by a Table or Single record control.
      '
      Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      
          ' Check whether any of the url parameters belong to this control.
          Dim conditionalDynamicRedirect As Boolean = Me.AreAnyUrlParametersForMe(url, arg)
    
          ' Evaluated grid specific parameters.
          If (conditionalDynamicRedirect) Then
              ' Get the primary keys of the selected record.
              
            Dim selectedRecordControl As ProductsTableControlRow = Me.GetSelectedRecordControl()
            ' Only URLs with parameters for this control are expanded. A "{" in the URL with no
            ' checked row throws Err:NoRecSelected; without "{", the URL is expanded with a
            ' Nothing record.
            If selectedRecordControl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localized String: For example, "Please make a selection from the list before clicking one of the action buttons." 
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
                       
            Dim rec As ProductsRecord = Nothing
            If selectedRecordControl IsNot Nothing Then
                rec = selectedRecordControl.GetRecord()
            End If
      
            ' When several rows are checked, the first in page order supplies the values.
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
          End If
      
            
          Return url
      
      End Function
	      ' Get the index of the first selected record. Used for Inline Addition.
      Public Overridable Function GetSelectedRecordIndex() As Integer
          ' Counts every row, hidden ones included, so the index matches the position in
          ' GetRecordControls.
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
  
      Public Overridable Function GetSelectedRecordControl() As ProductsTableControlRow
        
          Dim selectedList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
          If selectedList.Length = 0 Then
              ' Nothing when no row is checked.
              Return Nothing
          End If

          Return selectedList(0)
        
      End Function
    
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

  
      Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        
          Dim recList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
          ' Throws Err:NoRecSelected before anything is deleted or hidden.
          If recList.Length = 0 Then
              ' Localized String: For example, "Please make a selection from the list before clicking one of the action buttons." 
              Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
          End If
        
          Dim recCtl As ProductsTableControlRow
          For Each recCtl In recList
              If deferDeletion Then
                  If Not recCtl.IsNewRecord Then
                
                      Me.AddToDeletedRecordIds(recCtl)
                
                  End If
                  ' Deferred: the row is hidden and unchecked, and the database change waits for
                  ' SaveData. New rows are only hidden.
                  recCtl.Visible = False
            
                  recCtl.ProductsRecordRowSelection.Checked = False
            
              Else
            
                  recCtl.Delete()
          
                  ' Setting the DataChanged to True results in the page being refreshed with
                  ' the most recent data from the database.  This happens in PreRender event
                  ' based on the current sort, search and filter criteria.
                  Me.DataChanged = True
                  ' Immediate: each row is deleted now, and the grid reloads in PreRender.
                  Me.ResetData = True
            
              End If
          Next
        
      End Sub
  
      
      Public Function GetRecordControls() As ProductsTableControlRow()
      
          Dim recList As ArrayList = New ArrayList()
          Dim rep As Repeater = DirectCast(Me.FindControl("ProductsTableControlRepeater"), Repeater)
          If rep Is Nothing Then
              ' Returns Nothing, not an empty array, when the repeater is absent.
              Return Nothing
          End If
          For Each repItem As RepeaterItem In rep.Items
              Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
              recList.Add(recControl)
          Next
          
          Return DirectCast(recList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
      
      End Function

      ' Returns the page object of the current table control.
      Public Shadows ReadOnly Property Page() As BaseApplicationPage
          Get
              ' Typed view of the base Page, for members such as ErrorOnPage and GetResourceValue.
              Return DirectCast(MyBase.Page, BaseApplicationPage)
          End Get
      End Property
        
End Class

  
End Namespace
