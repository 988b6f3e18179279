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

Namespace Controls.SelectOrders
''' <summary>
''' The order's lines under OrdersRecordControl: sort, page, export, delete selected.
''' </summary>

Public Class BaseOrder_DetailsTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

        ''' <summary>
        ''' On a postback LoadViewState runs after Init and replaces the sort order, and also the
        ''' page index and size where view state holds them. This method reads the sort, page size
        ''' and page index that SaveControlsToSession stored. On a first visit the defaults give
        ''' page size 10 and page index 0.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
                If Me.InSession(Me, "Order_By") Then
                  Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                  Me.CurrentSortOrder = New OrderBy(true, true)
                End If
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            ' Clearing right after reading means the session carries these values only into the
            ' next initialization, so sort or paging from an earlier visit does not leak into
            ' later loads. DeletedRecordIds is also removed here even though Init does not read it
            ' back.
            Me.ClearControlsFromSession()
         End Sub

        ''' <summary>
        ''' Handlers added with AddHandler are not kept between requests, so they are wired again on
        ''' every Load. Load runs before postback events are raised, which is why the clicks below
        ''' still reach their handlers.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
             Me.SaveControlsToSession_Ajax()
            ' The confirm text comes from the "DeleteConfirm" resource. When confirm returns false
            ' the postback is cancelled, so Order_DetailsDeleteButton_Click runs only after the
            ' user accepts.
            Me.Order_DetailsDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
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
            ' PostBackUrl is set so its value can be encrypted into the popup URL. The client
            ' script opens SelectFileToImport in a centered 700 by 500 window and returns false,
            ' so the button does not post back. On a 1920 by 1080 available screen the window
            ' lands at left 610, top 290.
            Me.Order_DetailsImportButton.Attributes("onClick") = "window.open('" & (CType(Me.Page,BaseApplicationPage)).EncryptUrlParameter(Me.Order_DetailsImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
            AddHandler Me.Order_DetailsImportButton.Click, AddressOf Order_DetailsImportButton_Click
            AddHandler Me.Order_DetailsPDFButton.Click, AddressOf Order_DetailsPDFButton_Click
            AddHandler Me.Order_DetailsRefreshButton.Click, AddressOf Order_DetailsRefreshButton_Click
            AddHandler Me.Order_DetailsResetButton.Click, AddressOf Order_DetailsResetButton_Click
            AddHandler Me.Order_DetailsWordButton.Click, AddressOf Order_DetailsWordButton_Click
        End Sub

        ''' <summary>
        ''' Builds the current page of detail rows into DataSource in a fixed order: the filter
        ''' comes from the master order, the count sizes the pager, the page index is clamped, and
        ''' only then is one page fetched.
        ''' </summary>
        Public Overridable Sub LoadData()
               Try
                     Dim wc As WhereClause = CreateWhereClause()
                  ' When no master order is available, CreateWhereClause flags the clause as not
                  ' to run. An empty typed array is then bound, and neither a count nor a fetch
                  ' reaches the database.
                  If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                     Dim alist As New ArrayList(0)
                     Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                     Return
                  End If
                     Dim orderBy As OrderBy = CreateOrderBy()
                     ' PageSize must be settled before TotalRecords is assigned, because the
                     ' TotalRecords setter divides by PageSize to get TotalPages.
                     Me.GetPageSize()
                     Me.TotalRecords = Order_DetailsTable.GetRecordCount(wc)
                     ' With 23 records and a page size of 10, TotalPages is 3. A stored index of 5
                     ' becomes 2, a negative index becomes 0, and with no records TotalPages is 0
                     ' so the index is 0. DisplayLastPage, set by the last-page button, forces
                     ' index TotalPages - 1.
                     If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                        Me.PageIndex = 0
                     ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                        Me.PageIndex = Me.TotalPages - 1
                     End If
                     ' An empty result binds an empty array rather than Nothing, so DataBind still
                     ' fills the pager and footer totals instead of returning early.
                     If Me.TotalRecords <= 0 Then
                       Dim alist As New ArrayList(0)
                       Me.DataSource = DirectCast(alist.ToArray(GetType(Order_DetailsRecord)), Order_DetailsRecord())
                     Else
                       Me.DataSource = Order_DetailsTable.GetRecords(wc, orderBy, Me.PageIndex, Me.PageSize)
                     End If
                     ' The header select-all box is unchecked after every reload so it does not
                     ' stay checked over a freshly fetched set of rows.
                     Order_DetailsToggleAll.Checked = false
               Catch ex As Exception
                  ' The rethrown exception joins both messages, for example "Timeout
                  ' InnerException: Login failed", and keeps the original inner exception as its
                  ' cause. Control_PreRender catches it and shows the text as an alert.
                  Dim msg As String = ex.Message
                  If ex.InnerException IsNot Nothing Then
                     msg = msg + " InnerException: " + ex.InnerException.Message
                  End If
                  Throw New Exception(msg, ex.InnerException)
               End Try
         End Sub

        ''' <summary>
        ''' After the base bind, fills the pager and the repeater, then binds each row control to
        ''' the record at the same index, so repeater item i shows DataSource(i). Header labels and
        ''' formula totals are set last, once every row is bound.
        ''' </summary>
        Public Overrides Sub DataBind()
               MyBase.DataBind()
               ' Returns before any child binding when LoadData has not produced a DataSource; an
               ' empty array still goes on.
               If Me.DataSource Is Nothing Then Return
               PreFetchForeignKeyValues()
               BindPaginationControls()
               Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
               If rep Is Nothing Then Return
               rep.DataSource = Me.DataSource
               rep.DataBind()
               Dim i As Integer = 0
               For Each row As RepeaterItem In rep.Items
                  Dim myOrder_DetailsTableControlRow As Order_DetailsTableControlRow = DirectCast(row.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
               myOrder_DetailsTableControlRow.DataSource = Me.DataSource(i)
               ' UIData holds per-row values by position. A row gets earlier values only when the
               ' list has an entry for its index, so a list shorter than the page leaves the later
               ' rows without them.
               If Me.UIData.Count > i Then
                 myOrder_DetailsTableControlRow.PreviousUIData = Me.UIData(i)
               End If
               myOrder_DetailsTableControlRow.DataBind()
               ' Rows pending deferred deletion stay bound but hidden, so SaveData can still find
               ' them and call Delete.
               myOrder_DetailsTableControlRow.Visible = Not Me.InDeletedRecordIds(myOrder_DetailsTableControlRow)
                  i += 1
               Next
            SetDiscountLabel()
            SetExtendedPriceLabel()
            SetProductIDLabel1()
            SetQuantityLabel()
            SetTotalLabel()
            SetUnitPriceLabel1()
               Me.SetFormulaControls()
         End Sub

         ''' <summary>
         ''' Called after every row is bound, so the footer sums see all rows of the page.
         ''' </summary>
         Public Overridable Sub SetFormulaControls()
            For Each myOrder_DetailsTableControlRow As Order_DetailsTableControlRow In Me.GetRecordControls()
            Next
            SetTotalQuantity()
            SetTotalExtendedPrice()
         End Sub

         ''' <summary>
         ''' Passes the ProductID column and the whole current page of records to
         ''' Page.PregetDfkaRecords in one call before the rows bind. With no DataSource nothing is
         ''' requested.
         ''' </summary>
         Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then
               Return
            End If
            Page.PregetDfkaRecords(Order_DetailsTable.ProductID, Me.DataSource)
         End Sub

         ''' <summary>
         ''' The four download handlers write a file straight into Page.Response, so their buttons
         ''' are registered with the page as postback triggers. Control_PreRender calls this on
         ''' every request, before any reload.
         ''' </summary>
         Public Overridable Sub RegisterPostback()
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsExportCSVButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsExportExcelButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsPDFButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsWordButton"))
         End Sub

         ''' <summary>
         ''' Creates a new FormulaEvaluator per call, with this control as caller and an optional
         ''' record as data source. A Nothing result becomes an empty string. When a format string
         ''' is given, the result goes through BaseFormulaUtils.Format instead of ToString.
         ''' </summary>
         Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate as BaseRecord = Nothing, optional ByVal format as String = Nothing) As String
            Dim eval As FormulaEvaluator = new FormulaEvaluator()
            eval.DataSource = dataSourceForEvaluate
            eval.CallingControl = me
            Dim result As Object = eval.Evaluate(formula)
            If (Result is Nothing) Then
            return ""
            End If
            If (Not format Is Nothing) Then
               return BaseFormulaUtils.Format(result, format)
            End If
            return result.ToString()
         End Function

         ''' <summary>
         ''' Rebuilds the sort order from session when one is stored there, otherwise from a new
         ''' OrderBy(True, True), and returns to the first page. Unlike the reset button it does not
         ''' set DataChanged, so it triggers no reload by itself.
         ''' </summary>
         Public Overridable Sub ResetControl()
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
               Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
               Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            Me.PageIndex = 0
         End Sub

         ''' <summary>
         ''' With 3 pages on index 0, First and Previous are off and Next and Last are on; on index
         ''' 2 it is the reverse. With 0 pages, index 0 is not equal to -1, so Next and Last would
         ''' be on. The TotalPages = 0 checks turn them off, and the current page then shows "0".
         ''' </summary>
         Protected Overridable Sub BindPaginationControls()
            Me.Order_DetailsPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            Me.Order_DetailsPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            If (Me.TotalPages = 0) Then
               Me.Order_DetailsPagination.LastPage.Enabled = false
            End If
            Me.Order_DetailsPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
             If (Me.TotalPages = 0) Then
               Me.Order_DetailsPagination.NextPage.Enabled = false
            End If
            Me.Order_DetailsPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
            If Me.TotalPages > 0 Then
               Me.Order_DetailsPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
               Me.Order_DetailsPagination.CurrentPage.Text = "0"
            End If
            ' Writes the page size and counts back into the pager, where the page-size button
            ' handler reads the same boxes on the next postback.
            Me.Order_DetailsPagination.PageSize.Text = Me.PageSize.ToString()
            Me.Order_DetailsPagination.TotalItems.Text = Me.TotalRecords.ToString()
            Me.Order_DetailsPagination.TotalPages.Text = Me.TotalPages.ToString()
         End Sub

         ''' <summary>
         ''' Applies pending changes row by row: rows listed in DeletedRecordIds are deleted,
         ''' visible rows are saved, and hidden rows not in the list are skipped.
         ''' </summary>
         Public Overridable Sub SaveData()
            Dim myOrder_DetailsTableControlRow As Order_DetailsTableControlRow
            For Each myOrder_DetailsTableControlRow In Me.GetRecordControls()
               If Me.InDeletedRecordIds(myOrder_DetailsTableControlRow) Then
                  myOrder_DetailsTableControlRow.Delete()
               ElseIf myOrder_DetailsTableControlRow.Visible Then
                  myOrder_DetailsTableControlRow.SaveData()
               End If
            Next
            ' These flags make PreRender reload, so the grid shows what was just saved and deleted
            ' rather than the pre-save rows.
            Me.DataChanged = True
            Me.ResetData = True
            For Each myOrder_DetailsTableControlRow In Me.GetRecordControls()
              myOrder_DetailsTableControlRow.IsNewRecord = false
            Next
            ' Pending deletions have been carried out above, so the list is emptied to keep them
            ' from being applied again on a later save.
            Me.DeletedRecordIds = Nothing
         End Sub

         Public Overridable Function CreateOrderBy() As OrderBy
            Return Me.CurrentSortOrder
         End Function

         ''' <summary>
         ''' Limits rows to those whose OrderID equals the OrderID of the OrdersRecordControl found
         ''' anywhere on the page. The shared table instance's InnerFilter is cleared first, so no
         ''' filter left from another use is combined with this one.
         ''' </summary>
         Public Overridable Function CreateWhereClause() As WhereClause
            Order_DetailsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim ctlMaster As OrdersRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "OrdersRecordControl"), OrdersRecordControl)
            If Not IsNothing(ctlMaster) AndAlso Not IsNothing(ctlMaster.GetRecord()) AndAlso Not IsNothing(ctlMaster.GetRecord().OrderID) Then
                wc.iAND(Order_DetailsTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, ctlMaster.GetRecord().OrderID.ToString())
            Else
                ' Without a master control, record or OrderID, the clause is flagged not to run.
                ' LoadData and the PDF and Word loops check RunQuery; the CSV and Excel exports
                ' receive the clause as it is.
                wc.RunQuery = False
            End If
            Return wc
         End Function

         Protected Overridable Sub GetPageSize()
              If (Not Me.Order_DetailsPagination.PageSize.Text.Trim() = "") Then
                Try
                Catch ex As Exception
                End Try
              End If
         End Sub

        ''' <summary>
        ''' Appends the row's unique id in brackets, comma separated: "[7]" first, then "[7],[12]".
        ''' New rows are skipped because they have no stored record to delete.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As Order_DetailsTableControlRow)
            If rec.IsNewRecord() Then
               Return
            End If
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds &= ","
            End If
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' Searches for the bracketed id, so "[1]" does not match inside "[12]". Nothing or blank
        ''' text means no row is pending deletion.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As Order_DetailsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

         ''' <summary>
         ''' Holds pending deferred deletions as one bracketed, comma-separated string. It
         ''' round-trips through view state and session and is cleared by SaveData and the refresh
         ''' button.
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

        Public Overridable Sub SetDiscountLabel()
        End Sub

        Public Overridable Sub SetExtendedPriceLabel()
        End Sub

        Public Overridable Sub SetProductIDLabel1()
        End Sub

        Public Overridable Sub SetQuantityLabel()
        End Sub

        Public Overridable Sub SetTotalLabel()
            ' The formula is a quoted literal, so the label shows the text TOTAL.
            Me.TotalLabel.Text = Me.EvaluateFormula("""TOTAL""")
        End Sub

        Public Overridable Sub SetTotalQuantity()
            ' Sums the Quantity column across this table control's rows through the formula
            ' evaluator.
            Me.TotalQuantity.Text = Me.EvaluateFormula("Order_DetailsTableControl.SUM(""Quantity"")")
        End Sub

        Public Overridable Sub SetUnitPriceLabel1()
        End Sub

        Public Overridable Sub SetTotalExtendedPrice()
            ' Sums ExtendedPrice and applies "c", the .NET currency format for the current
            ' culture.
            Me.TotalExtendedPrice.Text = Me.EvaluateFormula("FORMAT(Order_DetailsTableControl.SUM(""ExtendedPrice""), ""c"")")
        End Sub

        ''' <summary>
        ''' The click handlers only set flags. The actual reload happens here after they run, and
        ''' only when nothing failed earlier in the request and a refresh, a data change or a reset
        ''' asked for it. Any failure becomes a script alert, and the transaction is ended in every
        ''' case.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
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
        ''' Adds sort, page index, page size and pending deletions to what the base class saves.
        ''' Control_Init reads the first three back on the next initialization.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ''' <summary>
        ''' Stores the page's application-relative virtual path in session on every Load, under a
        ''' key that does not depend on this control.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
        End Sub

        Protected Overrides  Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
         End Sub

         ''' <summary>
         ''' Restores the state written by SaveViewState on postback. A missing or blank sort string
         ''' falls back to OrderBy(True, True). A missing page index or size keeps the value set in
         ''' Init.
         ''' </summary>
         Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim orderByStr As String = CType(ViewState("Order_DetailsTableControl_OrderBy"), String)
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
               Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
               Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, True)
            End If
            ' SaveViewState stores these values as integers. CType turns them back into strings
            ' before CInt parses them.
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

         ''' <summary>
         ''' Writes sort, paging and pending deletions into ViewState before the base state is
         ''' saved, so they are part of what the page persists.
         ''' </summary>
         Protected Overrides Function SaveViewState() As Object
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("Order_DetailsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
         End Function

         ''' <summary>
         ''' The paging handlers only change the index or a flag and set DataChanged. PreRender then
         ''' reloads, and LoadData clamps the index into range.
         ''' </summary>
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

         ''' <summary>
         ''' The last page is not computed here because TotalPages is known only after LoadData
         ''' counts records. DisplayLastPage makes LoadData pick TotalPages - 1.
         ''' </summary>
         Public Overridable Sub Order_DetailsPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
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
            ' No upper check here. An index past the end is brought back to the last page by
            ' LoadData's clamping.
            Me.PageIndex += 1
            Me.DataChanged = True
            Catch ex As Exception
               Me.Page.ErrorOnPage = True
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
         End Sub

         ''' <summary>
         ''' Reads both pager boxes: entering page size 25 and current page 2 gives PageSize 25 and
         ''' PageIndex 1. Non-numeric text throws, and the resulting ErrorOnPage stops PreRender
         ''' from reloading.
         ''' </summary>
         Public Overridable Sub Order_DetailsPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
         Me.DataChanged = True
            Me.PageSize = Integer.Parse(Me.Order_DetailsPagination.PageSize.Text)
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

        ''' <summary>
        ''' If Discount is already in the sort order, its direction flips; otherwise the whole order
        ''' is replaced by Discount ascending. Sorted by Quantity ascending, one click here gives
        ''' Discount ascending and a second gives Discount descending. The other three header
        ''' handlers follow the same rule for their columns.
        ''' </summary>
        Public Overridable Sub DiscountLabel_Click (ByVal sender as Object, ByVal args as EventArgs)
            Dim oby As OrderByItem = Me.CurrentSortOrder.Find(Order_DetailsTable.Discount)
            If oby Is Nothing Then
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
               Me.CurrentSortOrder.Reset()
               Me.CurrentSortOrder.Add(Order_DetailsTable.UnitPrice, OrderByItem.OrderDir.Asc)
            Else
               oby.Reverse()
            End If
            Me.DataChanged = True
          End Sub

        ''' <summary>
        ''' Skips the delete on a page refresh so a resubmitted request does not delete again.
        ''' Passing False deletes at once instead of deferring. With no rows selected,
        ''' DeleteSelectedRecords throws, the transaction is rolled back and the message is shown.
        ''' </summary>
        Public Overridable Sub Order_DetailsDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            DbUtils.StartTransaction
         If Not Me.Page.IsPageRefresh Then
            Me.DeleteSelectedRecords(false)
         End If
            Me.Page.CommitTransaction(sender)
            Catch ex As Exception
               Me.Page.RollBackTransaction(sender)
               Me.Page.ErrorOnPage = True
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               DbUtils.EndTransaction
            End Try
         End Sub

        ''' <summary>
        ''' Exports every record matching the master filter, in the current sort order, not only the
        ''' visible page.
        ''' </summary>
        Public Overridable Sub Order_DetailsExportCSVButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
               DbUtils.StartTransaction
               Dim wc As WhereClause = Me.CreateWhereClause
               Dim orderBy As OrderBy = Nothing
               orderBy = Me.CreateOrderBy()
              ' Lists the ProductID, UnitPrice, Quantity and Discount columns for the CSV output.
              Dim columns() As BaseColumn = {Order_DetailsTable.ProductID, Order_DetailsTable.UnitPrice, Order_DetailsTable.Quantity, Order_DetailsTable.Discount, Nothing}
               Dim exportData As ExportDataToCSV = New ExportDataToCSV(Order_DetailsTable.Instance, wc, orderBy, columns)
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

        ''' <summary>
        ''' Exports the same rows as the CSV export. Each ExcelColumn carries a number format:
        ''' UnitPrice 1234.5 shows as $1,234.50 and -3 as ($3.00), and Quantity shows whole numbers.
        ''' </summary>
        Public Overridable Sub Order_DetailsExportExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
               DbUtils.StartTransaction
               Dim wc As WhereClause = Me.CreateWhereClause
               Dim orderBy As OrderBy = Nothing
               orderBy = Me.CreateOrderBy()
               Dim exportData as ExportDataToExcel = New ExportDataToExcel(Order_DetailsTable.Instance, wc, orderBy)
               exportData.AddColumn(New ExcelColumn(Order_DetailsTable.ProductID, "Default"))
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

        ''' <summary>
        ''' The import itself runs in the popup opened by the client script set in Control_Load.
        ''' This handler only opens and commits a transaction when a postback does reach it.
        ''' </summary>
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

        ''' <summary>
        ''' Builds a PDF of all matching detail rows and sends it as an attachment named after the
        ''' report title plus ".pdf".
        ''' </summary>
        Public Overridable Sub Order_DetailsPDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
               DbUtils.StartTransaction
               Dim myReport As PDFReport = new PDFReport()
               myReport.SpecificReportFileName = Page.Server.MapPath("SelectOrders.Order_DetailsPDFButton.report")
               myReport.Title = "Order Details"
               ' Each AddColumn ties a header to a ${...} placeholder. In the loop below, AddData
               ' fills those placeholders for one record before WriteRow emits the row.
               myReport.AddColumn(Order_DetailsTable.ProductID.Name, ReportEnum.Align.Left, "${ProductID}", ReportEnum.Align.Left, 28)
               myReport.AddColumn(Order_DetailsTable.UnitPrice.Name, ReportEnum.Align.Right, "${UnitPrice}", ReportEnum.Align.Right, 20)
               myReport.AddColumn(Order_DetailsTable.Quantity.Name, ReportEnum.Align.Right, "${Quantity}", ReportEnum.Align.Right, 15)
               myReport.AddColumn(Order_DetailsTable.Discount.Name, ReportEnum.Align.Right, "${Discount}", ReportEnum.Align.Right, 15)
               Dim recordsPerRound As Integer = 5000
               Dim recordsSoFar As Integer = 0
               myReport.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
               myReport.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
               Dim wc As WhereClause = Me.CreateWhereClause
               Dim orderBy As OrderBy = Me.CreateOrderBy()
               Dim iteration As Integer = 0
               Dim totalRecords As Integer = Order_DetailsTable.GetRecordCount(wc)
               Dim columnList As ColumnList = Order_DetailsTable.GetColumnList()
               Dim myRecords() As Order_DetailsRecord = Nothing
               ' Records are fetched in rounds: iteration is the page number and recordsPerRound
               ' the page size. For 12,000 matching rows the rounds return 5,000, 5,000 and 2,000,
               ' recordsSoFar reaches 12,000 and the loop stops. When RunQuery is False, no rows
               ' are written and the loop exits after the first pass.
               Do
                  myRecords = Order_DetailsTable.GetRecords(wc, orderBy, iteration, recordsPerRound)
                  If (Not myRecords Is Nothing) AndAlso (myRecords.Length > 0) AndAlso wc.RunQuery Then
                     For Each record As Order_DetailsRecord In myRecords
                        myReport.AddData("${ProductID}", record.Format(Order_DetailsTable.ProductID), ReportEnum.Align.Left, 100)
                        myReport.AddData("${UnitPrice}", record.Format(Order_DetailsTable.UnitPrice), ReportEnum.Align.Right, 100)
                        myReport.AddData("${Quantity}", record.Format(Order_DetailsTable.Quantity), ReportEnum.Align.Right, 100)
                        myReport.AddData("${Discount}", record.Format(Order_DetailsTable.Discount), ReportEnum.Align.Right, 100)
                        myReport.WriteRow
                     Next
                     iteration = iteration + 1
                     recordsSoFar += myRecords.Length
                  End If
               Loop While (Not myRecords Is Nothing) AndAlso (recordsSoFar < totalRecords) AndAlso wc.RunQuery
               ' The report is closed before its bytes are written to the response.
               myReport.Close()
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

        ''' <summary>
        ''' Finds the table control by its ID on the page and sets ResetData so PreRender reloads
        ''' from the database. It also drops pending deferred deletions from session and memory, so
        ''' rows hidden for deletion show again.
        ''' </summary>
        Public Overridable Sub Order_DetailsRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
        Dim myOrder_DetailsTableControl As Order_DetailsTableControl = DirectCast(Me.Page.FindControlRecursively("Order_DetailsTableControl"), Order_DetailsTableControl)
        myOrder_DetailsTableControl.ResetData = True
        myOrder_DetailsTableControl.RemoveFromSession(myOrder_DetailsTableControl, "DeletedRecordIds")
        myOrder_DetailsTableControl.DeletedRecordIds = Nothing
            Catch ex As Exception
               Me.Page.ErrorOnPage = True
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
         End Sub

        ''' <summary>
        ''' Restores the sort order stored in session, or a default OrderBy(True, True), and sets
        ''' DataChanged so PreRender reloads. The page index is left unchanged.
        ''' </summary>
        Public Overridable Sub Order_DetailsResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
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

        ''' <summary>
        ''' Uses the same filter, sort and 5000-record rounds as the PDF export, but the rows go
        ''' into a Word report that is saved and sent as a .doc attachment.
        ''' </summary>
        Public Overridable Sub Order_DetailsWordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
               DbUtils.StartTransaction
               Dim report as New WordReport()
               report.SpecificReportFileName = Page.Server.MapPath("SelectOrders.Order_DetailsWordButton.word")
               report.Title = "Order Details"
               report.AddColumn(Order_DetailsTable.ProductID.Name, ReportEnum.Align.Left, "${ProductID}", ReportEnum.Align.Left, 28)
               report.AddColumn(Order_DetailsTable.UnitPrice.Name, ReportEnum.Align.Right, "${UnitPrice}", ReportEnum.Align.Right, 20)
               report.AddColumn(Order_DetailsTable.Quantity.Name, ReportEnum.Align.Right, "${Quantity}", ReportEnum.Align.Right, 15)
               report.AddColumn(Order_DetailsTable.Discount.Name, ReportEnum.Align.Right, "${Discount}", ReportEnum.Align.Right, 15)
               Dim wc As WhereClause = Me.CreateWhereClause
               Dim orderBy As OrderBy = Me.CreateOrderBy()
               Dim recordsPerRound As Integer = 5000
               Dim iteration As Integer = 0
               Dim recordsSoFar As Integer = 0
               Dim totalRecords As Integer = Order_DetailsTable.GetRecordCount(wc)
               report.Page = Page.GetResourceValue("Txt:Page", "ValraNix")
               report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
               Dim columnList As ColumnList = Order_DetailsTable.GetColumnList()
               Dim myRecords() As Order_DetailsRecord = Nothing
               Do
                  myRecords = Order_DetailsTable.GetRecords(wc, orderBy, iteration, recordsPerRound)
                  If ((myRecords IsNot Nothing) AndAlso (myRecords.Length > 0) AndAlso wc.RunQuery) Then
                     For Each record As Order_DetailsRecord In myRecords
                      report.AddData("${ProductID}", record.Format(Order_DetailsTable.ProductID), ReportEnum.Align.Left, 100)
                      report.AddData("${UnitPrice}", record.Format(Order_DetailsTable.UnitPrice), ReportEnum.Align.Right, 100)
                      report.AddData("${Quantity}", record.Format(Order_DetailsTable.Quantity), ReportEnum.Align.Right, 100)
                      report.AddData("${Discount}", record.Format(Order_DetailsTable.Discount), ReportEnum.Align.Right, 100)
               report.WriteRow
                     Next
                     iteration = iteration + 1
                     recordsSoFar += myRecords.Length
                  End If
               Loop while((Not myRecords Is Nothing) AndAlso (recordsSoFar < totalRecords) AndAlso wc.RunQuery)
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

        ''' <summary>
        ''' Per-row values indexed by row position, read in DataBind. It starts as an empty list so
        ''' the Count check works before anything is assigned.
        ''' </summary>
        Public Property UIData() As List(Of Hashtable)
            Get
                Return Me._UIData
            End Get
            Set(ByVal value As List(Of Hashtable))
               Me._UIData = value
            End Set
         End Property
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

         ''' <summary>
         ''' Setting the count also recalculates TotalPages: 23 records with PageSize 10 gives
         ''' Ceiling(2.3) = 3. When PageSize is 0 or less, TotalPages keeps its previous value.
         ''' </summary>
         Public Property TotalRecords() As Integer
            Get
               Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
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

         ''' <summary>
         ''' Set only by the last-page button; LoadData reads it to jump to the final page.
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
         ''' Set by the click handlers, SaveData and immediate deletions to ask PreRender for a
         ''' reload.
         ''' </summary>
         Public Property DataChanged() As Boolean
            Get
               Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
               Me._DataChanged = value
            End Set
         End Property
         Private _DataChanged As Boolean  = False

         ''' <summary>
         ''' Works like DataChanged as a reload request for PreRender. SaveData, immediate deletions
         ''' and the refresh button set it.
         ''' </summary>
         Public Property ResetData() As Boolean
            Get
               Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
               Me._ResetData = value
            End Set
         End Property
         Private _ResetData As Boolean  = False

         ''' <summary>
         ''' Nothing until Init or LoadViewState assigns it. The sort handlers and CreateOrderBy use
         ''' it directly.
         ''' </summary>
         Public Property CurrentSortOrder() As OrderBy
            Get
               Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
               Me._CurrentSortOrder = value
            End Set
         End Property
         Private _CurrentSortOrder As OrderBy  = Nothing

         Public Property DataSource() As Order_DetailsRecord()
            Get
               Return Me._DataSource
            End Get
            Set(ByVal value As Order_DetailsRecord())
               Me._DataSource = value
            End Set
         End Property
         Private _DataSource As Order_DetailsRecord()  = Nothing

         ''' <summary>
         ''' Each control accessor searches this control's tree by ID on every call. A control of
         ''' another type under that ID makes the CType fail.
         ''' </summary>
         Public ReadOnly Property DiscountLabel() As System.Web.UI.WebControls.LinkButton
            Get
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

         Public ReadOnly Property TotalQuantity() As System.Web.UI.WebControls.Literal
            Get
               Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TotalQuantity"), System.Web.UI.WebControls.Literal)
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

         ''' <summary>
         ''' Hands URL expression evaluation to the page, passing this control so its own parameters
         ''' can be resolved.
         ''' </summary>
         Public Overrides Function ModifyRedirectUrl(ByVal url as String, ByVal arg as String, ByVal bEncrypt as Boolean) As String
             Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
         End Function

         ''' <summary>
         ''' Only URLs with parameters meant for this control are processed. A "{" placeholder then
         ''' needs a selected row; otherwise the "Err:NoRecSelected" message is thrown. The first
         ''' checked row's record is used.
         ''' </summary>
         Public Overrides Function EvaluateExpressions(ByVal url as String, ByVal arg as String, ByVal bEncrypt as Boolean) as String
             Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
             If (needToProcess) Then
               Dim recCtl As Order_DetailsTableControlRow = Me.GetSelectedRecordControl()
               If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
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
            ''' When several rows are checked, the first in repeater order is returned.
            ''' </summary>
            Public Overridable Function GetSelectedRecordControl() As Order_DetailsTableControlRow
               Dim selectedList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls()
               If selectedList.Length = 0 Then
                  Return Nothing
               End If
               Return selectedList(0)
            End Function

            ''' <summary>
            ''' Collects the rows whose selection checkbox is checked, in repeater order; an empty
            ''' array means nothing is selected.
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
            ''' With deferDeletion True, stored rows are added to DeletedRecordIds, and every
            ''' selected row is hidden and unchecked, leaving the delete to SaveData. With False,
            ''' each row is deleted at once and a reload is requested.
            ''' </summary>
            Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
               Dim recList() As Order_DetailsTableControlRow = Me.GetSelectedRecordControls()
               If recList.Length = 0 Then
                  Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
               End If
               Dim recCtl As Order_DetailsTableControlRow
               For Each recCtl In  recList
                  If deferDeletion Then
                     If Not recCtl.IsNewRecord Then
                        Me.AddToDeletedRecordIds(recCtl)
                     End If
                     recCtl.Visible = False
                      recCtl.Order_DetailsRecordRowSelection.Checked = False
                  Else
                     recCtl.Delete()
                    Me.DataChanged = True
                    Me.ResetData = True
                  End If
               Next
            End Sub

         ''' <summary>
         ''' Returns one row control per repeater item in display order, or Nothing when the
         ''' repeater cannot be found.
         ''' </summary>
         Public Function GetRecordControls() As Order_DetailsTableControlRow()
               Dim recList As ArrayList = New ArrayList()
               Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
               If rep Is Nothing Then Return Nothing
               Dim rc As RepeaterItem
               For Each rc In rep.Items
                  Dim recControl As Order_DetailsTableControlRow = DirectCast(rc.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
                  recList.Add(recControl)
               Next
               Return DirectCast(recList.ToArray(GetType(Order_DetailsTableControlRow)), Order_DetailsTableControlRow())
         End Function
         ''' <summary>
         ''' Casts the hosting page to BaseApplicationPage, which supplies members used above such
         ''' as ErrorOnPage and the transaction helpers. A page of any other type makes the cast
         ''' throw.
         ''' </summary>
         Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
         End Property

End Class
End Namespace
