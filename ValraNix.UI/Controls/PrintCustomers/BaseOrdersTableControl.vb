#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.PrintCustomers

#Region "Section 1: Do not modify this section."
''' <summary>
''' Table control for the orders of the customer shown on the page. Sort order, page index and page
''' size come from session once in Control_Init, then from view state on postbacks. PreRender
''' reloads and rebinds when the page is refreshed, data changed or a reset was requested.
''' </summary>
Public Class BaseOrdersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Reads sort and paging from session before ClearControlsFromSession removes those keys.
        ''' Swapping the two steps would always give the defaults: default sort, page size 1000,
        ''' page 0.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, True)
            
            End If
            ' Stored by SaveControlsToSession as PageSize.ToString(), so CInt parses back the same
            ' number.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "1000"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' Clearing right after reading means the session values apply to one request only.
            ' Later postbacks take sort, page and deletions from view state instead.
            Me.ClearControlsFromSession()
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
           ' Runs on every load, so the session always holds the path of the page that last loaded
           ' this control. The typeahead overload of CreateWhereClause reads this key.
           Me.SaveControlsToSession_Ajax()
        End Sub

#Region "LoadData Methods"

        '
        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery is False when CreateWhereClause found no customer record on the page.
                ' The table then shows only requested new rows, with no count and no query.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = CType(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Return
                End If

                ' Call OrderBy to determine the order using Request.QueryString and/or the sort
                ' expressions provided in the columns collection of Orders table control. 
                Dim orderBy As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' Get the total number of records to be displayed.
                Me.TotalRecords = OrdersTable.GetRecordCount(wc)

                ' Make sure PageIndex (current page) is within bounds.
                If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                    ' TotalPages is recomputed only when PageSize > 0. Example: 25 records at page
                    ' size 10 give 3 pages, so a stored PageIndex of 5 becomes 2.
                    Me.PageIndex = 0
                ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                    ' DisplayLastPage is True when current page is deleted.
                    Me.PageIndex = Me.TotalPages - 1
                End If

                ' Retrieve the records and set the table DataSource.
                ' Only PageSize records are fetched starting at PageIndex (zero based).
                If Me.TotalRecords <= 0 Then
                    ' No records matching query. Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = CType(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                ElseIf Me.AddNewRecord > 0 Then
                    ' Get the records from the posted data
                    Dim postdata As New ArrayList()
                    ' When new blank rows are requested, existing rows are rebuilt from the posted
                    ' row controls rather than the database, so unsaved edits survive the
                    ' insertion. New rows are skipped here because AddNewRecords collects them
                    ' from the repeater.
                    For Each rc As OrdersTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            postdata.Add(rc.DataSource)
                            ' UIData is filled in the same order as DataSource. DataBind pairs the
                            ' two lists by index.
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = CType(postdata.ToArray(GetType(OrdersRecord)), OrdersRecord())
                Else
                    ' Get the records from the database
                    Me.DataSource = OrdersTable.GetRecords(wc, orderBy, Me.PageIndex, Me.PageSize)
                End If

                ' Add records to the list if needed.
                Me.AddNewRecords()
            Catch ex As Exception
                ' Report the error message to the end user
                Dim errMsg As String = ex.Message
                ' The inner message is appended to the outer one. The rethrown exception keeps the
                ' original inner exception, not the caught one. PreRender shows its message as an
                ' alert.
                If ex.InnerException IsNot Nothing Then
                    errMsg &= " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(errMsg, ex.InnerException)
            End Try
        End Sub

#End Region

#Region "DataBind Methods"

    '
    ' To customize, override this method in OrdersTableControl.
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from the
        ' database record for each row in the table. To do this, it calls the DataBind 
        ' for each of the rows. It also prefetches any foreign key values, and sets the
        ' visibility of the rows based on whether they are 
            'deleted (not visible) or not.

        ' Call the base class's method first.
        MyBase.DataBind()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no DataSource, pagination, rows, calculated labels and SetFormulaControls are
            ' all left unbound.
            Return
        End If

        ' Runs before any row binds and receives the whole DataSource for each of the four foreign
        ' key columns.
        Me.PreFetchForeignKeyValues()

        ' Setup the pagination controls.
        Me.BindPaginationControls()

        Dim index As Integer = 0

        ' Call DataBind for the control portion of the row.

            Dim rep As Repeater = DirectCast(Me.FindControl("OrdersTableControlRepeater"), Repeater)

            ' Without the repeater, the calculated labels and SetFormulaControls are skipped as
            ' well.
            If rep Is Nothing Then
                Return
            End If
            rep.DataSource = Me.DataSource
            rep.DataBind()

            For Each repItem As RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)

                ' Relies on the repeater producing one item per DataSource element in the same
                ' order, since it was just bound to that same array.
                recControl.DataSource = Me.DataSource(index)
                    ' UIData can be shorter than DataSource. Rows read from the database have no
                    ' entry, so only the leading new or posted rows get PreviousUIData.
                    If Me.UIData.Count > index Then
                        recControl.PreviousUIData = Me.UIData(index)
                    End If

                recControl.DataBind()
                ' Rows pending deferred deletion stay in the repeater but hidden. They still post
                ' back, so SaveData can find and delete them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)

                index += 1

                Next



        ' Process any calculated fields.
        Me.SetAuditLabel()
        Me.SetEmployeeIDLabel()
        Me.SetFreightLabel()
        Me.SetOrderDateLabel()
        Me.SetRequiredDateLabel()
        Me.SetShipAddressLabel()
        Me.SetShipCityLabel()
        Me.SetShipCountryLabel()
        Me.SetShipNameLabel()
        Me.SetShippedDateLabel()
        Me.SetShipPostalCodeLabel()
        Me.SetShipRegionLabel()
        Me.SetShipViaLabel()

        ' Called after every row and label is bound, so overrides see the final bound state.
        Me.SetFormulaControls()

    End Sub
    
'
    Public Overridable Sub SetFormulaControls()
        ' To customize, override this method in OrdersTableControl.
    End Sub

    '
    Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If
        ' Preetch any foreign key values.
        Me.Page.PregetDfkaRecords(OrdersTable.CreatedBy, Me.DataSource)
        Me.Page.PregetDfkaRecords(OrdersTable.EmployeeID, Me.DataSource)
        Me.Page.PregetDfkaRecords(OrdersTable.ShipVia, Me.DataSource)
        Me.Page.PregetDfkaRecords(OrdersTable.UpdatedBy, Me.DataSource)

    
    End Sub

#End Region

#Region "Postback Data Handling"

        '
        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub RegisterPostback()
            
        End Sub

#End Region

#Region "Formula Processing"

        '
        ' Evaluates a formula and returns the results based on 
        ' dataSourceForEvaluate.
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

            ' A Nothing result yields an empty string. The format is applied only when one is
            ' passed; otherwise ToString is used.
            Dim fe As New FormulaEvaluator()
            fe.DataSource = dataSourceForEvaluate
            fe.CallingControl = Me
            Dim result As Object

            result = fe.Evaluate(formula)

            If result Is Nothing Then
                Return ""
            End If

            If Not format Is Nothing Then
                Return BaseFormulaUtils.Format(result, format)
            End If

            Return result.ToString()
        End Function

#End Region

#Region "Reset Control"

        '
        ' To customize, override this method in OrdersTableControl.
        Public Overridable Sub ResetControl()
            ' Set the sort to the default sort order.
            Me.CurrentSortOrder.Reset()
            ' Falls back to the default sort when no order is saved in session. Page size is kept;
            ' only the page index returns to the first page.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, True)
            
            End If
            Me.PageIndex = 0
                  End Sub

#End Region

#Region "LoadData and CreateWhereClause"

            '
            Protected Overridable Sub BindPaginationControls()
            End Sub
#End Region

#Region "Save, Delete and Add New Records"
'
        Public Overridable Sub SaveData()
        
            ' To customize, override this method in OrdersTableControl.

            ' First persist any changes.
            For Each rc As OrdersTableControlRow In Me.GetRecordControls()
                ' The deletion check comes first, so a hidden row pending deletion is deleted, not
                ' saved. Other hidden rows are neither saved nor deleted.
                If Me.InDeletedRecordIds(rc) Then
                    ' Delete any pending deletes.
                    rc.Delete()
                ElseIf rc.Visible Then
                    rc.SaveData()
                End If
            Next

            ' Set DataChanged to True so that LoadData() is called by the PreRender event
            ' handler before any subsequent output is done.
            Me.DataChanged = True
            ' ResetData also makes AddNewRecords skip collecting the repeater's new rows on the
            ' reload, so just-saved rows are not shown again as new rows.
            Me.ResetData = True

            ' Set IsNewRecord to False for all records, since everything has been saved
            ' and is no longer considered new.
            For Each rc As OrdersTableControlRow In Me.GetRecordControls()
                ' Every row is now treated as existing, so later deletions are recorded by id.
                rc.IsNewRecord = False
            Next

            ' Reset the Deleted Record IDs field.
            Me.DeletedRecordIds = Nothing
        End Sub
    
        '
        Public Overridable Function CreateOrderBy() As OrderBy
        
            ' To customize, override this method in OrdersTableControl.
            Return Me.CurrentSortOrder
        
        End Function

    
        '
        Public Overridable Function CreateWhereClause() As WhereClause
        
            ' To customize, override this method in OrdersTableControl.

            OrdersTable.Instance.InnerFilter = Nothing
            ' The filter comes from the CustomersRecordControl found anywhere on the page.
            Dim wc As WhereClause = New WhereClause()
            ' Restrict the orders to the customer shown on the page.

                Dim kv As KeyValue = new KeyValue
                Dim formCtl As CustomersRecordControl = DirectCast(MiscUtils.FindControlRecursively(Page, "CustomersRecordControl"), CustomersRecordControl)
                                ' If the control, its record or its CustomerID is missing,
                                ' RunQuery is set to False and the method returns early. The
                                ' session key below is then not rewritten and keeps its earlier
                                ' value.
                                if Not IsNothing(formCtl) AndAlso Not IsNothing(formCtl.GetRecord()) AndAlso Not IsNothing(formCtl.GetRecord().CustomerID) Then
                                    wc.iAND(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, formCtl.GetRecord().CustomerID.ToString())
                                    kv.AddElement(OrdersTable.CustomerID.InternalName, formCtl.GetRecord().CustomerID.ToString())
                                Else
                                    wc.RunQuery = False
                                    Return wc
                                End If
                ' Stored as key XML so the typeahead overload can rebuild the same customer filter
                ' without looking up the customer control.
                System.Web.HttpContext.Current.Session("OrdersTableControlWhereClause") = kv.ToXmlString()

            Return wc
        
        End Function


        '
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            ' To customize, override this method in OrdersTableControl.
            OrdersTable.Instance.InnerFilter = Nothing

            ' The filter here comes only from the session key written by the parameterless
            ' overload. When that key is absent or not key XML, the clause has no condition.
            Dim wc As New WhereClause()
            Dim AppRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            Dim whereClauseXML As String = DirectCast(System.Web.HttpContext.Current.Session("OrdersTableControlWhereClause"), String)
            If whereClauseXML IsNot Nothing AndAlso BaseClasses.Data.KeyValue.IsXmlKey(whereClauseXML) Then
                    Dim kv As KeyValue = KeyValue.XmlToKey(whereClauseXML)
                    If Not IsNothing(kv) AndAlso kv.ContainsColumn(OrdersTable.CustomerID) Then
                        wc.iAND(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, kv.GetColumnValue(CType(OrdersTable.CustomerID, BaseColumn)).ToString())
                    End If
                End If

            Return wc
        
        End Function


    
#End Region

#Region "Typeahead code"
        '
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
            ' Case-insensitive in the current culture. The value is -1 when the prefix does not
            ' occur in the item.
            Dim FoundTextStart As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim indexOfFirstRegExChar As Integer = -1
            Dim textDisplayed As String = ""
            Dim startFromWordBeginning As Boolean = False
            Dim EOL As Boolean = False
        ' search for word boundary
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And FoundTextStart <> 0 Then
            ' AutoTypeAheadWordSeparators is joined into the pattern as it stands and read as
            ' regular expression syntax; prefixText is escaped so it matches literally.
            Dim wordStartRegex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If wordStartRegex.IsMatch(resultItem) Then
                FoundTextStart = wordStartRegex.Match(resultItem).Index
                startFromWordBeginning = True
            End If
            If resultItem(FoundTextStart).ToString() <> " " Then
                Dim wordPrefixRegex As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordPrefixRegex.IsMatch(resultItem) Then
                    FoundTextStart = wordPrefixRegex.Match(resultItem).Index
                    startFromWordBeginning = True
                End If
            End If
        End If

        ' A suggestion is produced only for a match at position 0, at a word start, or in
        ' anywhere-in-string mode. Otherwise nothing is added and False is returned.
        If FoundTextStart = 0 Or startFromWordBeginning Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' starting from beginning of found text
                    Dim reg As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If reg.IsMatch(resultItem) Then
                            FoundTextStart = reg.Match(resultItem).Index
                            startFromWordBeginning = True
                        End If
                    End If
                    ' Example with columnLength 25: a 30-character item matched at 10 leaves 20
                    ' characters, which fit, so the result is "..." plus those 20. At match 0, a
                    ' 40-character item shows its first 22 characters plus "...". At a later
                    ' match, 6 characters are reserved for both ellipses, leaving 19.
                    If Microsoft.VisualBasic.Len(resultItem) - FoundTextStart <= columnLength Then
                        ' if substring from found string has less characters than column length
                        If FoundTextStart = 0 Then
                            textDisplayed = resultItem
                        Else
                            textDisplayed = "..." & resultItem.Substring(FoundTextStart, Microsoft.VisualBasic.Len(resultItem) - FoundTextStart)
                        End If
                    Else
                        If FoundTextStart = 0 Then
                            textDisplayed = resultItem.Substring(FoundTextStart, columnLength - 3) & "..."
                        Else
                            textDisplayed = "..." & resultItem.Substring(FoundTextStart, columnLength - 6) & "..."
                        End If
                    End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' putting found text in the middle
                    Dim textCentered As Integer = CInt(columnLength / 2)
                    ' CInt rounds half to even, so columnLength 25 centres on 12 and 27 on 14.
                    ' Example for the last branch: columnLength 20, match at 40 in a 100-character
                    ' item shows characters 30 to 49 between ellipses.
                    If Microsoft.VisualBasic.Len(resultItem) <= columnLength Then
                        textDisplayed = resultItem
                    ElseIf FoundTextStart + Microsoft.VisualBasic.Len(prefixText) = columnLength Then
                        textDisplayed = resultItem.Substring(0, columnLength) & "..."
                    ElseIf (Microsoft.VisualBasic.Len(resultItem) - FoundTextStart) < textCentered Then
                        textDisplayed = "..." & resultItem.Substring(Microsoft.VisualBasic.Len(resultItem) - columnLength, columnLength)
                    ElseIf FoundTextStart <= textCentered Then
                        textDisplayed = resultItem.Substring(0, columnLength) & "..."
                    Else
                        textDisplayed = "..." & resultItem.Substring(FoundTextStart - textCentered, columnLength) & "..."
                    End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' displaying found text at end of string
                    Dim whitespaceRegex As New Regex("\s", RegexOptions.IgnoreCase)
                    ' Moves the cut to the first whitespace after the match start, or to the end
                    ' of the item. Example: "red apple pie" matched at 4 cuts at 9, giving "red
                    ' apple..." when columnLength is at least 9.
                    If whitespaceRegex.IsMatch(resultItem, FoundTextStart + 1) Then
                        FoundTextStart = whitespaceRegex.Match(resultItem, FoundTextStart + 1).Index
                    Else
                        FoundTextStart = resultItem.Length
                    End If
                    If FoundTextStart > Microsoft.VisualBasic.Len(resultItem) Then
                        FoundTextStart = Microsoft.VisualBasic.Len(resultItem)
                    End If
                    If FoundTextStart <= columnLength Then
                        If FoundTextStart = Microsoft.VisualBasic.Len(resultItem) Then
                            textDisplayed = resultItem.Substring(0, FoundTextStart)
                        Else
                            textDisplayed = resultItem.Substring(0, FoundTextStart) + "..."
                        End If
                    Else
                        If FoundTextStart = Microsoft.VisualBasic.Len(resultItem) Then
                            ' Past columnLength, only the last columnLength - 3 characters before
                            ' the cut are shown, or columnLength - 6 when both ellipses are
                            ' needed.
                            textDisplayed = "..." + resultItem.Substring(FoundTextStart - (columnLength - 3), columnLength - 3)
                        Else
                            textDisplayed = "..." + resultItem.Substring(FoundTextStart - (columnLength - 6), columnLength - 6) + "..."
                        End If
                    End If
                End If

            ' the following code helps eliminating double new lines from showing in the drop down list
            Dim prefixTextLocation As Integer = textDisplayed.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' Together with the right-to-left search below, this keeps only the line that contains
            ' the prefix, so multi-line values show as one line. A trailing or leading "..." is
            ' put back after the cut.
            Dim whereEOL As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            indexOfFirstRegExChar = -1
            ' prefixTextLocation stays valid after this cut, because only text after it is
            ' removed.
            If prefixTextLocation >= 0 AndAlso whereEOL.IsMatch(textDisplayed, prefixTextLocation) Then
                indexOfFirstRegExChar = whereEOL.Match(textDisplayed, prefixTextLocation).Index
            End If
            If indexOfFirstRegExChar > -1 Then
                If textDisplayed.EndsWith("...") Then
                    textDisplayed = textDisplayed.Substring(0, indexOfFirstRegExChar) + "..."
                Else
                    textDisplayed = textDisplayed.Substring(0, indexOfFirstRegExChar)
                End If
            End If
            Dim whereBeginningEOL As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim indexOfFirstRegExCharFromBeginning As Integer = -1
            If prefixTextLocation >= 0 AndAlso whereBeginningEOL.IsMatch(textDisplayed, prefixTextLocation) Then
                indexOfFirstRegExCharFromBeginning = whereBeginningEOL.Match(textDisplayed, prefixTextLocation).Index
            End If
            If indexOfFirstRegExCharFromBeginning > -1 Then
                If textDisplayed.StartsWith("...") Then
                    textDisplayed = "..." + textDisplayed.Substring(indexOfFirstRegExCharFromBeginning + whereBeginningEOL.Match(textDisplayed, prefixTextLocation).Length)
                Else
                    textDisplayed = textDisplayed.Substring(indexOfFirstRegExCharFromBeginning + whereBeginningEOL.Match(textDisplayed, prefixTextLocation).Length)
                End If
            End If
            ' done eliminating double new lines

            If textDisplayed IsNot Nothing AndAlso Not resultList.Contains("""" & textDisplayed & """") Then
                    ' Each entry is added wrapped in double quotes. True is returned only when an
                    ' entry was added.
                    resultList.Add("""" & textDisplayed & """")
                    EOL = True
            End If
        End If
            Return EOL
        End Function
#End Region

#Region "Set Header and Button Style"

        '
        ' To customize, override this method in OrdersTableControl.
        Protected Overridable Sub GetPageSize()
          
        End Sub

        '
        Protected Overridable Sub AddNewRecords()
            ' To customize, override this method in OrdersTableControl.
            Dim newRecordList As New ArrayList()
            ' Records and UI data are collected in step, so index n of one list belongs to index n
            ' of the other.
            Dim newUIDataList As New List(Of Hashtable)()
                ' After SaveData or an immediate delete, ResetData is set and unsaved new rows are
                ' not carried into the reload.
                If Not Me.ResetData Then
                ' First loop through all rows and create records for each row filled in.
                ' Keep track of new records in the newRecordList array.
                ' Also keep track of the data as entered by the user (and the filters applied)
                ' on the new rows.

                Dim rep As Repeater = DirectCast(Me.FindControl("OrdersTableControlRepeater"), Repeater)

                If rep Is Nothing Then
                    Return
                End If

                For Each repItem As RepeaterItem In rep.Items
                    Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)

                    ' A new row hidden by deferred deletion is dropped here, since it has no
                    ' database id to delete.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then
                        Dim rec As OrdersRecord = New OrdersRecord()


    
                        ' Empty text boxes are skipped, so those columns keep the values of a
                        ' fresh OrdersRecord.
                        If recControl.CreatedBy.Text <> "" Then
                            rec.Parse(recControl.CreatedBy.Text, OrdersTable.CreatedBy)
                         End If
                        If recControl.CreatedOn.Text <> "" Then
                            rec.Parse(recControl.CreatedOn.Text, OrdersTable.CreatedOn)
                         End If
                        If recControl.EmployeeID.Text <> "" Then
                            rec.Parse(recControl.EmployeeID.Text, OrdersTable.EmployeeID)
                         End If
                        If recControl.Freight.Text <> "" Then
                            rec.Parse(recControl.Freight.Text, OrdersTable.Freight)
                         End If
                        If recControl.OrderDate.Text <> "" Then
                            rec.Parse(recControl.OrderDate.Text, OrdersTable.OrderDate)
                         End If
                        If recControl.RequiredDate.Text <> "" Then
                            rec.Parse(recControl.RequiredDate.Text, OrdersTable.RequiredDate)
                         End If
                        If recControl.ShipAddress.Text <> "" Then
                            rec.Parse(recControl.ShipAddress.Text, OrdersTable.ShipAddress)
                         End If
                        If recControl.ShipCity.Text <> "" Then
                            rec.Parse(recControl.ShipCity.Text, OrdersTable.ShipCity)
                         End If
                        If recControl.ShipCountry.Text <> "" Then
                            rec.Parse(recControl.ShipCountry.Text, OrdersTable.ShipCountry)
                         End If
                        If recControl.ShipName.Text <> "" Then
                            rec.Parse(recControl.ShipName.Text, OrdersTable.ShipName)
                         End If
                        If recControl.ShippedDate.Text <> "" Then
                            rec.Parse(recControl.ShippedDate.Text, OrdersTable.ShippedDate)
                         End If
                        If recControl.ShipPostalCode.Text <> "" Then
                            rec.Parse(recControl.ShipPostalCode.Text, OrdersTable.ShipPostalCode)
                         End If
                        If recControl.ShipRegion.Text <> "" Then
                            rec.Parse(recControl.ShipRegion.Text, OrdersTable.ShipRegion)
                         End If
                        If recControl.ShipVia.Text <> "" Then
                            rec.Parse(recControl.ShipVia.Text, OrdersTable.ShipVia)
                         End If
                        If recControl.UpdatedBy.Text <> "" Then
                            rec.Parse(recControl.UpdatedBy.Text, OrdersTable.UpdatedBy)
                         End If
                        If recControl.UpdatedOn.Text <> "" Then
                            rec.Parse(recControl.UpdatedOn.Text, OrdersTable.UpdatedOn)
                         End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Blank rows go in front of the filled new rows. With AddNewRecord = 2 and one filled
            ' row, the order is blank, blank, filled, then the loaded records.
            For index = 1 To Me.AddNewRecord
                    newRecordList.Insert(0, New OrdersRecord())
                    newUIDataList.Insert(0, New Hashtable())
            Next
            ' Reset so the same blank rows are not added again on the next load.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' New records are placed ahead of the loaded ones.
                Dim finalList As New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                    Me.DataSource = CType(finalList.ToArray(GetType(OrdersRecord)), OrdersRecord())
                End If

            ' Add the existing UI data to this hash table.
                If newUIDataList.Count > 0 Then
                    ' UIData gets the same front insertion, keeping the index pairing that
                    ' DataBind uses.
                    Me.UIData.InsertRange(0, newUIDataList)
                End If
        End Sub

        '
        Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControlRow)
            ' New rows have no database id, so nothing is recorded; callers hide such rows
            ' instead.
            If rec.IsNewRecord() Then
                Return
            End If

            ' The list has the form "[id1],[id2]". Adding the same row twice only repeats an
            ' entry, which does not change the lookup.
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        '
        Protected Overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            ' The brackets make the lookup match whole ids, so "[1]" is not found inside "[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        '
        Private _DeletedRecordIds As String = Nothing
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
    
        '
        Public Overridable Sub SetAuditLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetEmployeeIDLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetFreightLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetOrderDateLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetRequiredDateLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShipAddressLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShipCityLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShipCountryLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShipNameLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShippedDateLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShipPostalCodeLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShipRegionLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub
        '
        Public Overridable Sub SetShipViaLabel()
            ' To customize, override this method in OrdersTableControl.
        End Sub


        '
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' The transaction spans RegisterPostback, LoadData and DataBind. EndTransaction runs
            ' in Finally on every path.
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' The reload is skipped when the page has an error, so the posted input stays on
                ' screen.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                        ' Re-load the data from the database and update the web page
                        ' in case the data changed. It is also possible to update the 
                        ' data once during the event processing of the page.
                        ' During PreRender, the SaveData() method 
                        ' will detect that the data was submitted and process
                        ' the posted data.
                        ' If you want to refresh the web page's data after preprocessing
                        ' the data, override the PreProcessData method and reload the data from the
                        ' database tables.
                        ' It is useful during debugging to also enable tracing on the page.
                        ' To enable tracing, switch to Design view for the page. Click
                        ' on DOCUMENT in the properties pane. Next set the trace property to
                        ' true.
                        Me.LoadData()
                        Me.DataBind()
                End If
            Catch ex As Exception
                 ' Errors are shown as an alert and not rethrown, so the page still renders.
                 MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
    
        '
        Protected Overrides Sub SaveControlsToSession()
            ' These keys are read once by Control_Init on a later load and then cleared. Paging
            ' values are stored as strings for the CInt calls there.
            MyBase.SaveControlsToSession()

            ' Save sort order, paging and pending deletions to session.
            
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
              
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
          
                Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub
        ' Stores the page's virtual path in the session for later lookups.
        Protected Sub SaveControlsToSession_Ajax()
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        '
        Protected Overrides Sub ClearControlsFromSession()
            ' Removes the same keys that SaveControlsToSession writes.
            MyBase.ClearControlsFromSession()

            ' Clear sort order, paging and pending deletions from the session.
         
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
                
                    Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        '
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            ' On postbacks this runs after Init, so values from view state replace those Init took
            ' from session. A missing or blank order gives the default sort.
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("OrdersTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                CurrentSortOrder = New BaseClasses.Data.OrderBy(True, True)
            End If
               
            Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
            If pageIndexText IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexText)
            End If
              
            Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
            If pageSizeText IsNot Nothing Then
                Me.PageSize = CInt(pageSizeText)
            End If
          
            ' Pending deferred deletions survive postbacks here until SaveData runs or they are
            ' cleared.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        '
        Protected Overrides Function SaveViewState() As Object
       
            ' Written before MyBase.SaveViewState so these values are part of the state it
            ' returns.
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.ViewState("OrdersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
              
            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize
          
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

        '
        Private _UIData As New List(Of Hashtable)
        Public Property UIData() As List(Of Hashtable)
            Get
                Return Me._UIData
            End Get
            Set(ByVal value As List(Of Hashtable))
                Me._UIData = value
            End Set
        End Property

    
        '
        Private _PageSize As Integer
        Public Property PageSize() As Integer 
            
            Get
                Return Me._PageSize
            End Get
            
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
            
        End Property

        '
        Private _PageIndex As Integer
        Public Property PageIndex() As Integer 
            
            Get
                Return Me._PageIndex
            End Get
            
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
            
        End Property

        '
        Private _TotalRecords As Integer
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' Example: 2501 records at page size 1000 give 3 pages. With PageSize 0 or less,
                ' TotalPages keeps its previous value.
                If Me.PageSize > 0 Then
                    ' Compute the total number of page based on the total number of records and page size.
                    Me.TotalPages = CInt(Math.Ceiling(value / CDbl(Me.PageSize)))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        '
        Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property 
    
        '
        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property 
    
        '
        Private _DataChanged As Boolean = False
        Public Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        ' 
        Private _ResetData As Boolean = False
        Public Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property 
    
        '
        Private _AddNewRecord As Integer = 0
        Public Property AddNewRecord() As Integer
            Get
                Return Me._AddNewRecord
            End Get
            Set(ByVal value As Integer)
                Me._AddNewRecord = value
            End Set
        End Property 
    
        '
        Private _CurrentSortOrder As OrderBy = Nothing
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
    
        '
        Private _DataSource() As OrdersRecord = Nothing 
        Public Property DataSource() As OrdersRecord() 
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value() As OrdersRecord)
                Me._DataSource = value
            End Set
        End Property
    
        '
        Public ReadOnly Property AuditLabel() As System.Web.UI.WebControls.Label
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "AuditLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property
        '
        Public ReadOnly Property EmployeeIDLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property OrdersTitle() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "OrdersTitle"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        '
        Public ReadOnly Property ShipViaLabel() As System.Web.UI.WebControls.Literal
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ShipViaLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    

        '
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            ' Expressions are evaluated by the page with this control as context.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ' To support export to Excel and pdf, as well as order by and group by, we 
        ' must override this method.
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String

            ' URLs not addressed to this control are returned unchanged.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            
            If (needToProcess) Then
                Dim recControl As OrdersTableControlRow = Me.GetSelectedRecordControl()
                ' A URL containing "{" needs a selected row. In this class
                ' GetSelectedRecordControl returns Nothing, so such URLs throw unless it is
                ' overridden.
                If recControl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If
                Dim rec As OrdersRecord = Nothing
                If recControl IsNot Nothing Then
                    rec = recControl.GetRecord()
                End If
                return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            return url
        End Function
    
        '
        ' Determines whether the URL and argument specify the
        ' current record.
        '
        ' Returns the selected record control if found.
        ' Otherwise, returns null.
        Public Overridable Function GetSelectedRecordControl() As OrdersTableControlRow
            ' Always Nothing here; overrides decide which row is selected.
            Return Nothing
        End Function
    
        '
        ' Returns an array of all selected record controls.
        Public Overridable Function GetSelectedRecordControls() As OrdersTableControlRow()
            ' Always empty here, so DeleteSelectedRecords throws unless this is overridden.
            Dim selectedList As New ArrayList()
            Return CType(selectedList.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())
        End Function

        ' Deletes the selected records.
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList As OrdersTableControlRow() = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
               Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If

            For Each recCtl As OrdersTableControlRow In recList
                ' Deferred: existing rows are recorded by id and every selected row is hidden; the
                ' delete itself happens in SaveData. Immediate: each row is deleted now and
                ' PreRender reloads from the database.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                        
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    recCtl.Visible = False

                Else
                
                    recCtl.Delete()

                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub
    
        
    ''' <summary>
    ''' Returns Nothing, not an empty array, when the repeater is absent. Otherwise the rows are in
    ''' repeater item order.
    ''' </summary>
    Public Function GetRecordControls() As OrdersTableControlRow()
        Dim recList() As OrdersTableControlRow

        Dim alist As New ArrayList()
        Dim rep As Repeater = DirectCast(Me.FindControl("OrdersTableControlRepeater"), Repeater)

        If rep Is Nothing Then
            Return Nothing
        End If

        For Each repItem As RepeaterItem In rep.Items
            Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
            alist.Add(recControl)
        Next
        recList = DirectCast(alist.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())

        Return recList
    End Function


    ''' <summary>
    ''' DirectCast throws InvalidCastException if the hosting page is not a BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
        End Get
    End Property

#End Region


End Class

#End Region

    
  
End Namespace
