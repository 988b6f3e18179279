#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Data
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Imports ValraNix.Business
Imports ValraNix.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI

#End Region

Namespace Controls.EmailProductsTable

#Region "Section 1: Do not modify this section."

Public Class BaseProductsTableControl
        Inherits BaseApplicationTableControl
				
				
#End Region
		
#Region "Utility functions"

		Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init

			If InSession(Me,"Order_By") Then
				' A stored sort order is restored from its XML form. Otherwise the default order
				' is used.
				Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
			Else
				Me.CurrentSortOrder = New OrderBy(true, true)
						
End If
' Page size defaults to 500 and page index to 0. CInt throws if the stored text is not numeric.
Me.PageSize = CInt(Me.GetFromSession(Me,"Page_Size", "500"))

Me.PageIndex = CInt(Me.GetFromSession(Me,"Page_Index", "0"))

' The values above must be read before this call, because it removes the same session keys. They
' survive only one Init, and later requests keep their state through view state.
ClearControlsFromSession()
		End Sub
		
		Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
			' Control state so save the state to the session
			SaveControlsToSession_Ajax()
		End Sub
		
		Public Overridable Sub LoadData()
			' Read data from database. Returns an array of records that can be assigned
			' to the DataSource table control property.
			Try
				
				Dim whereClause As WhereClause = CreateWhereClause()
				
				' A where clause that asks not to run skips both the count and the query.
				' AddNewRecords still runs, so blank insert rows still appear.
				If whereClause IsNot Nothing AndAlso Not whereClause.RunQuery Then
					' Initialize an empty array of records
					Dim alist As New ArrayList(0)
					Me.DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
					
						Me.AddNewRecords()
				
				
		
					' There are no records; don't bother running the query.
					Return
				End If
				
				Dim orderBy As OrderBy = CreateOrderBy()

			
                
                
                ' PageSize must be final before TotalRecords is set below, because the setter
                ' divides by it.
                GetPageSize()
                
                
                ' Get the total number of records to be displayed.
				Me.TotalRecords = BaseProductsTable.GetRecordCount(whereClause)

				' Some error checking to make sure that data is consistent.
				If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
					Me.PageIndex = 0
				ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
					Me.PageIndex = Me.TotalPages - 1
				End If
			
                ' If there are no records, create an empty list.
				If Me.TotalRecords <= 0 Then
					' Initialize an empty array of records
					Dim alist As New ArrayList(0)
					Me.DataSource = DirectCast(alist.ToArray(GetType(ProductsRecord)), ProductsRecord())
					
				Else
					
					' Check to see if we have to add new blank records for the inserts.
					If Me.AddNewRecord > 0 Then
						' While rows are being added, the list is rebuilt from the existing rows
						' on the page instead of re-querying. That keeps the user's unsaved edits.
						' UIData is filled in the same order, so DataBind pairs each record with
						' its own previous UI values.
						Dim postdata As New ArrayList
					 
						For Each recControl As ProductsTableControlRow In Me.GetRecordControls()
							If Not recControl.IsNewRecord Then
								recControl.DataSource = recControl.GetRecord()
								recControl.GetUIData()
								postdata.Add(recControl.DataSource)
								UIData.Add(recControl.PreservedUIData())
							End If
						Next
					   
						Me.DataSource = DirectCast(postdata.ToArray(GetType(ProductsRecord)), ProductsRecord())
				
					Else	
					
						Me.DataSource = BaseProductsTable.GetRecords(whereClause, orderBy, Me.PageIndex, Me.PageSize)
					
					End If
				End If
				
				' Add new records if needed
                Me.AddNewRecords()
				
			Catch ex As Exception
                ' Report the error message to the end user
				Dim msg As String = ex.Message
				If (ex.InnerException IsNot Nothing) Then
					msg = msg + " InnerException: " + ex.InnerException.Message
				End If
				' The new exception combines both messages and carries ex.InnerException as its
				' inner exception.
				Throw New Exception(msg, ex.InnerException)
			End Try
		End Sub
		
		Public Overrides Sub DataBind()
			' The DataBind method binds the user interface controls to the values from the
			' database record for each row in the table.  To do this, it calls the 
			' DataBind for each of the rows.

			' Make sure that the DataSource is initialized.
			If Me.DataSource Is Nothing Then
				Return
			End If
			
            ' Setup the pagination controls.
            BindPaginationControls()
            
            ' Foreign key values for the whole page are fetched before the rows bind, so each row
            ' can look them up instead of querying one by one.
            PreFetchForeignKeyValues()
            
			' Call the Repeater's DataBind method to call DataBind for the for each row
			Dim rep As Repeater = DirectCast(Me.FindControl("ProductsTableControlRepeater"), Repeater)
			If rep Is Nothing Then
				Return
			End If
			
			rep.DataSource = Me.DataSource
			rep.DataBind()

            Dim index As Integer = 0
            For Each repItem As RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
				Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
				recControl.DataSource = Me.DataSource(index)
				' UIData can be shorter than DataSource, so only rows with saved UI values get
				' PreviousUIData.
				If Me.UIData.Count > index 
					recControl.PreviousUIData = Me.UIData(index)
				End If
				recControl.DataBind()
				' Rows pending deletion are still bound but hidden until SaveData deletes them.
				recControl.Visible = Not Me.InDeletedRecordIds(recControl)
				index += 1
			Next

            ' setup the set filter and sort fields If
            'START: SetLabelControls 
		
			Me.SetCategoryIDLabel1()
					Me.SetDiscontinuedLabel()
					Me.SetProductNameLabel()
					Me.SetQuantityPerUnitLabel()
					Me.SetReorderLevelLabel()
					Me.SetSupplierIDLabel1()
					Me.SetUnitPriceLabel()
					Me.SetUnitsInStockLabel()
					Me.SetUnitsOnOrderLabel()
					Me.SetFormulaControls()
End Sub
		Overridable Sub SetFormulaControls()
		End Sub
        'START: PreFetchForeignKeyValues 
		
		Public Sub PreFetchForeignKeyValues()
			If IsNothing(Me.DataSource) Then
				Return
			End If
			'START Fetch Data for ForeignKey fields
			
			Me.Page.PregetDfkaRecords(BaseProductsTable.CategoryId, Me.DataSource)
			Me.Page.PregetDfkaRecords(BaseProductsTable.SupplierId, Me.DataSource)
		
			End Sub
   
			Overridable Sub RegisterPostback() 
			 End Sub
		
		Overridable Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate as BaseRecord=Nothing, Optional format as string = Nothing) As String
		    Dim evaluator = New FormulaEvaluator
		    evaluator.DataSource = dataSourceForEvaluate
		    evaluator.CallingControl = Me
		    Dim result As Object = evaluator.Evaluate(formula) 
		    ' A formula that yields Nothing returns an empty string instead of Nothing.
		    If result is Nothing Then 
		        Return ""
		    ElseIf format Is Nothing Then 
		        Return result.toString()
		    Else
		        Return BaseFormulaUtils.Format(result, format)
		    End If
		End Function
		   
		Public Overridable Sub ResetControl()
		   Me.CurrentSortOrder.Reset()
			If InSession(Me,"Order_By") Then
				Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
			Else
				Me.CurrentSortOrder = New OrderBy(true, true)
			End If
        Me.PageIndex = 0

        End Sub
		
		Protected Overridable Sub BindPaginationControls()
			' Setup the pagination controls.

			
		End Sub
		
		Public Overridable Sub SaveData()
			' Save the data from the user interface to the database using the control rows.
			For Each recControl As ProductsTableControlRow In Me.GetRecordControls()
				' Deferred deletes are carried out first, and only visible rows are saved. Rows
				' hidden without an id are dropped.
				If Me.InDeletedRecordIds(recControl) Then
					' Delete any pending deletes.
					recControl.Delete()
				ElseIf recControl.Visible Then
					recControl.SaveData()
				End If
  			Next
			' These flags make PreRender reload and rebind the table from the database.
			Me.DataChanged = True
			Me.ResetData = True
			
				' Saved rows are no longer new, and pending deletes are done. Clearing both keeps
				' the next save from inserting or deleting them again.
				For Each recControl As ProductsTableControlRow In Me.GetRecordControls()
					recControl.IsNewRecord = False
				Next
				Me.DeletedRecordIds = Nothing
			
			
		End Sub
				
		Public Overridable Function CreateOrderBy() as OrderBy
			' Create an OrderBy object that has the default sort order of the grid.  This includes the sort order
			' specified by the user (by clicking on the column heading) or the default one (specified at design time).
			' It is used when reading the data for display in LoadData function.

			Return CurrentSortOrder
		End Function
		
		Public Overridable Function CreateWhereClause() As WhereClause
		  	' This CreateWhereClause is used for loading the data.
			ValraNix.Business.ProductsTable.Instance.InnerFilter = Nothing
			Dim wc As WhereClause = new WhereClause()
      
	    
			
            
			Dim searchWhereClause As WhereClause = Me.CreateQueryClause()
			' The base CreateQueryClause returns Nothing, which leaves an empty clause that
			' matches all rows.
			If Not Microsoft.VisualBasic.IsNothing(searchWhereClause) Then
		wc.iAND(searchWhereClause)
			
				
			End If
			
			Return wc
		End Function
		
		Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
			' This CreateWhereClause is used for loading the list of suggestions for Auto Type-Ahead feature.
			ValraNix.Business.ProductsTable.Instance.InnerFilter = Nothing
			Dim wc As WhereClause = new WhereClause()
			' This value is set in Control_Load by SaveControlsToSession_Ajax.
			Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
		
    
            
			Dim searchWhereClause As WhereClause = Me.CreateQueryClause()
			If Not IsNothing(searchWhereClause) Then
			    wc.iAND(searchWhereClause)
			End If
			
			Return wc
		End Function

		Protected Overridable Function CreateQueryClause() As WhereClause
			Return Nothing
		End Function
		
		Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As System.Collections.ArrayList) As Boolean
			' This is the position of the prefix, compared case-insensitively in the current
			' culture, or -1 when it is absent.
			Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
			Dim formattedResultItem As String = ""
			Dim preferFirstLetterOnWord As Boolean = False
			Dim resultAdded As Boolean = False
			
		    If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then
		        ' The separators string is joined into the pattern as regex syntax, and prefixText
		        ' is escaped so it matches literally. A match moves index to where the
		        ' separator begins.
		        Dim wordStartRegex As Regex = New Regex((AutoTypeAheadWordSeparators & Regex.Escape(prefixText)), RegexOptions.IgnoreCase)
		        If (wordStartRegex.IsMatch(resultItem)) Then
		            index = wordStartRegex.Match(resultItem).Index
		            preferFirstLetterOnWord = True
		        End If
		        If Not resultItem.Chars(index).ToString() = " " Then 
		            Dim wordPrefixRegex As Regex = New Regex(("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText)), RegexOptions.IgnoreCase)
		            If (wordPrefixRegex.IsMatch(resultItem)) Then
		                index = wordPrefixRegex.Match(resultItem).Index
		                preferFirstLetterOnWord = True
		            End If
		        End If 
		    End If
		    
			' Items are kept when the prefix is at the start, when it starts a word, or in
			' anywhere mode. Otherwise nothing is added and False is returned.
			If index = 0 Or preferFirstLetterOnWord Or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

				If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
	
					' Shows the text from the beginning of matched string.
					Dim anywhereWordRegex As Regex = New Regex(("\S*" & Regex.Escape(prefixText)), RegexOptions.IgnoreCase)
					If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
						If (anywhereWordRegex.IsMatch(resultItem)) Then
							index = anywhereWordRegex.Match(resultItem).Index
							preferFirstLetterOnWord = True
						End If
					End If

					' Output is cut to columnLength, counting the ellipses. With columnLength 20
					' and a 50-character item, index 0 gives 17 characters plus "...". Index 10
					' gives "..." plus 14 characters plus "...".
					If (Len(resultItem) - index) <= columnLength Then
						If index = 0 Then
							formattedResultItem = resultItem
						Else
							formattedResultItem = "..." & resultItem.Substring(index, (Len(resultItem) - index))
						End If
					Else
						If index = 0 Then
							formattedResultItem = resultItem.Substring(index, columnLength - 3) & "..."
						Else
							formattedResultItem = "..." & resultItem.Substring(index, columnLength - 6) & "..."
						End If
					End If
				
				ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
					' Shows the text from the matched string.
					Dim partialColumnLength As Integer = CInt(columnLength / 2)
					
					If Len(resultItem) <= columnLength Then
						formattedResultItem = resultItem
					Else
						If (index + Len(prefixText)) = columnLength Then
							formattedResultItem = resultItem.Substring(0, columnLength) & "..."
						Else
							If (Len(resultItem) - index) < partialColumnLength Then
								formattedResultItem = "..." & resultItem.Substring((Len(resultItem) - columnLength), columnLength)			
							Else
								If index <= partialColumnLength Then
									formattedResultItem = resultItem.Substring(0, columnLength) & "..."
								Else
									formattedResultItem = "..." & resultItem.Substring((index - partialColumnLength), columnLength) & "..."
								End If						
							End If
						End If
					End If
				ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
				
					' This moves index to the first whitespace after the match start, or to the
					' end of the item. The text shown therefore ends with the matched word.
					Dim whitespaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
					If (whitespaceRegex.IsMatch(resultItem, (index + 1))) Then
						index = whitespaceRegex.Match(resultItem, (index + 1)).Index
					Else
						index = resultItem.Length
					End If

					If index > Len(resultItem) Then index = Len(resultItem)
					If index <= columnLength Then
						If index = Len(resultItem) Then
							formattedResultItem = resultItem.Substring(0, index)
						Else
							formattedResultItem = resultItem.Substring(0, index) & "..."
						End If
					Else
						If index = Len(resultItem) Then
							' With columnLength 20 and the word ending at 40 of a 40-character
							' item, this shows "..." plus characters 23 to 39.
							formattedResultItem = "..." & resultItem.Substring(index - (columnLength - 3), columnLength - 3)
						Else
							formattedResultItem = "..." & resultItem.Substring(index - (columnLength - 6), columnLength - 6) & "..."
						End If
					End If
				End If
	
				Dim formattedIndex As Integer = formattedResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
	
				' Text after the first line break following the match is removed. A trailing "..."
				' is kept if there was one.
				Dim lineBreakRegex As Regex = New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
				Dim formattedIndexStart As Integer = -1
				If formattedIndex >= 0 AndAlso (lineBreakRegex.IsMatch(formattedResultItem, formattedIndex)) Then
					formattedIndexStart = lineBreakRegex.Match(formattedResultItem, formattedIndex).Index
				End If
				If formattedIndexStart > -1 Then
					If formattedResultItem.EndsWith("...") Then 	  
						formattedResultItem = formattedResultItem.Substring(0, formattedIndexStart) & "..."
					Else
						formattedResultItem = formattedResultItem.Substring(0, formattedIndexStart)
					End If
				End If

				' Text before the last line break preceding the match is removed, leaving only the
				' line that holds the match.
				Dim lineBreakBackRegex As Regex = New Regex("(\r\n|\n)", (RegexOptions.IgnoreCase Or RegexOptions.RightToLeft))
				Dim formattedIndexEnd As Integer = -1
				If formattedIndex >= 0 AndAlso (lineBreakBackRegex.IsMatch(formattedResultItem, formattedIndex)) Then
					formattedIndexEnd = lineBreakBackRegex.Match(formattedResultItem, formattedIndex).Index
				End If
				If formattedIndexEnd > -1 Then
					If formattedResultItem.StartsWith("...") Then 	  
						formattedResultItem = "..." & formattedResultItem.Substring(formattedIndexEnd + lineBreakBackRegex.Match(formattedResultItem, formattedIndex).Length)
					Else
						formattedResultItem = formattedResultItem.Substring(formattedIndexEnd + lineBreakBackRegex.Match(formattedResultItem, formattedIndex).Length)
					End If
				End If

				If Not formattedResultItem Is Nothing AndAlso Not resultList.Contains(ControlChars.Quote + formattedResultItem + ControlChars.Quote) Then
					' Items are added wrapped in double quotes. Only an added item makes the
					' function return True.
					resultList.Add(ControlChars.Quote + formattedResultItem + ControlChars.Quote)        
					resultAdded = True
				End If
			End If
			Return resultAdded
		End Function
		
		Protected Overridable Sub GetPageSize()
		End Sub
		
		Protected Overridable Sub AddNewRecords()

			Dim newRecordList As ArrayList = New ArrayList()
			Dim newUIDataList As New List(Of Hashtable)()

			' Loop though all the record controls and if the record control
			' does not have a unique record id set, then create a record
			' and add to the list.
			If Not Me.ResetData Then
				Dim myRepeater As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)
				If myRepeater Is Nothing Then
					Return
				End If
	
                For Each repItem As RepeaterItem In myRepeater.Items
                    Dim recControl As ProductsTableControlRow = DirectCast(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)

							' Only visible rows still marked new are rebuilt. Empty text boxes are
							' skipped, so those fields stay unset on the new record rather than
							' being parsed from "".
							If recControl.Visible AndAlso recControl.IsNewRecord() Then
	
								Dim rec As ProductsRecord = New ProductsRecord()

				If recControl.CategoryID.Text <> "" Then
					rec.Parse(recControl.CategoryID.Text, BaseProductsTable.CategoryID)
				End If
				If recControl.Discontinued.Text <> "" Then
					rec.Parse(recControl.Discontinued.Text, BaseProductsTable.Discontinued)
				End If
				If recControl.ProductName.Text <> "" Then
					rec.Parse(recControl.ProductName.Text, BaseProductsTable.ProductName)
				End If
				If recControl.QuantityPerUnit.Text <> "" Then
					rec.Parse(recControl.QuantityPerUnit.Text, BaseProductsTable.QuantityPerUnit)
				End If
				If recControl.ReorderLevel.Text <> "" Then
					rec.Parse(recControl.ReorderLevel.Text, BaseProductsTable.ReorderLevel)
				End If
				If recControl.SupplierID.Text <> "" Then
					rec.Parse(recControl.SupplierID.Text, BaseProductsTable.SupplierID)
				End If
				If recControl.UnitPrice.Text <> "" Then
					rec.Parse(recControl.UnitPrice.Text, BaseProductsTable.UnitPrice)
				End If
				If recControl.UnitsInStock.Text <> "" Then
					rec.Parse(recControl.UnitsInStock.Text, BaseProductsTable.UnitsInStock)
				End If
				If recControl.UnitsOnOrder.Text <> "" Then
					rec.Parse(recControl.UnitsOnOrder.Text, BaseProductsTable.UnitsOnOrder)
				End If
			
								newUIDataList.Add(recControl.PreservedUIData())
								newRecordList.Add(rec)
							End If
						Next
				End If
	
				' Add any new record to the list.
				Dim index As Integer = 0
				For index = 1 To Me.AddNewRecord
					' Blank records are inserted at position 0 so new rows appear on top. The same
					' position is used in newUIDataList, which keeps it aligned with DataSource.
					newRecordList.Insert(0, New ProductsRecord())
					newUIDataList.Insert(0, New Hashtable())
				Next
				' The counter is reset so the blank rows are added only once per request. Later
				' calls rebuild them from the row controls instead.
				Me.AddNewRecord = 0

				' Finally, add any new records to the DataSource.
				If newRecordList.Count > 0 Then
					' DataSource must already be set here. LoadData assigns it on every path
					' before calling this method.
					Dim finalList As ArrayList = New ArrayList(Me.DataSource)
					finalList.InsertRange(0, newRecordList)

					Me.DataSource = DirectCast(finalList.ToArray(GetType(ProductsRecord)), ProductsRecord())
				End If
				
				' Add the existing UI data to this hash table
				If newUIDataList.Count > 0 Then
					Me.UIData.InsertRange(0, newUIDataList)
				End If
				
		End Sub
        
		Public Sub AddToDeletedRecordIds(rec As ProductsTableControlRow)
			' New rows have no stored record, so there is nothing to delete. Hiding them is
			' enough.
			If rec.IsNewRecord Then
				Return
			End If

			If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
				Me.DeletedRecordIds &= ","
			End If

			' Ids are stored as "[id1],[id2]". The brackets let InDeletedRecordIds match whole
			' ids, so "[1]" is not found inside "[12]".
			Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
		End Sub

		Protected Overridable Function InDeletedRecordIds(rec As ProductsTableControlRow) As Boolean
				
			If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
				Return False
			End If
				
			Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
		End Function

		
		Private _DeletedRecordIds As String
		Public Property DeletedRecordIds() As String
			Get
				Return Me._DeletedRecordIds
			End Get
			Set(value As String)
				Me._DeletedRecordIds = value
			End Set
		End Property
		
		Public Overridable Sub SetCategoryIDLabel1()
			' You can write your own logic to bind the CategoryIDLabel1 web control of the 
			' EmailProductsTable_CategoryIDLabel1 RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetDiscontinuedLabel()
			' You can write your own logic to bind the DiscontinuedLabel web control of the 
			' EmailProductsTable_DiscontinuedLabel RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetProductNameLabel()
			' You can write your own logic to bind the ProductNameLabel web control of the 
			' EmailProductsTable_ProductNameLabel RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetQuantityPerUnitLabel()
			' You can write your own logic to bind the QuantityPerUnitLabel web control of the 
			' EmailProductsTable_QuantityPerUnitLabel RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetReorderLevelLabel()
			' You can write your own logic to bind the ReorderLevelLabel web control of the 
			' EmailProductsTable_ReorderLevelLabel RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetSupplierIDLabel1()
			' You can write your own logic to bind the SupplierIDLabel1 web control of the 
			' EmailProductsTable_SupplierIDLabel1 RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetUnitPriceLabel()
			' You can write your own logic to bind the UnitPriceLabel web control of the 
			' EmailProductsTable_UnitPriceLabel RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetUnitsInStockLabel()
			' You can write your own logic to bind the UnitsInStockLabel web control of the 
			' EmailProductsTable_UnitsInStockLabel RecordControl on the EmailProductsTable.aspx page.
		End Sub
		Public Overridable Sub SetUnitsOnOrderLabel()
			' You can write your own logic to bind the UnitsOnOrderLabel web control of the 
			' EmailProductsTable_UnitsOnOrderLabel RecordControl on the EmailProductsTable.aspx page.
		End Sub
	  
		Protected Overridable Sub Control_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
			' This event fires each time control is rendered.

			' This ensures that the page is being refreshed from the database.
			Try
				DbUtils.StartTransaction
				Me.RegisterPostback()
				If Not Me.Page.ErrorOnPage Then
					
					' A refresh always reloads the data. Otherwise the table reloads only after a
					' save, delete or reset. The transaction is always ended in Finally.
					If (Me.Page.IsPageRefresh) Then
						Me.LoadData()
						Me.DataBind()
					ElseIf (Me.DataChanged Or Me.ResetData) Then
						'	reload the data into the table control
						Me.LoadData()
						Me.DataBind()
					End If
				End If
			Catch ex As Exception
				' Errors are shown to the user as a script alert and are not rethrown, so the page
				' still renders.
				Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
			Finally
				DbUtils.EndTransaction
			End Try
		End Sub
		
		Protected Overrides Sub SaveControlsToSession()
			MyBase.SaveControlsToSession()
		
			If Me.CurrentSortOrder IsNot Nothing Then
					Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
				End If
				Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
			Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
			
		
			' This saves the pending delete ids under the same key that ClearControlsFromSession
			' removes.
			Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
		End Sub
		
		
		Protected Sub SaveControlsToSession_Ajax()
			' Save Control state to the session for the ajax enabled controls
			HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
		End Sub
		
		Protected Overrides Sub ClearControlsFromSession()
			MyBase.ClearControlsFromSession()
		
			Me.RemoveFromSession(Me, "Order_By")
			Me.RemoveFromSession(Me, "Page_Index")
			Me.RemoveFromSession(Me, "Page_Size")
			
		
			Me.RemoveFromSession(Me, "DeletedRecordIds")
		End Sub
		
		Protected Overrides Sub LoadViewState(savedState As Object)
			MyBase.LoadViewState(savedState)
		
			Dim orderByStr As String = CType(ViewState("ProductsTableControl_OrderBy"), String) 
			
			If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
				' The sort order has its own view state key, separate from the session key
				' "Order_By". An empty value falls back to the default order.
				Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
			Else
				Me.CurrentSortOrder = New OrderBy(true, true)
			End If
			
			' SaveViewState stores this as an Integer. CType turns it into a String and CInt turns
			' it back.
			Dim pageIndex As String = CType(ViewState("Page_Index"), String) 
			
			If pageIndex IsNot Nothing Then
				Me.PageIndex = CInt(pageIndex)
			End If
			
			Dim pageSize As String = CType(ViewState("Page_Size"), String) 
			
			If pageSize IsNot Nothing Then
				Me.PageSize = CInt(pageSize)
			End If
			
			Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
		End Sub
		
		Protected Overrides Function SaveViewState() As Object
			
			' The entries are written before MyBase.SaveViewState so they are part of the state it
			' returns.
			If Me.CurrentSortOrder IsNot Nothing Then
				ViewState("ProductsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
			End If
			
			ViewState("Page_Index") = Me.PageIndex
			
			ViewState("Page_Size") = Me.PageSize
			
		
			ViewState("DeletedRecordIds") = Me.DeletedRecordIds
			Return MyBase.SaveViewState()
		End Function

		
		Private _PageSize As Integer
        Private _PageIndex As Integer
        Private _TotalRecords As Integer
        Private _TotalPages As Integer
        Private _DisplayLastPage As Boolean
        
		Private _DataChanged As Boolean = False
        Private _ResetData As Boolean = False
 		Private _AddNewRecord As Integer = 0
		Private _UIData As New List(Of Hashtable)

		Public Function GetRecordControls() As ProductsTableControlRow()
			Dim recList As New ArrayList()
			Dim recCtl As ProductsTableControlRow
			Dim repeater As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)
			If repeater Is Nothing Then
				' Returns Nothing, not an empty array, when the repeater is not found.
				Return Nothing
			End If

			Dim repeaterItem As RepeaterItem
			For Each repeaterItem In  repeater.Items
				recCtl = CType(repeaterItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
				recList.Add(recCtl)
			Next

			Return CType(recList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
		End Function

#End Region

#Region "Properties"

		Public Property UIData As List(Of Hashtable)
			Get
				Return Me._UIData
			End Get
			Set(value As List(Of Hashtable))
				Me._UIData = value
			End Set
		End Property

		
				Public Property PageSize() As Integer
					Get
						Return Me._PageSize
					End Get
					Set
						Me._PageSize = value
					End Set
				End Property
		
				Public Property PageIndex() As Integer
					Get
						Return Me._PageIndex
					End Get
					Set
						Me._PageIndex = value
					End Set
				End Property
		
				Public Property TotalRecords() As Integer
					Get
						Return Me._TotalRecords
					End Get
					Set
						If Me.PageSize > 0 Then
							' The page count is derived here, so PageSize must be set before
							' TotalRecords. For example, 1201 records at page size 500 gives
							' Ceiling(2.402) = 3 pages. When PageSize is 0, TotalPages keeps its
							' previous value.
							Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
						End If
						Me._TotalRecords = value
					End Set
				End Property
		
				Public Property TotalPages() As Integer
					Get
						Return Me._TotalPages
					End Get
					Set
						Me._TotalPages = value
					End Set
				End Property
		
				Public Property DisplayLastPage() As Boolean
					Get
						Return Me._DisplayLastPage
					End Get
					Set
						Me._DisplayLastPage = value
					End Set
				End Property
			
		Public Property DataChanged() As Boolean
			Get
				Return Me._DataChanged
			End Get
			Set
				Me._DataChanged = value
			End Set
		End Property
   
		Public Property ResetData() As Boolean
			Get
				Return Me._ResetData
			End Get
			Set
				Me._ResetData = value
			End Set
		End Property
		
		Public Property AddNewRecord() As Integer
			Get
				Return Me._AddNewRecord
			End Get
			Set
				Me._AddNewRecord = value
			End Set
		End Property

		Private _CurrentSortOrder As OrderBy = Nothing
		Public Property CurrentSortOrder() As OrderBy
			Get
				Return Me._CurrentSortOrder
			End Get
			Set
				Me._CurrentSortOrder = value
			End Set
		End Property

		Private _DataSource() As ProductsRecord = Nothing
		Public Property DataSource() As ProductsRecord()
			Get
				Return Me._DataSource
			End Get
			Set
				Me._DataSource = value
			End Set
		End Property

		Public ReadOnly Property CategoryIDLabel1() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CategoryIDLabel1"), Literal)
			End Get
		End Property

		Public ReadOnly Property DiscontinuedLabel() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DiscontinuedLabel"), Literal)
			End Get
		End Property

		Public ReadOnly Property ProductNameLabel() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ProductNameLabel"), Literal)
			End Get
		End Property

		Public ReadOnly Property ProductsTitle() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ProductsTitle"), Literal)
			End Get
		End Property

		Public ReadOnly Property QuantityPerUnitLabel() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnitLabel"), Literal)
			End Get
		End Property

		Public ReadOnly Property ReorderLevelLabel() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevelLabel"), Literal)
			End Get
		End Property

		Public ReadOnly Property SupplierIDLabel1() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SupplierIDLabel1"), Literal)
			End Get
		End Property

		Public ReadOnly Property UnitPriceLabel() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UnitPriceLabel"), Literal)
			End Get
		End Property

		Public ReadOnly Property UnitsInStockLabel() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStockLabel"), Literal)
			End Get
		End Property

		Public ReadOnly Property UnitsOnOrderLabel() As Literal
			Get
				Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrderLabel"), Literal)
			End Get
		End Property
	
#End Region	

#Region "Events"
 
#End Region

#Region "Overridden Methods"
		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
		End Function
		Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
		    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
		    If (needToProcess) Then
            
                Dim recCtl As ProductsTableControlRow = Me.GetSelectedRecordControl()
                ' Placeholders in braces need a selected row, and without one an error is raised.
                ' The base GetSelectedRecordControl returns Nothing.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As ProductsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
            	    Return EvaluateExpressions(url, arg, rec, bEncrypt)
	        End If
	        Return url
        End Function
		
	    
		Public Overridable Function GetSelectedRecordControl() As ProductsTableControlRow
	
			Return Nothing
	
		End Function
	
		Public Overridable Function GetSelectedRecordControls() As ProductsTableControlRow()
	
            Return DirectCast(New ArrayList().ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
	
		End Function
	
		Public Overridable Sub DeleteSelectedRecords(deferDeletion As Boolean)
			Dim recList() As ProductsTableControlRow = Me.GetSelectedRecordControls()
			' The base GetSelectedRecordControls returns an empty array, so this throws unless a
			' subclass overrides it.
			If recList.Length = 0 Then
				' Localization.
				Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
			End If
			
			Dim recCtl As ProductsTableControlRow
			For Each recCtl In recList
				' Deferred deletion only hides the row and records its id. The database delete
				' happens in SaveData.
				if deferDeletion Then
					If Not recCtl.IsNewRecord Then
					
						Me.AddToDeletedRecordIds(recCtl)
					
					End If
					recCtl.Visible = False
				
				Else
				
					' Without deferral, the row is deleted at once and the flags force a reload in
					' PreRender.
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
		''' Shadows the base Page to give typed access to BaseApplicationPage members such as
		''' ErrorOnPage and PregetDfkaRecords.
		''' </summary>
		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get
				Return CType(MyBase.Page, BaseApplicationPage)
			End Get
		End Property
		
#End Region

        End Class

		
'	Section 2: You may safely modify the code in the BaseProductsTableControl
'	class, adding additional functionality.
Partial Public Class ProductsTableControl
	Inherits BaseProductsTableControl
		
	
#Region "Base Class Event Handlers"

	' Base class does not have an event handler for Control_Init. You can write your own handler in the subclass.

	' Base class does not have an event handler for Control_Load. You can write your own handler in the subclass.


#End Region
	
#Region "Public Properties"
	
	
	#End Region

    
#Region "Helper Properties"
   
#End Region	

End Class

End Namespace
