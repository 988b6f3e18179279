' Displays and edits one order-detail row inside a table that lists order details beneath their
' order. On each request the row rebuilds its record. LoadData fetches it by the key kept in
' ViewState, or creates a blank one. DataBind then copies discount, product, quantity and unit
' price into literals and computes the extended price from those literals' text. SaveData and the
' delete button write through Order_DetailsTable and then flag this row and its enclosing
' Order_DetailsTableControl as changed, and PreRender reloads and rebinds whenever such a flag or
' a page refresh asks for it. Saving needs an OrdersTableControlRow somewhere on the page, whose
' OrderID is copied into the detail record.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data


Namespace Controls.ShowOrdersDetailTableBelow

''' <summary>
''' A record control bound to a single Order_DetailsRecord; the formula in SetExtendedPrice refers
''' to this row by the derived name Order_DetailsTableControlRow.
''' </summary>
Public Class BaseOrder_DetailsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
                Me.Page.LoadFocusScripts(Me)
                ' Returning the result of confirm from onClick lets the browser cancel the
                ' postback when the user declines, so Delete is reached only after confirmation;
                ' the message text comes from the DeleteRecordConfirm resource.
                Me.Order_DetailsRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
                ' Event handlers are not kept between requests, so the click handler is attached
                ' again on every Load, before ASP.NET raises postback events.
                AddHandler Me.Order_DetailsRowDeleteButton.Click, AddressOf Order_DetailsRowDeleteButton_Click
        End Sub

        ''' <summary>
        ''' Rebuilds DataSource on each call; a missing or blank RecordUniqueId means the row stands
        ''' for a new record, so an empty Order_DetailsRecord is used instead of a database read.
        ''' </summary>
        Public Overridable Sub LoadData()
                ' Load data
                If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                        DataSource = Order_DetailsTable.GetRecord(Me.RecordUniqueId, True)
                Else 
                        DataSource = New Order_DetailsRecord()
                End If

        End Sub

        Public Overrides Sub DataBind()
                ' The DataBind method binds the user interface controls to
				' their respective columns in the data source.  The 
                ' PopulateControls method populates rows selected from the 
				' database to user interface controls on the page.  
                ' Rows are selected from the database in the LoadData method, 
				' which is typically called in the Page_Load event handler via a call to
                ' Page.LoadControl.

                MyBase.DataBind()

                ' Make sure that the DataSource is initialized.
                If DataSource Is Nothing Then
                        ' Without a record there is nothing to bind, so the literals keep whatever
                        ' text they already had.
                        Return
                End If

                ' Call the Set methods for each controls on the panel
                SetDiscount()
                SetProductID()
                SetQuantity()
                SetUnitPrice()
                ' SetExtendedPrice must run after the three Set calls above, because its formula
                ' reads the text they placed in the UnitPrice, Quantity and Discount literals
                ' rather than the record.
                SetExtendedPrice()
                ' A row counts as new unless its record already exists; only then is the key
                ' serialised to XML into RecordUniqueId, the same string LoadData refetches by and
                ' Delete parses back with KeyValue.XmlToKey.
                IsNewRecord = True

                If DataSource.IsCreated Then
                        IsNewRecord = False
                        RecordUniqueId = DataSource.GetID.ToXmlString()

                End If

                ' Setup other properties and event handlers of the record control
                Dim hasRecord As Boolean = False


        End Sub

        ''' <summary>
        ''' Shows the discount with the P0 percent pattern and no decimals; an unset discount shows
        ''' the column default through the same pattern, and only a specified value is HTML-encoded.
        ''' </summary>
        Public Overridable Sub SetDiscount()
                If DataSource IsNot Nothing AndAlso DataSource.DiscountSpecified Then
                        Dim formattedValue As String = DataSource.Format(Order_DetailsTable.Discount, "P0")
                        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                        Me.Discount.Text = formattedValue
                Else
                        Me.Discount.Text = Order_DetailsTable.Discount.Format(Order_DetailsTable.Discount.DefaultValue, "P0")
                End If
                ' An empty result becomes a non-breaking space entity, which the Literal writes
                ' out as is, so the cell renders as a blank rather than nothing; every Set method
                ' here uses the same fallback.
                If Me.Discount.Text Is Nothing OrElse Me.Discount.Text.Trim = "" Then
                        Me.Discount.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Uses the column's own formatting for the product id, falling back to the column default
        ''' when the record holds no value.
        ''' </summary>
        Public Overridable Sub SetProductID()
                If DataSource IsNot Nothing AndAlso DataSource.ProductIDSpecified Then
                        Dim formattedValue As String = DataSource.Format(Order_DetailsTable.ProductID)
                        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                        Me.ProductID.Text = formattedValue
                Else
                        Me.ProductID.Text = Order_DetailsTable.ProductID.Format(Order_DetailsTable.ProductID.DefaultValue)
                End If
                If Me.ProductID.Text Is Nothing OrElse Me.ProductID.Text.Trim = "" Then
                        Me.ProductID.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Uses the general G pattern, so under .NET formatting a quantity of 3 shows simply as 3.
        ''' </summary>
        Public Overridable Sub SetQuantity()
                If DataSource IsNot Nothing AndAlso DataSource.QuantitySpecified Then
                        Dim formattedValue As String = DataSource.Format(Order_DetailsTable.Quantity, "G")
                        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                        Me.Quantity.Text = formattedValue
                Else
                        Me.Quantity.Text = Order_DetailsTable.Quantity.Format(Order_DetailsTable.Quantity.DefaultValue, "G")
                End If
                If Me.Quantity.Text Is Nothing OrElse Me.Quantity.Text.Trim = "" Then
                        Me.Quantity.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' The custom pattern gives two decimals and thousands separators, and its second section
        ''' handles negatives, so 1234.5 shows as $1,234.50 and -1234.5 as ($1,234.50).
        ''' </summary>
        Public Overridable Sub SetUnitPrice()
                If DataSource IsNot Nothing AndAlso DataSource.UnitPriceSpecified Then
                        Dim formattedValue As String = DataSource.Format(Order_DetailsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                        Me.UnitPrice.Text = formattedValue
                Else
                        Me.UnitPrice.Text = Order_DetailsTable.UnitPrice.Format(Order_DetailsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
                End If
                If Me.UnitPrice.Text Is Nothing OrElse Me.UnitPrice.Text.Trim = "" Then
                        Me.UnitPrice.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Parses the displayed literal text back to decimals, computes UnitPrice times Quantity
        ''' times (1 minus Discount) and formats it with the c currency pattern; parsed values 10, 3
        ''' and 0.15 give 10 × 3 × 0.85 = 25.5. The result lives only on screen and is never written
        ''' to the record.
        ''' </summary>
        Public Overridable Sub SetExtendedPrice()
                Me.ExtendedPrice.Text = EvaluateFormula("FORMAT(PARSEDECIMAL(Order_DetailsTableControlRow.UnitPrice.Text) *PARSEDECIMAL(Order_DetailsTableControlRow.Quantity.Text) *(1 - PARSEDECIMAL(Order_DetailsTableControlRow.Discount.Text)), ""c"")")
        End Sub

        ''' <summary>
        ''' The evaluator takes its record from dataSourceForEvaluate when given, otherwise from
        ''' DataSource, and receives this row as CallingControl. A Nothing result yields an empty
        ''' string; any other result goes through BaseFormulaUtils.Format when a pattern is passed,
        ''' else ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
                Dim formulaEvaluator As New FormulaEvaluator()
                If dataSourceForEvaluate Is Nothing Then
                        formulaEvaluator.DataSource = Me.DataSource
                Else
                        formulaEvaluator.DataSource = dataSourceForEvaluate
                End If
                formulaEvaluator.CallingControl = Me
                Dim result As Object = formulaEvaluator.Evaluate(formula)
                If result Is Nothing Then
                        Return ""
                End If
                If format IsNot Nothing Then
                        Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
                Else
                        Return result.ToString()
                End If
        End Function

        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Steps run in a fixed order: reload the record, attach it to the parent order, validate,
        ''' copy UI values in, then save only if some value changed.
        ''' </summary>
        Public Overridable Sub SaveData()
                ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
                ' that fields that are not displayed are also properly initialized.
                Me.LoadData()

                ' The parent row is found by id anywhere on the page, not by walking up from this
                ' row; if its record is not loaded yet, it is loaded here so its OrderID can be
                ' read.
                Dim parentRecordControl As ValraNix.UI.Controls.ShowOrdersDetailTableBelow.OrdersTableControlRow = CType(Me.Page.FindControlRecursively("OrdersTableControlRow"), ValraNix.UI.Controls.ShowOrdersDetailTableBelow.OrdersTableControlRow)
                If (Not IsNothing(parentRecordControl)) AndAlso (IsNothing(parentRecordControl.DataSource)) Then
                        parentRecordControl.LoadData()
                End If
                ' A detail with no order to belong to is refused with the localized
                ' Err:NoParentRecId message.
                If IsNothing(parentRecordControl) OrElse IsNothing(parentRecordControl.DataSource) Then
                        Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
                Else
                        ' Copying OrderID ties the detail to the order shown in the parent row,
                        ' overwriting whatever the reloaded record held.
                        Me.DataSource.OrderID = parentRecordControl.DataSource.OrderID
                End If

                Me.Validate()

                ' The GetUIData retrieves values from the UI controls into the record.
                Me.GetUIData()

                ' The following code saves the record to the database.
                If Me.DataSource.IsAnyValueChanged Then
                        ' When nothing changed, Save and the parent flags are skipped, but this
                        ' row is still flagged below, so PreRender reloads it either way.
                        Me.DataSource.Save()
                        
                        CType(Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).DataChanged = True
                        CType(Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).ResetData = True
                End If

                'Finally, we set the flag for causing the data to be refreshed from the database before it is displayed the next time.
                DataChanged = True
                ResetData = True
        End Sub

        ''' <summary>
        ''' Called by SaveData between Validate and the change check; each Get method is the
        ''' overridable hook for one bound column, and the computed ExtendedPrice has none.
        ''' </summary>
        Public Overridable Sub GetUIData()
                Me.GetDiscount()
                Me.GetProductID()
                Me.GetQuantity()
                Me.GetUnitPrice()
        End Sub



        Public Overridable Sub GetDiscount()

        End Sub

        Public Overridable Sub GetProductID()

        End Sub


        Public Overridable Sub GetQuantity()

        End Sub

        Public Overridable Sub GetUnitPrice()

        End Sub

        Public Overridable Function CreateWhereClause() As WhereClause


                Return Nothing
        End Function

        Public Overridable Sub Validate()
        End Sub


        ''' <summary>
        ''' Deletes by the key held in RecordUniqueId; a new row was never stored, so it is left
        ''' alone.
        ''' </summary>
        Public Overridable Sub Delete()
                If Me.IsNewRecord Then
                        Return
                End If

                Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)


                Order_DetailsTable.DeleteRecord(pkValue)

                ' Sets the same flags on the enclosing Order_DetailsTableControl that SaveData
                ' sets after a successful save.
                CType(Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).DataChanged = True
                CType(Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).ResetData = True
        End Sub

        ''' <summary>
        ''' Reloads and rebinds just before rendering, if the page is not in error and a refresh,
        ''' save or delete asked for fresh data. Any exception is shown as a script alert instead of
        ''' propagating, and EndTransaction runs in Finally on every path.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
                Try
                        DbUtils.StartTransaction
                        Me.RegisterPostback
                        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                                ' Load data from the database
                                Me.LoadData
                                Me.DataBind
                        End If
                Catch ex As Exception
                        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                Finally
                        DbUtils.EndTransaction
                End Try
        End Sub

        ''' <summary>
        ''' Restores the two values SaveViewState wrote as strings; blank or missing entries leave
        ''' the defaults, IsNewRecord True and CheckSum Nothing, and Boolean.Parse accepts the True
        ''' or False text that ToString produced.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
                MyBase.LoadViewState(savedState)

                Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
                If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim <> "" Then
                        Me.IsNewRecord = Boolean.Parse(isNewRecordText)
                End If
                Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
                If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                        Me.CheckSum = myCheckSum
                End If

        End Sub

        ''' <summary>
        ''' The values are written before calling the base method so they are included in the state
        ''' object it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
                ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
                ViewState("CheckSum") = Me.CheckSum

                Return MyBase.SaveViewState
        End Function

        ''' <summary>
        ''' Runs Delete in a transaction that the page commits on success; on any exception it rolls
        ''' back and sets ErrorOnPage, which makes PreRender skip its reload.
        ''' </summary>
        Public Overridable Sub Order_DetailsRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
                Try
                        DbUtils.StartTransaction
                        ' A refreshed page replays the same postback, so the delete is skipped
                        ' then to avoid acting on it a second time.
                        If Not Page.IsPageRefresh Then
                                Me.Delete
                        End If
                        Me.Page.CommitTransaction(sender)
                Catch ex As Exception
                        Me.Page.RollBackTransaction(sender)
                        Me.Page.ErrorOnPage = True
                        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                Finally
                        DbUtils.EndTransaction
                End Try
        End Sub


        Public Overridable Property PreviousUIData() As Hashtable
                Get
                        Return Me._PreviousUIData
                End Get
                Set(ByVal value As Hashtable)
                        Me._PreviousUIData = value
                End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable

        Public Overridable Property IsNewRecord() As Boolean
                Get
                        Return Me._IsNewRecord
                End Get
                Set(ByVal value As Boolean)
                        Me._IsNewRecord = value
                End Set
        End Property
        ''' <summary>
        ''' Stays True until DataBind sees a created record or LoadViewState restores False, which
        ''' lets Delete ignore rows never bound to a stored record.
        ''' </summary>
        Private _IsNewRecord As Boolean = True


        ''' <summary>
        ''' Set by SaveData and Delete, together with ResetData, to make Control_PreRender reload;
        ''' both are plain fields, so they last only for the current request.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean
                Get
                        Return Me._DataChanged
                End Get
                Set(ByVal value As Boolean)
                        Me._DataChanged = value
                End Set
        End Property
        Private _DataChanged As Boolean = False


        Public Overridable Property ResetData() As Boolean
                Get
                        Return Me._ResetData
                End Get
                Set(ByVal value As Boolean)
                        Me._ResetData = value
                End Set
        End Property
        Private _ResetData As Boolean = False


        ''' <summary>
        ''' Kept in ViewState so the record key survives postbacks, whereas DataSource is an
        ''' ordinary field and stays empty at the start of each request until LoadData fills it.
        ''' </summary>
        Public Property RecordUniqueId() As String
                Get
                        Return CType(ViewState("BaseOrder_DetailsTableControlRow_Rec"), String)
                End Get
                Set(ByVal value As String)
                        ViewState("BaseOrder_DetailsTableControlRow_Rec") = value
                End Set
        End Property

        Private _DataSource As ValraNix.Business.Order_DetailsRecord

        Public Property DataSource() As ValraNix.Business.Order_DetailsRecord
                Get
                        Return Me._DataSource
                End Get
                Set(ByVal value As ValraNix.Business.Order_DetailsRecord)
                        Me._DataSource = value
                End Set
        End Property

#Region "Checksum functionality"

        Private _checkSum As String
        Public Overridable Property CheckSum() As String
                Get
                        Return Me._checkSum
                End Get
                Set(ByVal Value As String)
                        Me._checkSum = Value
                End Set
        End Property

#End Region

#Region "Paging"
        Public Property TotalPages() As Integer
                Get
                        Return Me._TotalPages
                End Get
                Set(ByVal value As Integer)
                        Me._TotalPages = value
                End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
                Get
                        Return Me._PageIndex
                End Get
                Set(ByVal value As Integer)
                        Me._PageIndex = value
                End Set
        End Property
        Private _PageIndex As Integer

        Public Property DisplayLastPage() As Boolean
                Get
                        Return Me._DisplayLastPage
                End Get
                Set(ByVal value As Boolean)
                        Me._DisplayLastPage = value
                End Set
        End Property
        Private _DisplayLastPage As Boolean


#End Region

        ''' <summary>
        ''' Each control property searches the row's control tree by id on every read, with no
        ''' caching, and casts the match to the expected control type.
        ''' </summary>
        Public ReadOnly Property Discount() As System.Web.UI.WebControls.Literal
                Get
                        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Discount"), System.Web.UI.WebControls.Literal)
                End Get
        End Property

        Public ReadOnly Property Order_DetailsRecordRowSelection() As System.Web.UI.WebControls.CheckBox
                Get
                        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
                End Get
        End Property

        Public ReadOnly Property Order_DetailsRowDeleteButton() As System.Web.UI.WebControls.ImageButton
                Get
                        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
                End Get
        End Property

        Public ReadOnly Property ProductID() As System.Web.UI.WebControls.Literal
                Get
                        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductID"), System.Web.UI.WebControls.Literal)
                End Get
        End Property

        Public ReadOnly Property Quantity() As System.Web.UI.WebControls.Literal
                Get
                        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Quantity"), System.Web.UI.WebControls.Literal)
                End Get
        End Property

        Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.Literal
                Get
                        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPrice"), System.Web.UI.WebControls.Literal)
                End Get
        End Property

        Public ReadOnly Property ExtendedPrice() As System.Web.UI.WebControls.Literal
                Get
                        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExtendedPrice"), System.Web.UI.WebControls.Literal)
                End Get
        End Property

        ' Take a url that can have tokens like {ColumnName}
        ' and replaces those tokens with actual values from the database. In order to 
        ' get data from the database, the method needs to know the PK field names and 
        ' their values (pk) of the DB row to get the data from.
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
                Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Errors while fetching the record are swallowed; a missing record only matters when the
        ''' url holds a { token to replace, in which case the localized Err:RecDataSrcNotInitialized
        ''' message is thrown.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
                Dim rec As Business.Order_DetailsRecord = Nothing

                Try
                        rec = GetRecord()
                Catch ex As Exception
                        ' Connection String probably not set.
                End Try

                ' Replace tokens of type {ColumnName} using this record.
                If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                        ' Localization.
                        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
                End If

                ' Hands the resolved record, which may be Nothing for urls without tokens, to the
                ' four-argument overload.
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ' Retrieve the record id from the data source. Format the primary key(s) into a string.
        ' The string is formatted so it can be passed in the URL or opened as a popup.
        Public Overridable Function GetRecord() As ValraNix.Business.Order_DetailsRecord
                ' Prefers the record already loaded, otherwise fetches by RecordUniqueId without
                ' storing the result in DataSource, and returns Nothing when neither is available.
                If Me.DataSource IsNot Nothing Then Return Me.DataSource

                If Me.RecordUniqueId IsNot Nothing Then
                        Return Business.Order_DetailsTable.GetRecord(Me.RecordUniqueId, True)
                End If

                Return Nothing
        End Function


#Region "Helper Properties"

        ''' <summary>
        ''' Shadows Page with the application's page type so its helpers can be reached; CType
        ''' throws InvalidCastException if the control sits on any other kind of page.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
                Get
                        Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
                End Get
        End Property

#End Region

End Class

End Namespace
