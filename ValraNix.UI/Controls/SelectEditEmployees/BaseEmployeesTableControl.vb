#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.SelectEditEmployees

#Region "Section 1: Do not modify this section."

''' <summary>
''' Lists the employees whose ReportsTo equals the EmployeeID of the record shown by the page's
''' EmployeesRecordControl. Sort order, page index, page size and ids marked for deletion are kept
''' in view state and session between requests. Deletions are held until SaveData.
''' </summary>
Public Class BaseEmployeesTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Session values are read first and then cleared, so each value is used once. On a
        ''' postback, LoadViewState runs after Init and overwrites these values with the ones in
        ''' view state.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        
            ' Restore the sort order and paging from the session.
            
                If (Me.InSession(Me,"Order_By"))
                    Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(True, True)
                End If
          
                ' With nothing in session, the table shows 10 rows from page index 0.
                Me.PageSize = CInt(Me.GetFromSession(Me,"Page_Size", "10"))
              
                Me.PageIndex = CInt(Me.GetFromSession(Me,"Page_Index", "0"))
              
            ' Clearing here means a later request without a fresh save falls back to the defaults
            ' above.
            ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
           
          ' Enable AJAX support
          SaveControlsToSession_Ajax()
          
        ' Control Initializations.
        Me.EmployeesDeleteButton1.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
                    
        ' Setup the pagination events.
        
        AddHandler Me.EmployeesPagination1.FirstPage.Click, AddressOf EmployeesPagination1_FirstPage_Click
        AddHandler Me.EmployeesPagination1.LastPage.Click, AddressOf EmployeesPagination1_LastPage_Click
        AddHandler Me.EmployeesPagination1.NextPage.Click, AddressOf EmployeesPagination1_NextPage_Click
        AddHandler Me.EmployeesPagination1.PageSizeButton.Click, AddressOf EmployeesPagination1_PageSizeButton_Click
        AddHandler Me.EmployeesPagination1.PreviousPage.Click, AddressOf EmployeesPagination1_PreviousPage_Click
        ' Setup the sorting events.
        AddHandler Me.AddressLabel1.Click, AddressOf AddressLabel1_Click
        AddHandler Me.BirthDateLabel1.Click, AddressOf BirthDateLabel1_Click
        AddHandler Me.CityLabel1.Click, AddressOf CityLabel1_Click
        AddHandler Me.CountryLabel1.Click, AddressOf CountryLabel1_Click
        AddHandler Me.EmailAddressLabel2.Click, AddressOf EmailAddressLabel2_Click
        AddHandler Me.ExtensionLabel1.Click, AddressOf ExtensionLabel1_Click
        AddHandler Me.FirstNameLabel1.Click, AddressOf FirstNameLabel1_Click
        AddHandler Me.HireDateLabel1.Click, AddressOf HireDateLabel1_Click
        AddHandler Me.HomePhoneLabel1.Click, AddressOf HomePhoneLabel1_Click
        AddHandler Me.LastNameLabel3.Click, AddressOf LastNameLabel3_Click
        AddHandler Me.PostalCodeLabel1.Click, AddressOf PostalCodeLabel1_Click
        AddHandler Me.RegionLabel1.Click, AddressOf RegionLabel1_Click
        AddHandler Me.TitleLabel1.Click, AddressOf TitleLabel1_Click
        AddHandler Me.TitleOfCourtesyLabel1.Click, AddressOf TitleOfCourtesyLabel1_Click
        ' Setup the button events.
        AddHandler Me.EmployeesAddButton.Click, AddressOf EmployeesAddButton_Click
        AddHandler Me.EmployeesDeleteButton1.Click, AddressOf EmployeesDeleteButton1_Click
        AddHandler Me.EmployeesResetButton1.Click, AddressOf EmployeesResetButton1_Click
        
        End Sub

        ''' <summary>
        ''' Runs in PreRender only when a reload is needed. Rows added in place survive the reload
        ''' because AddNewRecords puts them in front of the fetched records.
        ''' </summary>
        Public Overridable Sub LoadData()
        ' Load data from the database and assign it to the DataSource.

            Try
                
                            ' Create the where clause.
                    Dim wc As WhereClause = Me.CreateWhereClause()
                    ' RunQuery is False when no master employee record is found. The table then
                    ' binds only the rows being added, and the database is not queried.
                    If wc IsNot Nothing AndAlso wc.RunQuery = False Then
                        Dim emptyList As New ArrayList(0)
                        Me.DataSource = CType(emptyList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
                        Me.AddNewRecords()
                        Return
                    End If
            
                Dim sortOrder As OrderBy = CreateOrderBy()
                
                ' Get the pagesize from the pagesize control.
                
                    Me.GetPageSize()
                	 	
                ' Setting TotalRecords also recomputes TotalPages, so GetPageSize and PageSize
                ' must be settled before this line.
                Me.TotalRecords = EmployeesTable.GetRecordCount(wc)
				
				' Clamps the index once the count is known. For example, 23 records at 10 per page
				' give 3 pages, so a requested index of 5, or DisplayLastPage, gives index 2. With
				' no records the index is 0.
				If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                    Me.PageIndex = Me.TotalPages - 1
                End If
			
                ' Get the records.
                If Me.TotalRecords <= 0 Then
                    ' No records matching query. Instantiate an empty array of records for binding.
                    Dim emptyList As New ArrayList(0)
                    Me.DataSource = CType(emptyList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
                    
                ElseIf Me.AddNewRecord > 0 Then
                    ' Make sure the control does not go into add mode again
                    Dim newRecordList As ArrayList = New ArrayList()
                    Dim rc As EmployeesTableControlRow
                    For Each rc In Me.GetRecordControls()
                        ' New rows are skipped here because AddNewRecords collects them itself.
                        ' Including them here would show them twice.
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            newRecordList.Add(rc.DataSource)
                            ' UIData stays index-aligned with DataSource. DataBind pairs entry i
                            ' of one with entry i of the other.
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = CType(newRecordList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
                
                Else
                    ' Get the records from the database
                	Me.DataSource = EmployeesTable.GetRecords(wc, sortOrder, Me.PageIndex, Me.PageSize)
                    
                End If
                
      
                ' Runs on every branch, so requested blank rows are added even when the query
                ' returns nothing.
                Me.AddNewRecords()

                ' turn off the toggle all checkbox as data has been changed, for example a record was deleted
                Me.EmployeesToggleAll1.Checked = False

            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                ' The message shown to the user combines the outer and inner messages. PreRender
                ' catches this and shows ex.Message as an alert.
                If Not ex.InnerException Is Nothing Then
                    msg += " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' LoadData must run first. Rows are matched to DataSource by position, so the repeater
        ''' items and the array must stay in the same order.
        ''' </summary>
        Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to
        ' the values from the database record. You must call LoadData() before
        ' calling DataBind().

            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' A Nothing DataSource means LoadData has not run. In that case pagination and
                ' rows are left untouched.
                Return
            End If

            ' Setup the pagination controls.
            Me.BindPaginationControls()

            Dim dataGrid As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"),System.Web.UI.WebControls.Repeater)
            If dataGrid Is Nothing Then
                Return
            
            End If
            dataGrid.DataSource = Me.DataSource			
            dataGrid.DataBind()


            ' Loop through all the rows in the table and call the DataBind methods.
            Dim i As Integer = 0
            Dim repItem As RepeaterItem
            For Each repItem In dataGrid.Items
                ' Every repeater item is expected to contain an EmployeesTableControlRow. The cast
                ' gives Nothing if it does not.
                Dim rc As EmployeesTableControlRow = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
                rc.DataSource = Me.DataSource(i)
                ' UIData can be shorter than DataSource. Rows without a saved entry keep no
                ' previous UI values.
                If Me.UIData.Count > i Then
                    rc.PreviousUIData = Me.UIData(i)
                End If
                rc.DataBind()
                ' Set after the row's DataBind, so rows marked for deletion stay hidden until
                ' SaveData runs. Rows marked that way are still bound.
                rc.Visible = Not Me.InDeletedRecordIds(rc)
                i += 1
            Next

            ' Call the Set methods for each control on the panel.
            
            Me.SetAddressLabel1()
            Me.SetBirthDateLabel1()
            Me.SetCityLabel1()
            Me.SetCountryLabel1()
            Me.SetEmailAddressLabel2()
            Me.SetExtensionLabel1()
            Me.SetFirstNameLabel1()
            Me.SetHireDateLabel1()
            Me.SetHomePhoneLabel1()
            Me.SetLastNameLabel3()
            Me.SetNotesLabel1()
            Me.SetPasswordLabel1()
            Me.SetPhotoLabel1()
            Me.SetPostalCodeLabel1()
            Me.SetRegionLabel1()
            Me.SetTitleLabel1()
            Me.SetTitleOfCourtesyLabel1()

            ' setup the data binding for the formula controls 
            SetFormulaControls()

            
        End Sub
        
        Public Overridable Sub SetFormulaControls()

        End Sub

        Public Overridable Sub RegisterPostback()
       
            
        End Sub
 
        
        ''' <summary>
        ''' A Nothing result gives an empty string. The format is applied only when it is a numeric
        ''' format. Otherwise the result's ToString is returned.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As New FormulaEvaluator()
            evaluator.DataSource = dataSourceForEvaluate 
            evaluator.CallingControl = Me	
            Dim result As Object = evaluator.Evaluate(formula)
            If (Not result Is Nothing) Then
                If (Not format Is Nothing AndAlso BaseFormulaUtils.IsNumericFormat(format)) Then
                    Return BaseFormulaUtils.Format(result, format)
                Else
                    Return result.ToString()
                End If
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Restores the saved sort order or the default, and goes back to the first page. It does
        ''' not reload data by itself.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.CurrentSortOrder.Reset()
            If (Me.InSession(Me,"Order_By")) Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
    
            Me.PageIndex = 0
        End Sub
        
        ''' <summary>
        ''' When there are no pages, TotalPages - 1 is -1, which never equals PageIndex. Last and
        ''' Next are therefore disabled explicitly for that case.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

            ' Bind the buttons for EmployeesTableControl pagination.
        
            Me.EmployeesPagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
            Me.EmployeesPagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
                        If (TotalPages = 0) Then			
                            Me.EmployeesPagination1.LastPage.Enabled = False				
                        End If
                      
            Me.EmployeesPagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
                        If (TotalPages = 0) Then			
                            Me.EmployeesPagination1.NextPage.Enabled = False				
                        End If
                      
            Me.EmployeesPagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        
            ' Current page.
            If TotalPages > 0 Then
                    ' The page number shown is 1-based. PageSizeButton subtracts 1 when reading it
                    ' back.
                    Me.EmployeesPagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                    Me.EmployeesPagination1.CurrentPage.Text = "0"				
            End If

            Me.EmployeesPagination1.PageSize.Text = Me.PageSize.ToString()
        
            ' TotalItems
            Me.EmployeesPagination1.TotalItems.Text = Me.TotalRecords.ToString()
            ' Populate the TotalPages field
            Me.EmployeesPagination1.TotalPages.Text = Me.TotalPages.ToString()

        End Sub

        ''' <summary>
        ''' Rows whose ids are in DeletedRecordIds are deleted even though they are hidden. Other
        ''' hidden rows, such as new rows removed in place, are not saved.
        ''' </summary>
        Public Overridable Sub SaveData()
        ' Save data (insert/update/delete) the records on this panel to the database.
        ' caller must call BaseApplicationPage.CommitTransaction(Sender) to commit the changes to the database.
            
            ' Save the data for all rows in the table.
            Dim recCtl As EmployeesTableControlRow
            For Each recCtl In Me.GetRecordControls()
				If Me.InDeletedRecordIds(recCtl) Then
					recCtl.Delete() 
                        ' Tell the base class to try to delete the record. Please see EmployeesTableControlRow for details.
                Else
					If recCtl.Visible Then
						recCtl.SaveData()
					End If
				End If
				
            Next

			' Both flags force a reload in PreRender. ResetData also makes AddNewRecords skip
			' collecting unsaved rows, since they have just been saved.
			Me.DataChanged = True
            Me.ResetData = True
            
            For Each recCtl In Me.GetRecordControls()
                ' Mark all records as old records, they are no longer new records.
                recCtl.IsNewRecord = False
            Next
        
            ' Clean the current deleted record ids. This is needed for web applications to store view state.
            Me.DeletedRecordIds = Nothing
        End Sub

        Public Overridable Function CreateOrderBy() As OrderBy
        ' CreateOrderBy method is called by LoadData() method to create order by expression.
        ' Order by expression is used sort the records of the table by specified fields
        ' GetRecords() method uses order by
        
            Return Me.CurrentSortOrder
        End Function
        
        ''' <summary>
        ''' Filters on ReportsTo equal to the selected employee's EmployeeID. The key is stored in
        ''' session so the overload below can rebuild the same filter without the master control.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        ' CreateWhereClause() method creates the WHERE clause from the master record
        ' on the page. Data is retrieved by using a combination of CreateWhereClause()
        ' and CreateOrderBy() methods.

            EmployeesTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
        
            ' Add the column values from the detail key.
			Dim _recordKeyDictionary As BaseClasses.Data.KeyValue = New BaseClasses.Data.KeyValue()
			Dim _mainRecCtl As EmployeesRecordControl = CType(MiscUtils.FindControlRecursively(Page, "EmployeesRecordControl"), EmployeesRecordControl)
			If Not IsNothing(_mainRecCtl) AndAlso Not IsNothing(_mainRecCtl.GetRecord()) AndAlso Not IsNothing(_mainRecCtl.GetRecord().EmployeeID) Then
                wc.iAND(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.EqualsTo, _mainRecCtl.GetRecord.EmployeeID.ToString())
				_recordKeyDictionary.AddElement(EmployeesTable.ReportsTo.InternalName,_mainRecCtl.GetRecord.EmployeeID.ToString())
			Else
                ' Record is not found,return false.
                wc.RunQuery = False
                Return wc
			End If
			
            ' to save Key columns and values.
            ' this will be used to populate ControlDataSource property and used in subsequent page load and to enable returns
            HttpContext.Current.Session("EmployeesTableControlWhereClause")=_recordKeyDictionary.ToXmlString()
            Return wc
           
        End Function

        ''' <summary>
        ''' Rebuilds the filter from the key that the parameterless overload stored in session. The
        ''' ReportsTo condition is added only when that stored key holds the column.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ' CreateWhereClause() method Creates the WHERE clause using the passed search text 
        ' and passed search control. Data is retrieved by using a combination of CreateWhereClause()
        ' and CreateOrderBy() methods.

            EmployeesTable.Instance.InnerFilter = Nothing
        
            Dim wc As WhereClause = New WhereClause()
            Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            ' Add the where clause for reference.
            Dim ctlDataSource As String = CType(HttpContext.Current.Session("EmployeesTableControlWhereClause"), String)
            If (Not ctlDataSource Is Nothing AndAlso KeyValue.IsXmlKey(ctlDataSource)) Then
                Dim _recordKeyDictionary As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(ctlDataSource)
                If Not IsNothing(_recordKeyDictionary) Then
                    ' to add the sub record's key columns and values.
                    If _recordKeyDictionary.ContainsColumn(EmployeesTable.ReportsTo) Then
                        wc.iAND(EmployeesTable.ReportsTo, BaseFilter.ComparisonOperator.EqualsTo, _recordKeyDictionary.GetColumnValue(EmployeesTable.ReportsTo).ToString())
                    End If
                End If
            End If
            
            Return wc	
        End Function

        ''' <summary>
        ''' Adds a display form of resultItem, wrapped in double quotes, to resultList. Returns True
        ''' only when a new entry was added. An entry already in the list returns False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Dim currentLen As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim found As Boolean = False
            Dim regexpStr As String
            Dim r As System.Text.RegularExpressions.Regex
            Dim regexStatic As System.Text.RegularExpressions.Regex
            Dim resultstring As String = ""
            Dim anySeperatorCharacterFoundToMatch As Boolean = False
            
            'Searching order starts
            'As soon as we find match we come out of all if
            
            ' 1) Find match in starting of words inside string 
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And currentLen <> 0) Then
                regexpStr = AutoTypeAheadWordSeparators + Regex.Escape(prefixText)
                regexStatic = New Regex(regexpStr, RegexOptions.IgnoreCase)
                If (regexStatic.IsMatch(resultItem)) Then
                    currentLen = regexStatic.Match(resultItem).Index
                    anySeperatorCharacterFoundToMatch = True
                End If
                If (Not resultItem.Chars(currentLen).ToString() = " ") Then
                    ' For case "... District of Columbia"
                    ' We need to do one more level match to find out "of" in "of Columbia". In other words, we treat "of" as part of "Columbia"
                    regexpStr = "\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText)
                    r = New Regex(regexpStr, RegexOptions.IgnoreCase)
                    If r.IsMatch(resultItem) Then
                        currentLen = r.Match(resultItem).Index
                        anySeperatorCharacterFoundToMatch = True
                    End If
                End If
            End If

            ' 2) Find match in anywhere in string 
            If (currentLen = 0 Or anySeperatorCharacterFoundToMatch Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then


                ' FormatSuggestions using options for displaying suggestions according to user's selection
                ' Choose first n characters
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    regexpStr = "\S*" + Regex.Escape(prefixText)
                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                        ' Find the matching string
                        r = New Regex(regexpStr, RegexOptions.IgnoreCase)
                        If (r.IsMatch(resultItem)) Then
                            currentLen = r.Match(resultItem).Index
                            anySeperatorCharacterFoundToMatch = True
                        End If
                    End If
                    ' When the text from the match to the end fits in columnLength, it is shown
                    ' whole after a leading "...". Otherwise it is cut to columnLength - 6
                    ' characters between two "..." markers. For example, a columnLength of 10
                    ' gives 3 + 4 + 3 = 10 characters.
                    If ((Len(resultItem) - currentLen) <= columnLength) Then
                        If (currentLen = 0) Then
                            resultstring = resultItem
                        Else
                            resultstring = "..." + resultItem.Substring(currentLen, Len(resultItem) - currentLen)
                        End If
                    Else
                        If (currentLen = 0) Then
                            resultstring = resultItem.Substring(currentLen, columnLength - 3) + "..."
                        Else
                            resultstring = "..." + resultItem.Substring(currentLen, columnLength - 6) + "..."
                        End If
                    End If
                    

                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' Display in middle of the matched string
                    Dim n As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then
                        resultstring = resultItem
                    Else If ((currentLen + Len(prefixText)) = columnLength) Then
                        resultstring = resultItem.Substring(0, columnLength) + "..."
                    Else If ((Len(resultItem) - currentLen) < n) Then
                        resultstring = "..." + resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                    Else If (currentLen <= n) Then
                        resultstring = resultItem.Substring(0, columnLength) + "..."
                    Else
                        resultstring = "..." + resultItem.Substring(currentLen - n, columnLength) + "..."
                    End If
                    
   

                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    ' Choose last n characters
                    regexStatic = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The shown text is extended to the next whitespace after the match, or to the
                    ' end of the item when there is none.
                    If (regexStatic.IsMatch(resultItem, currentLen + 1)) Then
                        currentLen = regexStatic.Match(resultItem, currentLen + 1).Index
                    Else
                        currentLen = resultItem.Length
                    End If
                    If (currentLen > Len(resultItem)) Then
                        currentLen = Len(resultItem)
                    End If
                    
                    If (currentLen <= columnLength) Then
                        If (currentLen = Len(resultItem)) Then
                            resultstring = resultItem.Substring(0, currentLen)
                        Else
                            resultstring = resultItem.Substring(0, currentLen) + "..."
                        End If
                    Else
                        If (currentLen = Len(resultItem)) Then
                            ' A leading "..." takes 3 characters of the width, and a trailing
                            ' "..." takes 3 more.
                            resultstring = "..." + resultItem.Substring(currentLen - (columnLength - 3), (columnLength - 3))
                        Else
                            resultstring = "..." + resultItem.Substring(currentLen - (columnLength - 6), (columnLength - 6)) + "..."
                        End If
                    End If
                    
                End If

                ' Ignore newline characters
                ' This regex doesn't allow '\r' and '\n' between "..." and matching searchText
                Dim currentLenInResult As Integer = resultstring.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' Cuts the text at the first line break after the match. A trailing "..." is kept
                ' if the text had one.
                regexStatic = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim beginning As Integer = -1
                If currentLenInResult > -1 AndAlso regexStatic.IsMatch(resultstring, currentLenInResult) Then
                    beginning = regexStatic.Match(resultstring, currentLenInResult).Index
                End If
                If beginning > -1 Then
                    If (resultstring.EndsWith("...")) Then
                        resultstring = resultstring.Substring(0, beginning) + "..."
                    Else
                        resultstring = resultstring.Substring(0, beginning)
                    End If
                End If
                

                ' This regex doesn't allow '\r' and '\n' between between match string and "..."
                Dim ending As Integer = -1
                ' Searching right to left finds the last line break before the match. Only the
                ' text after it is kept.
                regexStatic = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                If (currentLenInResult > -1 AndAlso regexStatic.IsMatch(resultstring, currentLenInResult)) Then
                    ending = regexStatic.Match(resultstring, currentLenInResult).Index
                End If

                If ending > -1 Then
                    If (resultstring.StartsWith("...")) Then
                        resultstring = "..." + resultstring.Substring(ending + (regexStatic.Match(resultstring, currentLenInResult).Length))
                    Else
                        resultstring = resultstring.Substring(ending + (regexStatic.Match(resultstring, currentLenInResult).Length))
                    End If
                End If

                ' Do not add duplicates.
                If ((resultstring IsNot Nothing) AndAlso (Not resultList.Contains("""" + resultstring + """"))) Then
                    resultList.Add("""" + resultstring + """")
                    found = True
                End If
            End If
                
            Return found
        End Function
      
        Protected Overridable Sub GetPageSize()
            
                If Not EmployeesPagination1.PageSize.Text.Trim = "" Then
                    Try
                    Catch ex As Exception
                    End Try
                End If
            
        End Sub
      
        ''' <summary>
        ''' Builds records from the unsaved new rows and puts them in front of DataSource and
        ''' UIData. When AddNewRecord is above 0, that many blank records go before them.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As Generic.List(Of Hashtable) = New Generic.List(Of Hashtable)

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim recCtl As EmployeesTableControlRow
                Dim repItem As RepeaterItem
                Dim dataGrid As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If dataGrid Is Nothing Then
                    Return
                End If
                For Each repItem In dataGrid.Items
                    recCtl = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)

                    ' Only visible new rows are kept. A new row hidden by a deferred delete is
                    ' dropped here, since it has no database record.
                    If recCtl.Visible AndAlso recCtl.IsNewRecord() Then
                        
                            Dim rec As EmployeesRecord = New EmployeesRecord()
        
                            ' Empty fields are not parsed, so they keep the default values of the
                            ' new record.
                            If recCtl.Address1.Text <> "" Then
                                rec.Parse(recCtl.Address1.Text, EmployeesTable.Address)
                            End If
                            If recCtl.BirthDate1.Text <> "" Then
                                rec.Parse(recCtl.BirthDate1.Text, EmployeesTable.BirthDate)
                            End If
                            If recCtl.City1.Text <> "" Then
                                rec.Parse(recCtl.City1.Text, EmployeesTable.City)
                            End If
                            If recCtl.Country1.Text <> "" Then
                                rec.Parse(recCtl.Country1.Text, EmployeesTable.Country)
                            End If
                            If recCtl.EmailAddress1.Text <> "" Then
                                rec.Parse(recCtl.EmailAddress1.Text, EmployeesTable.EmailAddress)
                            End If
                            If recCtl.Extension1.Text <> "" Then
                                rec.Parse(recCtl.Extension1.Text, EmployeesTable.Extension)
                            End If
                            If recCtl.FirstName1.Text <> "" Then
                                rec.Parse(recCtl.FirstName1.Text, EmployeesTable.FirstName)
                            End If
                            If recCtl.HireDate1.Text <> "" Then
                                rec.Parse(recCtl.HireDate1.Text, EmployeesTable.HireDate)
                            End If
                            If recCtl.HomePhone1.Text <> "" Then
                                rec.Parse(recCtl.HomePhone1.Text, EmployeesTable.HomePhone)
                            End If
                            If recCtl.LastName1.Text <> "" Then
                                rec.Parse(recCtl.LastName1.Text, EmployeesTable.LastName)
                            End If
                            If recCtl.Notes1.Value <> "" Then
                                rec.Parse(recCtl.Notes1.Value, EmployeesTable.Notes)
                            End If
                            If recCtl.Password1.Text <> "" Then
                                rec.Parse(recCtl.Password1.Text, EmployeesTable.Password)
                            End If
                            If recCtl.PostalCode1.Text <> "" Then
                                rec.Parse(recCtl.PostalCode1.Text, EmployeesTable.PostalCode)
                            End If
                            If recCtl.Region1.Text <> "" Then
                                rec.Parse(recCtl.Region1.Text, EmployeesTable.Region)
                            End If
                            If recCtl.Title1.Text <> "" Then
                                rec.Parse(recCtl.Title1.Text, EmployeesTable.Title)
                            End If
                            If MiscUtils.IsValueSelected(recCtl.TitleOfCourtesy1) Then
                                rec.Parse(recCtl.TitleOfCourtesy1.SelectedItem.Value, EmployeesTable.TitleOfCourtesy)
                            End If
                            newUIDataList.Add(recCtl.PreservedUIData())
                            newRecordList.Add(rec)
                        
                    End If
                Next
            End If


            ' Add any new record to the list.
            Dim index As Integer = 0
            
            ' Each insert goes to index 0, so the blank rows end up first, followed by the rows
            ' collected above.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New EmployeesRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Reset so that the next reload does not add blank rows again.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            
            If newRecordList.Count > 0 Then
                ' DataSource must not be Nothing here. LoadData assigns it on every path before
                ' this call.
                Dim finalList As ArrayList = new ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
            
            End If
            
            ' Add the existing UI data to this hash table.
            
            If newUIDataList.Count > 0 Then
                ' Inserted at the same positions as the records, which keeps UIData aligned with
                ' DataSource.
                Me.UIData.InsertRange(0, newUIDataList)
            End If
            
        End Sub
        
        ''' <summary>
        ''' New rows have no database record and are never listed. Ids are stored as "[id]" entries
        ''' joined by commas, for example "[3],[12]".
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As EmployeesTableControlRow)
            If (rec.IsNewRecord()) Then
                Return
            End If
 
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
            
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As EmployeesTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If
 
            ' The brackets prevent partial matches. Without them, searching for id 1 would also
            ' match "[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
            
        End Function
        
		 	  
        Private _DeletedRecordIds As String
		
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        
        Public Overridable Sub SetAddressLabel1()
        
        End Sub
        
        Public Overridable Sub SetBirthDateLabel1()
        
        End Sub
        
        Public Overridable Sub SetCityLabel1()
        
        End Sub
        
        Public Overridable Sub SetCountryLabel1()
        
        End Sub
        
        Public Overridable Sub SetEmailAddressLabel2()
        
        End Sub
        
        Public Overridable Sub SetExtensionLabel1()
        
        End Sub
        
        Public Overridable Sub SetFirstNameLabel1()
        
        End Sub
        
        Public Overridable Sub SetHireDateLabel1()
        
        End Sub
        
        Public Overridable Sub SetHomePhoneLabel1()
        
        End Sub
        
        Public Overridable Sub SetLastNameLabel3()
        
        End Sub
        
        Public Overridable Sub SetNotesLabel1()
        
        End Sub
        
        Public Overridable Sub SetPasswordLabel1()
        
        End Sub
        
        Public Overridable Sub SetPhotoLabel1()
        
        End Sub
        
        Public Overridable Sub SetPostalCodeLabel1()
        
        End Sub
        
        Public Overridable Sub SetRegionLabel1()
        
        End Sub
        
        Public Overridable Sub SetTitleLabel1()
        
        End Sub
        
        Public Overridable Sub SetTitleOfCourtesyLabel1()
        
        End Sub
        

        ''' <summary>
        ''' Reloads and rebinds only when nothing failed on the page. This keeps the user's input
        ''' visible alongside the error alert.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        ' Handles the pre-render event of the panel control.

            Try
                ' The read in LoadData runs inside a transaction. EndTransaction in Finally closes
                ' it even when loading fails.
                DbUtils.StartTransaction
                
                RegisterPostback()
                
                If Not Me.Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Captured before LoadData, because AddNewRecords resets AddNewRecord to 0.
                    Dim isAddedBeforeLoad As Boolean = (Me.AddNewRecord > 0)
                    
                    ' Reload the data
                    Me.LoadData()
                    
                    Me.DataBind()
                
                    If (isAddedBeforeLoad) Then
                        SetFocusToAddedRow()
                    End If
                End If

            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            
            
        End Sub


        
        ''' <summary>
        ''' Moves focus to the first visible, editable control of the first new row. The update
        ''' panel is refreshed so that the focus takes effect on an asynchronous postback.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
            Dim dataGrid As System.Web.UI.WebControls.Repeater = CType(FindControl("EmployeesTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If dataGrid Is Nothing Then
                Return
            
            End If
            If dataGrid.Items.Count = 0 Then Return
            ' Load the repeater items scripts if any... 
            Dim repItem As RepeaterItem
            For Each repItem In dataGrid.Items
                
				    Me.Page.LoadFocusScripts(repItem)
                
                Dim rc As EmployeesTableControlRow
                rc = CType(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
                If (rc.IsNewRecord) Then
                    Dim child As Control
                    For Each child In rc.Controls
                        ' Find the first visible and enabled control and set focus on it
                        If (child.Visible AndAlso Me.Page.IsControlEditable(child, False)) Then
                            child.Focus()
                            Dim updPnl As System.Web.UI.UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"),System.Web.UI.UpdatePanel)            
                            If updPnl IsNot Nothing Then
                                updPnl.Update()
                            End If
                            Return
                        End If
                    Next
                    Return
                End If
            Next
        End Sub
        
        ''' <summary>
        ''' Stores the state that Control_Init reads back on the next request.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save the sort order and paging to the session.
            
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
        
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            
                        
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
                    
        End Sub
        
        ' This function is used to save Control session values to the session
        ' so it is accessible by AJAX/ non-AJAX calls
        
        Protected Sub SaveControlsToSession_Ajax()
          ' Kept in session so that calls without the page object can find the page path.
          HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
        End Sub
                        
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear the sort order and paging from the session.
            
            Me.RemoveFromSession(Me, "Order_By")
        
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
                        
            Me.RemoveFromSession(Me, "DeletedRecordIds")
                    
        End Sub
        
        ''' <summary>
        ''' View state values take priority over the session values read in Init. With no stored
        ''' sort, the default order is used.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("EmployeesTableControl_OrderBy"), String)
            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else			  
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
            
            Dim currentPageIndex As String = CType(ViewState("Page_Index"), String)
            If currentPageIndex IsNot Nothing Then
                Me.PageIndex = CInt(currentPageIndex)
            End If

            Dim currentPageSize As String = CType(ViewState("Page_Size"), String)
            If currentPageSize IsNot Nothing Then
                Me.PageSize = CInt(currentPageSize)
            End If
            
            ' Restores pending deletions, so rows marked before this postback stay hidden and are
            ' deleted on save.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
                        
        End Sub

        ''' <summary>
        ''' Values must be written before MyBase.SaveViewState runs, or they are not included in the
        ''' saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            If (Not Me.CurrentSortOrder Is Nothing) Then
                 ViewState("EmployeesTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            					
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
                    
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.
        
        ' event handler for ImageButton

        Public Overridable Sub EmployeesPagination1_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handles the Click event for the Pagination control's  button on the EmployeesTableControl control.
        ' Set the PageIndex to the first page.
        

            Try
                
                Me.PageIndex = 0

                ' Setting the DataChanged to True results in page refresh which
                ' reloads the data
                Me.DataChanged = True
				
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            End Try
        End Sub
        ' event handler for ImageButton

        Public Overridable Sub EmployeesPagination1_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handles the Click event for the Pagination control's  button on the EmployeesTableControl control.
        ' Set the PageIndex to the last page.
        

            Try
                
                
                ' Setting the DisplayLastPage to True results in last page being displayed on Refresh,
                ' which reloads the data
                Me.DisplayLastPage = True

                ' The index is worked out in LoadData once the record count is known.
                Me.DataChanged = True
                

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            End Try
        End Sub
        ' event handler for ImageButton

        Public Overridable Sub EmployeesPagination1_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handles the Click event for the Pagination control's  button on the EmployeesTableControl control.
        ' Increment the PageIndex by 1.
        

            Try
                
                ' No upper bound is checked here. LoadData clamps an index past the last page.
                Me.PageIndex = Me.PageIndex + 1
            
                ' Setting the DataChanged to True results in page refresh which
                ' reloads the data
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            End Try
        End Sub
        ' event handler for Button

        Public Overridable Sub EmployeesPagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Handles the Click event for the Pagination control's PageSizeButton button.
        ' Set the PageSize and PageIndex.

            Try
                
                Me.DataChanged = True
                ' Integer.Parse throws on empty or non-numeric text. The catch below sets
                ' ErrorOnPage, so PreRender skips the reload. The page number shown is 1-based, so
                ' 1 is subtracted.
                Me.PageSize = Integer.Parse(Me.EmployeesPagination1.PageSize.Text)
                Me.PageIndex = Integer.Parse(Me.EmployeesPagination1.CurrentPage.Text) - 1
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            End Try
        End Sub
        ' event handler for ImageButton

        Public Overridable Sub EmployeesPagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handles the Click event for the Pagination control's  button on the EmployeesTableControl control.
        ' Decrement the PageIndex by 1.
        

            Try
                
                ' On the first page nothing changes and no reload happens.
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
				
                    ' Setting the DataChanged to True results in page refresh which
                    ' reloads the data
                    Me.DataChanged = True
                End If
                
                
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            End Try
        End Sub
        
        Public Overridable Sub AddressLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Clicking a column not in the sort order makes it the only sort column,
                ' ascending. Clicking the current sort column reverses its direction.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Address)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.Address, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub BirthDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.BirthDate)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.BirthDate, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub CityLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.City)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.City, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub CountryLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Country)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.Country, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub EmailAddressLabel2_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.EmailAddress)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.EmailAddress, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub ExtensionLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Extension)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.Extension, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub FirstNameLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.FirstName)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.FirstName, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub HireDateLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.HireDate)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.HireDate, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub HomePhoneLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.HomePhone)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.HomePhone, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub LastNameLabel3_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.LastName)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.LastName, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub PostalCodeLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.PostalCode)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.PostalCode, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub RegionLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Region)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.Region, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub TitleLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.Title)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.Title, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub TitleOfCourtesyLabel1_Click(ByVal sender As Object, ByVal args As EventArgs)
            
                ' Same rule as the Address column: a new column replaces the sort, and the current
                ' one reverses.
                Dim sd As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.TitleOfCourtesy)

                ' Reset all other sort directions and remove them from the sort order
                If sd Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                    Me.CurrentSortOrder.Add(EmployeesTable.TitleOfCourtesy, OrderByItem.OrderDir.Asc)
                Else
                    sd.Reverse()
                End If
           
                ' Setting the following flag to true results in the page
                ' being loaded with the data in the correct order.
                Me.DataChanged = True
        
        End Sub
      
        Public Overridable Sub EmployeesAddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handles the Click event for the EmployeesAddButton button on the EmployeesTableControl control.
        ' Adds a new record.
           

            Try
                
        		DbUtils.StartTransaction() 'Starting of the transaction
                ' One blank row is added on the reload in PreRender. The existing rows keep their
                ' unsaved edits.
                Me.AddNewRecord = 1
                Me.DataChanged = True
                Page.CommitTransaction(sender)
                
            Catch ex As Exception
				Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
			DbUtils.EndTransaction()
            End Try
        End Sub
        ' event handler for ImageButton

        Public Overridable Sub EmployeesDeleteButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handles the Click event for the EmployeesDeleteButton1 button on the EmployeesTableControl control.
        ' Delete all selected records. This is done in 3 steps:
        '  - Store the record ids of all records to be deleted in a hidden field.
        '  - Delete all selected record controls from the display.
        '  - The actual delete on the database happens in SaveData() method.

            Try
                DbUtils.StartTransaction
                
                    ' Skipped when the page reports a refresh, so a resubmitted request does not
                    ' mark rows again.
                    If (Not Page.IsPageRefresh) Then
                        
                        ' Deferred: rows are only hidden and listed here, and the database delete
                        ' happens in SaveData.
                        Me.DeleteSelectedRecords(True)
                    End If
                    
                       
                Page.CommitTransaction(sender)
            Catch ex As Exception
				Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
			 DbUtils.EndTransaction
            End Try
    
        End Sub
        ' event handler for ImageButton

        Public Overridable Sub EmployeesResetButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handles the Click event for the EmployeesResetButton1 button on the EmployeesTableControl control.
        ' Reset the control.            

            Try
                
                Me.CurrentSortOrder.Reset()
                If (Me.InSession(Me,"Order_By")) Then
                    Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(True, True)
                End If
                
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
	
                
                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            End Try
        End Sub
        
        ''' <summary>
        ''' Holds one entry per row, in the same order as DataSource.
        ''' </summary>
        Public Property UIData() As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)
        ' Represents the user-entered data for the rows of this table
        ' that is not directly databound.

                
        Public Property  PageSize As Integer 
        ' This property provides the page size
        
        Public Property  PageIndex As Integer 
        ' This provides the page index
        
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' With a PageSize of 0, TotalPages keeps its previous value. The division is
                ' floating point before rounding up, so 23 records at 10 per page give 3 pages.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer 
        ' This provides the total number of records based upon the current search criterion.
        ' Setting this value also sets the TotalPages
        
        Public Property  TotalPages As Integer 
        ' This property provides the total number of pages
        
        Public Property  DisplayLastPage As Boolean 
        ' This flag indicates if the last page should be displayed
        
        Public Property  DataChanged As Boolean = False
        ' This property provides access to a flag indicating when the data has been changed. 
        ' What this really means is that the query parameters have changed and the data will
        ' need to be refreshed.
        
        Public Property  ResetData As Boolean = False
        ' Indicates when the user has reset the query parameters
        
        Public Property  AddNewRecord As Integer = 0
    
        Public Property CurrentSortOrder As OrderBy = Nothing
        ' Sort order 
        
        Public Property DataSource As EmployeesRecord() = Nothing
        
        ' The LinkButton control for the column AddressLabel1.             
        Public ReadOnly Property AddressLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column BirthDateLabel1.             
        Public ReadOnly Property BirthDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDateLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column CityLabel1.             
        Public ReadOnly Property CityLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column CountryLabel1.             
        Public ReadOnly Property CountryLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column EmailAddressLabel2.             
        Public ReadOnly Property EmailAddressLabel2() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel2"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The ImageButton control for the control EmployeesAddButton.          
        Public ReadOnly Property EmployeesAddButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesAddButton"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        ' The ImageButton control for the control EmployeesDeleteButton1.          
        Public ReadOnly Property EmployeesDeleteButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesDeleteButton1"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

          
        ' The Pagination control for the control EmployeesTableControl.
         Public ReadOnly Property EmployeesPagination1() As IPagination
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesPagination1"),IPagination)
            End Get
        End Property
      
        ' The ImageButton control for the control EmployeesResetButton1.          
        Public ReadOnly Property EmployeesResetButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesResetButton1"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        ' The CheckBox control for the column EmployeesToggleAll1.         
        Public ReadOnly Property EmployeesToggleAll1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesToggleAll1"),System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

        ' The LinkButton control for the column ExtensionLabel1.             
        Public ReadOnly Property ExtensionLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtensionLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column FirstNameLabel1.             
        Public ReadOnly Property FirstNameLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column HireDateLabel1.             
        Public ReadOnly Property HireDateLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column HomePhoneLabel1.             
        Public ReadOnly Property HomePhoneLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column LastNameLabel3.             
        Public ReadOnly Property LastNameLabel3() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel3"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The Literal control for the column NotesLabel1.             
        Public ReadOnly Property NotesLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NotesLabel1"),System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ' The Literal control for the column PasswordLabel1.             
        Public ReadOnly Property PasswordLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PasswordLabel1"),System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ' The Literal control for the column PhotoLabel1.             
        Public ReadOnly Property PhotoLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel1"),System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ' The LinkButton control for the column PostalCodeLabel1.             
        Public ReadOnly Property PostalCodeLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column RegionLabel1.             
        Public ReadOnly Property RegionLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column TitleLabel1.             
        Public ReadOnly Property TitleLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ' The LinkButton control for the column TitleOfCourtesyLabel1.             
        Public ReadOnly Property TitleOfCourtesyLabel1() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesyLabel1"),System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            ' Modify the redirect url to include the id of the selected item...
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
                  

            ' Expand the expression if present for the detail tables.
         
            Dim paramsPresent As Boolean = Me.AreAnyUrlParametersForMe(url, arg)
            If (paramsPresent) Then
                ' Get the data object as parsed from the arguments.
                
                Dim rc As EmployeesTableControlRow = Me.GetSelectedRecordControl()
                ' Throws only when the url has "{" placeholders to fill and no row is checked.
                ' Otherwise expressions are evaluated with a Nothing record.
                If (rc Is Nothing AndAlso url.IndexOf("{") >= 0) Then
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As EmployeesRecord = Nothing
                If rc IsNot Nothing Then
                    rec = rc.GetRecord()
                    
                    
                End If
                Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)	
            End If
            
            Return url
        End Function
		
        ''' <summary>
        ''' Returns the position of the first checked row among all rows, or -1 when none is
        ''' checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            
            Dim counter As Integer = 0
            Dim recControl As EmployeesTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.EmployeesRecordRowSelection1.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            Return -1
            
        End Function

        ''' <summary>
        ''' Returns the first checked row, or Nothing when none is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As EmployeesTableControlRow
            Dim selectedList() As EmployeesTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
        End Function
        
        Public Overridable Function GetSelectedRecordControls() As EmployeesTableControlRow()

            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As EmployeesTableControlRow
            For Each recControl In Me.GetRecordControls()
                
                    
                    If recControl.EmployeesRecordRowSelection1.Checked Then

                        selectedList.Add(recControl)
                    
            End If
            Next
            Return CType(selectedList.ToArray(GetType(EmployeesTableControlRow)),EmployeesTableControlRow())

        End Function
        
        ''' <summary>
        ''' Throws when no row is checked. When deferred, new rows are only hidden, since they exist
        ''' only on the page. Other rows are also listed for deletion in SaveData.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        ' Delete the selected records. This is done in 3 steps:
        '  - Store the record ids of all records to be deleted in a hidden field.
        '  - Delete all selected record controls from the display.
        '  - The actual delete on the database happens in SaveData() method.

            

            Dim recList() As EmployeesTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            
            End If
            
            Dim recCtl As EmployeesTableControlRow
			If (deferDeletion) Then

                For Each recCtl In recList
                    If Not recCtl.IsNewRecord Then
                    
                            Me.AddToDeletedRecordIds(recCtl)
                       
                    End If
                    recCtl.Visible = False
                    
                            ' Unchecked so that the hidden row is not picked up again as selected.
                            recCtl.EmployeesRecordRowSelection1.Checked = False
                        
                
                Next
            Else

                ' Immediate deletion: the database delete happens now, and the flags force a fresh
                ' reload in PreRender.
                For Each recCtl In recList
                    recCtl.Delete()

                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database. This happens in PreRender event
                    ' based upon the current sort, search and filter criteria.												
                    Me.DataChanged = True
                    Me.ResetData = True

                Next
            End If
        End Sub
        
        Public Function GetRecordControls() As EmployeesTableControlRow()
        
            Dim recList As ArrayList = New ArrayList()
            Dim dataGrid As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"),System.Web.UI.WebControls.Repeater)
            If dataGrid Is Nothing Then
                ' Returns Nothing, not an empty array, when the repeater is missing.
                Return Nothing
            
            End If
            
            Dim repItem As RepeaterItem
            Dim recControl As EmployeesTableControlRow
            For Each repItem In dataGrid.Items
                recControl = CType(repItem.FindControl("EmployeesTableControlRow"),EmployeesTableControlRow)
                recList.Add(recControl)
            Next

            Return CType(recList.ToArray(GetType(EmployeesTableControlRow)), EmployeesTableControlRow())
        
        End Function

        ''' <summary>
        ''' Exposes the page as BaseApplicationPage, whose members this control calls directly.
        ''' </summary>
        Public Overloads ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page,ValraNix.UI.BaseApplicationPage)
            End Get
        End Property
        
End Class
 
#End Region

        
End Namespace
