' The full pager of the table controls: first/previous/next/last, the page box, the page size box and the totals.
' Its markup (Pagination.ascx) holds _FirstPage, _PreviousPage, _NextPage, _LastPage (ImageButton),
' _PageSizeButton (LinkButton), _CurrentPage, _PageSize (TextBox), _TotalItems and _TotalPages (Label).
Public Class Pagination
    Inherits BaseApplicationUserControl
    Implements IPagination

    ''' <summary>
    ''' Each call searches the whole tree under this pager again, so each property read repeats the
    ''' search. The result is cast with CType: Nothing passes through unchanged, and a control of
    ''' another type throws InvalidCastException.
    ''' </summary>
    Private Function Find(Of T As Control)(id As String) As T
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, id), T)
    End Function

    ''' <summary>
    ''' The IDs passed to Find must match those in Pagination.ascx. Renaming a control in the markup
    ''' without changing it here leaves the table controls with Nothing.
    ''' </summary>
    Public ReadOnly Property FirstPage() As ImageButton Implements IPagination.FirstPage
        Get
            Return Find(Of ImageButton)("_FirstPage")
        End Get
    End Property

    Public ReadOnly Property PreviousPage() As ImageButton Implements IPagination.PreviousPage
        Get
            Return Find(Of ImageButton)("_PreviousPage")
        End Get
    End Property

    Public ReadOnly Property NextPage() As ImageButton Implements IPagination.NextPage
        Get
            Return Find(Of ImageButton)("_NextPage")
        End Get
    End Property

    Public ReadOnly Property LastPage() As ImageButton Implements IPagination.LastPage
        Get
            Return Find(Of ImageButton)("_LastPage")
        End Get
    End Property

    Public ReadOnly Property PageSizeButton() As LinkButton Implements IPagination.PageSizeButton
        Get
            Return Find(Of LinkButton)("_PageSizeButton")
        End Get
    End Property

    Public ReadOnly Property CurrentPage() As TextBox Implements IPagination.CurrentPage
        Get
            Return Find(Of TextBox)("_CurrentPage")
        End Get
    End Property

    ''' <summary>
    ''' PageSize and TotalItems are the members that set this pager apart from IPaginationShort. The
    ''' page size is read from a TextBox, so it arrives as typed text.
    ''' </summary>
    Public ReadOnly Property PageSize() As TextBox Implements IPagination.PageSize
        Get
            Return Find(Of TextBox)("_PageSize")
        End Get
    End Property

    Public ReadOnly Property TotalItems() As Label Implements IPagination.TotalItems
        Get
            Return Find(Of Label)("_TotalItems")
        End Get
    End Property

    ''' <summary>
    ''' TotalPages, like TotalItems, is a Label that the table controls fill in; the pager itself
    ''' sets no text.
    ''' </summary>
    Public ReadOnly Property TotalPages() As Label Implements IPagination.TotalPages
        Get
            Return Find(Of Label)("_TotalPages")
        End Get
    End Property
End Class
