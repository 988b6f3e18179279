' The pagination controls' contracts: the table controls reach the pager's buttons, boxes and labels through these.
Public Interface IPaginationShort
    ''' <summary>
    ''' IPaginationShort is the compact pager's contract: it has no page size box and no total items
    ''' label, and it carries LoadData, which IPagination does not declare.
    ''' </summary>
    ReadOnly Property FirstPage() As ImageButton
    ReadOnly Property PreviousPage() As ImageButton
    ReadOnly Property NextPage() As ImageButton
    ReadOnly Property LastPage() As ImageButton
    ReadOnly Property PageSizeButton() As LinkButton
    ReadOnly Property CurrentPage() As TextBox
    ReadOnly Property TotalPages() As Label
    Sub LoadData()
End Interface

''' <summary>
''' IPagination adds PageSize and TotalItems to the short pager's members but has no LoadData, so a
''' table control can only call LoadData through IPaginationShort.
''' </summary>
Public Interface IPagination
    ReadOnly Property FirstPage() As ImageButton
    ReadOnly Property PreviousPage() As ImageButton
    ReadOnly Property NextPage() As ImageButton
    ReadOnly Property LastPage() As ImageButton
    ReadOnly Property PageSizeButton() As LinkButton
    ReadOnly Property CurrentPage() As TextBox
    ReadOnly Property PageSize() As TextBox
    ReadOnly Property TotalItems() As Label
    ReadOnly Property TotalPages() As Label
End Interface
