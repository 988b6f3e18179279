' Shows one Categories record at a time and treats every matching record as a page: the search box
' and the category name list box feed CreateWhereClause, LoadData picks the record at PageIndex,
' and DataBind fills the literals, file link and picture from it. Filter values, sort order and
' page index are kept across requests in session, which Control_Init restores once and then
' clears, and in view state. Most event handlers only set PageIndex, DataChanged or ResetData, and
' Control_PreRender then reloads and rebinds inside a transaction. A second CreateWhereClause
' overload reads filter copies saved on every Load to build the search box's autocomplete list,
' which FormatSuggestions cuts into short display strings.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses.Web.UI.WebControls


#End Region


Namespace Controls.SelectCategories


''' <summary>
''' The generated superclass for the <see cref="CategoriesRecordControl"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="CategoriesRecordControl"></see> class.
''' </remarks>
''' 
<CLSCompliant(False)> _
Public Class BaseCategoriesRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Runs before view state is loaded. On the first GET it restores the search text and list
    ''' selection that SaveControlsToSession stored, and on every request it restores sort order and
    ''' page index from session. On postbacks LoadViewState runs after Init and overwrites the sort
    ''' order and page index set here.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' setup the filter and search events
        AddHandler Me.CategoryNameFilter.SelectedIndexChanged, AddressOf CategoryNameFilter_SelectedIndexChanged

        ' Control Initializations.
        If Not Me.Page.IsPostBack Then

            ' Stays empty when the session has no entry, and an empty value leaves the text box
            ' untouched.
            Dim CategoriesSearchCookie As String = ""
            If InSession(Me.CategoriesSearch) Then
                CategoriesSearchCookie = GetFromSession(Me.CategoriesSearch)
            End If

            If CategoriesSearchCookie <> "" Then
                Me.CategoriesSearch.Text = CategoriesSearchCookie
            End If
        End If
        If Not Me.Page.IsPostBack Then

            ' The stored value is a comma-joined list that begins with a comma, so ",Books,Toys"
            ' splits into "", "Books" and "Toys".
            Dim CategoryNameFilterCookie As String = ""
            If InSession(Me.CategoryNameFilter) Then
                CategoryNameFilterCookie = GetFromSession(Me.CategoryNameFilter)
            End If

            If CategoryNameFilterCookie <> "" Then
                Dim selected() As String = CategoryNameFilterCookie.Split(","c)
                Dim loc As Integer = 0
                For Each select1 As String In selected
                    ' Skips the empty piece produced by the leading comma. loc only advances after
                    ' an added item, so empty pieces are skipped until the first real value
                    ' appears.
                    If loc = 0 AndAlso select1.ToString.Equals("") Then
                        Continue For
                    End If
                    ' These temporary items hold the restored selection so that CreateWhereClause,
                    ' running in LoadData, sees it. PopulateCategoryNameFilter clears and refills
                    ' the list later, during DataBind.
                    Me.CategoryNameFilter.Items.Add(select1)
                    Me.CategoryNameFilter.Items(loc).Selected = True
                    loc += 1
                Next
                ' Makes sure every restored item ends up selected, including any whose Selected
                ' flag the indexed loop above did not set.
                For Each li As System.Web.UI.WebControls.ListItem In Me.CategoryNameFilter.Items
                    li.Selected = True
                Next
            End If
        End If


        If Me.InSession(Me, "Order_By") Then
            ' The sort order is stored as XML by SaveControlsToSession. Without a stored value a
            ' new default OrderBy is used.
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If

        ' The default is "0" for the first page. A stored value that is not numeric makes CType
        ' throw.
        Me.PageIndex = CType(GetFromSession(Me, "Page_Index", "0"), Integer)

        ' Removes the search, list and page-index entries that were just read, plus whatever the
        ' base class clears, so they are restored only once. The Order_By entry is not removed
        ' here.
        ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Runs on every request. Handlers attached here still fire, because ASP.NET raises postback
    ''' click events after Load.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Writes the current filter values to session on every Load, so the autocomplete overload
        ' of CreateWhereClause sees the latest selection.
        SaveControlsToSession_Ajax()
        ' When confirm returns false the browser cancels the postback, so
        ' CategoriesDeleteButton_Click runs only after the user accepts the resource text.
        CategoriesDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page, BaseApplicationPage)).GetResourceValue("DeleteConfirm", "ValraNix") & "'));")
        'Setup the pagination events
        AddHandler Me.CategoriesPagination.FirstPage.Click, AddressOf CategoriesPagination_FirstPage_Click
        AddHandler Me.CategoriesPagination.LastPage.Click, AddressOf CategoriesPagination_LastPage_Click
        AddHandler Me.CategoriesPagination.NextPage.Click, AddressOf CategoriesPagination_NextPage_Click
        AddHandler Me.CategoriesPagination.PageSizeButton.Click, AddressOf CategoriesPagination_PageSizeButton_Click
        AddHandler Me.CategoriesPagination.PreviousPage.Click, AddressOf CategoriesPagination_PreviousPage_Click
        ' setup the button events
        AddHandler Me.CategoriesDeleteButton.Click, AddressOf CategoriesDeleteButton_Click
        AddHandler Me.CategoriesRefreshButton.Click, AddressOf CategoriesRefreshButton_Click
        AddHandler Me.CategoriesResetButton.Click, AddressOf CategoriesResetButton_Click
        ' The filter and search buttons are theme wrappers, so the handler goes on their inner
        ' Button.
        AddHandler Me.CategoriesFilterButton.Button.Click, AddressOf CategoriesFilterButton_Click
        AddHandler Me.CategoriesSearchButton.Button.Click, AddressOf CategoriesSearchButton_Click
    End Sub


#End Region

#Region "Helper Properties"

    ''' <summary>
    ''' Kept per request only. The shown code never fills or reads this table.
    ''' </summary>
    Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable()

    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _PreviousUIData = value
        End Set
    End Property

    ''' <summary>
    ''' DataBind sets this to False only when the bound record exists in the database. It is carried
    ''' through view state and makes Delete do nothing for a new record.
    ''' </summary>
    Private _IsNewRecord As Boolean = True

    Public Overridable Property IsNewRecord() As Boolean
        Get
            Return _IsNewRecord
        End Get
        Set(ByVal value As Boolean)
            _IsNewRecord = value
        End Set
    End Property

    ''' <summary>
    ''' Any handler that changes paging or filters sets this, and Control_PreRender then reloads and
    ''' rebinds.
    ''' </summary>
    Private _DataChanged As Boolean = False

    Public Overridable Property DataChanged() As Boolean
        Get
            Return _DataChanged
        End Get
        Set(ByVal value As Boolean)
            _DataChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Set after a save, a delete or a refresh. Control_PreRender treats it like DataChanged.
    ''' </summary>
    Private _ResetData As Boolean = False

    Public Overridable Property ResetData() As Boolean
        Get
            Return _ResetData
        End Get
        Set(ByVal value As Boolean)
            _ResetData = value
        End Set
    End Property

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Each matching record is one page, so TotalPages is the record count and PageIndex selects a
    ''' record. For example, with 3 matches and PageIndex 5, the index is clamped to 2; with
    ''' PageIndex -1 it becomes 0. When DisplayLastPage is set, PageIndex becomes TotalPages - 1,
    ''' which is 2 in that case.
    ''' </summary>
    Public Overridable Sub LoadData()
        Dim where As WhereClause = Me.CreateWhereClause()
        ' The panel may be missing from the markup, in which case only DataSource changes and
        ' nothing is hidden.
        Dim recordPanel As Panel = DirectCast(MiscUtils.FindControlRecursively(Me, "CategoriesRecordControlPanel"), Panel)
        If recordPanel IsNot Nothing Then
            recordPanel.Visible = True
        End If
        ' When there is no usable filter, an empty new record is bound and the panel is hidden.
        ' That record is not created in the database, so DataBind leaves IsNewRecord True.
        If where Is Nothing OrElse where.RunQuery = False Then
            Me.DataSource = New CategoriesRecord()
            If recordPanel IsNot Nothing Then
                recordPanel.Visible = False
                Return
            End If
        Else
            ' Used as the page count because one page shows exactly one record.
            Me.TotalPages = BaseCategoriesTable.GetRecordCount(where)
            If DisplayLastPage Then
                Me.PageIndex = Me.TotalPages - 1
            End If
            Dim sortOrder As OrderBy = Me.CreateOrderBy()
            ' Fetches at most MAX_BATCH_SIZE records starting at MIN_PAGE_NUMBER, in the current
            ' sort order. PageIndex is then clamped to the length of this list.
            Dim recordList As CategoriesRecord() = BaseCategoriesTable.GetRecords(where, sortOrder, _
                    BaseTable.MIN_PAGE_NUMBER, BaseTable.MAX_BATCH_SIZE)
            ' With zero matches, TotalPages is 0 and PageIndex goes back to 0, so
            ' BindPaginationControls disables every button and shows "0".
            If recordList.Length = 0 Then
                Me.PageIndex = 0
                Me.DataSource = New CategoriesRecord()
                Me.RecordUniqueId = Nothing
                If recordPanel IsNot Nothing Then
                    recordPanel.Visible = False
                    Return
                End If
            Else
                If Me.PageIndex >= recordList.Length Then
                    Me.PageIndex = recordList.Length - 1
                ElseIf Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If
                ' The chosen record is read again by its primary key XML string and becomes the
                ' DataSource that DataBind displays.
                Me.DataSource = BaseCategoriesTable.GetRecord(recordList(Me.PageIndex).GetID().ToXmlString(), True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expects LoadData to have set DataSource first. Pagination is bound before the field setters,
    ''' and the key is copied into RecordUniqueId last, so Delete and GetRecord can find the record
    ''' on the next postback.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' the DataSource should already be initialized

        MyBase.DataBind()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If

        Me.BindPaginationControls()
        ' Call the Set methods for each controls on the panel
        SetArticle()
        SetArticleLabel()
        SetCategoriesSearch()
        SetCategoryName()
        SetCategoryNameFilter()
        SetCategoryNameLabel()
        SetCategoryNameLabel1()
        SetDescription()
        SetDescriptionLabel()
        SetPicture()
        SetPictureLabel()
        Me.IsNewRecord = True
        ' Only a record that exists in the database gets a key. The empty record from LoadData
        ' keeps RecordUniqueId unchanged and IsNewRecord True.
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
        End If
        Dim displayError As Boolean = False

    End Sub

    ''' <summary>
    ''' Shows a link for the stored file. Clicking it opens the export page in a small popup window,
    ''' and the trailing "return false" stops the LinkButton from posting back.
    ''' </summary>
    Public Overridable Sub SetArticle()

        ' To properly apply formatting and styles when LabelStyle field is set, do not set the CssClass and ControlStyle properties.
        ' Instead set the Style property to BaseColumn:aspx:Article.LabelStyle 
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ArticleSpecified Then

            ' The file name is HTML-encoded for display. When the path is empty, the localized
            ' "open file" text is shown instead.
            Article.Text = HttpUtility.HtmlEncode(Me.DataSource.ArticlePath)
            If String.IsNullOrEmpty(Me.Article.Text) Then
                Me.Article.Text = (DirectCast(Me.Page, BaseApplicationPage)).GetResourceValue("Txt:OpenFile", "ValraNix")
            End If

            ' The table name, field name and record key are encrypted by the page before they go
            ' into the query string. The file name is URL-encoded and then escaped for the
            ' JavaScript string literal.
            Article.OnClientClick = "window.open('../Shared/ExportFieldValue.aspx?Table=" & Me.Page.Encrypt("Categories") & "&Field=" & Me.Page.Encrypt("Article") & "&Record=" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID().ToString())) & "&Filename=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Me.DataSource.ArticlePath)) & "','','left=100,top=50,width=400,height=300,resizable,scrollbars=1');return false;"
            Article.Visible = True
        Else
            Article.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the formatted, HTML-encoded name. Without a value, the column default is formatted
    ''' instead.
    ''' </summary>
    Public Overridable Sub SetCategoryName()

        ' To properly apply formatting and styles when LabelStyle field is set, do not set the CssClass and ControlStyle properties.
        ' Instead set the Style property to BaseColumn:aspx:CategoryName.LabelStyle 
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CategoryNameSpecified Then

            Dim formattedValue As String = Me.DataSource.Format(CategoriesTable.CategoryName)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            CategoryName.Text = formattedValue
        Else
            CategoryName.Text = CategoriesTable.CategoryName.Format(CategoriesTable.CategoryName.DefaultValue)
        End If

        ' An empty value becomes "&nbsp;" so the cell still renders a space.
        If CategoryName.Text Is Nothing OrElse CategoryName.Text.Trim() = "" Then
            CategoryName.Text = "&nbsp;"
        End If
    End Sub

    ''' <summary>
    ''' Long descriptions are cut for the grid cell and made available in full through a hover popup
    ''' that calls a page method.
    ''' </summary>
    Public Overridable Sub SetDescription()

        ' To properly apply formatting and styles when LabelStyle field is set, do not set the CssClass and ControlStyle properties.
        ' Instead set the Style property to BaseColumn:aspx:Description.LabelStyle 
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DescriptionSpecified Then

            ' we use the text value if it is less than COLUMN_WIDTH_LIMIT
            ' otherwise we need to display a link with the text value as a hover popup
            Dim formattedVal As String = DataSource.Format(CategoriesTable.Description)

            ' i is the length, capped at 100. The text is cut first and HTML-encoded where it is
            ' shown. Text of 100 characters or more becomes a link that shows the full
            ' value in a hover popup after 500 ms, and the visible text is the first 100
            ' characters plus "...". A value of exactly 100 characters also gets the link and the
            ' trailing "...".
            If Not formattedVal Is Nothing Then
                ' i ends as the smaller of the text length and 100. For example, 250 characters
                ' gives 100, and 40 characters gives 40.
                Dim i As Integer
                Dim COLUMN_WIDTH_LIMIT As Integer = 100
                i = Len(formattedVal)
                If i > 100 Then
                    i = 100
                End If
                If Len(formattedVal) >= COLUMN_WIDTH_LIMIT Then
                    ' The popup call is a JavaScript string inside an attribute inside another
                    ' string. The table type name and field are encrypted, and backslashes in the
                    ' URL-encoded key are quadrupled so they survive each level of quoting. The
                    ' cut text is encoded with EncodeStringForHtmlDisplay.
                    formattedVal = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.CategoriesTable, ValraNix.Business") & "\"",\""" & HttpUtility.UrlEncode(Me.DataSource.GetID().ToString()).Replace("\", "\\\\") & "\"", \""" & Page.Encrypt("Description") & "\"", \""Description\"", \""Description\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedVal.Substring(0, i))
                    If i = 100 Then
                        formattedVal = formattedVal & "..." & "</a>"
                    Else
                        formattedVal = formattedVal & "</a>"
                        formattedVal = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & formattedVal & "</td></tr></table>"
                    End If
                ElseIf i = 100 Then
                    formattedVal = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedVal.Substring(0, i))
                    formattedVal = formattedVal & "..."
                Else
                    ' Short text is HTML-encoded and wrapped in a borderless one-cell table. For
                    ' example, a 40-character description is shown in full with no popup.
                    formattedVal = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & HttpUtility.HtmlEncode(formattedVal) & "</td></tr></table>"
                End If
            End If

            ' The value is already HTML here and is not encoded again. A Nothing value leaves Text
            ' empty, and the check below replaces it.
            Description.Text = formattedVal
        Else

            ' Without a description, the formatted column default is shown.
            Me.Description.Text = CategoriesTable.Description.Format(CategoriesTable.Description.DefaultValue)

        End If

        If Me.Description.Text Is Nothing OrElse Me.Description.Text.Trim() = "" Then
            Description.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' Shows a thumbnail of the stored picture. Hovering waits 500 ms before opening a larger
    ''' version through PageMethods.GetImage, and clicking sets gPersist so the popup stays open.
    ''' </summary>
    Public Overridable Sub SetPicture()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PictureSpecified Then
            Picture.Attributes.Add("onclick", "gPersist=true;")
            Picture.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
            Picture.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Categories") & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID().ToString())) & "\"", \""" & Me.Page.Encrypt("Picture") & "\"", \""Picture\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
            ' The image URL carries the encrypted table, field and record key, and the last
            ' argument is passed through to FormatImageUrl.
            Picture.ImageUrl = Me.DataSource.FormatImageUrl(CategoriesTable.Picture, Me.Page.Encrypt("Categories"), Me.Page.Encrypt("Picture"), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString()), 50)
            Picture.Visible = True
        Else
            Picture.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' This and the four label setters below are empty hooks that DataBind calls. A subclass can
    ''' override them to fill the label literals.
    ''' </summary>
    Public Overridable Sub SetArticleLabel()
    End Sub

    Public Overridable Sub SetCategoryNameLabel()
    End Sub

    Public Overridable Sub SetCategoryNameLabel1()
    End Sub

    Public Overridable Sub SetDescriptionLabel()
    End Sub

    Public Overridable Sub SetPictureLabel()
    End Sub

    ''' <summary>
    ''' Clears both filters, the record key and the page index. Unlike CategoriesResetButton_Click,
    ''' it does not set DataChanged, so it does not trigger a reload by itself.
    ''' </summary>
    Public Overridable Sub ResetControl()
        Me.CategoryNameFilter.ClearSelection()
        Me.CategoriesSearch.Text = ""
        Me.RecordUniqueId = Nothing
        Me.PageIndex = 0
    End Sub

    ''' <summary>
    ''' Evaluates against the given record, or against the bound DataSource when none is given. A
    ''' Nothing result becomes "", and a format string routes the value through
    ''' BaseFormulaUtils.Format instead of ToString.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
        Dim Evaluator As FormulaEvaluator = New FormulaEvaluator()

        If dataSourceForEvaluate Is Nothing Then
            Evaluator.DataSource = Me.DataSource
        Else
            Evaluator.DataSource = dataSourceForEvaluate
        End If
        Evaluator.CallingControl = Me
        Dim val As Object = Evaluator.Evaluate(formula)
        If val Is Nothing Then
            Return ""
        End If
        If format IsNot Nothing Then
            Return BaseFormulaUtils.Format(val, format)
        Else
            Return val.ToString()
        End If
    End Function

    ''' <summary>
    ''' Empty hook that Control_PreRender calls before reloading.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    ''' <summary>
    ''' Uses the PageIndex and TotalPages left by LoadData. For example, with 3 pages and PageIndex
    ''' 0, First and Previous are disabled, Next and Last are enabled, and the display reads 1 of 3.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        Me.CategoriesPagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        Me.CategoriesPagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        ' With 0 pages PageIndex is 0, so the comparison with TotalPages - 1 (-1) would leave Last
        ' enabled. This check disables it explicitly, and the same is done for Next below.
        If Me.TotalPages = 0 Then
            Me.CategoriesPagination.LastPage.Enabled = False
        End If
        Me.CategoriesPagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        If Me.TotalPages = 0 Then
            Me.CategoriesPagination.NextPage.Enabled = False
        End If
        Me.CategoriesPagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        If Me.TotalPages > 0 Then
            Me.CategoriesPagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.CategoriesPagination.CurrentPage.Text = "0"
        End If
        Me.CategoriesPagination.TotalPages.Text = Me.TotalPages.ToString()

    End Sub

    ''' <summary>
    ''' Reloads the current record first, so the save works on fresh data. It returns early when the
    ''' panel is hidden (no match) or no record is bound, and it writes to the database only if
    ''' GetUIData changed a value. The flags it sets make Control_PreRender rebind.
    ''' </summary>
    Public Overridable Sub SaveData()
        Me.LoadData()

        Dim recordPanel As Panel = DirectCast(MiscUtils.FindControlRecursively(Me, "CategoriesRecordControlPanel"), Panel)
        If Not IsNothing(recordPanel) AndAlso _
           Not recordPanel.Visible Then
            Return
        End If

        If IsNothing(Me.DataSource) = True Then
            Return
        End If

        Me.Validate()

        Me.GetUIData()

        ' If there is any change in data then only save
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If

        Me.DataChanged = True
        Me.ResetData = True

    End Sub

    ''' <summary>
    ''' Hooks that copy control values into DataSource. Both are empty here, so no value changes
    ''' unless a subclass overrides them.
    ''' </summary>
    Public Overridable Sub GetUIData()
        GetCategoryName()
        GetDescription()
    End Sub

    Public Overridable Sub GetCategoryName()
    End Sub

    Public Overridable Sub GetDescription()
    End Sub

    ''' <summary>
    ''' LoadData calls this for its sort order. It returns the object itself, so changes to it
    ''' persist through view state and session.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
        Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Builds the filter from the search box and list box. If neither has a value or a session
    ''' entry, it falls back to a record key passed in the "Categories" query string. InnerFilter is
    ''' cleared first so no earlier table-wide filter is combined with this one.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause

        CategoriesTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim isFromFirstTab As Boolean

        ' Setup the WHERE clause and perform other user-defined tasks
        ' Create a where clause for the filters in this panel and add it to the main where clause.

        Dim SearchString As String
        ' Redundant assignment to avoid the compiler warning when the following section are not used
        SearchString = ""

        'If the searchtext entered by the User is Not Nothing or empty
        If MiscUtils.IsValueSelected(Me.CategoriesSearch) Then

            ' Strips the "..." markers that FormatSuggestions adds, writing the result back into
            ' the text box. For example, "...Garden tools..." becomes "Garden tools" before the
            ' search runs.
            If Me.CategoriesSearch.Text.StartsWith("...") Then
                Me.CategoriesSearch.Text = Me.CategoriesSearch.Text.Substring(3, Me.CategoriesSearch.Text.Length - 3)
            End If
            If Me.CategoriesSearch.Text.EndsWith("...") Then
                Me.CategoriesSearch.Text = Me.CategoriesSearch.Text.Substring(0, Me.CategoriesSearch.Text.Length - 3)
            End If
            'Get the values from the searchtextbox and store it in SearchString(If it is Not Nothing)
            SearchString = MiscUtils.GetSelectedValue(Me.CategoriesSearch, DirectCast(GetFromSession(Me.CategoriesSearch), String))
            If MiscUtils.IsValueSelected(Me.CategoriesSearch) Then
                Dim SearchFilter As WhereClause
                SearchFilter = New WhereClause()
                ' A case-insensitive contains match on the category name, joined with AND to the
                ' rest of the clause.
                SearchFilter.iOR(CategoriesTable.CategoryName, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.CategoriesSearch, DirectCast(GetFromSession(Me.CategoriesSearch), String)), True, False)
                wc.iAND(SearchFilter)

            End If

        End If

        Dim TotalSelect As Integer = 0
        ' CategoryNameFilter filter
        ' Call MiscUtils.AddRecordsToWhereClauseFromListControl() for each of the values.
        ' For non-text fields use AddFilterValueToSearchWhereClause() instead.
        If _
          MiscUtils.IsValueSelected(
            Me.CategoryNameFilter) Then
            ' Counts the selected items first, so the special entries can be judged against the
            ' total.
            Dim i As Integer = 0
            For Each li As System.Web.UI.WebControls.ListItem In Me.CategoryNameFilter.Items
                If li.Selected Then
                    i = i + 1
                    TotalSelect = TotalSelect + 1
                End If

            Next

            Dim CategoryNameFilterWhereClauses As WhereClause = New WhereClause()
            For Each li As System.Web.UI.WebControls.ListItem In Me.CategoryNameFilter.Items
                If li.Selected Then
                    ' When "All" or "please select" is selected together with real names, it is
                    ' deselected so it does not become an equality term. For example, selecting
                    ' All, Books and Toys gives i = 3, and the clause becomes name = Books OR name
                    ' = Toys.
                    If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
                        If i > 1 Then
                            li.Selected = False
                        End If
                    End If
                End If
                If li.Selected Then
                    CategoryNameFilterWhereClauses.iOR(CategoriesTable.CategoryName, BaseFilter.ComparisonOperator.EQUAL_TO, li.Value, False, False)
                End If
            Next
            ' The selected names are ORed together and the group is ANDed with the search filter.
            wc.iAND(CategoryNameFilterWhereClauses)
        End If
        ' More than 50 selected names throws a localized message with the limit and count filled
        ' in. When LoadData runs from Control_PreRender, that catch shows the message as an alert.
        If TotalSelect > 50 Then
            Throw New Exception(Me.Page.GetResourceValue("Err:SelectedItemOverLimit", "ValraNix").Replace("{Limit}", "50").Replace("{SelectedCount}", TotalSelect.ToString()))
        End If

        isFromFirstTab = False
        ' A filter present in the control or in session counts as an explicit filter and wins over
        ' the query string.
        If MiscUtils.IsValueSelected(Me.CategoriesSearch) OrElse Me.InSession(Me.CategoriesSearch) Then
            isFromFirstTab = True
        End If
        If MiscUtils.IsValueSelected(Me.CategoryNameFilter) OrElse Me.InSession(Me.CategoryNameFilter) Then
            isFromFirstTab = True
        End If
        If isFromFirstTab Then
            Return wc
        End If
        Dim queryValue As String = Me.Page.Request.QueryString("Categories")
        If queryValue IsNot Nothing AndAlso queryValue.Trim() <> "" Then
            ' The raw key is kept in session so the autocomplete overload can apply the same
            ' restriction.
            System.Web.HttpContext.Current.Session("QueryString in SelectCategories") = queryValue
            ' Accepts either an XML key, whose CategoryID column value is used, or a plain ID
            ' compared directly.
            If KeyValue.IsXmlKey(queryValue) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(queryValue)
                wc.iAND(CategoriesTable.CategoryID, BaseFilter.ComparisonOperator.EQUAL_TO, pkValue.GetColumnValue(CategoriesTable.CategoryID).ToString())
            Else
                wc.iAND(CategoriesTable.CategoryID, BaseFilter.ComparisonOperator.EQUAL_TO, queryValue)
            End If
            Return wc
        End If
        Return wc
    End Function

    ''' <summary>
    ''' Builds the filter for autocomplete requests from the given text rather than from the
    ''' controls. It only searches when fromSearchControl is "CategoriesSearch", and it takes the
    ''' list selection and query-string key from session.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

        CategoriesTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        ' Setup the WHERE clause and perform other user-defined tasks
        ' This Where Clause is designed to find list of records that match the SearchText entered by the user.
        Dim CurrentAppRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        'If the searchtext entered by the User is Not Nothing or empty
        If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "CategoriesSearch" Then
            Dim searchString As String = searchText
            ' Strips "..." markers the same way as the first overload, but into a local copy, then
            ' trims the result.
            If searchText.StartsWith("...") Then
                searchString = searchText.Substring(3, searchText.Length - 3)
            End If
            If searchString.EndsWith("...") Then
                searchString = searchString.Substring(0, searchString.Length - 3)
            End If
            searchString = searchString.Trim()
            If MiscUtils.IsValueSelected(searchString) Then
                Dim searchFilter As WhereClause = New WhereClause()

                ' In the words-starting mode, a name matches when it starts with the text or
                ' contains the separator pattern, as given, followed by the text. Any other mode
                ' uses a plain contains match.
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                    searchFilter.iOR(CategoriesTable.CategoryName, BaseFilter.ComparisonOperator.STARTS_WITH, searchString, True, False)
                    searchFilter.iOR(CategoriesTable.CategoryName, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators + searchString, True, False)
                Else
                    searchFilter.iOR(CategoriesTable.CategoryName, BaseFilter.ComparisonOperator.CONTAINS, searchString, True, False)
                End If

                wc.iAND(searchFilter)
            End If
        End If

        ' Reads the list selection stored by SaveControlsToSession_Ajax, using a key built from
        ' the session ID, the page path that method saved and the "CategoryNameFilter_Ajax"
        ' suffix.
        Dim CategoryNameFilter1Store As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + CurrentAppRelativeVirtualPath + "CategoryNameFilter_Ajax"), String)
        If MiscUtils.IsValueSelected(CategoryNameFilter1Store) AndAlso Not IsNothing(CategoryNameFilter1Store) Then
            Dim selected() As String = CategoryNameFilter1Store.Split(","c)
            Dim loc As Integer = 0
            Dim CategoryNameFilter1WhereClauses As WhereClause = New WhereClause()
            For Each select1 As String In selected
                ' Same leading-comma parsing as Control_Init: ",Books,Toys" adds the equality
                ' terms Books and Toys.
                If loc = 0 AndAlso select1.ToString.Equals("") Then
                    Continue For
                End If
                CategoryNameFilter1WhereClauses.iOR(CategoriesTable.CategoryName, BaseFilter.ComparisonOperator.EQUAL_TO, select1, False, False)
                loc += 1
            Next
            wc.iAND(CategoryNameFilter1WhereClauses)
        End If

        ' Set by the first overload when the page was opened with a "Categories" query-string key.
        Dim queryValue As String = DirectCast(System.Web.HttpContext.Current.Session.Item("QueryString in SelectCategories"), String)
        If queryValue IsNot Nothing AndAlso queryValue.Trim() <> "" Then
            If KeyValue.IsXmlKey(queryValue) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(queryValue)
                wc.iAND(CategoriesTable.CategoryID, BaseFilter.ComparisonOperator.EQUAL_TO, pkValue.GetColumnValue(CategoriesTable.CategoryID).ToString())
            Else
                wc.iAND(CategoriesTable.CategoryID, BaseFilter.ComparisonOperator.EQUAL_TO, queryValue)
            End If
            Return wc
        End If
        Return wc
    End Function

    ''' <summary>
    ''' Returns at most count suggestions. It reads up to 5 batches of 100 records (batch number i)
    ''' and stops early when enough suggestions exist or a batch comes back with fewer than 100
    ''' rows. For example, count 10 with a first batch producing 10 distinct suggestions ends after
    ''' one query.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_CategoriesSearch(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim i As Integer = 0
        Dim ToReturn As System.Collections.ArrayList = New System.Collections.ArrayList()
        ' Use the below code to provide Autocompletion List.
        Dim AutoTypeAheadList As System.Collections.ArrayList = New System.Collections.ArrayList()
        Dim wc As WhereClause = CreateWhereClause(prefixText, "CategoriesSearch", "WordsStartingWithSearchString", "[!a-zA-Z0-9]")
        While ToReturn.Count < count AndAlso i < 5
            Dim records As CategoriesRecord() = ValraNix.Business.CategoriesTable.GetRecords(wc, Nothing, i, 100)
            Dim rec As CategoriesRecord = Nothing
            Dim value As String = ""
            For Each rec In records
                If ToReturn.Count >= count Then
                    Exit For
                End If
                value = rec.Format(CategoriesTable.CategoryName)
                ' Re-checks the formatted name with the current culture's case rules, so only
                ' names actually containing the prefix reach FormatSuggestions, which needs a real
                ' match index.
                If (Not value Is Nothing) AndAlso (value.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))) Then
                    ' Display width is 50 characters. FormatSuggestions rejects duplicates, so
                    ' fewer suggestions than matching records can result.
                    Dim added As Boolean = FormatSuggestions(prefixText, value, 50, "AtBeginningOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", ToReturn)
                End If
            Next
            If records.Length < 100 Then
                Exit While
            End If
            i = i + 1
        End While
        ' Sorts alphabetically before copying. An empty list gives a zero-length array, because
        ' the upper bound is -1.
        ToReturn.Sort()

        Dim resultItems(ToReturn.Count - 1) As String
        Array.Copy(ToReturn.ToArray(), resultItems, ToReturn.Count)
        Return resultItems
    End Function

    ''' <summary>
    ''' Builds one autocomplete suggestion and adds it to resultList unless the same text is already
    ''' there; returns True only when it was added. resultItem must contain prefixText ignoring
    ''' case, as the only caller checks, or index starts at -1. prefixText is escaped before it is
    ''' placed into regular expressions, so characters such as ( or * in it match literally.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
        ' Position of the first case-insensitive occurrence, compared using the current culture's
        ' upper-case forms.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim matchVal As String = ""
        Dim add As Boolean = False
        Dim anotherOccuranceFound As Boolean = False

        'If AutoTypeAheadSearch is set to "WordsStartingWithSearchString" then check if any other words begin with the SearchText 
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
            Dim AutoTypeAheadRegExExp As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If AutoTypeAheadRegExExp.IsMatch(resultItem) Then
                index = AutoTypeAheadRegExExp.Match(resultItem).Index
                anotherOccuranceFound = True
            End If
            'if the searchtext is found in the middle of a word then find the next occurance
            If Not (resultItem(index).ToString() = " ") Then
                Dim regex1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regex1.IsMatch(resultItem) Then
                    index = regex1.Match(resultItem).Index
                    anotherOccuranceFound = True
                End If
            End If
        End If

        ' Only matches at the start, word-start matches or the anywhere mode produce a suggestion.
        ' For example, "Sugar" with prefix "gar" in the words mode finds no separator before
        ' "gar", so nothing is added and False is returned.
        If (index = 0) Or anotherOccuranceFound Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim regex1 As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' In the anywhere mode, index moves back to the start of the word that contains
                ' the match.
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex1.IsMatch(resultItem) Then
                    index = regex1.Match(resultItem).Index
                    anotherOccuranceFound = True
                End If

                ' Keeps the text within columnLength by cutting it and adding "..." where text was
                ' dropped. With columnLength 50 and an 80-character name, index 0 gives 47
                ' characters plus "...", and index 6 gives "..." plus 44 characters plus "...", 50
                ' characters either way.
                If Len(resultItem) - index <= columnLength Then
                    If index = 0 Then
                        matchVal = resultItem
                    Else
                        matchVal = "..." + resultItem.Substring(index, Len(resultItem) - index)
                    End If
                Else
                    If index = 0 Then
                        matchVal = resultItem.Substring(index, columnLength - 3) + "..."
                    Else
                        matchVal = "..." + resultItem.Substring(index, columnLength - 6) + "..."
                    End If
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Half the width, so the match sits near the middle of the shown text.
                Dim l As Integer = CType(columnLength / 2, Integer)
                If Len(resultItem) <= columnLength Then
                    matchVal = resultItem
                ElseIf (index + Len(prefixText)) = columnLength Then
                    matchVal = resultItem.Substring(0, columnLength) + "..."
                ElseIf Len(resultItem) - index < l Then
                    matchVal = "..." + resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                ElseIf index <= l Then
                    matchVal = resultItem.Substring(0, columnLength) + "..."
                Else
                    ' Otherwise the window starts half a width before the match. For example, with
                    ' width 50 and index 70, characters 45 to 94 are shown between "..." markers.
                    matchVal = "..." + resultItem.Substring(index - l, columnLength) + "..."
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

                ' Moves index to the first whitespace after the start of the match, or to the end
                ' of the text, so the shown text ends at the end of the matched word. For example,
                ' "Garden tools and supplies" with index 0 gives "Garden...".
                Dim regex1 As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                If regex1.IsMatch(resultItem, index + 1) Then
                    index = regex1.Match(resultItem, index + 1).Index
                Else
                    index = resultItem.Length
                End If
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    If index = Len(resultItem) Then
                        matchVal = resultItem.Substring(0, index)
                    Else
                        matchVal = resultItem.Substring(0, index) + "..."
                    End If
                Else
                    If index = Len(resultItem) Then
                        matchVal = "..." + resultItem.Substring((index - (columnLength - 3)), columnLength - 3)
                    Else
                        matchVal = "..." + resultItem.Substring((index - (columnLength - 6)), columnLength - 6) + "..."
                    End If
                End If

            End If

            'To remove the new line character from the search result
            Dim index1 As Integer = matchVal.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            Dim lineBreakRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim lineBreakAfterIndex As Integer = -1
            ' Cuts the text at the first line break after the match. For example, "Intro\nGarden
            ' tools\nMore" with the match at 6 is cut at 18, giving "Intro\nGarden tools", and the
            ' trailing "..." is kept when one was there.
            If index1 >= 0 AndAlso lineBreakRegex.IsMatch(matchVal, index1) Then
                lineBreakAfterIndex = lineBreakRegex.Match(matchVal, index1).Index
            End If
            If lineBreakAfterIndex > -1 Then
                If matchVal.EndsWith("...") Then
                    matchVal = matchVal.Substring(0, lineBreakAfterIndex) + "..."
                Else
                    matchVal = matchVal.Substring(0, lineBreakAfterIndex)
                End If
            End If

            Dim lineBreakBackRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim lineBreakBeforeIndex As Integer = -1
            ' Searches right to left from the match for the last line break before it and drops
            ' everything up to and including it. The example above becomes "Garden tools", and a
            ' leading "..." is restored when one was there.
            If index1 >= 0 AndAlso lineBreakBackRegex.IsMatch(matchVal, index1) Then
                lineBreakBeforeIndex = lineBreakBackRegex.Match(matchVal, index1).Index
            End If
            If lineBreakBeforeIndex > -1 Then
                If matchVal.StartsWith("...") Then
                    matchVal = "..." + matchVal.Substring(lineBreakBeforeIndex + lineBreakBackRegex.Match(matchVal, index1).Length)
                Else
                    matchVal = matchVal.Substring(lineBreakBeforeIndex + lineBreakBackRegex.Match(matchVal, index1).Length)
                End If
            End If

            If matchVal IsNot Nothing Then
                ' Adds the string only when the same text is not already in the list, which is
                ' what the return value reports.
                If (Not resultList.Contains(matchVal)) Then
                    resultList.Add(matchVal)
                    add = True
                End If
            End If
        End If
        Return add
    End Function

    ''' <summary>
    ''' Empty hook that DataBind calls. The text box keeps its value across postbacks through
    ''' ASP.NET's own state handling.
    ''' </summary>
    Public Overridable Sub SetCategoriesSearch()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the database while keeping the saved selection. The session string
    ''' keeps its leading empty piece, and the result is passed through GetSelectedValueList
    ''' together with the control's current selection. At most 500 names are loaded.
    ''' </summary>
    Public Overridable Sub SetCategoryNameFilter()
        Dim selectedValue As System.Collections.ArrayList = New System.Collections.ArrayList()
        Dim value As String = Nothing
        If Me.InSession(Me.CategoryNameFilter) Then
            value = GetFromSession(Me.CategoryNameFilter)
        End If

        If value IsNot Nothing Then
            Dim selectedArray() As String = value.Split(","c)
            Dim selection As String
            For Each selection In selectedArray
                selectedValue.Add(selection)
            Next
        End If
        PopulateCategoryNameFilter(MiscUtils.GetSelectedValueList(Me.CategoryNameFilter, selectedValue), 500)
    End Sub


    ''' <summary>
    ''' Clears the list, puts the localized "All" item with value "--ANY--" first, then adds the
    ''' names in ascending order, formatting them unless the column is boolean. The selection is
    ''' reapplied afterwards.
    ''' </summary>
    Protected Overridable Sub PopulateCategoryNameFilter(ByVal selectedValue As System.Collections.ArrayList, ByVal maxItems As Integer)

        Me.CategoryNameFilter.Items.Clear()

        Dim defaultWhereClause As WhereClause = CreateWhereClause_CategoryNameFilter()
        Dim sortOrder As OrderBy = New OrderBy(False, True)
        sortOrder.Add(CategoriesTable.CategoryName, OrderByItem.OrderDir.Asc)

        ' Add the All item.
        Me.CategoryNameFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "ValraNix"), "--ANY--"))

        ' Populate the the items not in the list
        Dim vals() As String = CategoriesTable.GetValues(CategoriesTable.CategoryName, defaultWhereClause, sortOrder, maxItems)
        Dim itemValue As String
        For Each itemValue In vals
            Dim tvalue As String
            If CategoriesTable.CategoryName.IsColumnValueTypeBoolean() Then
                tvalue = itemValue
            Else
                tvalue = CategoriesTable.CategoryName.Format(itemValue)
            End If
            Dim newItem As New System.Web.UI.WebControls.ListItem(tvalue, itemValue)

            Me.CategoryNameFilter.Items.Add(newItem)

        Next
        ' Set the selected value to the selected value of the dropdown.

        BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.CategoryNameFilter, selectedValue)


        ' With nothing to reselect, "All" is selected, so the list never renders without a
        ' selection.
        If Me.CategoryNameFilter.SelectedValue Is Nothing OrElse IsNothing(selectedValue) OrElse selectedValue.Count = 0 Then
            Me.CategoryNameFilter.SelectedValue = "--ANY--"
        End If

    End Sub

    ''' <summary>
    ''' An empty clause matches every row, so the list offers all category names unless a subclass
    ''' overrides this.
    ''' </summary>
    Public Overridable Function CreateWhereClause_CategoryNameFilter() As WhereClause
        ' Create a where clause to filter the list of items available in this list
        ' This function should be overridden in CategoriesRecordControl to define
        ' a better where clause.  This where clause selects all the records of the table.

        Dim wc As WhereClause = New WhereClause()

        Return wc

    End Function

    ''' <summary>
    ''' Empty hook that SaveData calls before reading UI values.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub

    ''' <summary>
    ''' Does nothing for a record that DataBind did not find in the database. Otherwise it deletes
    ''' by the key stored in view state, not by the DataSource, which is not kept between requests.
    ''' </summary>
    Public Overridable Sub Delete()

        If Me.IsNewRecord Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

        ValraNix.Business.CategoriesTable.DeleteRecord(pkValue)

    End Sub

#End Region

#Region "Load Events and Session functions"

    ''' <summary>
    ''' Runs after all event handlers, so the flags they set are seen here. The reload is skipped
    ''' when a handler reported an error, which keeps its alert and the posted values. Any exception
    ''' from loading is shown as an alert, and the transaction is ended either way.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try

            DbUtils.StartTransaction()

            Me.RegisterPostback()

            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then

                Me.LoadData()
                Me.DataBind()

            End If

        Catch ex As Exception
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the search text, the list selection as a comma-joined string with a leading comma
    ''' (Books and Toys give ",Books,Toys"), the sort order as XML and the page index, so
    ''' Control_Init can restore them.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
        Me.SaveToSession(Me.CategoriesSearch, Me.CategoriesSearch.Text)
        ' Save filter controls to values to session.

        Dim selectedList As ArrayList
        selectedList = MiscUtils.GetSelectedValueList(Me.CategoryNameFilter, Nothing)

        Dim fltVals As String = ""
        If Not selectedList Is Nothing Then
            Dim value As String
            For Each value In selectedList
                fltVals = fltVals & "," & value
            Next
        End If

        Me.SaveToSession(Me.CategoryNameFilter, fltVals)

        If Not Me.CurrentSortOrder Is Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If

        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())

    End Sub

    ''' <summary>
    ''' Stores the same filter values under fixed names, along with the page's virtual path, for use
    ''' by the autocomplete overload of CreateWhereClause.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        Me.SaveToSession("CategoriesSearch_Ajax", Me.CategoriesSearch.Text)

        Dim selectedList As ArrayList
        selectedList = MiscUtils.GetSelectedValueList(Me.CategoryNameFilter, Nothing)

        Dim fltVals As String = ""
        If Not selectedList Is Nothing Then
            Dim value As String
            For Each value In selectedList
                fltVals = fltVals & "," & value
            Next
        End If
        Me.SaveToSession("CategoryNameFilter_Ajax", fltVals)
        System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath

    End Sub

    ''' <summary>
    ''' Does not remove the Order_By entry, so the sort order stays in session.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.
        Me.RemoveFromSession(Me.CategoriesSearch)
        ' Clear filter controls values from the session.
        Me.RemoveFromSession(Me.CategoryNameFilter)

        Me.RemoveFromSession(Me, "Page_Index")
    End Sub

    ''' <summary>
    ''' Restores values written by SaveViewState. Because this runs after Init, it overrides the
    ''' page index and sort order that Control_Init took from session.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordStr As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordStr IsNot Nothing AndAlso isNewRecordStr.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
        End If

        ' Read before the page index but applied last. A missing or blank value gives a new
        ' default OrderBy.
        Dim orderByStr As String = CType(ViewState("CategoriesRecordControl_OrderBy"), String)

        Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
        If pageIndexStr IsNot Nothing Then
            ' Stored as an Integer and read back through String, so CType converts it twice.
            Me.PageIndex = CType(pageIndexStr, Integer)
        End If


        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, True)
        End If

    End Sub

    ''' <summary>
    ''' The values are put into ViewState before the base call, so they are serialized with it.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object

        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        ViewState("Page_Index") = Me.PageIndex

        If Not Me.CurrentSortOrder Is Nothing Then
            ViewState("CategoriesRecordControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Return MyBase.SaveViewState()

    End Function

#End Region

#Region "Event Handler Wrappers"

    ''' <summary>
    ''' Paging handlers only change the index or a flag. LoadData, called from Control_PreRender,
    ''' applies and clamps the change.
    ''' </summary>
    Public Overridable Sub CategoriesPagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' This event is raised when the control is clicked.
            Me.PageIndex = 0

            Me.DataChanged = True

        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try
    End Sub

    Public Overridable Sub CategoriesPagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' This event is raised when the control is clicked.
            Me.DisplayLastPage = True

            Me.DataChanged = True

        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try
    End Sub

    Public Overridable Sub CategoriesPagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' This event is raised when the control is clicked.
            Me.PageIndex += 1

            Me.DataChanged = True

        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try
    End Sub

    Public Overridable Sub CategoriesPagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try

            ' This event is raised when the control is clicked.
            Me.DataChanged = True
            ' The text box holds a 1-based page number, so "3" becomes index 2. Text that is not a
            ' number makes Parse throw, and the catch sets ErrorOnPage so no reload happens.
            Me.PageIndex = Int32.Parse(Me.CategoriesPagination.CurrentPage.Text) - 1

        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try
    End Sub

    Public Overridable Sub CategoriesPagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' This event is raised when the control is clicked.
            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                Me.DataChanged = True
            End If
        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try
    End Sub

    Protected Overridable Sub CategoryNameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Me.DataChanged = True
    End Sub

    Public Overridable Sub CategoriesDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        ' A transaction wraps the delete, and it is committed or rolled back through the page.
        Try
            DbUtils.StartTransaction()
            ' On a repeated submit of the same request, the delete is skipped, but the commit
            ' below still runs.
            If Not Me.Page.IsPageRefresh Then

                If IsNothing(Me.GetRecord()) Then
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
                End If

                Me.Delete()

                ' Both flags make Control_PreRender reload. LoadData then clamps PageIndex to the
                ' smaller record count.
                Me.DataChanged = True
                Me.ResetData = True
            End If
            Me.Page.CommitTransaction(sender)
            ' This event is raised when the control is clicked.

        Catch ex As Exception

            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

    End Sub

    Public Overridable Sub CategoriesRefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Flags the page's CategoriesRecordControl rather than Me, so the reload in that
            ' control's PreRender picks it up. A lookup or cast failure is caught and shown as an
            ' alert.
            Dim crc As CategoriesRecordControl = DirectCast(Me.Page.FindControlRecursively("CategoriesRecordControl"), CategoriesRecordControl)
            crc.ResetData = True
        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Clears the filters and the record key. PageIndex is left unchanged, and LoadData clamps it
    ''' to the new result count.
    ''' </summary>
    Public Overridable Sub CategoriesResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            Me.CategoryNameFilter.ClearSelection()
            Me.CategoriesSearch.Text = ""
            Me.RecordUniqueId = Nothing
            Me.DataChanged = True

        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

        End Try
    End Sub

    Public Overridable Sub CategoriesFilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            ' The where clause is rebuilt from the control values during the reload, so only the
            ' flag is needed here.
            Me.DataChanged = True

        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
        End Try
    End Sub

    Public Overridable Sub CategoriesSearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            Me.DataChanged = True
        Catch ex As Exception

            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
        End Try
    End Sub

#End Region


#Region "Properties"


    ''' <summary>
    ''' Held in view state, so the key of the displayed record survives the postback for Delete and
    ''' GetRecord.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CStr(ViewState("BaseCategoriesRecordControl_Rec"))
        End Get
        Set(ByVal value As String)
            ViewState("BaseCategoriesRecordControl_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Not persisted. It is set per request by LoadData and is Nothing on a postback until LoadData
    ''' runs.
    ''' </summary>
    Private _DataSource As ValraNix.Business.CategoriesRecord
    Public Property DataSource() As ValraNix.Business.CategoriesRecord
        Get
            Return Me._DataSource
        End Get
        Set(ByVal value As ValraNix.Business.CategoriesRecord)
            Me._DataSource = value
        End Set
    End Property

    Private _checkSum As String
    ''' <summary>
    ''' Written to view state by SaveViewState but not read back in the shown LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property

#Region "Access Properties for Pagination Functionality"

    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property

    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property

    Private _PageSize As Integer
    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set(ByVal value As Integer)
            _PageSize = value
        End Set
    End Property

    Private _TotalRecords As Integer
    ''' <summary>
    ''' Setting the total also recomputes TotalPages by ceiling division. For example, 45 records
    ''' with PageSize 20 gives 3, and a PageSize of 0 leaves TotalPages unchanged.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)

            If Me.PageSize > 0 Then  'Guard against dividing by zero
                Me.TotalPages = CType(Math.Ceiling(CType(value, Double) / CType(Me.PageSize, Double)), Integer)
            End If

            _TotalRecords = value
        End Set
    End Property

    Private _DisplayLastPage As Boolean
    ''' <summary>
    ''' Set by the Last button and read by LoadData. It is not stored in view state, so it applies
    ''' to one request.
    ''' </summary>
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property

    Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
    ''' <summary>
    ''' Shared by CreateOrderBy, view state and session, so all three see the same object.
    ''' </summary>
    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
        Get
            Return _CurrentSortOrder
        End Get
        Set(ByVal value As BaseClasses.Data.OrderBy)
            _CurrentSortOrder = value
        End Set
    End Property


#End Region  'Pagination


    ''' <summary>
    ''' Each accessor searches the control tree on every access and returns Nothing when the ID is
    ''' absent.
    ''' </summary>
    Public ReadOnly Property Article() As System.Web.UI.WebControls.LinkButton
        Get
            Return DirectCast(MiscUtils.FindControlRecursively(Me, "Article"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property


    Public ReadOnly Property ArticleLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ArticleLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property CategoriesDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property


    Public ReadOnly Property CategoriesFilterButton() As IThemeButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesFilterButton"), IThemeButton)
        End Get
    End Property


    Public ReadOnly Property CategoriesPagination() As IPaginationShort
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesPagination"), IPaginationShort)
        End Get
    End Property


    Public ReadOnly Property CategoriesRefreshButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesRefreshButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property


    Public ReadOnly Property CategoriesResetButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesResetButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property


    Public ReadOnly Property CategoriesSearch() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesSearch"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


    Public ReadOnly Property CategoriesSearchButton() As IThemeButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesSearchButton"), IThemeButton)
        End Get
    End Property


    Public ReadOnly Property CategoriesTitle() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoriesTitle"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property CategoryName() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryName"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property CategoryNameFilter() As System.Web.UI.WebControls.ListBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryNameFilter"), System.Web.UI.WebControls.ListBox)
        End Get
    End Property


    Public ReadOnly Property CategoryNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property CategoryNameLabel1() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CategoryNameLabel1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property Description() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Description"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property DescriptionLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "DescriptionLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property Picture() As System.Web.UI.WebControls.Image
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Picture"), System.Web.UI.WebControls.Image)
        End Get
    End Property


    Public ReadOnly Property PictureLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PictureLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Lets the page evaluate URL expressions in the context of this control.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)

    End Function

    ''' <summary>
    ''' Fails only when the URL contains "{" placeholders and no record can be found. Errors while
    ''' reading the record are swallowed, so a URL without placeholders is still evaluated with a
    ''' Nothing record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

        ' First find the record for this control and then call the EvaluateExpressions in BaseApplicationPage
        ' Try getting the record for this control, if we get an exception when getting the record. Don't let it through. 

        Dim record As ValraNix.Business.CategoriesRecord = Nothing
        Try
            record = Me.GetRecord()

        Catch ex As Exception
            ' Ignore this exception..             
        End Try

        If record Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "ValraNix"))
        End If


        Return Me.EvaluateExpressions(url, arg, record, bEncrypt)

    End Function

    ''' <summary>
    ''' Prefers the record bound this request. Otherwise it fetches by the key kept in view state,
    ''' and it returns Nothing when neither exists.
    ''' </summary>
    Public Overridable Function GetRecord() As ValraNix.Business.CategoriesRecord

        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If

        If RecordUniqueId IsNot Nothing Then
            Return ValraNix.Business.CategoriesTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Hides the base Page property with a typed one, so the cast fails if the control is hosted on
    ''' a page not derived from BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property


End Class

End Namespace
