Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Namespace Controls.SelectOrders
 
''' <summary>
''' Shows one Order_Details record read-only. Its state across postbacks is kept in ViewState: the
''' record key, IsNewRecord and CheckSum.
''' </summary>
Public Class BaseOrder_DetailsTableControlRow
        Inherits BaseApplicationRecordControl

  ''' <summary>
  ''' This class holds various UI values to optimize postback times
  '''  We store hashtables for previous and current values
  '''  Each hashtable uses the control id as a key, and the UI data as a value
  '''  (Note: Like the DB, the UI data must be saved in string form.)
  ''' </summary>

  Public Overridable Property PreviousUIData() As Hashtable
    Get
      Return Me._PreviousUIData
    End Get
    Set(ByVal value As Hashtable)
      Me._PreviousUIData = value
    End Set
  End Property
  Private _PreviousUIData As New Hashtable()

  Public Overridable Property IsNewRecord() As Boolean
    Get
      Return Me._IsNewRecord
    End Get
    Set(ByVal value As Boolean)
      Me._IsNewRecord = value
    End Set
  End Property
  ''' <summary>
  ''' Defaults to True, so Delete does nothing until DataBind has seen a created record or ViewState
  ''' restores False.
  ''' </summary>
  Private _IsNewRecord As Boolean = True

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

  Public Property RecordUniqueId() As String
    Get
      ' Holds the key as XML written in DataBind and parsed back by Delete. A null or blank value
      ' makes LoadData build an empty record.
      Return CType(Me.ViewState("BaseOrder_DetailsTableControlRow_Rec"), String)
    End Get
    Set(ByVal value As String)
      Me.ViewState("BaseOrder_DetailsTableControlRow_Rec") = value
    End Set
  End Property

  Public Property DataSource() As Order_DetailsRecord
    Get
      Return Me._DataSource
    End Get
    Set(ByVal value As Order_DetailsRecord)
      Me._DataSource = value
    End Set
  End Property
  Private _DataSource As Order_DetailsRecord = Nothing

  Public Overridable Property CheckSum() As String
    Get
      Return Me._checkSum
    End Get
    Set(ByVal value As String)
      Me._checkSum = value
    End Set
  End Property
  Private _checkSum As String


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


#Region "Helper Properties"
  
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

#End Region

#Region "Event Handlers"

  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    ' To customize the Init Event, override this method in Order_DetailsTableControlRow.
  End Sub

  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    Me.Page.LoadFocusScripts(Me)

      ' If the confirm dialog returns false, the postback is cancelled and the Click handler never
      ' runs.
      Me.Order_DetailsRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")

      ' Attached on every Load because postback events are raised after Load. Without it a delete
      ' click would be ignored.
      AddHandler Me.Order_DetailsRowDeleteButton.Click, AddressOf Order_DetailsRowDeleteButton_Click

  End Sub


  Public Overridable Sub LoadData()
    ' Read data from database. Returns an object of data to be stored
    ' in the DataSource property.
    '
    ' This method should only load data.  To bind data to the user interface
    '  controls, use the DataBind() method.

    If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
      Me.DataSource = Order_DetailsTable.GetRecord(Me.RecordUniqueId, True)
    Else
      Me.DataSource = New Order_DetailsRecord()
    End If
  End Sub

  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to the values from the
    ' database record.  The LoadData method must be called before calling this method.

    MyBase.DataBind()

    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      ' With no record, the literals keep whatever text they already had.
      Return
    End If

    ' For each field, check to see if a value is specified.  If a value is specified,
    ' then format the value for display.  If no value is specified, use the default value (formatted).

    Me.SetDiscount()

    Me.SetProductID()

    Me.SetQuantity()

    Me.SetUnitPrice()

    ' Must run after the other setters because its formula reads their rendered Text, not the
    ' record fields.
    Me.SetExtendedPrice()


    ' Set the IsNewRecord property to true so that saving the record will cause
    ' an insert instead of an update.
    Me.IsNewRecord = True

    If Me.DataSource.IsCreated Then
      Me.IsNewRecord = False
      ' Only a created record gets a key. Delete relies on this value and on IsNewRecord being
      ' False.
      Me.RecordUniqueId = DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID().ToXmlString()
    End If

    Dim isFirstLoad As Boolean = False

  End Sub

  Public Overridable Sub SetDiscount()
    ' This function sets the value based on the record data

    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DiscountSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Discount, "P0")
      ' Literal writes its Text as-is, so the record value is HTML-encoded first.
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.Discount.Text = formattedValue
    Else
      Me.Discount.Text = Order_DetailsTable.Discount.Format(Order_DetailsTable.Discount.DefaultValue, "P0")
    End If

        If Me.Discount.Text Is Nothing OrElse Me.Discount.Text.Trim = "" Then
            ' A non-breaking space keeps the cell from rendering empty.
            Me.Discount.Text = "&nbsp;"
        End If
  End Sub

  Public Overridable Sub SetProductID()
    ' This function sets the value based on the record data

    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ProductIDSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.ProductID)
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.ProductID.Text = formattedValue
    Else
      Me.ProductID.Text = Order_DetailsTable.ProductID.Format(Order_DetailsTable.ProductID.DefaultValue)
    End If

        If Me.ProductID.Text Is Nothing OrElse Me.ProductID.Text.Trim = "" Then
            Me.ProductID.Text = "&nbsp;"
        End If
  End Sub

  Public Overridable Sub SetQuantity()
    ' This function sets the value based on the record data

    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.QuantitySpecified Then
      Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Quantity, "G")
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.Quantity.Text = formattedValue
    Else
      Me.Quantity.Text = Order_DetailsTable.Quantity.Format(Order_DetailsTable.Quantity.DefaultValue, "G")
    End If

        If Me.Quantity.Text Is Nothing OrElse Me.Quantity.Text.Trim = "" Then
            Me.Quantity.Text = "&nbsp;"
        End If
  End Sub

  Public Overridable Sub SetUnitPrice()
    ' This function sets the value based on the record data

    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
      ' The section after the semicolon shows negative amounts in parentheses.
      Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
      Me.UnitPrice.Text = formattedValue
    Else
      Me.UnitPrice.Text = Order_DetailsTable.UnitPrice.Format(Order_DetailsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
    End If

        If Me.UnitPrice.Text Is Nothing OrElse Me.UnitPrice.Text.Trim = "" Then
            Me.UnitPrice.Text = "&nbsp;"
        End If
  End Sub

  Public Overridable Sub SetExtendedPrice()

    ' Computed from displayed text. For example, a unit price of 10.00, quantity 3 and a discount
    ' parsing to 0.10 gives 10 × 3 × 0.9 = 27, formatted as currency.
    Me.ExtendedPrice.Text = Me.EvaluateFormula("FORMAT(PARSEDECIMAL(Order_DetailsTableControlRow.UnitPrice.Text) *PARSEDECIMAL(Order_DetailsTableControlRow.Quantity.Text) *(1 - PARSEDECIMAL(Order_DetailsTableControlRow.Discount.Text)), ""c"")")

  End Sub


  ''' <summary>
  ''' Evaluates against this row's DataSource unless another record is given. A null result becomes
  ''' an empty string, and format is applied only when supplied.
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
    Dim formulaEvaluatorInstance As New FormulaEvaluator()
    If dataSourceForEvaluate Is Nothing Then
      formulaEvaluatorInstance.DataSource = Me.DataSource
    Else
      formulaEvaluatorInstance.DataSource = dataSourceForEvaluate
    End If
    formulaEvaluatorInstance.CallingControl = Me
    Dim evaluatedValue As Object = formulaEvaluatorInstance.Evaluate(formula)
    If evaluatedValue Is Nothing Then
      Return ""
    ElseIf Not format Is Nothing Then
      Return BaseFormulaUtils.Format(evaluatedValue, format)
    Else
      Return evaluatedValue.ToString()
    End If
  End Function

  Public Overridable Sub RegisterPostback()
    
  End Sub

  ''' <summary>
  ''' Reloads the record from the database first, so earlier changes to DataSource are discarded.
  ''' Throws if no parent order can be found or loaded.
  ''' </summary>
  Public Overridable Sub SaveData()
  ' Set the values in the record with data from UI controls
  ' This function is called in Button_Click event

    Me.LoadData()

    ' CType throws if the control with that ID is not an OrdersRecordControl.
    Dim parentRecord As OrdersRecordControl = CType(Me.Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)

    If (Not IsNothing(parentRecord)) AndAlso IsNothing(parentRecord.DataSource) Then
      parentRecord.LoadData()
    End If

    If (IsNothing(parentRecord) OrElse IsNothing(parentRecord.DataSource)) Then
      Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
    End If

    ' Links the line to the parent order. This has to come after the parent's record is loaded.
    Me.DataSource.OrderID = parentRecord.DataSource.OrderID

    ' Validate the data
    Me.Validate()

    GetUIData()

    ' The record is written only when a field differs from its loaded value.
    If Me.DataSource.IsAnyValueChanged Then
      ' Save data only when at least one field has changed.

      Me.DataSource.Save()

      ' Update the parent grid to reflect that there has been a change in data.
      CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).DataChanged = True
      CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).ResetData = True
    End If

    ' Set even when nothing was saved, so PreRender reloads and rebinds this row.
    Me.DataChanged = True
    Me.ResetData = True
  End Sub

  Public Overridable Sub GetUIData()
    GetDiscount()
    GetProductID()
    GetQuantity()
    GetUnitPrice()
  End Sub

  Public Overridable Sub GetDiscount()

    End Sub

  Public Overridable Sub GetProductID()

    End Sub

  Public Overridable Sub GetQuantity()

    End Sub

  Public Overridable Sub GetUnitPrice()

    End Sub

  Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
    ' This CreateWhereClause is used for loading a single record.
    ' Customize this function to define the WhereClause based on key or non-key fields.

    Return Nothing
    End Function

  Public Overridable Sub Validate()
    ' The Validate method is automatically called before SaveData.
    ' Add custom validation logic here.
  End Sub

  ''' <summary>
  ''' A record that was never created has nothing to delete, so this returns early.
  ''' </summary>
  Public Overridable Sub Delete()
  ' Delete handler

    If Me.IsNewRecord Then
      Return
    End If

    Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

    Order_DetailsTable.DeleteRecord(pkValue)

    ' Requires the row to sit inside an Order_DetailsTableControl; the grid reloads after the
    ' delete.
    CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).DataChanged = True
    CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), Order_DetailsTableControl).ResetData = True
  End Sub


  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    ' This event occurs immediately before each contained control in Order_DetailsTableControlRow is rendered.

    Try
      DbUtils.StartTransaction
      Me.RegisterPostback()
      ' Reloading is skipped after an error so the failed state stays visible. It happens on a
      ' refresh or after a change.
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Load data from the database
        Me.LoadData()

        ' Display data in bound controls
        Me.DataBind()

      End If

    Catch ex As Exception
      ' Errors are shown as a browser alert and not rethrown. The Finally block always ends the
      ' transaction.
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
  End Sub


#Region "Web Form Designer Generated Code"

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    ' The base state must be restored before ViewState entries can be read.
    MyBase.LoadViewState(savedState)

    Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
    If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
      ' Without this, a postback would fall back to True and Delete would silently skip.
      Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
    End If
    Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
    If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
      Me.CheckSum = myCheckSum
    End If


  End Sub

  Protected Overrides Function SaveViewState() As Object

    ' Written before MyBase.SaveViewState so these entries are part of the saved state.
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()    
    ViewState("CheckSum") = Me.CheckSum


    Return MyBase.SaveViewState()
  End Function


#End Region

  Public Overridable Sub Order_DetailsRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
  ' Button was clicked. 

    Try
      DbUtils.StartTransaction

      ' A browser refresh resubmitting the click must not repeat the delete. The transaction is
      ' still committed.
      If Not Me.Page.IsPageRefresh Then
        Me.Delete()
      End If
        
      Me.Page.CommitTransaction(sender)
  
    Catch ae As Exception
      Me.Page.RollBackTransaction(sender)
      ' Setting ErrorOnPage makes PreRender skip reloading.
      Me.Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ae.Message)
      
    Finally
      DbUtils.EndTransaction
    End Try
  End Sub

#End Region

  Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Dim currentRecord As Order_DetailsRecord = Nothing
    Try
      ' A lookup failure is ignored here; it only matters when the url holds placeholders.
      currentRecord = Me.GetRecord
    Catch
    End Try
    ' A "{" means the url has expressions that need record data.
    If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
    End If
    Return EvaluateExpressions(url, arg, currentRecord, bEncrypt)
  End Function

  Public Overridable Function GetRecord() As Order_DetailsRecord
    If Not Me.DataSource Is Nothing Then
      Return Me.DataSource
    End If

    If Not Me.RecordUniqueId Is Nothing Then
      ' Fetched on every call and not stored in DataSource.
      Return Order_DetailsTable.GetRecord(Me.RecordUniqueId, True)
    End If

    Return Nothing
  End Function

  Public ReadOnly Property Page() As BaseApplicationPage
    Get
      ' DirectCast throws if the hosting page is not a BaseApplicationPage.
      Return DirectCast(MyBase.Page, BaseApplicationPage)
    End Get
  End Property

End Class
End Namespace
