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

Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

#End Region

Namespace Controls.SearchCustomers

#Region "Section 1: Do not modify this section."

''' <summary>
''' Drives a paged, sortable grid of order rows shown in a repeater, limited to the customer
''' currently held by the page's CustomersRecordControl. State carries between requests through
''' session (when the user leaves and returns to the page) and view state (on postback). Click
''' handlers only change that state and set DataChanged; Control_PreRender then runs LoadData
''' followed by DataBind once per request. The export and report buttons stream files straight into
''' the response instead.
''' </summary>
Public Class BaseOrdersTableControl
        Inherits ValraNix.UI.BaseApplicationTableControl

    ''' <summary>
    ''' Restores the sort, page size and page index that SaveControlsToSession stored when the user
    ''' left this page, then clears those keys so they apply to one return only. Missing keys fall
    ''' back to 10 rows per page and page 0. On postbacks, LoadViewState runs after Init and
    ''' overwrites these values with the view-state copies.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

                If Me.InSession(Me, "Order_By") Then
                    Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(True, True)
                End If

        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

        Me.ClearControlsFromSession()

    End Sub

    ''' <summary>
    ''' Wires the client-side confirmation, the import popup and every server click handler.
    ''' Handlers are attached with AddHandler on each load because handlers attached in code do not
    ''' persist between requests, and postback click events are raised after Load.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Records the current page's app-relative path in session under a fixed key that is shared
        ' by every control on the page.
        SaveControlsToSession_Ajax()

        ' The result of confirm() is returned to the browser, so choosing Cancel stops the
        ' postback and OrdersDeleteButton_Click never runs. The message text comes from the
        ' DeleteConfirm resource.
        OrdersDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
        AddHandler OrdersPagination.FirstPage.Click, AddressOf OrdersPagination_FirstPage_Click
        AddHandler OrdersPagination.LastPage.Click, AddressOf OrdersPagination_LastPage_Click
        AddHandler OrdersPagination.NextPage.Click, AddressOf OrdersPagination_NextPage_Click
        AddHandler OrdersPagination.PageSizeButton.Click, AddressOf OrdersPagination_PageSizeButton_Click
        AddHandler OrdersPagination.PreviousPage.Click, AddressOf OrdersPagination_PreviousPage_Click
        AddHandler EmployeeIDLabel1.Click, AddressOf EmployeeIDLabel1_Click
        AddHandler FreightLabel.Click, AddressOf FreightLabel_Click
        AddHandler OrderDateLabel.Click, AddressOf OrderDateLabel_Click
        AddHandler RequiredDateLabel.Click, AddressOf RequiredDateLabel_Click
        AddHandler ShipAddressLabel.Click, AddressOf ShipAddressLabel_Click
        AddHandler ShipCityLabel.Click, AddressOf ShipCityLabel_Click
        AddHandler ShipCountryLabel.Click, AddressOf ShipCountryLabel_Click
        AddHandler ShipNameLabel.Click, AddressOf ShipNameLabel_Click
        AddHandler ShippedDateLabel.Click, AddressOf ShippedDateLabel_Click
        AddHandler ShipPostalCodeLabel.Click, AddressOf ShipPostalCodeLabel_Click
        AddHandler ShipRegionLabel.Click, AddressOf ShipRegionLabel_Click
        AddHandler ShipViaLabel1.Click, AddressOf ShipViaLabel1_Click
        AddHandler OrdersCopyButton.Click, AddressOf OrdersCopyButton_Click
        AddHandler OrdersDeleteButton.Click, AddressOf OrdersDeleteButton_Click
        AddHandler OrdersEditButton.Click, AddressOf OrdersEditButton_Click
        AddHandler OrdersExportCSVButton.Click, AddressOf OrdersExportCSVButton_Click
        AddHandler OrdersExportExcelButton.Click, AddressOf OrdersExportExcelButton_Click
        ' The import page opens in a popup and is not posted to: the script ends with return
        ' false, which cancels the button's own postback. The popup is centred; for example, with
        ' 1000 pixels of available height the top is (1000-500)/2 = 250.
        OrdersImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Orders"
        OrdersImportButton.Attributes("onClick") = "window.open('" + Me.Page.EncryptUrlParameter(OrdersImportButton.PostBackUrl) _
            + "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
        AddHandler OrdersImportButton.Click, AddressOf OrdersImportButton_Click
        AddHandler OrdersNewButton.Click, AddressOf OrdersNewButton_Click
        AddHandler OrdersPDFButton.Click, AddressOf OrdersPDFButton_Click
        AddHandler OrdersRefreshButton.Click, AddressOf OrdersRefreshButton_Click
        AddHandler OrdersResetButton.Click, AddressOf OrdersResetButton_Click
        AddHandler OrdersWordButton.Click, AddressOf OrdersWordButton_Click
    End Sub

#Region "Load Data Methods"

    ''' <summary>
    ''' Fills DataSource for the current request. It applies the customer filter, counts the
    ''' matching rows and clamps PageIndex into range. It then takes one of three sources: an empty
    ''' array, the rows already on screen, or one page fetched from OrdersTable. AddNewRecords then
    ''' prepends blank or pending new rows on every path.
    ''' </summary>
    Public Overridable Sub LoadData()

        Try

            Dim wc As WhereClause = CreateWhereClause()
            ' A where clause with RunQuery False means no customer is available. The grid then
            ' shows only new-record rows, and the count and paging steps below are skipped.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                Dim alist As New ArrayList(0)
                Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())
                Me.AddNewRecords()

                Return
            End If

            Dim orderByClause As OrderBy = CreateOrderBy()

            ' GetPageSize must run before TotalRecords is set, because the TotalRecords setter
            ' divides by PageSize to derive TotalPages.
            Me.GetPageSize()

            ' Setting TotalRecords also recomputes TotalPages; for example, 23 records with
            ' PageSize 10 give Ceiling(2.3) = 3 pages.
            Me.TotalRecords = OrdersTable.GetRecordCount(wc)

            ' Clamps the page index. With 3 pages, a PageIndex of 5 (say after repeated Next
            ' clicks) or a set DisplayLastPage becomes 2. With no pages, or a negative index, it
            ' becomes 0.
            If Me.TotalPages <= 0 OrElse Me.PageIndex < 0 Then
                Me.PageIndex = 0
            ElseIf Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
                Me.PageIndex = Me.TotalPages - 1
            End If

            If Me.TotalRecords <= 0 Then
                Dim alist As New ArrayList(0)
                Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())

            ElseIf Me.AddNewRecord > 0 Then

                ' When new rows were requested, the rows already on screen are kept instead of
                ' re-querying, so unsaved edits survive. Each existing row is re-read with
                ' GetRecord and updated from its inputs by GetUIData. Its preserved UI values are
                ' appended to UIData in the same order, which DataBind later pairs with records by
                ' index.
                Dim alist = New ArrayList
                Dim recCtl As OrdersTableControlRow
                For Each recCtl In Me.GetRecordControls()
                    If Not recCtl.IsNewRecord Then
                        recCtl.DataSource = recCtl.GetRecord
                        recCtl.GetUIData()
                        alist.Add(recCtl.DataSource)
                        Me.UIData.Add(recCtl.PreservedUIData())
                    End If
                Next

                Me.DataSource = DirectCast(alist.ToArray(GetType(OrdersRecord)), OrdersRecord())

            Else

                ' Normal path: fetches only the rows of the clamped page, in the current sort
                ' order.
                Me.DataSource = OrdersTable.GetRecords(wc, orderByClause, Me.PageIndex, Me.PageSize)
            End If

            Me.AddNewRecords()

            ' The select-all box is cleared because the rows it referred to have just been
            ' replaced.
            Me.OrdersToggleAll.Checked = False

        Catch ex As Exception
            ' The rethrown exception carries both messages, for example "Timeout. InnerException:
            ' Network error". It passes on the original inner exception and does not wrap ex
            ' itself.
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(msg, ex.InnerException)
        End Try

    End Sub

    ''' <summary>
    ''' Binds DataSource into the repeater, then binds each row control with its own record. The
    ''' base DataBind always runs first. The method returns early when DataSource is Nothing or the
    ''' repeater is missing.
    ''' </summary>
    Public Overrides Sub DataBind()

        MyBase.DataBind()

        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Asks the page to preload values for the CreatedBy, EmployeeID, ShipVia and UpdatedBy
        ' columns across all current records before any row is bound.
        Me.PreFetchForeignKeyValues()

        BindPaginationControls()

        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If (rep Is Nothing) Then
            Return
        End If
        ' Binding the repeater creates one item per record; the loop below then gives item i the
        ' record DataSource(i).
        rep.DataSource = Me.DataSource
        rep.DataBind()

        Dim index As Integer = 0
        Dim repItem As System.Web.UI.WebControls.RepeaterItem
        For Each repItem In rep.Items
            Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
            recControl.DataSource = Me.DataSource(index)
            ' UIData is aligned with DataSource by index, so its first entries belong to the
            ' prepended new rows. Rows beyond the end of UIData get no previous UI values.
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
            recControl.DataBind()
            ' Rows whose id appears in DeletedRecordIds are bound but stay hidden until SaveData
            ' deletes them.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next

        ' These Set hooks and SetFormulaControls are empty in this class. They run only after all
        ' rows are bound, so subclasses can adjust header labels and formula fields with the final
        ' data in place.
        Me.SetEmployeeIDLabel1()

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

        Me.SetShipViaLabel1()

        Me.SetFormulaControls()

    End Sub

    Public Overridable Sub SetFormulaControls()

    End Sub

    ''' <summary>
    ''' Does nothing when DataSource is Nothing. Otherwise it passes the whole current DataSource,
    ''' including any prepended new records, once for each of the four foreign-key columns.
    ''' </summary>
    Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If

        Page.PregetDfkaRecords(OrdersTable.CreatedBy, Me.DataSource)
        Page.PregetDfkaRecords(OrdersTable.EmployeeID, Me.DataSource)
        Page.PregetDfkaRecords(OrdersTable.ShipVia, Me.DataSource)
        Page.PregetDfkaRecords(OrdersTable.UpdatedBy, Me.DataSource)
    End Sub

    ''' <summary>
    ''' Registers the four file-producing buttons with the page as full postback triggers, so their
    ''' clicks return the downloaded file and not a partial page update. Control_PreRender calls
    ''' this on every request.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "OrdersWordButton"))
    End Sub

    ''' <summary>
    ''' Evaluates a formula against an optional record, with this control as the calling context. A
    ''' Nothing result gives an empty string. With a format, the value goes through
    ''' BaseFormulaUtils.Format; otherwise it goes through ToString.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula as String, Optional dataSourceForEvaluate As BaseRecord = Nothing, Optional format As String = Nothing) As String
        Dim formulaEvaluatorObj as New FormulaEvaluator
        formulaEvaluatorObj.DataSource = dataSourceForEvaluate
        formulaEvaluatorObj.CallingControl = Me

        Dim evaluatedFormula as Object = formulaEvaluatorObj.Evaluate(formula)

        If evaluatedFormula Is Nothing Then
            Return ""
        End If
        If format IsNot Nothing Then
            Return BaseFormulaUtils.Format(evaluatedFormula,format)
        End If

        Return evaluatedFormula.ToString()

    End Function

    ''' <summary>
    ''' Restores the sort order saved in session, or the default OrderBy(True, True), and returns to
    ''' the first page. Unlike OrdersResetButton_Click it also sets PageIndex to 0, and it does not
    ''' set DataChanged itself.
    ''' </summary>
    Public Overridable Sub ResetControl()

        ' Reset runs on the existing object before that object is replaced, so any other holder of
        ' the old reference (such as a value returned earlier by CreateOrderBy) sees it emptied.
        Me.CurrentSortOrder.Reset()

        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If

        Me.PageIndex = 0

    End Sub

    ''' <summary>
    ''' Enables the navigation buttons from PageIndex and TotalPages. On index 0 of 3, First and
    ''' Previous are disabled and Next and Last are enabled; on index 2 of 3 it is the reverse. With
    ''' 0 pages all four end up disabled, because PageIndex is then 0 and Next and Last are forced
    ''' off.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()

        Me.OrdersPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        Me.OrdersPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.OrdersPagination.LastPage.Enabled = False
        End If
        Me.OrdersPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.OrdersPagination.NextPage.Enabled = False
        End If
        Me.OrdersPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        ' The page box shows a 1-based number, so index 2 displays "3"; with no pages it shows
        ' "0". OrdersPagination_PageSizeButton_Click reads this text back and subtracts 1.
        If Me.TotalPages > 0 Then
            Me.OrdersPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.OrdersPagination.CurrentPage.Text = "0"
        End If
        Me.OrdersPagination.PageSize.Text = Me.PageSize.ToString()
        Me.OrdersPagination.TotalItems.Text = Me.TotalRecords.ToString()
        Me.OrdersPagination.TotalPages.Text = Me.TotalPages.ToString()
    End Sub

    ''' <summary>
    ''' Commits the edits of all rows. Rows listed in DeletedRecordIds are deleted and visible rows
    ''' are saved; hidden rows that are not in the list are left alone. Afterwards it sets
    ''' DataChanged and ResetData so PreRender reloads from the database, marks every row as
    ''' existing and empties the deletion list.
    ''' </summary>
    Public Overridable Sub SaveData()
        Dim recCtl As OrdersTableControlRow
        For Each recCtl In Me.GetRecordControls()
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            Else
                If recCtl.Visible Then
                    recCtl.SaveData()
                End If
            End If
        Next

        Me.DataChanged = True
        Me.ResetData = True

        ' This runs after all saves, so a row just saved as new is not treated as new again by
        ' AddNewRecords on the next load.
        For Each recCtl In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next

        Me.DeletedRecordIds = Nothing
    End Sub

#End Region

#Region "Control Property Keys"

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Comma-separated list of bracketed row ids waiting for deletion, such as "[a],[b]".
    ''' AddToDeletedRecordIds builds it, InDeletedRecordIds searches it, and it is carried across
    ''' postbacks in view state and across visits in session.
    ''' </summary>
    Private _DeletedRecordIds As String

    Public Property DeletedRecordIds As String
        Get
            Return _DeletedRecordIds
        End Get
        Set
            _DeletedRecordIds = value
        End Set
    End Property

    ''' <summary>
    ''' Preserved input values for each row, indexed like DataSource. LoadData and AddNewRecords
    ''' fill it and DataBind consumes it.
    ''' </summary>
    Private _UIData As List(Of Hashtable) = New List(Of Hashtable)
    Public Property UIData As List(Of Hashtable)
        Get
            Return Me._UIData
        End Get
        Set
            Me._UIData = value
        End Set
    End Property

    ''' <summary>
    ''' Rows per page, set from session, view state or the page-size box. While it is 0 or less,
    ''' assigning TotalRecords leaves TotalPages unchanged.
    ''' </summary>
    Private _PageSize As Integer
    Public Property PageSize As Integer
        Get
            Return Me._PageSize
        End Get
        Set
            Me._PageSize = value
        End Set
    End Property

    ''' <summary>
    ''' Zero-based page index. It can leave the valid range after a Next click or a page-size
    ''' change, and only LoadData clamps it.
    ''' </summary>
    Private _PageIndex As Integer
    Public Property PageIndex As Integer
        Get
            Return Me._PageIndex
        End Get
        Set
            Me._PageIndex = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps TotalPages in step, so PageSize must already hold its final value before
    ''' this is assigned.
    ''' </summary>
    Private _TotalRecords As Integer
    Public Property TotalRecords As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set
            If (Me.PageSize > 0) Then
                ' value / PageSize is floating-point division in Visual Basic, so 20 records at 10
                ' per page give exactly 2 pages and 21 records give 3.
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property

    ''' <summary>
    ''' Derived from TotalRecords and PageSize; it is 0 when no records match.
    ''' </summary>
    Private _TotalPages As Integer
    Public Property TotalPages As Integer
        Get
            Return Me._TotalPages
        End Get
        Set
            Me._TotalPages = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the Last button; LoadData then moves PageIndex to the final page once the record
    ''' count is known.
    ''' </summary>
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set
            Me._DisplayLastPage = value
        End Set
    End Property

    ''' <summary>
    ''' Set by any handler that changes paging, sorting or data. Control_PreRender reloads and
    ''' rebinds only when this flag, ResetData or a page refresh is present.
    ''' </summary>
    Private _DataChanged As Boolean = False
    Public Property DataChanged As Boolean
        Get
            Return Me._DataChanged
        End Get
        Set
            Me._DataChanged = value
        End Set
    End Property

    ''' <summary>
    ''' When true, AddNewRecords discards the pending new rows on screen and PreRender reloads the
    ''' grid.
    ''' </summary>
    Private _ResetData As Boolean = False
    Public Property ResetData As Boolean
        Get
            Return Me._ResetData
        End Get
        Set
            Me._ResetData = value
        End Set
    End Property

    ''' <summary>
    ''' Number of blank new rows to prepend on the next AddNewRecords call, which resets it to 0. A
    ''' value above 0 also makes LoadData rebuild from the rows on screen instead of querying.
    ''' </summary>
    Private _AddNewRecord As Integer = 0
    Public Property AddNewRecord As Integer
        Get
            Return Me._AddNewRecord
        End Get
        Set
            Me._AddNewRecord = value
        End Set
    End Property

    ''' <summary>
    ''' Sort order that CreateOrderBy returns for loading the grid and for every export. It is saved
    ''' as XML to session and to view state.
    ''' </summary>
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
    ''' Records shown on the current page, including prepended new records; Nothing until LoadData
    ''' runs.
    ''' </summary>
    Private _DataSource() As OrdersRecord = Nothing

  Public Property DataSource() As OrdersRecord ()
      Get
          Return Me._DataSource
      End Get
      Set(ByVal value() As OrdersRecord )
          Me._DataSource = value
      End Set
  End Property

#End Region

#Region "Protected Properties"

    ''' <summary>
    ''' Each control accessor below searches this control's subtree by ID on every access and casts
    ''' the result; no reference is kept between calls.
    ''' </summary>
    Public ReadOnly Property EmployeeIDLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property OrdersCopyButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersCopyButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersEditButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersEditButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersExportCSVButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersExportCSVButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersExportExcelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersExportExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersImportButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersImportButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersNewButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersNewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    ''' <summary>
    ''' Typed as IPagination, so the paging buttons and text boxes are reached through that
    ''' interface whatever control implements it.
    ''' </summary>
    Public ReadOnly Property OrdersPagination() As IPagination
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPagination"), IPagination)
        End Get
    End Property

    Public ReadOnly Property OrdersPDFButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersPDFButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersRefreshButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRefreshButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersResetButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersResetButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrdersToggleAll() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersToggleAll"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    Public ReadOnly Property OrdersWordButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrdersWordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ShipViaLabel1() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ShipViaLabel1"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Reloads and rebinds once per request, after every click handler has run and set its flags.
    ''' Nothing reloads when a handler reported an error, so the user's input and the alert stay on
    ''' screen. The step runs inside a database transaction that is always ended, and any exception
    ''' becomes a script alert instead of propagating.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()
            If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then
                LoadData()
                DataBind()
            End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    ''' <summary>
    ''' Writes the sort, paging and pending deletions to session when the page saves control state;
    ''' the Copy, Edit and New handlers request this before redirecting. Control_Init reads back the
    ''' sort and paging and then clears all four keys.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        If (Me.CurrentSortOrder IsNot Nothing) Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If

        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

    End Sub

    Protected Sub SaveControlsToSession_Ajax()
        HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
    End Sub

    ''' <summary>
    ''' Removes the same four keys that SaveControlsToSession writes, after the base class has
    ''' cleared its own.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")

        Me.RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    ''' <summary>
    ''' On postback this runs after Init, so values from view state replace those restored from
    ''' session. A missing or blank sort entry gives the default OrderBy(True, True); missing page
    ''' entries leave the current values.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("OrdersTableControl_OrderBy"), String)

        If (orderByStr IsNot Nothing) AndAlso (orderByStr.Trim <> "") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If

        ' SaveViewState stores PageIndex and PageSize as integers; CType turns the boxed value
        ' into text and CInt turns it back into a number.
        Dim pageIndexStr As String = CType(Me.ViewState("Page_Index"), String)
        If pageIndexStr IsNot Nothing Then
            Me.PageIndex = CInt(pageIndexStr)
        End If

        Dim pageSizeStr As String = CType(Me.ViewState("Page_Size"), String)
        If pageSizeStr IsNot Nothing Then
            Me.PageSize = CInt(pageSizeStr)
        End If

        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    ''' <summary>
    ''' Writes the entries that LoadViewState reads, and only then delegates to the base class so
    ''' these entries are part of the saved state. The sort key carries the control name as a
    ''' prefix; the paging keys do not.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object

        If (Me.CurrentSortOrder IsNot Nothing) Then
            Me.ViewState("OrdersTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize

        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' The paging handlers only change PageIndex or flags and set DataChanged; the query itself
    ''' happens in Control_PreRender. On an exception they set ErrorOnPage, which makes PreRender
    ''' skip the reload.
    ''' </summary>
    Public Overridable Sub OrdersPagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try

            Me.PageIndex = 0
            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try

    End Sub

    Public Overridable Sub OrdersPagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try

            Me.DisplayLastPage = True
            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' There is no upper bound check here; an index past the end is clamped to the last page in
    ''' LoadData.
    ''' </summary>
    Public Overridable Sub OrdersPagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try

            Me.PageIndex += 1
            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Applies both typed values: a page-size box of "25" and a page box of "3" give PageSize 25
    ''' and PageIndex 2. Non-numeric text makes Integer.Parse throw; the message appears as an alert
    ''' and ErrorOnPage blocks the reload even though DataChanged was already set.
    ''' </summary>
    Public Overridable Sub OrdersPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Try

            Me.DataChanged = True
            Me.PageSize = Integer.Parse(Me.OrdersPagination.PageSize.Text)
            Me.PageIndex = Integer.Parse(Me.OrdersPagination.CurrentPage.Text) - 1

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Moves only when not already on the first page; otherwise DataChanged stays unset and no
    ''' reload happens.
    ''' </summary>
    Public Overridable Sub OrdersPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try

            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                Me.DataChanged = True
            End If

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Each header click toggles sorting on one column. If the column is already in the sort order,
    ''' its direction is reversed; otherwise the sort is reset to that column alone, ascending.
    ''' Clicking this header twice sorts ascending and then descending, and a later click on Freight
    ''' sorts by Freight ascending only. PageIndex is kept, so the same page number of the re-sorted
    ''' rows is shown.
    ''' </summary>
    Public Overridable Sub EmployeeIDLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.EmployeeID)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.EmployeeID, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    ''' <summary>
    ''' Same toggle as EmployeeIDLabel1_Click, applied to the Freight column.
    ''' </summary>
    Public Overridable Sub FreightLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.Freight)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.Freight, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub OrderDateLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.OrderDate)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.OrderDate, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub RequiredDateLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.RequiredDate)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.RequiredDate, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub ShipAddressLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipAddress)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipAddress, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub ShipCityLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipCity)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipCity, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub ShipCountryLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipCountry)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipCountry, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub ShipNameLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipName)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipName, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub ShippedDateLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShippedDate)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShippedDate, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub ShipPostalCodeLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipPostalCode)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipPostalCode, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    Public Overridable Sub ShipRegionLabel_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipRegion)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipRegion, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    ''' <summary>
    ''' Same toggle as EmployeeIDLabel1_Click, applied to the ShipVia column; like the other header
    ''' handlers it leaves PageIndex unchanged.
    ''' </summary>
    Public Overridable Sub ShipViaLabel1_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(OrdersTable.ShipVia)

        If sd Is Nothing Then
            Me.CurrentSortOrder.Reset()
            Me.CurrentSortOrder.Add(OrdersTable.ShipVia, OrderByItem.OrderDir.Asc)
        Else
            sd.Reverse()
        End If

        Me.DataChanged = True
    End Sub

    ''' <summary>
    ''' Builds the target URL in two steps. First this control's EvaluateExpressions fills {PK} from
    ''' the first checked row's record; then the page applies its own substitutions. If no row is
    ''' checked, an exception is raised, the transaction rolls back, shouldRedirect becomes False
    ''' and the message is shown as an alert.
    ''' </summary>
    Public Overridable Sub OrdersCopyButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Dim qs As String
        Dim shouldRedirect As Boolean = True
        Dim confirmMsg As String
        Dim doneLoadingPgMsg As String
        Dim urlPath As String

        qs = "../Orders/AddOrders.aspx?Orders={PK}"

        urlPath = Nothing
        confirmMsg = Nothing
        doneLoadingPgMsg = Nothing

        Try
            DbUtils.StartTransaction
            qs = Me.ModifyRedirectUrl(qs, "", False)
            qs = Page.ModifyRedirectUrl(qs, "", False)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            shouldRedirect = False
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        ' The redirect sits outside the Try, so the thread-abort exception that Response.Redirect
        ' raises when it ends the response is not caught as an error. ShouldSaveControlsToSession
        ' is set first so that sort, paging and deletion state are saved for the return visit.
        If shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(qs)
        ElseIf urlPath IsNot Nothing AndAlso Not shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Page.CloseWindow(True)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the checked rows at once (deferDeletion False) inside a transaction. On a page
    ''' refresh the deletion is skipped, so resubmitting the same request does not delete again.
    ''' DeleteSelectedRecords throws when nothing is checked; that rolls back the transaction and
    ''' shows the message.
    ''' </summary>
    Public Overridable Sub OrdersDeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try
            DbUtils.StartTransaction
            If Not Me.Page.IsPageRefresh Then

                    Me.DeleteSelectedRecords(False)

            End If

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as OrdersCopyButton_Click, but the target is the edit page, keyed by the first
    ''' checked row.
    ''' </summary>
    Public Overridable Sub OrdersEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Dim qs As String
        Dim shouldRedirect As Boolean = True
        Dim confirmMsg As String
        Dim doneLoadingPgMsg As String
        Dim urlPath As String

        qs = "../Orders/EditOrders.aspx?Orders={PK}"

        urlPath = Nothing
        confirmMsg = Nothing
        doneLoadingPgMsg = Nothing

        Try
            DbUtils.StartTransaction
            qs = Me.ModifyRedirectUrl(qs, "", False)
            qs = Page.ModifyRedirectUrl(qs, "", False)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            shouldRedirect = False
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(qs)
        ElseIf urlPath IsNot Nothing AndAlso Not shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Page.CloseWindow(True)
        End If

    End Sub

    ''' <summary>
    ''' Exports every row that matches the customer filter, not just the current page, in the
    ''' current sort order. ExportDataToCSV writes directly to the response.
    ''' </summary>
    Public Overridable Sub OrdersExportCSVButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try
            DbUtils.StartTransaction

            Dim whereClauseObj As WhereClause = CreateWhereClause()

            Dim orderBy As OrderBy = Nothing
            orderBy = CreateOrderBy()

            ' The order of this array sets the column order of the exported file.
            Dim cols() As BaseColumn = _
                {OrdersTable.EmployeeID, OrdersTable.OrderDate, OrdersTable.RequiredDate, OrdersTable.ShippedDate, OrdersTable.ShipVia, OrdersTable.Freight, OrdersTable.ShipName, OrdersTable.ShipAddress, OrdersTable.ShipCity, OrdersTable.ShipRegion, OrdersTable.ShipPostalCode, OrdersTable.ShipCountry, OrdersTable.CreatedBy, OrdersTable.CreatedOn, OrdersTable.UpdatedBy, OrdersTable.UpdatedOn, _
                 Nothing
                }
            Dim export As ExportDataToCSV = New ExportDataToCSV(OrdersTable.Instance, whereClauseObj, orderBy, cols)
            export.Export(Me.Page.Response)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same filter and sort as the CSV export, with a display format for each column.
    ''' Dates use Short Date, and Freight uses a currency format in which negatives appear in
    ''' parentheses, so -12.5 shows as ($12.50).
    ''' </summary>
    Public Overridable Sub OrdersExportExcelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try
            DbUtils.StartTransaction

            Dim whereClauseObj As WhereClause = CreateWhereClause()

            Dim orderBy As OrderBy = Nothing
            orderBy = CreateOrderBy()

            Dim export As New ExportDataToExcel(OrdersTable.Instance, whereClauseObj, orderBy)

            export.AddColumn(New ExcelColumn(OrdersTable.EmployeeID, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.OrderDate, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.RequiredDate, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShippedDate, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipVia, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.Freight, "$#,##0.00;($#,##0.00)"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipName, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipAddress, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipCity, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipRegion, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipPostalCode, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.ShipCountry, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.CreatedBy, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.CreatedOn, "Short Date"))
            export.AddColumn(New ExcelColumn(OrdersTable.UpdatedBy, "Default"))
            export.AddColumn(New ExcelColumn(OrdersTable.UpdatedOn, "Short Date"))

            export.Export(Me.Page.Response)
            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Opens and commits a transaction with no work between the two calls. The import itself runs
    ''' in the popup page opened by the client script that Control_Load sets.
    ''' </summary>
    Public Overridable Sub OrdersImportButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try
            DbUtils.StartTransaction

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Redirects to the add page. The URL has no {PK}, so no checked row is needed and
    ''' EvaluateExpressions does not throw.
    ''' </summary>
    Public Overridable Sub OrdersNewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Dim qs As String
        Dim shouldRedirect As Boolean = True
        Dim confirmMsg As String
        Dim doneLoadingPgMsg As String
        Dim urlPath As String

        qs = "../Orders/AddOrders.aspx"

        urlPath = Nothing
        confirmMsg = Nothing
        doneLoadingPgMsg = Nothing

        Try
            DbUtils.StartTransaction
            qs = Me.ModifyRedirectUrl(qs, "", False)
            qs = Page.ModifyRedirectUrl(qs, "", False)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            shouldRedirect = False
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(qs)
        ElseIf urlPath IsNot Nothing AndAlso Not shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            Page.CloseWindow(True)
        End If

    End Sub

    ''' <summary>
    ''' Builds a PDF report of all matching rows in the current sort order and sends it as an
    ''' attachment named after the title, here Orders.pdf. Rows are read in batches of
    ''' tempBufferSize records, one batch per page index, so the whole result is never fetched in
    ''' one query.
    ''' </summary>
    Public Overridable Sub OrdersPDFButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Dim totalRowsWritten As Integer
        Dim pagesCompleted As Integer
        Dim tmpOrdersRecordArr() As OrdersRecord
        Dim pdfRptObj As ReportTools.ReportCreator.PDFReport
        Dim tempBufferSize As Integer
        Dim totalRows As Integer
        Dim tempWc As WhereClause
        Dim tempOrderBy As OrderBy
        Dim tempColList As ColumnList
        Dim tmpRec As OrdersRecord

        tempBufferSize = 5000

        Try
            DbUtils.StartTransaction

            pdfRptObj = New ReportTools.ReportCreator.PDFReport
            pdfRptObj.SpecificReportFileName = Me.Page.Server.MapPath("SearchCustomers.OrdersPDFButton.report")
            pdfRptObj.Title = "Orders"
            ' Each column is declared with a header, alignments, a ${...} placeholder that AddData
            ' fills for each row, and a width; Freight is the one right-aligned column.
            pdfRptObj.AddColumn(OrdersTable.EmployeeID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${EmployeeID}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.OrderDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${OrderDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.RequiredDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${RequiredDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.ShippedDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShippedDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.ShipVia.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipVia}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            pdfRptObj.AddColumn(OrdersTable.Freight.Name, ReportTools.Shared.ReportEnum.Align.Right, "${Freight}", ReportTools.Shared.ReportEnum.Align.Right, 20)
            pdfRptObj.AddColumn(OrdersTable.ShipName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            pdfRptObj.AddColumn(OrdersTable.ShipAddress.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipAddress}", ReportTools.Shared.ReportEnum.Align.Left, 30)
            pdfRptObj.AddColumn(OrdersTable.ShipCity.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCity}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.ShipRegion.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipRegion}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.ShipPostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipPostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.ShipCountry.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCountry}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            pdfRptObj.AddColumn(OrdersTable.CreatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.CreatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.UpdatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            pdfRptObj.AddColumn(OrdersTable.UpdatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)

            totalRowsWritten = 0
            pdfRptObj.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            pdfRptObj.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
            tempWc = CreateWhereClause()
            tempOrderBy = CreateOrderBy()

            pagesCompleted = 0
            ' The total count decides when to stop. With 12000 matching rows and 5000 per batch,
            ' page indexes 0, 1 and 2 return 5000, 5000 and 2000 rows, and the loop ends once
            ' 12000 have been written.
            totalRows = OrdersTable.GetRecordCount(tempWc)

            tempColList = OrdersTable.GetColumnList()
            tmpOrdersRecordArr = Nothing

            Do
                tmpOrdersRecordArr = OrdersTable.GetRecords(tempWc, tempOrderBy, pagesCompleted, tempBufferSize)

                ' When RunQuery is False (no customer available), no data is added and the loop
                ' condition ends the loop after the first pass, so the report has no data rows.
                If (tmpOrdersRecordArr IsNot Nothing) AndAlso (tmpOrdersRecordArr.Length > 0) AndAlso (tempWc.RunQuery) Then
                    For Each tmpRec In tmpOrdersRecordArr
                       pdfRptObj.AddData("${EmployeeID}", tmpRec.Format(OrdersTable.EmployeeID), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${OrderDate}", tmpRec.Format(OrdersTable.OrderDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${RequiredDate}", tmpRec.Format(OrdersTable.RequiredDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShippedDate}", tmpRec.Format(OrdersTable.ShippedDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipVia}", tmpRec.Format(OrdersTable.ShipVia), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${Freight}", tmpRec.Format(OrdersTable.Freight), ReportTools.Shared.ReportEnum.Align.Right, 100)
                       pdfRptObj.AddData("${ShipName}", tmpRec.Format(OrdersTable.ShipName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipAddress}", tmpRec.Format(OrdersTable.ShipAddress), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipCity}", tmpRec.Format(OrdersTable.ShipCity), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipRegion}", tmpRec.Format(OrdersTable.ShipRegion), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipPostalCode}", tmpRec.Format(OrdersTable.ShipPostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${ShipCountry}", tmpRec.Format(OrdersTable.ShipCountry), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${CreatedBy}", tmpRec.Format(OrdersTable.CreatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${CreatedOn}", tmpRec.Format(OrdersTable.CreatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${UpdatedBy}", tmpRec.Format(OrdersTable.UpdatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.AddData("${UpdatedOn}", tmpRec.Format(OrdersTable.UpdatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       pdfRptObj.WriteRow()
                    Next
                    pagesCompleted += 1
                    totalRowsWritten += tmpOrdersRecordArr.Length
                End If
            Loop While (tmpOrdersRecordArr IsNot Nothing) AndAlso (totalRowsWritten < totalRows) AndAlso (tempWc.RunQuery)

            ' Close finishes the document before its bytes are read from ReportInByteArray and
            ' written to the response.
            pdfRptObj.Close()
            Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, pdfRptObj.Title & ".pdf", pdfRptObj.ReportInByteArray, 0, True)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Marks both the customer record control and the orders table for reset, so each reloads in
    ''' PreRender and pending new rows are dropped. It also discards pending deletions from both
    ''' session and memory. Both controls are found by ID from the page, so the flags land on the
    ''' page's OrdersTableControl and not necessarily on this instance.
    ''' </summary>
    Public Overridable Sub OrdersRefreshButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try

            Dim CustomersRecordControl1 As CustomersRecordControl = CType(Page.FindControlRecursively("CustomersRecordControl"), CustomersRecordControl)
            CustomersRecordControl1.ResetData = True
            Dim OrdersTableControl1 As OrdersTableControl = CType(Page.FindControlRecursively("OrdersTableControl"), OrdersTableControl)
            OrdersTableControl1.ResetData = True
            OrdersTableControl1.RemoveFromSession(OrdersTableControl1, "DeletedRecordIds")
            OrdersTableControl1.DeletedRecordIds = Nothing

        Catch ex As Exception
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Restores the sort from session, or the default, and requests a reload; unlike ResetControl
    ''' it leaves the page index as it is.
    ''' </summary>
    Public Overridable Sub OrdersResetButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try

            Me.CurrentSortOrder.Reset()

            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, True)
            End If
            Me.DataChanged = True

        Catch ex As Exception
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same batching and loop exit rules as OrdersPDFButton_Click, but builds a document
    ''' report from the .word template path. Save finishes the document before its bytes are sent as
    ''' Orders.doc.
    ''' </summary>
    Public Overridable Sub OrdersWordButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Dim totalRowsWritten As Integer
        Dim pagesCompleted As Integer
        Dim tmpOrdersRecordArr() As OrdersRecord
        Dim wordRptObj As ReportTools.ReportCreator.WordReport
        Dim tempBufferSize As Integer
        Dim totalRows As Integer
        Dim tempWc As WhereClause
        Dim tempOrderBy As OrderBy
        Dim tempColList As ColumnList
        Dim tmpRec As OrdersRecord

        Try
            DbUtils.StartTransaction
            wordRptObj = New ReportTools.ReportCreator.WordReport
            wordRptObj.SpecificReportFileName = Me.Page.Server.MapPath("SearchCustomers.OrdersWordButton.word")
            wordRptObj.Title = "Orders"
            wordRptObj.AddColumn(OrdersTable.EmployeeID.Name, ReportTools.Shared.ReportEnum.Align.Left, "${EmployeeID}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.OrderDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${OrderDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.RequiredDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${RequiredDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.ShippedDate.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShippedDate}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.ShipVia.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipVia}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            wordRptObj.AddColumn(OrdersTable.Freight.Name, ReportTools.Shared.ReportEnum.Align.Right, "${Freight}", ReportTools.Shared.ReportEnum.Align.Right, 20)
            wordRptObj.AddColumn(OrdersTable.ShipName.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipName}", ReportTools.Shared.ReportEnum.Align.Left, 28)
            wordRptObj.AddColumn(OrdersTable.ShipAddress.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipAddress}", ReportTools.Shared.ReportEnum.Align.Left, 30)
            wordRptObj.AddColumn(OrdersTable.ShipCity.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCity}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.ShipRegion.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipRegion}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.ShipPostalCode.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipPostalCode}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.ShipCountry.Name, ReportTools.Shared.ReportEnum.Align.Left, "${ShipCountry}", ReportTools.Shared.ReportEnum.Align.Left, 15)
            wordRptObj.AddColumn(OrdersTable.CreatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.CreatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${CreatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.UpdatedBy.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedBy}", ReportTools.Shared.ReportEnum.Align.Left, 20)
            wordRptObj.AddColumn(OrdersTable.UpdatedOn.Name, ReportTools.Shared.ReportEnum.Align.Left, "${UpdatedOn}", ReportTools.Shared.ReportEnum.Align.Left, 20)

            tempWc = CreateWhereClause()
            tempOrderBy = CreateOrderBy()

            tempBufferSize = 5000
            totalRowsWritten = 0
            pagesCompleted = 0
            totalRows = OrdersTable.GetRecordCount(tempWc)
            wordRptObj.Page = Me.Page.GetResourceValue("Txt:Page", "ValraNix")
            wordRptObj.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
            tempColList = OrdersTable.GetColumnList()

            tmpOrdersRecordArr = Nothing

            Do
                tmpOrdersRecordArr = OrdersTable.GetRecords(tempWc, tempOrderBy, pagesCompleted, tempBufferSize)

                If (tmpOrdersRecordArr IsNot Nothing) AndAlso (tmpOrdersRecordArr.Length > 0 ) AndAlso (tempWc.RunQuery) Then
                    For Each tmpRec In tmpOrdersRecordArr
                       wordRptObj.AddData("${EmployeeID}", tmpRec.Format(OrdersTable.EmployeeID), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${OrderDate}", tmpRec.Format(OrdersTable.OrderDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${RequiredDate}", tmpRec.Format(OrdersTable.RequiredDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShippedDate}", tmpRec.Format(OrdersTable.ShippedDate), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipVia}", tmpRec.Format(OrdersTable.ShipVia), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${Freight}", tmpRec.Format(OrdersTable.Freight), ReportTools.Shared.ReportEnum.Align.Right, 100)
                       wordRptObj.AddData("${ShipName}", tmpRec.Format(OrdersTable.ShipName), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipAddress}", tmpRec.Format(OrdersTable.ShipAddress), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipCity}", tmpRec.Format(OrdersTable.ShipCity), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipRegion}", tmpRec.Format(OrdersTable.ShipRegion), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipPostalCode}", tmpRec.Format(OrdersTable.ShipPostalCode), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${ShipCountry}", tmpRec.Format(OrdersTable.ShipCountry), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${CreatedBy}", tmpRec.Format(OrdersTable.CreatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${CreatedOn}", tmpRec.Format(OrdersTable.CreatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${UpdatedBy}", tmpRec.Format(OrdersTable.UpdatedBy), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.AddData("${UpdatedOn}", tmpRec.Format(OrdersTable.UpdatedOn), ReportTools.Shared.ReportEnum.Align.Left, 100)
                       wordRptObj.WriteRow()
                    Next
                    pagesCompleted += 1
                    totalRowsWritten += tmpOrdersRecordArr.Length
                End If
            Loop While (tmpOrdersRecordArr IsNot Nothing) AndAlso (totalRowsWritten < totalRows) AndAlso (tempWc.RunQuery)

            wordRptObj.Save()
            Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, wordRptObj.Title & ".doc", wordRptObj.ReportInByteArray, 0, True)

            Page.CommitTransaction(sender)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Hands URL substitution to the page, which receives this control as context for resolving
    ''' placeholders.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Substitutes placeholders only when AreAnyUrlParametersForMe reports that the URL refers to
    ''' this control. The first checked row supplies the record. If no row is checked and the URL
    ''' contains a brace, it throws the NoRecSelected message; without a brace, the overload
    ''' receives a Nothing record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If needToProcess Then
            Dim recCtl As OrdersTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
            End If

            Dim rec As OrdersRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    ''' <summary>
    ''' Returns the first checked row in display order, or Nothing when no row is checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As OrdersTableControlRow
        Dim selectedList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
        If selectedList.Length = 0 Then
            Return Nothing
        End If
        Return selectedList(0)
    End Function

    ''' <summary>
    ''' Collects the rows whose selection box is ticked, in repeater order; 25 is only the starting
    ''' capacity of the list.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As OrdersTableControlRow()
        Dim selectedList As ArrayList = New ArrayList(25)
        Dim recControl As OrdersTableControlRow
        For Each recControl In Me.GetRecordControls()
            If recControl.OrdersRecordRowSelection.Checked Then
                selectedList.Add(recControl)
            End If
        Next
        Return DirectCast(selectedList.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())
    End Function

    ''' <summary>
    ''' Deferred mode only hides the rows and records their ids so that SaveData can delete them
    ''' later. New rows are just hidden, because no stored record exists for them. Immediate mode
    ''' deletes each row and flags a reload. Both modes throw when no row is checked.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As OrdersTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If

        Dim recCtl As OrdersTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                    Me.AddToDeletedRecordIds(recCtl)
                End If
                recCtl.Visible = False
                ' Unticking the box keeps the hidden row out of later selections such as Edit or
                ' Copy.
                recCtl.OrdersRecordRowSelection.Checked = False
            Else
                recCtl.Delete()
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the row controls in repeater order. When the repeater is missing it returns Nothing,
    ''' not an empty array.
    ''' </summary>
    Public Function GetRecordControls() As OrdersTableControlRow()
        Dim recList As ArrayList = New ArrayList()
        Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then
            Return Nothing
        End If

        Dim repItem As System.Web.UI.WebControls.RepeaterItem
        For Each repItem In rep.Items
            Dim recControl As OrdersTableControlRow = DirectCast(repItem.FindControl("OrdersTableControlRow"), OrdersTableControlRow)
            recList.Add(recControl)
        Next

        Return DirectCast(recList.ToArray(GetType(OrdersTableControlRow)), OrdersTableControlRow())
    End Function

    ''' <summary>
    ''' Shadows the base Page with the application page type, so members such as ErrorOnPage and the
    ''' transaction helpers are reached without casts. DirectCast throws if the control is placed on
    ''' a different page type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

    ''' <summary>
    ''' Returns the live CurrentSortOrder object and not a copy, so changes made to the result
    ''' change the grid's sort.
    ''' </summary>
    Public Overloads Overridable Function CreateOrderBy() As OrderBy
        Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Filters orders to the CustomerID of the record shown by the page's CustomersRecordControl.
    ''' When that control, its record or the CustomerID is missing, the clause is returned with
    ''' RunQuery False and no session entry is written. LoadData and the report loops treat that as
    ''' showing no rows.
    ''' </summary>
    Public Overloads Overridable Function CreateWhereClause() As WhereClause
        ' Clears any inner filter left on the shared table instance so it does not combine with
        ' this clause.
        OrdersTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        Dim kv As KeyValue = New KeyValue
        Dim rfCustomersid_Customers As CustomersRecordControl = CType(MiscUtils.FindControlRecursively(Page, "CustomersRecordControl"), CustomersRecordControl)
        If Not IsNothing(rfCustomersid_Customers) AndAlso Not IsNothing(rfCustomersid_Customers.GetRecord) AndAlso Not IsNothing(rfCustomersid_Customers.GetRecord.CustomerID) Then

            wc.iAND(OrdersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, rfCustomersid_Customers.GetRecord.CustomerID.ToString)
            kv.AddElement(OrdersTable.CustomerID.InternalName, rfCustomersid_Customers.GetRecord.CustomerID.ToString)

        Else
            wc.RunQuery = False
            Return wc
        End If

        ' The same customer filter is also stored in session as key-value XML under a fixed key.
        HttpContext.Current.Session("OrdersTableControlWhereClause") = kv.ToXmlString()

        Return wc
    End Function

    ''' <summary>
    ''' Checks the page-size box but changes nothing as written, so PageSize keeps the value from
    ''' session, view state or the page-size button handler.
    ''' </summary>
    Protected Overridable Sub GetPageSize()

        If Me.OrdersPagination.PageSize.Text.Trim <> "" Then
            Try
            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds the rows that go above the fetched records. Unless ResetData is set, visible new rows
    ''' already on screen are rebuilt from their input text and kept with their UI data. Then
    ''' AddNewRecord blank records are inserted at the very front. Example: AddNewRecord 2 and one
    ''' pending row give [blank, blank, pending, fetched...], with UIData [{}, {}, pendingUI, ...].
    ''' </summary>
    Protected Overridable Sub AddNewRecords()

        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

        If Not Me.ResetData Then
            Dim rc As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("OrdersTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rc Is Nothing Then
                Return
            End If

            Dim recCtl As System.Web.UI.WebControls.RepeaterItem
            For Each recCtl In rc.Items
                Dim recControl As OrdersTableControlRow = DirectCast(recCtl.FindControl("OrdersTableControlRow"), OrdersTableControlRow)

                If recControl.Visible AndAlso recControl.IsNewRecord() Then

                    Dim rec As OrdersRecord = New OrdersRecord()

                    ' Only non-empty inputs are parsed, so blank fields keep the new record's
                    ' defaults.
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

        Dim index As Integer
        For index = 1 To Me.AddNewRecord

            newRecordList.Insert(0, New OrdersRecord())
            newUIDataList.Insert(0, New Hashtable())

        Next
        ' The request is consumed here, so the blank rows are added only once.
        Me.AddNewRecord = 0

        If newRecordList.Count > 0 Then
            ' The new records go in front of the records that LoadData already placed in
            ' DataSource.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(OrdersRecord)), OrdersRecord())
        End If

        If newUIDataList.Count > 0 Then
            ' UIData receives the matching entries at the front, so its indexes stay aligned with
            ' DataSource for DataBind.
            Me.UIData.InsertRange(0, newUIDataList)
        End If

    End Sub

    ''' <summary>
    ''' Appends "[id]" with a comma separator, so "[a]" becomes "[a],[b]". New rows are ignored
    ''' because they have no stored record to delete.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As OrdersTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    ''' <summary>
    ''' Membership is a substring search for the bracketed id. The brackets keep one id from
    ''' matching inside another, so [1] is not found in [12].
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As OrdersTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' Empty hooks, one per sortable header, called at the end of DataBind so subclasses can adjust
    ''' the header links.
    ''' </summary>
    Public Overridable Sub SetEmployeeIDLabel1()
    End Sub

    Public Overridable Sub SetFreightLabel()
    End Sub

    Public Overridable Sub SetOrderDateLabel()
    End Sub

    Public Overridable Sub SetRequiredDateLabel()
    End Sub

    Public Overridable Sub SetShipAddressLabel()
    End Sub

    Public Overridable Sub SetShipCityLabel()
    End Sub

    Public Overridable Sub SetShipCountryLabel()
    End Sub

    Public Overridable Sub SetShipNameLabel()
    End Sub

    Public Overridable Sub SetShippedDateLabel()
    End Sub

    Public Overridable Sub SetShipPostalCodeLabel()
    End Sub

    Public Overridable Sub SetShipRegionLabel()
    End Sub

    Public Overridable Sub SetShipViaLabel1()
    End Sub

#End Region

End Class

#End Region

End Namespace
