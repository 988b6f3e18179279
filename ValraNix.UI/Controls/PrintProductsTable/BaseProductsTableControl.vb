' Shows a paged, sortable table of product records and keeps its state across requests: sort
' order, page index, page size and pending deletions are read at Init from session, can be
' replaced from view state on postback, and are written back through SaveControlsToSession and
' SaveViewState. During PreRender, inside a database transaction, LoadData builds the record
' array, AddNewRecords puts unsaved rows in front of it, and DataBind pushes each record into a
' repeater row together with any preserved UI values at the same index. SaveData writes or deletes
' each row and sets flags so the next PreRender reloads from the database. FormatSuggestions trims
' a type-ahead suggestion around the text that matched.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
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

	
Namespace Controls.PrintProductsTable

#Region "Section 1: Do not modify this section."
	
Public Class BaseProductsTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl
        
#End Region

#Region "Section 2: You may safely modify the code in this section. It will not be regenerated."
        	
	''' <summary>
	''' Seeds the sort order, page size and page index from session. When a key is missing it uses a
	''' new OrderBy, a page size of 500 and page index 0. On a postback these values can still be
	''' replaced by LoadViewState, which runs after Init.
	''' </summary>
	Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
			
		    If InSession(Me, "Order_By") Then 
		        Me.CurrentSortOrder = OrderBy.FromXmlString(CType(GetFromSession(Me, "Order_By", Nothing),String))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
		    End If
			
			' The session holds these values as strings written by SaveControlsToSession, and CInt
			' parses them back; a value that is not numeric makes CInt throw.
			Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "500"))
			Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
			
			' Removes the session keys right after they are read, so session values seed the
			' control only once.
			ClearControlsFromSession()	
	End Sub

	''' <summary>
	''' Stores the page's app-relative path in session; the search overload of CreateWhereClause
	''' reads it back from the same key.
	''' </summary>
	Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        
		SaveControlsToSession_Ajax()
		
	End Sub

	''' <summary>
	''' Fills DataSource for the current page. The records come from the database, or from the row
	''' controls already on screen when blank rows are pending. Any exception is rethrown with the
	''' inner exception's message added to it.
	''' </summary>
	Public Overridable Sub LoadData() 
		
		Try
			
			
		Dim wc As WhereClause = CreateWhereClause()
		' A where clause that says not to run gives an empty record array. AddNewRecords still
		' runs, so blank rows the user asked for still appear.
		If wc IsNot Nothing AndAlso Not wc.RunQuery Then
            ' Initialize an empty array of records
            Dim alist As New ArrayList(0)

            ' Add the new records to the DataSource
            Me.DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())

            ' Add any records to be added and remove any records to be deleted.
            AddNewRecords()
            Exit Sub
        End If
        
        ' CreateOrderBy returns CurrentSortOrder unless a subclass overrides it.
        Dim sortOrder As OrderBy = CreateOrderBy()

        ' Get the pagesize from the pagesize control.
        GetPageSize()
       		
		' Get the total number of records to be displayed
		Me.TotalRecords = ProductsTable.GetRecordCount(wc)

		' Make sure PageIndex, which is 0 based, is within bounds.
		If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
			Me.PageIndex = 0
        ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
			Me.PageIndex = Me.TotalPages - 1
        End If


        ' Chooses between three sources: an empty array when nothing matches, the rows on screen
        ' when blank rows are being added, or a database page otherwise.
        If (Me.TotalRecords <= 0) Then
            ' Initialize an empty array of records
            Dim alist As New ArrayList(0)

            ' Add the new records to the DataSource
            Me.DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
        Elseif (Me.AddNewRecord > 0) Then
			
			' Get the records from the database
			Dim recList As New ArrayList
			' While blank rows are pending, existing rows are rebuilt from their controls and not
			' requeried, so unsaved edits survive. Their preserved UI values go into UIData in the
			' same order as recList, which keeps the indexes used by DataBind aligned.
			For Each recControl As ProductsTableControlRow In Me.GetRecordControls()
                
                ' New rows are skipped here because AddNewRecords collects them from their
                ' controls and puts them at the front.
                If Not recControl.IsNewRecord Then
                    
                    recControl.DataSource = recControl.GetRecord()

                    recControl.GetUIData()
                    ' The record is collected after GetUIData has run on its row, which keeps the
                    ' row order shown on screen.
                    recList.Add(recControl.DataSource)
                    Me.UIData.Add(recControl.PreservedUIData())
                End If
			Next
	
			' Add the new records to the DataSource
			Me.DataSource = DirectCast(recList.ToArray(GetType(ProductsRecord)), ProductsRecord())
		
        Else
		    ' Get the records from the database
		    Me.DataSource = ProductsTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
		    
        End If
        
		 ' Add any records to be added and remove any records to be deleted.
		AddNewRecords()

		Catch ex As Exception
            ' Joins the two messages, for example "Timeout InnerException: connection closed", and
            ' throws a new exception that carries the inner exception.
            Dim msg As String = ex.Message

            If ex.InnerException IsNot Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If

            Throw New Exception(msg , ex.InnerException)
		
    	End Try
	End Sub

	''' <summary>
	''' Each repeater item is paired with the record and the UIData entry at the same index, so
	''' DataSource and UIData must stay in step.
	''' </summary>
	Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from the database record.
        ' It first calls the DataBind method of the base class, which performs the following:
        ' 	(1) It fires the BeforeDataBind event.
        '	(2) It sets the Visible property based on value of returned by  the 
        '       UserControlBase.GetUserControlVisibility method. You can modify Visible property, 
        '       from within your event hander for the BeforeDataBind event, if you need to use 
        '       conditional logic to determine the visibility of this control.
        ' It the DataBind method of the base class performs (1) and (2), it then
        '	invokes the PerformDataBinding method.

        MyBase.DataBind()

		' Make sure that the DataSource is initialized.
		If Me.DataSource Is Nothing Then
			' Nothing has been loaded, so pagination, rows and labels are all left unbound.
			Exit Sub
		End If

		' Setup the pagination controls.
		BindPaginationControls()

        ' Call the PreFetchForeignKeyValues method of all the data source records. 
        PreFetchForeignKeyValues()
        
		' Bind the repeater with the list of records to expand the UI.
		Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        ' Without the repeater no rows, labels or formula controls are bound.
        if (rep Is Nothing) then
            return
        End If
		' The repeater is bound to the same array, so its item count equals DataSource.Length and
		' DataSource(index) below stays in range.
		rep.DataSource = Me.DataSource
		rep.DataBind()

		Dim index As Integer = 0
        For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
            recControl.DataSource = Me.DataSource(index)
            ' UIData can be shorter than DataSource, for example after a plain database load that
            ' adds no UI data, so the lookup is guarded.
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
            recControl.DataBind()
            ' Rows whose ids are pending deletion stay in the repeater but are hidden until
            ' SaveData deletes them.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next
	
		' Load data for each record and table UI control.
		' Ordering is important because child controls get 
		' their parent ids from their parent UI controls.
				
        SetCategoryIDLabel1()
		' The label setters and SetFormulaControls are empty hooks here. They run after every row
		' is bound so that overrides can read the row data.
		SetDiscontinuedLabel()
		SetProductNameLabel()
		SetQuantityPerUnitLabel()
		SetReorderLevelLabel()
		SetSupplierIDLabel1()
		SetUnitPriceLabel()
		SetUnitsInStockLabel()
		SetUnitsOnOrderLabel()
        
        SetFormulaControls()
     End Sub

     ''' <summary>
     ''' An empty hook that subclasses can use to fill formula-driven controls. DataBind calls it
     ''' last.
     ''' </summary>
     Public Overridable Sub SetFormulaControls()
            
     End Sub
     
        
    ''' <summary>
    ''' Before the rows bind, hands the CategoryID and SupplierID columns and the whole record array
    ''' to Page.PregetDfkaRecords. Does nothing when no data is loaded.
    ''' </summary>
    Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If           

	    Page.PregetDfkaRecords(ProductsTable.CategoryID, Me.DataSource)
	    Page.PregetDfkaRecords(ProductsTable.SupplierID, Me.DataSource)
    End Sub

	
	''' <summary>
	''' Empty hook; PreRender calls it first, before any reload.
	''' </summary>
	Public Overridable Sub RegisterPostback()
	
	End Sub
		
	
    ''' <summary>
    ''' Evaluates a formula against an optional record, with this control as the caller. A Nothing
    ''' result becomes an empty string. When a format is given the value goes through
    ''' BaseFormulaUtils.Format; otherwise ToString is used.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula as String, Optional dataSourceForEvaluate as BaseClasses.Data.BaseRecord= nothing, Optional format as String = Nothing) as String

        Dim obj As Object = New FormulaEvaluator() With { 
                                                       .DataSource = dataSourceForEvaluate, 
                                                       .CallingControl = Me 
                                                       }.Evaluate(formula)

        If (obj Is Nothing)
            return ""
        End If

        If (format IsNot Nothing)
            Return BaseFormulaUtils.Format(obj, format)
        End If

        Return obj.ToString()
    End Function

    

    ''' <summary>
    ''' Resets the current sort order, then replaces it with the one saved in session or with a new
    ''' default OrderBy, and goes back to the first page.
    ''' </summary>
    Public Overridable Sub ResetControl()
        Me.CurrentSortOrder.Reset()
              
		If (InSession(Me, "Order_By")) Then 
		        Me.CurrentSortOrder = OrderBy.FromXmlString(CType(GetFromSession(Me, "Order_By", Nothing),String))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
		End If
		
		Me.PageIndex = 0
        
    End Sub

    
	Protected Overridable Sub BindPaginationControls()
		
	End Sub

	
	''' <summary>
	''' Deletes rows whose ids are pending deletion and saves every other visible row. Hidden rows
	''' that are not in the delete list are neither saved nor deleted.
	''' </summary>
	Public Overridable Sub SaveData()
		
        ' Loop through all the records and update the database.
		For Each recCtl As ProductsTableControlRow In Me.GetRecordControls()
            
            If InDeletedRecordIds(recCtl) Then
                ' Delete any pending deletes.
                recCtl.Delete()
            
            ElseIf recCtl.Visible
                
                recCtl.SaveData()
     
        
			End If
		Next

        ' Set DataChanged to True so that the data will be re-loaded from the database when DataBind is called
        Me.DataChanged = True
        ' DataChanged makes PreRender reload. ResetData makes AddNewRecords skip collecting new
        ' rows from the controls, because those rows are now saved.
        Me.ResetData = True
        
		For Each recCtl As ProductsTableControlRow In Me.GetRecordControls()
            ' The saved rows are no longer new, so later passes treat them as existing records.
            recCtl.IsNewRecord = false
		Next
        
        ' All pending deletes have been carried out, so the list is cleared and InDeletedRecordIds
        ' returns False until new ids are added.
        Me.DeletedRecordIds = Nothing
        
    End Sub

	Public Overridable Function CreateOrderBy() As OrderBy
		Return Me.CurrentSortOrder
	End Function

	''' <summary>
	''' Returns an unrestricted clause and clears the table's InnerFilter, so every product record
	''' matches.
	''' </summary>
	Public Overridable Function CreateWhereClause() As WhereClause
        ProductsTable.Instance.InnerFilter = Nothing
		Dim wc As WhereClause = New WhereClause()
		Return wc
	End Function
	
	''' <summary>
	''' Returns an unrestricted clause just like the parameterless overload, after clearing
	''' InnerFilter and reading the stored page path.
	''' </summary>
	Public Overridable Function CreateWhereClause(searchText as String, fromSearchControl as String, AutoTypeAheadSearch as String, AutoTypeAheadWordSeparators as String) as WhereClause
		ProductsTable.Instance.InnerFilter = Nothing
		Dim wc As WhereClause = new WhereClause()
		
		Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")
		
			
		Return wc
	End Function
	
	
	''' <summary>
	''' Builds one display string from resultItem that shows where prefixText was found, limited to
	''' about columnLength characters with "..." marking cut text. The string is added to resultList
	''' in quotes. Returns True only when a new entry was added.
	''' </summary>
	Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
			
		' Compares in upper case under the current culture, which gives the first index of the
		' prefix or -1 when the prefix is absent.
		Dim matchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
		
        Dim item As String = ""	
		Dim setDisplayWords As Boolean = False
		Dim found As Boolean = False
		
		
        ' In words-starting mode, a match that is not at position 0 is searched again as the
        ' prefix preceded by a separator, so the match falls on a word start.
        If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And matchIndex <> 0) Then
            ' AutoTypeAheadWordSeparators is joined into the pattern as it is, so characters such as
            ' "." or "(" in it act as regex syntax; prefixText is matched as literal text.
            Dim expression1 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex((AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If ( expression1.IsMatch(resultItem)) Then
                matchIndex = expression1.Match(resultItem).Index
                setDisplayWords = True
            End If
        
            ' When the match does not begin on a space, the \S* prefix widens the match back to
            ' the start of the word that holds the separator.
            If (resultItem.Chars(matchIndex).ToString() <> " ") Then
                Dim expression2 As System.Text.RegularExpressions.Regex = new System.Text.RegularExpressions.Regex(("\S*" _ 
                            + (AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText))), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (expression2.IsMatch(resultItem)) Then
                    matchIndex = expression2.Match(resultItem).Index
                    setDisplayWords = True
                End If  
            End If  
        End If
		' A suggestion is built only for a match at the very start, a word-start match found
		' above, or anywhere-in-string mode.
		If (matchIndex = 0 OR setDisplayWords OR BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            ' Start-of-match display keeps the text from the match onward. For example, with a
            ' 30-character item and columnLength 20, matchIndex 12 gives "..." plus the last 18
            ' characters, and matchIndex 0 gives the first 17 characters plus "...".
            If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                Dim pattern1 As System.Text.RegularExpressions.Regex = 
                            New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' In anywhere mode the match index moves back to the start of the word that
                ' contains the prefix.
                If(BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso pattern1.IsMatch(resultItem)) then
                    matchIndex = pattern1.Match(resultItem).Index
                    setDisplayWords = True                    
                End If
                
                If (Len(resultItem) - matchIndex) <= columnLength Then
                    If matchIndex = 0 Then
                        item = resultItem
                    Else
                        item = "..." + resultItem.Substring(matchIndex, ( _
                                        Len(resultItem) - matchIndex))
                    End If
                Else
                    If (matchIndex = 0) Then
                        item = resultItem.Substring(matchIndex, (columnLength - 3)) _ 
                                    & "..."
                    Else
                        item = "..." + resultItem.Substring(matchIndex _ 
                                        , (columnLength - 6)) + "..."
                    End If
                End If
            ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                ' Middle display centres the match in a window of columnLength characters; CInt
                ' rounds half of columnLength, so 20 gives 10. A 50-character item with a match at
                ' 25 gives "..." plus characters 15 to 34 plus "...".
                Dim centerColumn As Integer = CInt((columnLength / 2))
                If Len(resultItem) <= columnLength Then
                    item = resultItem
                Else
                    ' The remaining branches cover a match that ends exactly at the window edge, a
                    ' match near the end (show the last columnLength characters) and a match near
                    ' the start (show the first columnLength characters).
                    If matchIndex + Len(prefixText) = columnLength Then
                        item = resultItem.Substring(0, columnLength) + "..."
                    Elseif ((Len(resultItem) - matchIndex) < centerColumn) Then
                        item = "..." + resultItem.Substring(Len(resultItem) - columnLength, _
                                columnLength)
                    Elseif (matchIndex <= centerColumn) Then
                        item = resultItem.Substring(0, columnLength) + "..."
                    Else
                        item = "..." + resultItem.Substring(matchIndex - centerColumn, _
                                columnLength) + "..."
                    End If
                End If
            ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                ' End-of-match display extends the match to the next whitespace after it, or to
                ' the end of the text. For "alpha beta gamma" with the match at 6, the whitespace
                ' at 10 gives "alpha beta..." when columnLength is at least 10.
                Dim pattern2 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If pattern2.IsMatch(resultItem, matchIndex + 1) Then
                    matchIndex = pattern2.Match(resultItem, matchIndex + 1).Index
                Else
                    matchIndex = resultItem.Length
                End If
                If matchIndex > Len(resultItem) Then
                    matchIndex = Len(resultItem)
                End If
                
                ' A cut point within columnLength keeps the text up to it. Past that point, only
                ' the last columnLength-3 characters (or columnLength-6 when text follows) before
                ' it are kept.
                If matchIndex <= columnLength Then
                    If matchIndex = Len(resultItem) Then
                        item = resultItem.Substring(0, matchIndex)
                    Else
                        item = resultItem.Substring(0, matchIndex) + "..."
                    End If
                Else
                    If matchIndex = Len(resultItem) Then
                        item = "..." + resultItem.Substring(matchIndex - (columnLength - 3), _
                                columnLength - 3)
                    Else
                        item = "..." + resultItem.Substring(matchIndex - (columnLength - 6), _
                                columnLength - 6) + "..."
                    End If
                End If
            End If
                                
            ' Finds the prefix inside the shortened item. A line break after it cuts the item
            ' there, and a trailing "..." is kept when the item had one.
            Dim findTextIndex As Integer = item.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            Dim findNewlineStartingFromText As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" _
			                & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim newlineStartsAt As Integer = -1
            If findTextIndex >= 0 AndAlso findNewlineStartingFromText.IsMatch(item, findTextIndex) Then
				newlineStartsAt = findNewlineStartingFromText.Match(item, findTextIndex).Index
            End If
            If newlineStartsAt > -1 Then
                If item.EndsWith("...") Then
                    item = item.Substring(0, newlineStartsAt) + "..."
                Else
                    item = item.Substring(0, newlineStartsAt)
                End If
            End If
            
            ' In case a newline occurs before FOUND word we need to remove that part of string.
            Dim findNewlineEndingAtRegEx As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(
                                            ("(" _
                                                + (vbCrLf + ("|" _
                                                    + (vbLf + ")")))), (System.Text.RegularExpressions.RegexOptions.IgnoreCase _
                                                    Or System.Text.RegularExpressions.RegexOptions.RightToLeft))
            ' With RightToLeft, the search starting at findTextIndex finds the nearest line break
            ' before the prefix. The item then restarts after that break, skipping one or two
            ' characters for LF or CRLF.
            Dim newlineEndsAt As Integer =-1
            If findTextIndex >= 0 AndAlso findNewlineEndingAtRegEx.IsMatch(item, findTextIndex) Then
                newlineEndsAt = findNewlineEndingAtRegEx.Match(item, findTextIndex).Index
            End If
            If (newlineEndsAt > -1) Then
                If item.StartsWith("...") Then
                    item = "..." + item.Substring(newlineEndsAt + findNewlineEndingAtRegEx.Match(item, findTextIndex).Length)
                Else
                    item = item.Substring(newlineEndsAt + findNewlineEndingAtRegEx.Match(item, findTextIndex).Length)
                End If
            End If

            ' Entries are stored in double quotes, and an entry already in the list is not added
            ' again; in that case the method returns False.
            If item IsNot Nothing AndAlso Not resultList.Contains("""" & item & """") Then
                resultList.Add("""" & item & """")
                found = true
            End If                                  
                        
        End If
		Return found

	End Function
		
	' Get the pagesize from the pagesize control.
	Protected Overridable Sub GetPageSize()
		
    End Sub
	
	' Add any records to be added and remove any records to be deleted.
 	Protected Overridable Sub AddNewRecords()
        ' Puts rows that are not yet saved at the front of DataSource and their UI data at the
        ' front of UIData, keeping both lists index-aligned.
        Dim newRecordList As New ArrayList()
        Dim newUIDataList As New List(Of Hashtable)()

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            ' Collecting is skipped when ResetData is set, because after SaveData or an immediate
            ' delete the rows on screen no longer stand for unsaved records.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            if (rep Is Nothing) then
                Return
            end if
            
            Dim repItem As System.Web.UI.WebControls.RepeaterItem
            For Each repItem In rep.Items

                Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
    
                ' Skip the controls with deleted record ids.
                If recControl.Visible AndAlso recControl.IsNewRecord() Then
                    ' Builds a record from the new row's input. Each non-blank text is parsed into
                    ' its column and blank fields are left unset.
                    Dim rec As ProductsRecord = New ProductsRecord()
    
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
                    If recControl.SupplierID.Text <> "" Then
                        rec.Parse(recControl.SupplierID.Text, ProductsTable.SupplierID)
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
    
                    ' The UI data and the record are added together, so both lists keep the same
                    ' order.
                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If
        		 
		' Add any new record to the list.			
		Dim index As Integer = 0
		' Adds AddNewRecord blank records, each with an empty Hashtable, ahead of the collected
		' ones; for example, 2 gives two blank rows first. The loop does not run when the count is
		' 0 or less.
		For index = 1 To Me.AddNewRecord
			newRecordList.Insert(0, new ProductsRecord())
            newUIDataList.Insert(0, New Hashtable())
		Next
		' Resets the count so a later LoadData does not add the same blank rows again.
		Me.AddNewRecord = 0

		' Finally, add any new records to the DataSource.
		If newRecordList.Count > 0 Then
			' Unsaved rows are placed before the loaded ones, so 2 new and 3 existing records
			' become new, new, r1, r2, r3.
			Dim finalList As ArrayList = new ArrayList(Me.DataSource)
			finalList.InsertRange(0, newRecordList)
	
			Me.DataSource = DirectCast(finalList.ToArray(GetType(ProductsRecord)), ProductsRecord())
		End If

        ' Add the existing UI data to this hash table
        If newUIDataList.Count > 0 Then
            ' Matching front insertion into UIData keeps DataSource(i) paired with UIData(i) when
            ' DataBind runs.
            Me.UIData.InsertRange(0, newUIDataList)
        End If
        
	End Sub

    ''' <summary>
    ''' Adds the row's id to a comma-separated list of bracketed ids, such as "[7],[12]". New rows
    ''' are ignored because they have no stored record to delete.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As ProductsTableControlRow)
        If rec.IsNewRecord() Then
			Return
		End If

		If Not Me.DeletedRecordIds Is Nothing AndAlso _
			Me.DeletedRecordIds.Trim <> "" Then

			Me.DeletedRecordIds &= ","
		End If

		Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    ''' <summary>
    ''' Checks the list for the row's id. The brackets keep id 1 from matching inside "[12]".
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As ProductsTableControlRow) As Boolean
		If Me.DeletedRecordIds Is Nothing OrElse _
			Me.DeletedRecordIds.Trim = "" Then

			Return False
		End If

		Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
	End Function

    ''' <summary>
    ''' Pending deletions as a bracketed id list, saved in session and view state so they persist
    ''' until SaveData runs.
    ''' </summary>
    Private _DeletedRecordIds As String
    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set(ByVal value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property
	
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

	Public Overridable Sub SetSupplierIDLabel1()

    End Sub

	Public Overridable Sub SetUnitPriceLabel()

    End Sub

	Public Overridable Sub SetUnitsInStockLabel()

    End Sub

	Public Overridable Sub SetUnitsOnOrderLabel()

    End Sub
		
	''' <summary>
	''' Inside a database transaction, calls RegisterPostback and then, only when no error is on the
	''' page and the page was refreshed, DataChanged is set or ResetData is set, reloads and
	''' rebinds. Otherwise the rows keep the values restored by the postback.
	''' </summary>
	Protected Overridable Sub Control_PreRender(ByVal sender As Object,ByVal e As System.EventArgs) Handles MyBase.PreRender
		Try
            DbUtils.StartTransaction
		
			' Register Postback
			RegisterPostback()
		
			' Load the data if there is an error on the page.  The events can change the
			' page state after validation.
			If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse ' The page was refreshed
			Me.DataChanged OrElse  ' Some data in a table was changed due to an event
			Me.ResetData) Then    ' The developer wants to reset the data.
	
		        ' load the data again
				LoadData()

				' Perform databind
				DataBind()
			
			End If
		Catch ex As Exception
            ' Any failure is shown to the user as a script alert instead of being rethrown, and
            ' EndTransaction still runs in Finally.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)				
        Finally
             DbUtils.EndTransaction
		End Try
        
		
	End Sub
	
	
	''' <summary>
	''' Writes the sort order, paging and pending deletes to session. Control_Init reads these keys
	''' on the next request and then clears them.
	''' </summary>
	Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        							
        If (Not Me.CurrentSortOrder is Nothing) Then			
    		SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
		
		' Stored as strings because Control_Init parses them back with CInt.
		Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
		Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
		
		Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
				
	End Sub
			
	
	Protected Sub SaveControlsToSession_Ajax()
		
		HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
		
	End Sub
	
	''' <summary>
	''' Removes the same keys that SaveControlsToSession writes, so the session values are used
	''' once.
	''' </summary>
	Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
		
  		RemoveFromSession(Me, "Order_By")
		RemoveFromSession(Me, "Page_Index")
		RemoveFromSession(Me, "Page_Size")

        RemoveFromSession(Me, "DeletedRecordIds")
				
	End Sub

	''' <summary>
	''' Restores state on postback and replaces the values Control_Init took from session. The sort
	''' order uses its own key here, and a missing or blank value gives a new default OrderBy.
	''' </summary>
	Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("ProductsTableControl_OrderBy"), String)
        
		If (orderByStr IsNot Nothing) AndAlso (orderByStr.Trim <> "") Then
			Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
		Else
			Me.CurrentSortOrder = new OrderBy(True, True)
		End If
		
		Dim pageIndex As String = CType(ViewState("Page_Index"), String)
		If Not pageIndex Is Nothing Then
			' SaveViewState stores the index as an integer; CType turns it into text and CInt
			' parses it back.
			Me.PageIndex = CInt(pageIndex)
		End If
			
		Dim pageSize As String = CType(ViewState("Page_Size"), String)
		If Not pageSize Is Nothing Then
			Me.PageSize = CInt(pageSize)
		End If
		
		
		' A missing entry sets DeletedRecordIds to Nothing, which InDeletedRecordIds treats as an
		' empty list.
		Me.DeletedRecordIds  = CType(ViewState("DeletedRecordIds"), String)
					
	End Sub

	''' <summary>
	''' The values are written to ViewState before the base class saves it, so they are included in
	''' the saved state.
	''' </summary>
	Protected Overrides Function SaveViewState() As Object
			
	    If (Not Me.CurrentSortOrder Is Nothing) Then			
    		ViewState("ProductsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
	    End If
	    
		ViewState("Page_Index") = Me.PageIndex
		ViewState("Page_Size") = Me.PageSize
		
		ViewState("DeletedRecordIds") = Me.DeletedRecordIds
		
		Return MyBase.SaveViewState()
	End Function
	
#End Region

#Region "Declarations of UIData Properties."
    
    ''' <summary>
    ''' Preserved UI values for each row, index-aligned with DataSource. LoadData and AddNewRecords
    ''' fill it, and DataBind reads it.
    ''' </summary>
    Private _UIData As New List (Of Hashtable)() 
    
    Public Property UIData() As List (Of Hashtable)
        Get
            Return Me._UIData
        End Get
        Set(ByVal value As List (Of Hashtable))
            Me._UIData = value
        End Set
    End Property

#End Region
    
#Region "Properties"
	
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
			' Rounds the page count up, so 1001 records with 500 per page give 3 pages. When
			' PageSize is 0 or less, TotalPages keeps its previous value.
			If PageSize > 0 Then
				TotalPages = CInt(Math.Ceiling(value / PageSize))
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

	' Setting the DisplayLastPage to True displays the last page of the table control
	Private _DisplayLastPage As Boolean
	''' <summary>
	''' When set, LoadData moves PageIndex to the last page on every load.
	''' </summary>
	Public Property DisplayLastPage() As Boolean
		Get
			Return Me._DisplayLastPage
		End Get
		Set(ByVal value As Boolean)
			Me._DisplayLastPage = value
		End Set
	End Property

	Private _DataChanged As Boolean = False
    '''<Summary>
	''' Setting the DataChanged to True results in the page being refreshed with the most recent data from the database.  This happens in PreRender event
	''' based on the current sort, search and filter criteria.
	'''</Summary>
	Public Property DataChanged() As Boolean
		Get
			Return Me._DataChanged
		End Get
		Set(ByVal value As Boolean)
			Me._DataChanged = value
		End Set
	End Property

	Private _ResetData As Boolean = False
	''' <summary>
	''' Set after a save or an immediate delete. It makes PreRender reload and makes AddNewRecords
	''' skip collecting rows from the controls.
	''' </summary>
	Public Property ResetData() As Boolean
		Get
			Return Me._ResetData
		End Get
		Set(ByVal value As Boolean)
			Me._ResetData = value
		End Set
	End Property

	''' <summary>
	''' Number of blank rows to add on the next load. AddNewRecords sets it back to 0 after adding
	''' them.
	''' </summary>
	Private _AddNewRecord As Integer = 0
    '''<Summary>
	''' When adding new records to be persisted later in the DBase the recorc count is recorded.
	'''</Summary>
	Public Property AddNewRecord() As Integer
		Get
			Return Me._AddNewRecord
		End Get
		Set(ByVal value As Integer)
			Me._AddNewRecord = value
		End Set
	End Property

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
	''' The records bound to the rows. Its order matches the repeater items and UIData.
	''' </summary>
	Private _DataSource() As ProductsRecord = Nothing	
    '''<summary>
	''' Returns an array of ProductsRecords.
	''' </summary>
	Public Property DataSource() As ProductsRecord ()
		Get
			
			Return Me._DataSource
		End Get
		Set(ByVal value() As ProductsRecord)
			Me._DataSource = value
		End Set
	End Property
 	
	''' <summary>
	''' Each label property looks up its control by ID across the whole control tree on every
	''' access; the result is not cached.
	''' </summary>
	Public ReadOnly Property CategoryIDLabel1() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoryIDLabel1"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property DiscontinuedLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DiscontinuedLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property ProductNameLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductNameLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property ProductsTitle() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsTitle"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property QuantityPerUnitLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnitLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property ReorderLevelLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevelLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property SupplierIDLabel1() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SupplierIDLabel1"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property UnitPriceLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property UnitsInStockLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStockLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	Public ReadOnly Property UnitsOnOrderLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrderLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	
	''' <summary>
	''' Hands redirect URL expansion to the page, passing this control as the source.
	''' </summary>
	Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function
	
	
    ''' <summary>
    ''' Expands URL placeholders against the selected row's record when the URL has parameters for
    ''' this control. A URL containing "{" with no row selected throws a localized error. Without
    ''' parameters for this control the URL is returned unchanged.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, bEncrypt As Boolean) As String
		Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
		If (needToProcess) Then
            Dim recCtl As ProductsTableControlRow = Me.GetSelectedRecordControl()
			
			
			If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))	
			End If
			Dim rec As ProductsRecord = Nothing
			If (recCtl IsNot Nothing) Then
				
				rec = recCtl.GetRecord()
			End If
			Return EvaluateExpressions(url, arg, rec, bEncrypt)
		End If
		Return url
	End Function
		
	''' <summary>
	''' Always returns Nothing here, so EvaluateExpressions throws for a URL with "{" unless a
	''' subclass returns a row.
	''' </summary>
	Public Overridable Function GetSelectedRecordControl() As ProductsTableControlRow	
		Return Nothing
	
	End Function

	''' <summary>
	''' Returns an empty array here, so DeleteSelectedRecords throws its no-selection error unless a
	''' subclass adds rows.
	''' </summary>
	Public Overridable Function GetSelectedRecordControls() As ProductsTableControlRow() 
	
		Dim selectedList As New ArrayList()
		
        
		Return  DirectCast(selectedList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
	
	End Function

	''' <summary>
	''' With deferral, rows are only hidden and their ids queued until SaveData. Without deferral,
	''' each row is deleted at once and the flags are set to force a reload from the database.
	''' </summary>
	Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
		Dim recList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
		If recList.Length = 0 Then
			' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
		End If
		
		Dim recCtl As ProductsTableControlRow
		For Each recCtl In recList
            If deferDeletion Then
				If Not recCtl.IsNewRecord Then
					
                    Me.AddToDeletedRecordIds(recCtl)
					
				End If
				recCtl.Visible = False
				
			Else
				
                recCtl.Delete()
				
				
				' Setting the DataChanged to True results in the page being refreshed with the current data from the database
				Me.DataChanged = True
				Me.ResetData = True
			End If
		Next
	End Sub
	
	''' <summary>
	'''  Returns the rowcontrols of the datagrid.
	''' </summary>
    Public Function GetRecordControls() As ProductsTableControlRow() 
		' Collects the row controls in repeater order, which matches DataSource order after
		' DataBind. Returns Nothing when the repeater is not found.
		Dim recList As New ArrayList()
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        if (rep Is Nothing) then
            Return Nothing
        end if
        
        Dim repItem As System.Web.UI.WebControls.RepeaterItem
        For Each repItem In rep.Items

			Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
			recList.Add(recControl)
		Next
        
        Return DirectCast(recList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
   	End Function
	
    ''' <summary>
    ''' Hides the base Page property with a typed version, so page members such as PregetDfkaRecords
    ''' and GetResourceValue can be called without casting.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region

End Class
	

End Namespace
