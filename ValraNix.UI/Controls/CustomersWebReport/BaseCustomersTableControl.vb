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


Namespace Controls.CustomersWebReport

#Region "Section 1: Do not modify this section."

Public Class BaseCustomersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Restores sort order and paging saved in session by SaveControlsToSession. The defaults
        ''' are page size 500 and page 0.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Initialize the table's current sort order.
            
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            
            End If
        
            ' Setup default pagination settings.
        
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "500"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' This must come after the reads above. It removes the saved state so it applies to
            ' one Init only.
            Me.ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
            ' Stores the page path under "AppRelativeVirtualPath", which the search overload of
            ' CreateWhereClause reads.
            Me.SaveControlsToSession_Ajax()

            ' Setup the sorting events.
            AddHandler Me.EmailAddressLabel.Click, AddressOf EmailAddressLabel_Click
        End Sub
        
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' A clause that says not to run the query yields only blank rows, and the count
                ' query is skipped.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(CustomersRecord)), CustomersRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Return
                End If

                ' Use CurrentSortOrder to specify custom sort order, otherwise 
                ' default order for the table will be used.
                Dim orderByClause As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' Get the total number of records to be displayed.
                Me.TotalRecords = Business.CustomersTable.GetRecordCount(wc)

                ' Make sure PageIndex, which is the page number, is within bounds.
                If (Me.TotalPages <= 0 OrElse Me.PageIndex < 0) Then
                    ' TotalPages is set by the TotalRecords setter from the current PageSize, so
                    ' GetPageSize must run before the count. With 1201 records and PageSize 500
                    ' there are 3 pages, so a PageIndex of 5 becomes 2.
                    Me.PageIndex = 0
                ElseIf (Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages) Then
                    Me.PageIndex = Me.TotalPages - 1
                End If

                If (Me.TotalRecords <= 0) Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(CustomersRecord)), CustomersRecord())
                Else If Me.AddNewRecord > 0 Then
                    Dim postdata As New ArrayList()
                    Dim recCtl As CustomersTableControlRow 
                    Dim rc As CustomersTableControlRow() = Me.GetRecordControls()

                    For Each recCtl In rc
                        If Not recCtl.IsNewRecord Then
                            recCtl.DataSource = recCtl.GetRecord()
                            recCtl.GetUIData()
                            postdata.Add(recCtl.DataSource)
                            ' UIData entries are added in the same order as DataSource, so
                            ' DataBind can pair them by index.
                            UIData.Add(recCtl.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = DirectCast(postdata.ToArray(GetType(CustomersRecord)), CustomersRecord())
                Else
                    ' Get the records from the database

                    Me.DataSource = Business.CustomersTable.GetRecords(wc, orderByClause, Me.PageIndex, Me.PageSize)
                End If
                ' Add records to the list if needed.
                Me.AddNewRecords()
                
            Catch ex As Exception
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " & ex.InnerException.Message 
                End If
                ' The new exception carries ex.InnerException, not ex, as its inner exception.
                Throw New Exception(msg, ex.InnerException)
            
            End Try
        End Sub

        ' Populate the UI controls.
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user-interface controls to values from
            ' the database record, so that they may be displayed on the form.
            
            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If (Me.DataSource Is Nothing) Then
                Return
            End If

            ' Setup the pagination controls.
            Me.BindPaginationControls()

            ' Call the Set methods for each controls on the panel

            Dim recCtl As CustomersTableControlRow 
            Dim rc As Repeater = DirectCast(Me.FindControl("CustomersTableControlRepeater"), Repeater)
            If (rc Is Nothing) Then
                Return
            End If
                            
            rc.DataSource = Me.DataSource
            rc.DataBind()
            Dim index As Integer = 0
            For Each repItem As RepeaterItem In rc.Items
                recCtl = DirectCast(repItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
                recCtl.DataSource = Me.DataSource(index)
                ' UIData can be shorter than DataSource, for example for rows freshly read from
                ' the database.
                If Me.UIData.Count > index Then
                    recCtl.PreviousUIData = Me.UIData(index)
                End If
                recCtl.DataBind()
                ' Rows pending deferred deletion stay bound but hidden, so SaveData can still find
                ' and delete them.
                recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
                index += 1
            Next 
                            
            Me.SetAddressLabel()
            Me.SetCompanyNameLabel1()
            Me.SetContactNameLabel()
            Me.SetContactTitleLabel()
            Me.SetCustomerIDLabel()
            Me.SetEmailAddressLabel()
            Me.SetFaxLabel()
            Me.SetPhoneLabel()
        
            ' setting the formula controls
            Me.SetFormulaControls()
        
        End Sub
        Public Overridable Sub SetFormulaControls()
        End Sub

        Overridable Sub RegisterPostback()
        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String _
                    , Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing _
                    , Optional ByVal format As String = Nothing) As String

            Dim evaluator As New FormulaEvaluator()
            evaluator.DataSource = dataSourceForEvaluate
            evaluator.CallingControl = Me
            Dim val As object = evaluator.Evaluate(formula)
            ' A null result gives an empty string, and a format is applied only when one is given.
            If (val Is Nothing) Then
                Return ""
            Else If (format IsNot Nothing) Then
                Return BaseFormulaUtils.Format(val, format)
            Else
                Return val.ToString()
            End If
        End Function

        ''' <summary>
        ''' Restores the session sort order, or the default, and returns to the first page.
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

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

        
        End Sub

        ''' <summary>
        ''' Deletes the queued rows and saves the visible ones. Hidden rows that are not queued,
        ''' such as removed new rows, are neither saved nor deleted.
        ''' </summary>
        Public Overridable Sub SaveData()
            For Each rc As CustomersTableControlRow In Me.GetRecordControls()

                ' Delete any pending deletes.
                If Me.InDeletedRecordIds(rc) Then
                    rc.Delete()

                Else If rc.Visible Then
                    rc.SaveData()
                End If
            Next
            
            ' Clear the deleted row Ids so that we don't try to delete the row again.
            Me.DataChanged = True
            ' ResetData makes the reload in PreRender skip carrying new rows over, and DataChanged
            ' triggers that reload.
            Me.ResetData = True
            For Each recCtl As CustomersTableControlRow in Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
            Me.DeletedRecordIds = Nothing
        End Sub
        Public Overridable Function CreateOrderBy() As OrderBy
            Return Me.CurrentSortOrder
        End Function

        Public Overridable Function CreateWhereClause() As WhereClause
            ' InnerFilter on CustomersTable.Instance is cleared before the clause is built.
            CustomersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Return wc
        End Function

        ''' <summary>
        ''' The search arguments do not change the returned clause.
        ''' </summary>
        Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String _
                                        , AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
            CustomersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
             
            Return wc
        End Function

        ''' <summary>
        ''' Formats one autosuggest item as a window of at most columnLength characters around the
        ''' matched prefix. It adds the item to resultList and returns True if it was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
                        ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, _
                        ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' charInx is the case-insensitive position of prefixText under the current culture, or
            ' -1. prefixText is matched as literal text, while AutoTypeAheadWordSeparators is
            ' inserted into regex patterns as it is, so the separators must be a valid pattern
            ' fragment such as a character class.
            Dim charInx As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim result As String = ""
            Dim blnCheckSeparator As Boolean = False 'this will be used to check space or _ existence in the string
            Dim itemAdded As Boolean = False        ' tells whether the item was added to the autosuggest list
            ' description we are finding the index of a word which start with current entered text
            ' if the option selected for the auto type ahead is wordsstartingwithsearchstring and 
            '   (a word separator like space or _ or start of the string is not present at the first letter of current entered text)
            If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) _
                    And (charInx <> 0)) Then
                '       we will start the search of current entered word from one char before the index found
                '       because we can find space_ the and enteredword (if the word is not at the beginning of the line) or just be entered word
                Dim regSrchCurrentWord As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' charInx moves to the separator just before the word. For "Old_Town Bakery" with
                ' prefix "town" and separators "[ _]", the match "_Town" gives 3.
                If (regSrchCurrentWord.IsMatch(resultItem)) Then
                    charInx = regSrchCurrentWord.Match(resultItem).Index
                    blnCheckSeparator = True
                End If
                ' when the word separator found is a space, no other checking is needed for the first char in the searchString
                If (resultItem.Chars(charInx).ToString() <> " ") Then
                    ' Widens the match back to the start of the whole non-space token. For
                    ' "Old_Town Bakery", "\S*[ _]town" matches from 0, so charInx becomes 0.
                    Dim regSrchCtrlCurrentWord As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (regSrchCtrlCurrentWord.IsMatch(resultItem)) Then
                        charInx = regSrchCtrlCurrentWord.Match(resultItem).Index
                        blnCheckSeparator = True
                    End If
                End If
            End If

            ' description: we handle cases:
            '       A. we have found index of word start with the current entered text (in beginning of the list)
            '       B. if this index has been found not at the beginning of the list then
            '           1. we have found index of entered word is  the prefix for another word (word separator found one char before word prefixText in the middle of string)
            '           2. we have found index of entered word as a sub part in the middle of any other word
            ' each time we try to find the first full word which is start with current entered text 
            If ((charInx = 0) Or (blnCheckSeparator) Or (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))) Then
                '****** description find one or more words displayed fully or partly (the part of word is after entering any sub string)
                '*******"\S*" & prefixText this regular expression will extract all symbols after prefix text which are not blank (we will get the part of current word after enetered sub part and all other symbols before first blank)
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    '****** description: if AutoTypeAheadDisplayFoundText equals to atBeginningofMatchedString display the found string at the beginning of the sting with the text ...
                    Dim regSrchBeginOfMatched As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    ' In anywhereinstring mode, charInx moves to the start of the token containing
                    ' the prefix. For "Northwind Traders" with prefix "wind", it becomes 0.
                    If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso regSrchBeginOfMatched.IsMatch(resultItem)) Then
                        charInx = regSrchBeginOfMatched.Match(resultItem).Index
                        blnCheckSeparator = True
                    End If
                    ' The window is columnLength characters including ellipses, so columnLength
                    ' must be at least 6.
                    If ((Len(resultItem) - charInx) <= columnLength) Then
                        If (charInx = 0) Then
                            result = resultItem
                        Else
                            result = "..." & resultItem.Substring(charInx, (Len(resultItem) - charInx))
                        End If
                    Else
                        If (charInx = 0) Then
                            ' The first columnLength - 3 characters leave room for the ellipsis.
                            ' With columnLength 20 that is 17 + 3 = 20.
                            result = resultItem.Substring(charInx, columnLength - 3) & "..."
                        Else
                            ' With columnLength 20, a 50-character item and charInx 10, this gives
                            ' "..." + 14 characters + "..." = 20 characters.
                            result = "..." & resultItem.Substring(charInx, columnLength - 6) & "..."
                        End If
                    End If
                Else If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    '****** description: if autoTypeAheadDisplayFoundText equals to inMiddleofMatchedString then display the string in the middle of the found string
                    '****** description: we want to divide by 2 the length of string that we display ColumnLength and we want to split into two parts
                    ' description: charInx is the index of the beginning of found substring
                    Dim sampleColumnLength As Integer = CInt(columnLength / 2)
                    ' sampleColumnLength is half the window; CInt rounds half to even, so 21 gives
                    ' 10 and 23 gives 12.
                    If (Len(resultItem) <= columnLength) Then
                        result = resultItem
                    Else If (charInx + Len(prefixText)) = columnLength Then
                        result = resultItem.Substring(0, columnLength) & "..."
                    Else If (Len(resultItem) - charInx) < sampleColumnLength Then
                        result = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                    Else If charInx <= sampleColumnLength Then
                        ' The match lies in the first half of the window, so the item is shown
                        ' from its start.
                        result = resultItem.Substring(0, columnLength) & "..."
                    Else
                        ' Centers the window on the match. With columnLength 20 and charInx 30,
                        ' this shows characters 20 to 39 between ellipses.
                        result = "..." & resultItem.Substring(charInx - sampleColumnLength, columnLength) & "..."
                    End If
                Else If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    '****** description: if AutoTypeAheadDisplayFoundText equals to atEndofMatchedString displaythe found string at the end of the sting with the text ...
                    '****** description: returns the index of the first character =" " or if this character was not found then will return the length of the resultItem
                    Dim srchFirstCharSpace As New Regex("\s", RegexOptions.IgnoreCase)
                    ' charInx moves to the first whitespace after the match start, or to the end
                    ' of the item, so the shown text ends at the end of the matched word.
                    If srchFirstCharSpace.IsMatch(resultItem, charInx + 1) Then
                        charInx = srchFirstCharSpace.Match(resultItem, charInx + 1).Index
                    Else
                        charInx = resultItem.Length
                    End If
                    If charInx > (Len(resultItem)) Then
                        charInx = (Len(resultItem))
                    End If
                    If charInx <= columnLength Then
                        'will take whole sting or just the characters located just before the end
                        If charInx = Len(resultItem) Then
                            result = resultItem.Substring(0, charInx)
                        Else
                            result = resultItem.Substring(0, charInx) & "..."
                        End If
                    Else
                        If charInx = Len(resultItem) Then
                            ' Shows the last columnLength - 3 characters. With length 40 and
                            ' columnLength 20, that is Substring(23, 17) after "...".
                            result = "..." & resultItem.Substring(charInx - (columnLength - 3), columnLength - 3)
                        Else
                            ' Shows the columnLength - 6 characters ending at the word end, with
                            ' ellipses on both sides.
                            result = "..." & resultItem.Substring(charInx - (columnLength - 6), columnLength - 6) & "..."
                        End If
                    End If

                End If

                ' description: begin trimming each line break in the result
                Dim charIndx As Integer = result.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

                ' cut off from the first match with first line break after 
                Dim lineBreakRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim begin As Integer = -1
                ' Cuts the result at the first line break at or after the match, keeping a
                ' trailing ellipsis if it had one.
                If charIndx >= 0 AndAlso (lineBreakRegex.IsMatch(result, charIndx)) Then
                    begin = lineBreakRegex.Match(result, charIndx).Index
                End If
                If (begin > -1) Then
                    If (result.EndsWith("...")) Then
                        result = result.Substring(0, begin) & "..."
                    Else
                        result = result.Substring(0, begin)
                    End If
                End If

                ' cut off up to the last line break before the match
                Dim regex1 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                ' The trailing cut above runs first because it removes only text after the match,
                ' so charIndx still points at the match here. Cutting the front first would shift
                ' it. With RightToLeft the scan starts at charIndx and moves left, so it finds the
                ' last line break before the match.
                Dim begin2 As Integer = -1
                If charIndx >= 0 AndAlso (regex1.IsMatch(result, charIndx)) Then
                    begin2 = regex1.Match(result, charIndx).Index
                End If

                If (begin2 > -1) Then
                    If (result.StartsWith("...")) Then
                        ' Drops everything up to and including that line break. The match length
                        ' is 2 for a CRLF matched as a unit and 1 for a bare LF.
                        result = "..." & result.Substring(begin2 + regex1.Match(result, charIndx).Length)
                    Else
                        result = result.Substring(begin2 + regex1.Match(result, charIndx).Length)
                    End If
                End If

                If Not result Is Nothing Then
                    ' description: if the searched text is already added to the list don't add it
                    If Not resultList.Contains("""" & result & """") Then
                        ' Items are added wrapped in double quotes.
                        resultList.Add("""" & result & """")
                        itemAdded = True
                    End If
                End If
            End If
            ' Returns False when nothing was added, including in wordsstartingwithsearchstring
            ' mode when the prefix is neither at the start nor after a separator.
            Return itemAdded
        End Function 'FormatSuggestions

        ' Get the page size from pagesize control.
        Protected Overridable Sub GetPageSize()
            ' This function will be overridden in the user control if a pagesize control 
            ' is used to get the pagesize.
        End Sub

        ''' <summary>
        ''' Rebuilds the rows the user added but has not saved yet, and prepends any requested blank
        ''' rows. The result is ordered as new blanks first, then carried-over new rows, then the
        ''' loaded records. For example, with carried rows A and B and AddNewRecord = 1, the order
        ''' is [blank, A, B, loaded...]. UIData gets the same inserts, so its indexes stay aligned
        ''' with DataSource.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
            
            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)()
            
            ' Loop though all the visible record controls and if the record control
            ' is a new record, then create a record and add to the list.
            
            If Not Me.ResetData Then
                Dim rc As Repeater = DirectCast(Me.FindControl("CustomersTableControlRepeater"), Repeater)
                If (rc Is Nothing) Then
                    ' Returning here leaves AddNewRecord unchanged and adds no blank rows.
                    Return
                End If
                
                For Each repItem As RepeaterItem in rc.Items
                
                    Dim recControl As CustomersTableControlRow = DirectCast(repItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)

                    ' A hidden new row was removed with deferred deletion, so dropping it here
                    ' discards it.
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                        Dim rec As CustomersRecord = New CustomersRecord()
            
                        ' Empty text is not parsed, so the field keeps the value of a freshly
                        ' constructed record.
                        If (recControl.Address.Text <> "") Then
                            rec.Parse(recControl.Address.Text, CustomersTable.Address)
                        End If
                        If (recControl.CompanyName.Text <> "") Then
                            rec.Parse(recControl.CompanyName.Text, CustomersTable.CompanyName)
                        End If
                        If (recControl.ContactName.Text <> "") Then
                            rec.Parse(recControl.ContactName.Text, CustomersTable.ContactName)
                        End If
                        If (recControl.ContactTitle.Text <> "") Then
                            rec.Parse(recControl.ContactTitle.Text, CustomersTable.ContactTitle)
                        End If
                        If (recControl.CustomerID.Text <> "") Then
                            rec.Parse(recControl.CustomerID.Text, CustomersTable.CustomerID)
                        End If
                        If (recControl.EmailAddress.Text <> "") Then
                            rec.Parse(recControl.EmailAddress.Text, CustomersTable.EmailAddress)
                        End If
                        If (recControl.Fax.Text <> "") Then
                            rec.Parse(recControl.Fax.Text, CustomersTable.Fax)
                        End If
                        If (recControl.Phone.Text <> "") Then
                            rec.Parse(recControl.Phone.Text, CustomersTable.Phone)
                        End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            
            ' Add any new empty record.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New CustomersRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Reset so the requested blank rows are added only once.
            Me.AddNewRecord = 0
            
            ' Finally, add any new records to the DataSource.
            If (newRecordList.Count > 0) Then
                Dim finalList As New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)
    
                Me.DataSource = DirectCast(finalList.ToArray(GetType(CustomersRecord)), CustomersRecord())
            End If
            If (newUIDataList.Count > 0) Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        
        End Sub


    ''' <summary>
    ''' Queues an existing row for deletion on the next SaveData. New rows are skipped because they
    ''' have no stored record. Ids are kept as "[id1],[id2]". The brackets make the lookup in
    ''' InDeletedRecordIds match whole ids only, so "[1]" is not found inside "[12]". Adding the
    ''' same row twice appends it again, which does not change the lookup.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As CustomersTableControlRow)
        If rec.IsNewRecord Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As CustomersTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set
                Me._DeletedRecordIds = Value
            End Set
        End Property

        Private _DeletedRecordIds As String
        
        Public Overridable Sub SetAddressLabel()
         
        End Sub
        Public Overridable Sub SetCompanyNameLabel1()
         
        End Sub
        Public Overridable Sub SetContactNameLabel()
         
        End Sub
        Public Overridable Sub SetContactTitleLabel()
         
        End Sub
        Public Overridable Sub SetCustomerIDLabel()
         
        End Sub
        Public Overridable Sub SetEmailAddressLabel()
         
        End Sub
        Public Overridable Sub SetFaxLabel()
         
        End Sub
        Public Overridable Sub SetPhoneLabel()
         
        End Sub
            
        ' Control Methods
        
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles MyBase.PreRender
        ' Errors are shown to the user as a script alert instead of being thrown. The transaction
        ' is always ended in Finally.
        Try

            DbUtils.StartTransaction()

            Me.RegisterPostback()

            ' The grid is reloaded only when there is no error on the page. After an error the
            ' posted values stay on screen.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the grid 
                ' and clear out the DataChanged and ResetData, if necessary

                Me.LoadData()
                Me.DataBind()
            End If

        Catch ex As Exception
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
                
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save the sort order and pagination values to session.
            
            If (Not CurrentSortOrder Is Nothing) Then
                ' Stored as XML, which Control_Init reads back with OrderBy.FromXmlString.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
            
        End Sub
        
        Protected Sub SaveControlsToSession_Ajax()
            Dim uri As String = Me.Page.AppRelativeVirtualPath
            HttpContext.Current.Session("AppRelativeVirtualPath") = uri
        End Sub
            
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
                
            ' Clear the sort order and pagination values from the session.
            
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
        
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        
        End Sub
        
        ''' <summary>
        ''' On postback this runs after Init, so view state values replace the ones read from
        ''' session.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            
            Dim orderByStr As String = CType(ViewState("CustomersTableControl_OrderBy"), String)
            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(true, true)
            End If
                

            Dim pageIndexStr As String  = CType(ViewState("Page_Index"), String)
            If pageIndexStr IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexStr)
            End If
            
            Dim pageSizeStr As String  = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If
            
            DeletedRecordIds = CStr(ViewState("DeletedRecordIds"))
        
        End Sub

        ''' <summary>
        ''' Values are written before the base call so that they are included in the saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
                        
            If (Not Me.CurrentSortOrder Is Nothing) Then
                Me.ViewState("CustomersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize
        
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState
        End Function
        
        ' event handler for LinkButton
        Public Overridable Sub EmailAddressLabel_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' A field not yet in the sort replaces every other sort field, so only EmailAddress
            ' ascending remains.
            Dim sorter As OrderByItem = Me.CurrentSortOrder.Find(CustomersTable.EmailAddress)

            If (sorter Is Nothing) Then
                ' There is no current sort order for this field.  Add it with Ascending direction.
                Me.CurrentSortOrder.Reset()
                Me.CurrentSortOrder.Add(CustomersTable.EmailAddress, OrderByItem.OrderDir.Asc)
            Else
                ' Ascending -> Descending -> None -> Ascending -> ...
                ' Use OrderByItem.Reverse() method to handle this cycle.
                sorter.Reverse()
            End If

            ' Makes PreRender reload the grid in the new order.
            Me.DataChanged = True
            
        End Sub


        Public Property UIData() As System.Collections.Generic.List(Of Hashtable)
            Get
                Return Me._UIData
            End Get
            set
                Me._UIData = value
            End Set
        End Property
        Private _UIData As New System.Collections.Generic.List(Of Hashtable)

        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal Value As Integer)
                Me._PageSize = Value
            End Set
        End Property
        
        Private _PageSize As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal Value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        
        Private _PageIndex As Integer
        
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' A PageSize of 0 would divide by zero; in that case TotalPages keeps its previous
                ' value.
                If Me.PageSize > 0 Then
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
        
        Private _DataChanged As Boolean = false
        
        Public Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal Value As Boolean)
                Me._ResetData = Value
            End Set
        End Property
        
        Private _ResetData As Boolean = false

        Public Property AddNewRecord() As Integer
            Get
                Return Me._AddNewRecord
            End Get
            Set(ByVal Value As Integer)
                Me._AddNewRecord = Value
            End Set
        End Property
        
        Private _AddNewRecord As Integer = 0

        Public Property CurrentSortOrder() As OrderBy
            Get 
                Return Me._CurrentSortOrder
            End Get
            Set (ByVal Value As OrderBy)
                Me._CurrentSortOrder = Value
            End Set 
        End Property

        Private _CurrentSortOrder As OrderBy = Nothing

        ' Establish the table instance
        Public Property DataSource() As ValraNix.Business.CustomersRecord ()
            Get 
                Return Me._DataSource
            End Get
            Set (ByVal Value As ValraNix.Business.CustomersRecord ())
                Me._DataSource = Value
            End Set 
        End Property

        Private _DataSource() As ValraNix.Business.CustomersRecord = Nothing
        
''' <summary>
''' These properties look up the control by ID on every access and return Nothing when it is not
''' found.
''' </summary>
Public ReadOnly Property AddressLabel() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), Literal)
        End Get
    End Property

Public ReadOnly Property CompanyNameLabel1() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyNameLabel1"), Literal)
        End Get
    End Property

Public ReadOnly Property ContactNameLabel() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactNameLabel"), Literal)
        End Get
    End Property

Public ReadOnly Property ContactTitleLabel() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitleLabel"), Literal)
        End Get
    End Property

Public ReadOnly Property CustomerIDLabel() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), Literal)
        End Get
    End Property

Public ReadOnly Property CustomersTitle() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersTitle"), Literal)
        End Get
    End Property

Public ReadOnly Property EmailAddressLabel() As LinkButton
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), LinkButton)
        End Get
    End Property

Public ReadOnly Property FaxLabel() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), Literal)
        End Get
    End Property

Public ReadOnly Property PhoneLabel() As Literal
        Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), Literal)
        End Get
    End Property


        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As CustomersTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As CustomersRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            return url
        End Function

        Public Overridable Function GetSelectedRecordControl() As CustomersTableControlRow
        
            ' Returns Nothing here, so EvaluateExpressions throws for a URL containing "{".
            Return Nothing
          
        End Function

        Public Overridable Function GetSelectedRecordControls() As CustomersTableControlRow()
        
            ' Returns an empty array here, so DeleteSelectedRecords always throws unless
            ' overridden.
            Return DirectCast(New ArrayList().ToArray(GetType(CustomersTableControlRow)), CustomersTableControlRow())
          
        End Function

        ''' <summary>
        ''' With deferDeletion, rows are only queued and hidden, and SaveData deletes them.
        ''' Otherwise each row is deleted now and the grid reloads.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As CustomersTableControlRow = Me.GetSelectedRecordControls()
            if recList.Length = 0 Then
            ' Localization.
                Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If
                
            For Each recCtl As CustomersTableControlRow In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    recCtl.Visible = False
                    
                Else
                
                    recCtl.Delete()
                    
                   ' Tell the control to refresh the list
                   Me.DataChanged = true
                   Me.ResetData = true
                    
                End If
            Next
        
        End Sub
        
        ''' <summary>
        ''' Returns Nothing when the repeater is missing, or an empty array when it has no items.
        ''' </summary>
        Public Function GetRecordControls() As CustomersTableControlRow()
           
            Dim recList As ArrayList = New ArrayList()
            Dim rc As Repeater = DirectCast(Me.FindControl("CustomersTableControlRepeater"), Repeater)
            If (rc Is Nothing) Then
                Return Nothing
            End If
            Dim recCtl As CustomersTableControlRow
            For Each repItem As RepeaterItem In rc.Items
                recCtl = DirectCast(repItem.FindControl("CustomersTableControlRow"), CustomersTableControlRow)
                recList.Add(recCtl)
            Next
            
            Return DirectCast(recList.ToArray(GetType(CustomersTableControlRow)), CustomersTableControlRow())
        End Function

        ''' <summary>
        ''' DirectCast throws InvalidCastException if the hosting page does not derive from
        ''' BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property

End Class

#End Region

  
End Namespace
