Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business

Namespace Controls.ShowCategoriesTableInTable

''' <summary>
''' Table control for the products nested in one categories row: the products of that row's category.
''' The row loads and binds it with its own record; a handler that sets DataChanged or ResetData has it
''' reloaded in PreRender.
''' </summary>
Public Class BaseProductsTableControl
    Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Builds the filter from the parent row's category, then fetches the matching products. An
    ''' empty array rather than Nothing is stored when there is no category to query, so DataBind
    ''' still runs and leaves the repeater with no rows. The fetch passes 0 and 1000 as its paging
    ''' arguments.
    ''' </summary>
    Public Overridable Sub LoadData()
        Try
            Dim wc As WhereClause = Me.CreateWhereClause()
            If Not wc.RunQuery Then
                Me.DataSource = New ProductsRecord() {}
                Return
            End If
            Me.DataSource = ProductsTable.GetRecords(wc, New OrderBy(True, True), 0, 1000)
        Catch ex As Exception
            ' The error is rethrown with the inner message appended, so a message "A" with inner
            ' "B" becomes "A InnerException: B".
            Dim strError As String = ex.Message
            If ex.InnerException IsNot Nothing Then strError &= " InnerException: " & ex.InnerException.Message
            Throw New Exception(strError, ex.InnerException)
        End Try
    End Sub

    Public Overrides Sub DataBind()
        MyBase.DataBind()
        If Me.DataSource Is Nothing Then Return
        ' Runs once with the SupplierID column and the whole record array, before any row binds.
        Me.Page.PregetDfkaRecords(ProductsTable.SupplierID, Me.DataSource)
        Dim rep As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)
        If rep Is Nothing Then Return
        rep.DataSource = Me.DataSource
        rep.DataBind()
        ' The index pairs each repeater item with the record at the same position, because the
        ' repeater was bound to this same array just above.
        Dim index As Integer = 0
        For Each repItem As RepeaterItem In rep.Items
            Dim recCtl As ProductsTableControlRow = CType(repItem.FindControl("ProductsTableControlRow"), ProductsTableControlRow)
            recCtl.DataSource = Me.DataSource(index)
            recCtl.DataBind()
            index += 1
        Next
    End Sub

    ' The products of the category of the row that holds this table; no query without that category.
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Clears InnerFilter on the shared table instance so the query uses only the filter built
        ' below.
        ProductsTable.Instance.InnerFilter = Nothing
        Dim wc As New WhereClause()
        Dim parent As CategoriesTableControlRow = CType(MiscUtils.GetParentControlObject(Me, "CategoriesTableControlRow"), CategoriesTableControlRow)
        ' The parent row may not have loaded its record yet on this request. Its LoadData also
        ' sets this table's DataChanged to True.
        If parent IsNot Nothing AndAlso parent.DataSource Is Nothing Then parent.LoadData()
        ' A parent row with no record, or with an unsaved record, gives a clause with RunQuery
        ' off, and LoadData turns that into no products.
        If parent Is Nothing OrElse parent.DataSource Is Nothing OrElse Not parent.DataSource.IsCreated Then
            wc.RunQuery = False
            Return wc
        End If
        ' For a category whose CategoryID is 7, this matches products whose CategoryID equals "7".
        wc.iAND(ProductsTable.CategoryID, BaseFilter.ComparisonOperator.EqualsTo, parent.DataSource.CategoryID.ToString())
        Return wc
    End Function

    ''' <summary>
    ''' Only visible rows are saved. The flags then make PreRender reload and rebind the table.
    ''' </summary>
    Public Overridable Sub SaveData()
        For Each recCtl As ProductsTableControlRow In Me.GetRecordControls()
            If recCtl.Visible Then recCtl.SaveData()
        Next
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            DbUtils.StartTransaction()
            ' Unlike the row, this table also reloads on a page refresh. It skips the reload while
            ' an error is pending, so the user's input stays on screen.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Public Property DataChanged() As Boolean
    Public Property ResetData() As Boolean
    Public Property DataSource() As ProductsRecord()

    Public Function GetRecordControls() As ProductsTableControlRow()
        Dim recList As New ArrayList()
        Dim rep As Repeater = CType(Me.FindControl("ProductsTableControlRepeater"), Repeater)
        If rep IsNot Nothing Then
            For Each repItem As RepeaterItem In rep.Items
                recList.Add(repItem.FindControl("ProductsTableControlRow"))
            Next
        End If
        Return CType(recList.ToArray(GetType(ProductsTableControlRow)), ProductsTableControlRow())
    End Function

End Class

End Namespace
