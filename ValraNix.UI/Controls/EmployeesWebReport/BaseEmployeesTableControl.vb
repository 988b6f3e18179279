' Drives a paged, sortable table of employee records. On Init it restores sort order, page size
' and page index from session, then clears them. In PreRender, inside a database transaction, it
' runs LoadData and then DataBind whenever the page is refreshed or DataChanged or ResetData is
' set. LoadData counts matching rows, clamps PageIndex and fetches one page of EmployeesRecord
' into DataSource. AddNewRecords puts new records at the front of DataSource, with matching UIData
' entries. DataBind pushes DataSource through the EmployeesTableControlRepeater into each
' EmployeesTableControlRow. Actions such as the email sort click or deletion only set flags that
' the next PreRender acts on.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlTypes

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.EmployeesWebReport
  
''' <summary>
''' Holds the paging, sorting and deletion state for one table; many members here are empty
''' Overridable hooks that derived controls fill in, such as GetPageSize, BindPaginationControls,
''' CreateQueryClause and the Set...Label methods.
''' </summary>
Public Class BaseEmployeesTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Runs on Init, which comes before view state is loaded, so on postbacks LoadViewState can
        ''' later replace the values set here.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

          ' Setup the filter and search events.

          If Me.InSession(Me, "Order_By") Then
            ' The sort order is kept in session as the XML string written by
            ' SaveControlsToSession.
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
          Else
            
            Me.CurrentSortOrder = New OrderBy(true, true)
            
          End If
          ' Falls back to 500 rows and page 0 when nothing was saved; CInt throws if a stored
          ' value is not numeric.
          Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "500"))
          Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
          ' Removing the keys right after reading them makes session a one-time hand-off: later
          ' requests depend on view state unless SaveControlsToSession writes the keys again.
          Me.ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Stores the page's app-relative path in session so code handling later search requests
        ' can read it.
        SaveControlsToSession_Ajax()
        ' The header LinkButton is found by ID through the EmailAddressLabel property and sends
        ' clicks to the sort handler.
        AddHandler EmailAddressLabel.Click, AddressOf EmailAddressLabel_Click
        End Sub
        
        ''' <summary>
        ''' Fills DataSource for the current request. It builds the filter and sort, counts matching
        ''' rows and clamps PageIndex, then either fetches one page from the table or rebuilds the
        ''' rows already on screen. It then lets AddNewRecords put any new rows first. Callers must
        ''' run it before DataBind, as Control_PreRender does.
        ''' </summary>
        Public Overridable  Sub LoadData()
         
          ' Read data from database. Returns an array of records that can be assigned
          ' to the DataSource table control property.
          Try
            
            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause
            ' A clause that asks not to be run gives an empty typed array instead of a query, but
            ' new rows are still added so pending blank rows are not lost.
            If wc IsNot Nothing AndAlso wc.RunQuery = false Then
              ' Initialize an empty array of records
              Dim alist As New ArrayList(0)
              ' An empty array, not Nothing, is used because DataBind stops early when DataSource
              ' is Nothing.
              Me.DataSource = DirectCast(alist.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
              ' Add records to the list if needed.
              Me.AddNewRecords()
              Return
            End If

            ' Call OrderBy to determine the order of the returned records.
            Dim sortOrder As OrderBy = CreateOrderBy()

            ' Get the pagesize from the pagesize box
            GetPageSize()
           
            ' Get the total number of records to be displayed.
            Me.TotalRecords = EmployeesTable.GetRecordCount(wc)
            
            ' Make sure PageSize and PageIndex are within bounds.
            If Me.TotalPages > 0 AndAlso PageIndex >= 0 Then
              ' Example: 1201 records at PageSize 500 give TotalPages 3 through the TotalRecords
              ' setter; a PageIndex of 5, or DisplayLastPage set, moves the index to 2.
              ' GetPageSize has to run before TotalRecords is set, because that setter uses
              ' PageSize.
              If Me.DisplayLastPage OrElse PageIndex >= Me.TotalPages Then
                PageIndex = Me.TotalPages - 1
              End If
            Else
              ' Reached when there are no pages or the index is negative, so the fetch always
              ' starts at the first page.
              PageIndex = 0
            End If
            
            ' Retrieve the records and set the table DataSource.
            ' Only PageSize records are fetched starting at PageIndex (zero based).
            If Me.TotalRecords <= 0 Then
            ' No records matching query. Initialize an empty array of records
            Dim alist As New ArrayList(0)
            Me.DataSource = DirectCast(alist.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
            Else If Me.AddNewRecord > 0
              ' While blank rows are being added, existing rows are rebuilt from their posted
              ' controls instead of requeried, so unsaved edits stay on screen. New rows are
              ' skipped here because AddNewRecords rebuilds those.
              Dim postdata As new ArrayList
              For Each rc As EmployeesTableControlRow In Me.GetRecordControls()
                If Not rc.IsNewRecord Then
                  ' GetRecord loads the row's record and GetUIData copies the posted input into
                  ' it; the order matters because GetUIData writes into rc.DataSource.
                  rc.DataSource = rc.GetRecord()
                  rc.GetUIData
                  postdata.Add(rc.DataSource)
                  ' UIData is filled in the same order as postdata, so UIData(i) belongs to
                  ' DataSource(i) when DataBind pairs them.
                  Me.UIData.Add(rc.PreservedUIData())
                End If
              Next
              Me.DataSource = DirectCast(postdata.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
            Else             
              ' PageIndex is zero-based, so index 2 with PageSize 500 returns records 1001 to 1500
              ' of the ordered result.
              Me.DataSource = EmployeesTable.GetRecords(wc, sortOrder, PageIndex, PageSize)
              End If
            
            ' Add records to the list if needed.
            Me.AddNewRecords()
            
          Catch ex As Exception
            ' Report the error message to the end user
            Dim msg As String = ex.Message
            ' Joins the inner message so the single alert shown by Control_PreRender carries both
            ' causes.
            If ex.InnerException IsNot Nothing Then
              msg+= " " & "InnerException: " & ex.InnerException.Message 
            End If
            ' The rethrown exception keeps the original inner exception, so its stack trace is
            ' still there.
            Throw New Exception(msg, ex.InnerException)
          End Try
        End Sub
            
       
        ''' <summary>
        ''' Binds each repeater row to its record by position. It gives each row its saved UI input
        ''' and hides rows marked for deferred deletion. It then runs the header label and formula
        ''' hooks, which can read the bound rows.
        ''' </summary>
        Public Overrides  Sub DataBind() 

          ' The DataBind method binds the user interface controls to the values from
          ' the database record for each row in the table. To do this, it calls the
          ' DataBind for each of the rows. It also populates any drop-down lists with
          ' values from the database.

          ' The PreDataBind method is called before any data binding operation.
          ' It as overridden in EmployeesRecordControl where it initializes the
          ' header row controls.
          
          ' Call the base class's DataBind method.
          MyBase.DataBind()
          
          ' Make sure that the DataSource is initialized.
          If Me.DataSource Is Nothing Then
            ' Nothing is bound until LoadData has set DataSource; an empty array still goes on and
            ' binds zero rows.
            Return
          End If

          ' Setup the pagination controls.
          BindPaginationControls()

          ' Call the PreDataBind method in the base class.
          PreDataBind()

          ' Read data from database.
          Dim dbValues As EmployeesRecord()
          dbValues = Me.DataSource
          
          ' Make sure the data that we requested was returned from the database.
          If dbValues Is Nothing Then
            Return
          End If

          ' Pre-fetch the foreign key values from the database that will be needed.
          Me.PreFetchForeignKeyValues()
          
          ' Initialize the repeater control with database values.
          Dim rep As Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), Repeater)
          ' Without the repeater in the markup there are no rows to bind, so the label and formula
          ' hooks are skipped too.
          If rep Is Nothing Then
            Return
          End If

          rep.DataSource = dbValues
          ' The repeater makes one item per record in order, which is what lets the loop below
          ' index dbValues by a counter.
          rep.DataBind()
            
          Dim index As Integer = 0
          For Each repItem As RepeaterItem In rep.Items
            Dim recControl As EmployeesTableControlRow = DirectCast(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
            
            ' Item i always gets dbValues(i); the repeater was just bound to the same array, so
            ' the counts match.
            recControl.DataSource = dbValues(index)
           
            ' UIData can be shorter than DataSource, for example after a plain fetch, and those
            ' rows bind without earlier input.
            If Me.UIData.Count > index Then
              recControl.PreviousUIData = Me.UIData(index)
            End If
            
            recControl.DataBind()
            ' Rows waiting for deferred deletion stay in the repeater but are hidden, so SaveData
            ' can still find them and call Delete.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
          Next

          'Evaluate formulas of the Label columns.
          Me.SetAddressLabel()
          ' These label hooks and SetFormulaControls are empty in this class; overrides run only
          ' after every row is bound.
          Me.SetAgeLabel()
          Me.SetBirthDateLabel()
          Me.SetCityLabel()
          Me.SetCountryLabel()
          Me.SetEmailAddressLabel()
          Me.SetExtensionLabel()
          Me.SetFirstNameLabel()
          Me.SetHireDateLabel()
          Me.SetHomePhoneLabel()
          Me.SetLastNameLabel1()
          Me.SetNotesLabel()
          Me.SetPhotoLabel()
          Me.SetPostalCodeLabel()
          Me.SetRegionLabel()
          Me.SetReportsToLabel1()
          Me.SetTitleLabel()
          Me.SetTitleOfCourtesyLabel()

          'Evaluating formulas of the Formula controls on the header row.
          Me.SetFormulaControls()
        End Sub
      
        ''' <summary>
        ''' Empty hook, called last in DataBind, for header formula controls.
        ''' </summary>
        Public Overridable  Sub SetFormulaControls()
        End Sub
              
        ''' <summary>
        ''' Loads the records that ReportsTo points to for all rows in one call through the page,
        ''' instead of one lookup per row while binding.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()

            If IsNothing(Me.DataSource) Then
                Return
            End If
          
            Me.Page.PregetDfkaRecords(EmployeesTable.ReportsTo, Me.DataSource)
        End Sub
      
        ''' <summary>
        ''' Empty hook, called at the start of PreRender before any data is loaded.
        ''' </summary>
        Public Overridable  Sub RegisterPostback()
        End Sub


        ''' <summary>
        ''' A new evaluator is made for each call, with this control as caller and the given record
        ''' as its data. A Nothing result gives an empty string; otherwise the result is formatted
        ''' with the given format string, or converted with ToString when no format is passed.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As [String]
            Dim FE As new FormulaEvaluator()
             
            FE.DataSource = dataSourceForEvaluate
            FE.CallingControl = Me
            Dim result As object = FE.Evaluate(formula)

            If result Is Nothing Then return ""

            If format IsNot Nothing Then return BaseFormulaUtils.Format(result, format)

            return result.ToString()
        End Function
        
        ''' <summary>
        ''' Puts sorting back to the session-saved order or the default, and goes back to the first
        ''' page; PageSize and DeletedRecordIds are not changed.
        ''' </summary>
        Public Overridable Sub ResetControl()
           
          Me.CurrentSortOrder.Reset
        
          If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
          Else
            
            Me.CurrentSortOrder = New OrderBy(true, true)
            
          End If
          Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' Empty hook called by DataBind before the rows are bound.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
        
        End Sub
        
        ''' <summary>
        ''' Commits the table's rows. Rows marked for deferred deletion are deleted and visible rows
        ''' save their input. Hidden rows that were never marked, such as new rows hidden by
        ''' DeleteSelectedRecords, are dropped without saving.
        ''' </summary>
        Public Overridable  Sub SaveData()

          ' Save the data from the user interface to the DataSource.
            
            
          ' Save the data for each record
         For Each recCtl As EmployeesTableControlRow In Me.GetRecordControls()
            
          ' Do not save rows that have been deleted by the user.
          If Me.InDeletedRecordIds(recCtl) Then
            recCtl.Delete()
          Else If recCtl.Visible
            recCtl.SaveData()
          End If
         Next

          ' Reset the data to pick up the changes in the database.
         Me.DataChanged = True
         ' Both flags make the next PreRender reload from the database; ResetData also stops
         ' AddNewRecords from rebuilding the now-saved new rows.
         Me.ResetData = True
          ' Clear the deleted record ids since changes should be committed by now.
          For Each recCtl As EmployeesTableControlRow In Me.GetRecordControls()
            ' After saving, every row counts as existing, so a later deletion will record its id.
            recCtl.IsNewRecord = False
          
          Next
          ' The pending deletions were carried out in the loop above, so the list starts empty
          ' again.
          Me.DeletedRecordIds = Nothing
        End Sub
      
        ''' <summary>
        ''' Returns the live CurrentSortOrder instance, not a copy, so changes made by the sort
        ''' click handler show up in the next query.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            
           return Me.CurrentSortOrder 
           
        End Function
        
        ''' <summary>
        ''' Clears the table's shared InnerFilter and starts from an empty clause. The query clause,
        ''' when there is one, is ANDed in; with none, the clause stays empty.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            
            ' This CreateWhereClause is used for loading the data.
            EmployeesTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
             Dim qc As WhereClause
            qc = Me.CreateQueryClause
            If (Not IsNothing(qc)) Then
              wc.iAND(qc) 
            End If
             
            Return wc
           
        End Function
        
        ''' <summary>
        ''' This overload is used for search-control loads; here it builds the same clause as the
        ''' parameterless overload, and overrides can use the search arguments.
        ''' </summary>
        Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As string, AutoTypeAheadSearch As string, AutoTypeAheadWordSeparators As string) As WhereClause
            
            ' This CreateWhereClause is used for loading the data with SearchControl.
            EmployeesTable.Instance.InnerFilter = Nothing 
            Dim wc As WhereClause = New WhereClause()
            
            Dim AppRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
             
            Dim qc As WhereClause
            qc = Me.CreateQueryClause
            If (Not IsNothing(qc)) Then
              wc.iAND(qc) 
            End If
             
            Return wc
           
        End Function
        
        ''' <summary>
        ''' Returns no extra condition in this class; overrides return one to narrow every load.
        ''' </summary>
        protected Overridable Function CreateQueryClause() As WhereClause
            
            Return Nothing
           
        End Function
        
        ''' <summary>
        ''' Builds one type-ahead suggestion from resultItem. It finds prefixText, decides whether
        ''' the match counts under the search mode, and cuts a window of about columnLength
        ''' characters around it by the display mode. It trims the window at line breaks and adds it
        ''' in double quotes to resultList. It returns True only when a new entry was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem as String, columnLength as Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch as String, AutoTypeAheadWordSeparators as String, resultList as ArrayList) As Boolean
            ' Case-insensitive position of the prefix using upper-casing in the current culture;
            ' it is -1 when the prefix is absent and 0 when the item starts with it.
            Dim matchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim findResult As String = ""
            Dim bWholeWordsMatchFound As Boolean = False
            Dim result As Boolean = False
            
            ' In word-start mode a match inside a word does not count. AutoTypeAheadWordSeparators
            ' is used as a raw regex fragment placed before the escaped prefix, so it must be a
            ' valid pattern.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And matchIndex <> 0 Then
                Dim wordSeparators As String = AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText)
                Dim WholeWordsMatch As New System.Text.RegularExpressions.Regex(wordSeparators, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If WholeWordsMatch.IsMatch(resultItem) Then
                    ' The index moves to where the separator match starts, which can be a
                    ' character before the prefix itself.
                    matchIndex = WholeWordsMatch.Match(resultItem).Index
                    bWholeWordsMatchFound = True
                End If
                If resultItem.Chars(matchIndex).ToString() <> " " Then
                    ' If the match does not start at a space, \S* stretches it back to the start
                    ' of the word that holds the separator.
                    wordSeparators = "\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText)
                    Dim wholeMatch As New System.Text.RegularExpressions.Regex(wordSeparators, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If wholeMatch.IsMatch(resultItem) Then
                        matchIndex = wholeMatch.Match(resultItem).Index
                        bWholeWordsMatchFound = True
                    End If
                End If
            End If

            ' A match counts when it is at the start, when a whole-word match was found, or always
            ' in anywhere mode; these are non-short-circuit Or and And, so every test runs.
            If matchIndex = 0 Or bWholeWordsMatchFound = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' Example: "North Street 12" (15 characters) with the match at 6 and columnLength
                ' 10 leaves 9 characters, which fit, so it shows "...Street 12"; a 30-character
                ' item matched at 0 shows its first 7 characters plus "...".
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim anywhereWordRegex As New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        ' In anywhere mode the start is moved back to the beginning of the word
                        ' that holds the prefix.
                        If anywhereWordRegex.IsMatch(resultItem) Then
                            matchIndex = anywhereWordRegex.Match(resultItem).Index
                            bWholeWordsMatchFound = True
                        End If
                    End If
                    If (Len(resultItem) - matchIndex) <= columnLength Then
                        If matchIndex = 0 Then
                            findResult = resultItem
                        Else
                            findResult = "..." & resultItem.Substring(matchIndex, Len(resultItem) - matchIndex)
                        End If
                    Else
                        If matchIndex = 0 Then
                            findResult = resultItem.Substring(matchIndex, columnLength - 3) & "..."
                        Else
                            ' Six characters are held back for the leading and trailing ellipses,
                            ' so the text stays at columnLength.
                            findResult = "..." & resultItem.Substring(matchIndex, columnLength - 6) & "..."
                        End If

                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CInt rounds to even, so a columnLength of 7 gives 4 and 5 gives 2. Example:
                    ' columnLength 10, a 30-character item, a 3-character prefix at 12: no branch
                    ' before the last one applies, so it shows "..." plus characters 7 to 16 plus
                    ' "...".
                    Dim colIndx As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        findResult = resultItem
                    Else
                        If matchIndex + Len(prefixText) = columnLength Then
                            findResult = resultItem.Substring(0, columnLength) & "..."
                        ElseIf (Len(resultItem) - matchIndex) < colIndx Then
                            ' When the match is near the end, the window is the last columnLength
                            ' characters.
                            findResult = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                        ElseIf matchIndex <= colIndx Then
                            findResult = resultItem.Substring(0, columnLength) & "..."
                        Else
                            findResult = "..." & resultItem.Substring((matchIndex - colIndx), columnLength) & "..."
                        End If

                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' Moves matchIndex to the first whitespace after the match start, or to the
                    ' end, so the text ends at the end of the matched word. Example: "Main Road"
                    ' matched at 0 gives index 4 and "Main...".
                    Dim whitespaceRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If whitespaceRegex.IsMatch(resultItem, matchIndex + 1) Then
                        matchIndex = whitespaceRegex.Match(resultItem, matchIndex + 1).Index
                    Else
                        matchIndex = resultItem.Length
                    End If

                    If matchIndex > Len(resultItem) Then
                        matchIndex = Len(resultItem)
                    End If
                    If matchIndex <= columnLength Then
                        If matchIndex = Len(resultItem) Then
                            findResult = resultItem.Substring(0, matchIndex)
                        Else
                            findResult = resultItem.Substring(0, matchIndex) & "..."
                        End If

                    Else
                        If matchIndex = Len(resultItem) Then
                            ' When the word ends beyond columnLength, the window is the
                            ' columnLength minus 3 characters just before that end, after a
                            ' leading ellipsis.
                            findResult = "..." & resultItem.Substring(matchIndex - (columnLength - 3), columnLength - 3)
                        Else
                            findResult = "..." & resultItem.Substring((matchIndex - (columnLength - 6)), columnLength - 6) & "..."

                        End If
                    End If

                End If

                ' The prefix is searched again in the trimmed text so the line-break checks work
                ' around where it now sits.
                Dim findResultIndex As Integer = findResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                Dim newLineBeginsRegex As New System.Text.RegularExpressions.Regex("(" + ControlChars.Cr + ControlChars.Lf + "|" + ControlChars.Lf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim beginsIndex As Integer = -1
                ' Cuts the text at the first line break at or after the prefix, keeping a trailing
                ' ellipsis marker if there was one.
                If findResultIndex >= 0 AndAlso newLineBeginsRegex.IsMatch(findResult, findResultIndex) Then
                    beginsIndex = newLineBeginsRegex.Match(findResult, findResultIndex).Index
                End If
                If beginsIndex > -1 Then
                    If findResult.EndsWith("...") Then
                        findResult = findResult.Substring(0, beginsIndex) + "..."
                    Else
                        findResult = findResult.Substring(0, beginsIndex)
                    End If
                End If

                ' RightToLeft makes the search from findResultIndex go backwards, so it finds the
                ' last line break before the prefix.
                Dim newLineEndsRegex As New System.Text.RegularExpressions.Regex("(" + ControlChars.Cr + ControlChars.Lf + "|" + ControlChars.Lf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)

                Dim endsIndex As Integer = -1
                If findResultIndex >= 0 AndAlso newLineEndsRegex.IsMatch(findResult, findResultIndex) Then
                    endsIndex = newLineEndsRegex.Match(findResult, findResultIndex).Index
                End If

                If endsIndex > -1 Then
                    If findResult.StartsWith("...") Then
                        ' The match is run again to get its length, 2 for CR LF and 1 for LF, so
                        ' the whole break is dropped along with the text before it.
                        findResult = "..." + findResult.Substring(endsIndex + newLineEndsRegex.Match(findResult, findResultIndex).Length)
                    Else
                        findResult = findResult.Substring(endsIndex + newLineEndsRegex.Match(findResult, findResultIndex).Length)
                    End If
                End If

                If Not findResult Is Nothing Then
                    ' Duplicates are checked on the quoted form, so two items that trim to the
                    ' same text add only one entry.
                    If Not resultList.Contains("""" + findResult + """") Then
                        resultList.Add(("""" + findResult + """"))
                        result = True
                    End If
                End If
            End If
            Return result
        End Function
        
        ''' <summary>
        ''' Empty hook; without an override PageSize keeps its session or view-state value.
        ''' </summary>
        Protected Overridable Sub GetPageSize()
        
        End Sub
        
        ''' <summary>
        ''' Rebuilds the user's unsaved new rows as records from their text boxes, unless ResetData
        ''' is set. It puts AddNewRecord blank records before them and places all of these at the
        ''' front of DataSource. Matching UIData entries are added in the same positions.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
          
          Dim newRecordList As ArrayList = new ArrayList()
          Dim newRecordListUI As List(Of Hashtable) = New List(Of Hashtable)()
          
          ' Loop though all the record controls and if the record control
          ' does not have a unique record id set, then create a record
          ' and add to the list.
          If(Not Me.ResetData)
          ' This part runs only when ResetData is False; after a save or an immediate delete,
          ' new-row controls are not rebuilt.
          Dim rep As Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), Repeater)
          If rep Is Nothing Then
            Return
          End If

          
          For Each repItem As RepeaterItem In rep.Items
              
            Dim recControl As EmployeesTableControlRow = DirectCast(repItem.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
          
            ' Hidden rows, such as new rows removed with deferred deletion, are not carried
            ' forward.
            If Not recControl.Visible Then
            Continue For
          End If
          
                 
          ' Only non-empty text is parsed into its column, so blank inputs leave the new record's
          ' default value for that field.
          If recControl.IsNewRecord Then
            
            Dim rec As EmployeesRecord = New EmployeesRecord()
          
            
                  If recControl.Address.Text <> "" Then
                    rec.Parse(recControl.Address.Text, EmployeesTable.Address)
                  End If
                  If recControl.BirthDate.Text <> "" Then
                    rec.Parse(recControl.BirthDate.Text, EmployeesTable.BirthDate)
                  End If
                  If recControl.City.Text <> "" Then
                    rec.Parse(recControl.City.Text, EmployeesTable.City)
                  End If
                  If recControl.Country.Text <> "" Then
                    rec.Parse(recControl.Country.Text, EmployeesTable.Country)
                  End If
                  If recControl.EmailAddress.Text <> "" Then
                    rec.Parse(recControl.EmailAddress.Text, EmployeesTable.EmailAddress)
                  End If
                  If recControl.Extension.Text <> "" Then
                    rec.Parse(recControl.Extension.Text, EmployeesTable.Extension)
                  End If
                  If recControl.FirstName.Text <> "" Then
                    rec.Parse(recControl.FirstName.Text, EmployeesTable.FirstName)
                  End If
                  If recControl.HireDate.Text <> "" Then
                    rec.Parse(recControl.HireDate.Text, EmployeesTable.HireDate)
                  End If
                  If recControl.HomePhone.Text <> "" Then
                    rec.Parse(recControl.HomePhone.Text, EmployeesTable.HomePhone)
                  End If
                  If recControl.LastName.Text <> "" Then
                    rec.Parse(recControl.LastName.Text, EmployeesTable.LastName)
                  End If
                  If recControl.Notes.Text <> "" Then
                    rec.Parse(recControl.Notes.Text, EmployeesTable.Notes)
                  End If
                  If recControl.PostalCode.Text <> "" Then
                    rec.Parse(recControl.PostalCode.Text, EmployeesTable.PostalCode)
                  End If
                  If recControl.Region.Text <> "" Then
                    rec.Parse(recControl.Region.Text, EmployeesTable.Region)
                  End If
                  If recControl.ReportsTo.Text <> "" Then
                    rec.Parse(recControl.ReportsTo.Text, EmployeesTable.ReportsTo)
                  End If
                  If recControl.Title.Text <> "" Then
                    rec.Parse(recControl.Title.Text, EmployeesTable.Title)
                  End If
                  If recControl.TitleOfCourtesy.Text <> "" Then
                    rec.Parse(recControl.TitleOfCourtesy.Text, EmployeesTable.TitleOfCourtesy)
                  End If
                  
            ' The UI entry and the record are added together so both lists keep the same order.
            newRecordListUI.Add(recControl.PreservedUIData())
            newRecordList.Add(rec)
          End If
          
          Next
          End If

          ' Add any new record to the list.
           
          Dim index As Integer = 0
          ' Each blank record is inserted at index 0, so blanks come before rebuilt rows. Example:
          ' AddNewRecord 2 and one typed row give [blank, blank, typed].
          For index = 1 To AddNewRecord
          newRecordList.Insert(0,new EmployeesRecord())
          newRecordListUI.Insert(0, New Hashtable())
          Next           
          ' Zeroing the counter means the requested blank rows are added only once.
          AddNewRecord = 0
            

          ' Finally, add any new records to the DataSource.
          If newRecordList.Count > 0 Then
          
            ' New records go in front of the fetched or rebuilt page, keeping the fetched records
            ' in their order.
            Dim finalList As New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource  = CType(finalList.ToArray(GetType(EmployeesRecord)), EmployeesRecord())
          
          End If
          
          If newRecordListUI.Count > 0 Then
          ' UIData gets the same prefix, so index i still pairs with DataSource(i) in DataBind.
          Me.UIData.InsertRange(0, newRecordListUI)
          End If
        End Sub
        
        ''' <summary>
        ''' Builds a comma-separated list such as "[7],[12]"; new rows have no stored id and are
        ''' skipped.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As EmployeesTableControlRow)
            If rec.IsNewRecord() Then
              Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
              Me.DeletedRecordIds += ","
            End If

            Me.DeletedRecordIds += "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' The brackets stop partial matches: "[1]" is not found inside "[12]". An empty or Nothing
        ''' list means no row is marked.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As EmployeesTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Kept across postbacks in view state, read by DataBind to hide rows and by SaveData to
        ''' delete them.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        Private _DeletedRecordIds As String

'  Methods to set formula fields for Label columns
  
    Public Overridable Sub SetAddressLabel()

    End Sub
  
    ''' <summary>
    ''' Like SetAddressLabel and the others here, an empty hook called by DataBind once all rows are
    ''' bound.
    ''' </summary>
    Public Overridable Sub SetAgeLabel()

    End Sub
  
    Public Overridable Sub SetBirthDateLabel()

    End Sub
  
    Public Overridable Sub SetCityLabel()

    End Sub
  
    Public Overridable Sub SetCountryLabel()

    End Sub
  
    Public Overridable Sub SetEmailAddressLabel()

    End Sub
  
    Public Overridable Sub SetExtensionLabel()

    End Sub
  
    Public Overridable Sub SetFirstNameLabel()

    End Sub
  
    Public Overridable Sub SetHireDateLabel()

    End Sub
  
    Public Overridable Sub SetHomePhoneLabel()

    End Sub
  
    Public Overridable Sub SetLastNameLabel1()

    End Sub
  
    Public Overridable Sub SetNotesLabel()

    End Sub
  
    Public Overridable Sub SetPhotoLabel()

    End Sub
  
    Public Overridable Sub SetPostalCodeLabel()

    End Sub
  
    Public Overridable Sub SetRegionLabel()

    End Sub
  
    Public Overridable Sub SetReportsToLabel1()

    End Sub
  
    Public Overridable Sub SetTitleLabel()

    End Sub
  
    Public Overridable Sub SetTitleOfCourtesyLabel()

    End Sub
  

        ''' <summary>
        ''' LoadData and DataBind run inside one database transaction. Any error becomes a
        ''' JavaScript alert instead of an error page, and EndTransaction in Finally runs whether or
        ''' not something failed.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
          Try
            DbUtils.StartTransaction
           
            Me.RegisterPostback()
            ' Nothing is reloaded when the page already shows an error, so the user's posted input
            ' stays on screen; otherwise a refresh or either flag triggers a fresh load and bind.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                 
              ' Load the data from the the database if this is not a post back or
              ' data has been changed in code and needs to be refreshed.
              Me.LoadData()
              Me.DataBind()
              
            End If
           
           Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Writes the sort XML, page index, page size and deleted ids to session, in addition to
        ''' what the base class saves; Control_Init reads the first three back and then clears them.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
          MyBase.SaveControlsToSession()

          ' Save filter controls to values to session.

          
          If Me.CurrentSortOrder IsNot Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
          End If
          
          Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
          Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
          
          Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
          
        End Sub
        
          ''' <summary>
          ''' Keeps the current page's app-relative path in session for later requests.
          ''' </summary>
          Protected Sub SaveControlsToSession_Ajax()
          System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath

          End Sub

        ''' <summary>
        ''' Removes the same keys that SaveControlsToSession writes, after the base class clears its
        ''' own.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
          MyBase.ClearControlsFromSession()

          ' Clear filter controls values from the session.

          
          Me.RemoveFromSession(Me, "Order_By")
          Me.RemoveFromSession(Me, "Page_Index")
          Me.RemoveFromSession(Me, "Page_Size")
    
          Me.RemoveFromSession(Me, "DeletedRecordIds")
    
        End Sub

        ''' <summary>
        ''' On postback this runs after Init, so view-state values replace the ones restored from
        ''' session. A missing or blank sort string falls back to the default order.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
          MyBase.LoadViewState(savedState)

          Dim orderByStr As String = CType(ViewState("EmployeesTableControl_OrderBy"), String)
          
          If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
          Else
            Me.CurrentSortOrder = new OrderBy(true, true)
          End If
          
          Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
          If pageIndexStr IsNot Nothing Then
            Me.PageIndex = CInt(pageIndexStr)
          End If

          Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
          If pageSizeStr IsNot Nothing Then
            Me.PageSize = CInt(pageSizeStr)
          End If
          
          ' Restores the deferred-deletion list so hidden rows stay hidden and are deleted on the
          ' next save.
          DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
          
        End Sub

        ''' <summary>
        ''' State is written into ViewState before the base call, which is what packs ViewState, so
        ''' these values are included in what it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
       
          If Me.CurrentSortOrder IsNot Nothing Then
            ViewState("EmployeesTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
          End If
          
          ViewState("Page_Index") = Me.PageIndex
          ViewState("Page_Size") = Me.PageSize
          
          ViewState("DeletedRecordIds") = Me.DeletedRecordIds
          
          Return MyBase.SaveViewState()
        End Function

    
    ''' <summary>
    ''' Example: when sorted by another column, the first click sorts by EmailAddress ascending
    ''' only, and the next click reverses it to descending. DataChanged then makes PreRender reload
    ''' in the new order.
    ''' </summary>
    Public Overridable Sub EmailAddressLabel_Click(sender As Object, args As EventArgs) 
         
          Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(EmployeesTable.EmailAddress)

          If sortItem Is Nothing Then
          Me.CurrentSortOrder.Reset
          CurrentSortOrder.Add(EmployeesTable.EmailAddress, OrderByItem.OrderDir.Asc)
           
          Else
            ' Reverse the sort direction.
          sortItem.Reverse()
           
          End If

          
          Me.DataChanged = True
          
          
         End Sub
   ''' <summary>
   ''' One hashtable of preserved input per row, in the same order as DataSource; DataBind hands
   ''' entry i to row i.
   ''' </summary>
   Public Property UIData() As List(Of Hashtable)
       Get
           return Me._UIData 
       End Get
       Set(Value As List(Of Hashtable))
           Me._UIData = value
       End Set
   End Property 	      
   Dim _UIData As List(Of Hashtable) = New List(Of Hashtable)() 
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

        ''' <summary>
        ''' The setter also derives TotalPages: 1201 records at PageSize 500 gives Ceiling(2.402) =
        ''' 3. When PageSize is 0 or less, TotalPages is left as it was.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                 Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / PageSize))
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

        ''' <summary>
        ''' When True, LoadData always shows the last page, whatever PageIndex is.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

        ''' <summary>
        ''' Set by actions such as sorting and saving so that PreRender reloads and rebinds.
        ''' </summary>
        Public Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = false

        ''' <summary>
        ''' Besides making PreRender reload, it tells AddNewRecords not to rebuild new rows from
        ''' their controls.
        ''' </summary>
        Public Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = false

        ''' <summary>
        ''' Number of blank rows to put at the top on the next load; AddNewRecords sets it back to
        ''' 0.
        ''' </summary>
        Public Property AddNewRecord() As Integer
            Get
                Return Me._AddNewRecord
            End Get
            Set(ByVal value As Integer)
                Me._AddNewRecord = value
            End Set
        End Property
        Private _AddNewRecord As Integer = 0

        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing
      
              
        ''' <summary>
        ''' The records for the current page plus any new rows at the front; it is Nothing until
        ''' LoadData runs.
        ''' </summary>
        Public Property DataSource() As EmployeesRecord()
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value() As EmployeesRecord)
                Me._DataSource = value
            End Set
        End Property
        Private _DataSource() As EmployeesRecord = Nothing
        
      ''' <summary>
      ''' Each header-label property searches the control tree by ID on every get instead of caching
      ''' the control.
      ''' </summary>
      Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property AgeLabel() As System.Web.UI.WebControls.Label
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AgeLabel"), System.Web.UI.WebControls.Label)
        End Get
      End Property

      Public ReadOnly Property BirthDateLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      ''' <summary>
      ''' This header is a LinkButton, not a Literal; Control_Load wires its click to
      ''' EmailAddressLabel_Click.
      ''' </summary>
      Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.LinkButton
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
      End Property

      Public ReadOnly Property EmployeesTitle() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesTitle"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property ExtensionLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtensionLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property HireDateLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property LastNameLabel1() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel1"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property NotesLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NotesLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property ReportsToLabel1() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsToLabel1"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      Public ReadOnly Property TitleOfCourtesyLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesyLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
      

        ''' <summary>
        ''' Hands URL evaluation to the page, passing this control so expressions can be resolved
        ''' against it.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        ''' <summary>
        ''' Only URLs whose parameters target this control are processed. A URL holding "{"
        ''' placeholders needs a selected row, or the no-record-selected message is thrown.
        ''' Otherwise the URL is evaluated with the selected row's record, or with no record when
        ''' none is selected.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As EmployeesTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As EmployeesRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function
      
        ''' <summary>
        ''' Returns no row in this class, so any URL with placeholders handled by
        ''' EvaluateExpressions throws unless an override picks a row.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As EmployeesTableControlRow
          Return Nothing
        End Function

        ''' <summary>
        ''' Returns an empty typed array, so DeleteSelectedRecords throws its no-selection message
        ''' unless an override picks rows.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As EmployeesTableControlRow()
        
          Return CType(New ArrayList().ToArray(GetType(EmployeesTableControlRow)), EmployeesTableControlRow())
        End Function

        ''' <summary>
        ''' With deferDeletion, existing rows are marked in DeletedRecordIds and hidden until
        ''' SaveData, and new rows are just hidden. Without it, each row is deleted now and the
        ''' table reloads.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
          
          Dim recList() As EmployeesTableControlRow = Me.GetSelectedRecordControls()
          If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))    
          End If
          
          For Each recCtl As EmployeesTableControlRow In recList
            If deferDeletion Then
              If Not recCtl.IsNewRecord Then
              
                Me.AddToDeletedRecordIds(recCtl)
              
              End If
              ' Hiding the row is enough to drop a new row, because AddNewRecords and SaveData
              ' both skip hidden, unmarked rows.
              recCtl.Visible = False
            
            Else
            
              recCtl.Delete()
              
              ' Setting the DataChanged to True results in page reload from the database.
              ' In this case values in the database will be reflected on the page.
              ' Set it to True so that the page gets refreshed with data from the database.
              Me.DataChanged = True
              Me.ResetData = True
            End If
          Next
        End Sub

        ''' <summary>
        ''' Returns the row controls in repeater order, which is the same order as DataSource after
        ''' DataBind; it returns Nothing when the repeater cannot be found.
        ''' </summary>
        Public Function GetRecordControls() As EmployeesTableControlRow()
          Dim recList As ArrayList = New ArrayList()
          Dim list As Repeater = CType(Me.FindControl("EmployeesTableControlRepeater"), Repeater)
          Dim recCtl As EmployeesTableControlRow
          If list Is Nothing Then
            Return Nothing
          End If

          For Each item As RepeaterItem In list.Items
          
            recCtl = CType(item.FindControl("EmployeesTableControlRow"), EmployeesTableControlRow)
            recList.Add(recCtl)
          Next

          Return CType(recList.ToArray(GetType(EmployeesTableControlRow)), EmployeesTableControlRow())
        End Function
      


#Region "Helper Properties"
        
        ''' <summary>
        ''' Gives typed access to BaseApplicationPage members used here, such as ErrorOnPage and
        ''' PregetDfkaRecords; DirectCast throws if the hosting page is of another type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property
#End Region

End Class

End Namespace
