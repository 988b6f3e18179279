' Shows one stored order-detail line as read-only text in the order's details table, and lets the
' user delete it. LoadData fetches the Order_DetailsRecord by the key kept in view state, or makes
' a blank record when there is no key. DataBind formats each field into a literal and then
' computes the extended price from those rendered texts. PreRender reloads and rebinds inside a
' transaction when the page was refreshed or a change flag is set. Delete and SaveData write to
' the database and then flag the enclosing Order_DetailsTableControl so it rebinds too.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports ValraNix.Business

Namespace Controls.ShowOrders



  Public Class BaseOrder_DetailsTableControlRow
    Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Private Member Variables"

    Private _PreviousUIData As New Hashtable


    ''' <summary>
    ''' Starts True and becomes False only when DataBind sees a record that already exists. Delete
    ''' does nothing while it is True. It round-trips through view state so it survives postbacks.
    ''' </summary>
    Private _IsNewRecord As Boolean = True
    ''' <summary>
    ''' Set by SaveData; when this is True, PreRender reloads and rebinds the row.
    ''' </summary>
    Private _DataChanged As Boolean = False
    ''' <summary>
    ''' Set by SaveData; it triggers the same reload in PreRender as DataChanged.
    ''' </summary>
    Private _ResetData As Boolean = False

    ''' <summary>
    ''' Held only for the current request, not in view state, so LoadData must rebuild it from
    ''' RecordUniqueId after a postback.
    ''' </summary>
    Private _DataSource As Order_DetailsRecord

    ''' <summary>
    ''' Kept across postbacks by SaveViewState and LoadViewState.
    ''' </summary>
    Private _checkSum As String

#End Region

#Region "Event Handlers"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Me.Page.LoadFocusScripts(Me)

      ' The confirm text comes from the "DeleteRecordConfirm" resource. If the user cancels, the
      ' handler returns false, the postback is stopped and the Click handler never runs.
      Me.Order_DetailsRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")

      ' The handler is attached on every Load, which runs before postback events are raised, so
      ' the click still reaches Order_DetailsRowDeleteButton_Click.
      AddHandler Me.Order_DetailsRowDeleteButton.Click, AddressOf Order_DetailsRowDeleteButton_Click

    End Sub
#End Region

  #Region "Helper Functions"

    Public Overridable Sub LoadData()

      ' A non-blank key means the row stands for a stored record. Returning here keeps that
      ' fetched record from being replaced by a blank one.
      If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then 

        Me.DataSource = BaseOrder_DetailsTable.GetRecord(Me.RecordUniqueId, True)

        Return

      End If

      ' Create a new row/record if needed
      Me.DataSource = New Order_DetailsRecord()

    End Sub

    Public Overrides Sub DataBind()
      MyBase.DataBind()

      ' With no record there is nothing to format, and IsNewRecord and RecordUniqueId are left as
      ' they were.
      If Me.DataSource Is Nothing Then
        Return
      End If

      ' The order matters: SetExtendedPrice reads the Text that the three setters before it write,
      ' so it must run last.
      Me.SetDiscount()
      Me.SetProductID()
      Me.SetQuantity()
      Me.SetUnitPrice()
      Me.SetExtendedPrice()

      Me.IsNewRecord = True
      ' Only a record that exists in the database gets a key. That XML string is what LoadData,
      ' GetRecord and Delete later use to find the record again.
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False
        Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
      End If

    End Sub

    Public Overridable Sub SetDiscount()
      
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DiscountSpecified Then
        ' "P0" shows the value as a whole percent, so a stored 0.15 is displayed as fifteen
        ' percent.
        Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Discount, "P0")
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        Me.Discount.Text = formattedValue
      Else
        Me.Discount.Text = Order_DetailsTable.Discount.Format(Order_DetailsTable.Discount.DefaultValue, "P0")
      End If

      ' An empty cell gets a non-breaking space so the table cell still renders.
      If ((Me.Discount.Text Is Nothing) OrElse (Me.Discount.Text.Trim = "")) Then
        Me.Discount.Text = "&nbsp;"
      End If
    End Sub
    Public Overridable Sub SetProductID()
      
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ProductIDSpecified Then
        Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.ProductID)
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        Me.ProductID.Text = formattedValue
      Else
        Me.ProductID.Text = Order_DetailsTable.ProductID.Format(Order_DetailsTable.ProductID.DefaultValue)
      End If

      If ((Me.ProductID.Text Is Nothing) OrElse (Me.ProductID.Text.Trim = "")) Then
        Me.ProductID.Text = "&nbsp;"
      End If
    End Sub
    Public Overridable Sub SetQuantity()
      
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.QuantitySpecified Then
        ' "G" is the general numeric format, so a quantity of 3 shows as "3".
        Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Quantity, "G")
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        Me.Quantity.Text = formattedValue
      Else
        Me.Quantity.Text = Order_DetailsTable.Quantity.Format(Order_DetailsTable.Quantity.DefaultValue, "G")
      End If

      If ((Me.Quantity.Text Is Nothing) OrElse (Me.Quantity.Text.Trim = "")) Then
        Me.Quantity.Text = "&nbsp;"
      End If
    End Sub
    Public Overridable Sub SetUnitPrice()
      
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
        ' This two-part pattern turns 1234.5 into "$1,234.50" and -1234.5 into "($1,234.50)".
        Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        Me.UnitPrice.Text = formattedValue
      Else
        Me.UnitPrice.Text = Order_DetailsTable.UnitPrice.Format(Order_DetailsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
      End If

      If ((Me.UnitPrice.Text Is Nothing) OrElse (Me.UnitPrice.Text.Trim = "")) Then
        Me.UnitPrice.Text = "&nbsp;"
      End If
    End Sub
    Public Overridable Sub SetExtendedPrice()
      
      ' The formula reads the rendered texts of this row's UnitPrice, Quantity and Discount
      ' literals, not the record's fields. For example, if these parse to 10, 3 and 0.15, the
      ' result is 10 * 3 * (1 - 0.15) = 25.5, shown in currency form by "c".
      Me.ExtendedPrice.Text =  Me.EvaluateFormula("FORMAT(PARSEDECIMAL(Order_DetailsTableControlRow.UnitPrice.Text) *PARSEDECIMAL(Order_DetailsTableControlRow.Quantity.Text) *(1 - PARSEDECIMAL(Order_DetailsTableControlRow.Discount.Text)), ""c"")")
    End Sub

    ''' <summary>
    ''' Evaluates against the given record, or against this row's DataSource when none is given. The
    ''' row itself is passed as the calling control so formulas can refer to its child controls. A
    ''' Nothing result becomes an empty string. The extra format is applied only when one is
    ''' supplied; otherwise ToString is used.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

      Dim evaluator As New FormulaEvaluator
      If dataSourceForEvaluate Is Nothing Then
        evaluator.DataSource = Me.DataSource
      Else
        evaluator.DataSource = dataSourceForEvaluate
      End If
      evaluator.CallingControl = Me
      Dim result As Object
      result = evaluator.Evaluate(formula)
      If result Is Nothing Then
        Return ""
      End If
      If Not format Is Nothing Then
        Return Data.BaseFormulaUtils.Format(result, format)
      End If
      Return result.ToString()
    End Function

    Public Overridable Sub RegisterPostback()
    End Sub

#End Region

#Region "Default Functions"

    Public Overridable Sub SaveData()
      ' Load the data afresh before saving - ensures we are getting the
      ' record according to the optimistic locking policy
      Me.LoadData()

      ' The parent is found by ID anywhere on the page. If it has not loaded its record yet, it is
      ' asked to load it, and saving stops with a resource error message if there is still no
      ' parent record.
      Dim parentCtrl As ShowOrders.OrdersRecordControl = DirectCast(Me.Page.FindControlRecursively("OrdersRecordControl"), ShowOrders.OrdersRecordControl)
      If Not IsNothing(parentCtrl) AndAlso IsNothing(parentCtrl.DataSource) Then
        parentCtrl.LoadData()
      End If
      If IsNothing(parentCtrl) OrElse IsNothing(parentCtrl.DataSource) Then
        Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
      End If
      ' Assign the ID field from the parent record to the dependent record field
      Me.DataSource.OrderID = parentCtrl.DataSource.OrderID

      ' Validate and the Get methods it leads to are empty here, so by default nothing from the UI
      ' changes the record. An override must fill them in before any change can be saved.
      Me.Validate()
      Me.GetUIData()

      ' The database is written only when a field value actually changed. The row's own flags
      ' below are set either way, so the row always rebinds.
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()

        CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), ShowOrders.Order_DetailsTableControl).DataChanged = True
        CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), ShowOrders.Order_DetailsTableControl).ResetData = True
      End If

      Me.DataChanged = True
      Me.ResetData = True
    End Sub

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

    Public Overridable Sub Delete()

      ' A row that was never stored has no key and nothing to delete.
      If Me.IsNewRecord Then
        Return
      End If

      ' Parses back the XML key that DataBind stored in RecordUniqueId.
      Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

      BaseOrder_DetailsTable.DeleteRecord(pk)



      ' Flags the enclosing table control so it reloads and no longer shows the deleted row.
      CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), ShowOrders.Order_DetailsTableControl).DataChanged = True
      CType(MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"), ShowOrders.Order_DetailsTableControl).ResetData = True

    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender


      Try

        DbUtils.StartTransaction

        Me.RegisterPostback()

        ' ErrorOnPage is set by a failed click handler. Skipping the rebind here keeps the failed
        ' state and its alert on screen.
        If Not Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()
          Me.DataBind()
        End If


      Catch ex As Exception   ' Report the error message to the end user
        ' Any load or bind failure is shown to the user as an alert rather than thrown. The
        ' transaction is still ended in Finally.
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try

    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object) 'Load ViewState into the business object properties
      MyBase.LoadViewState(savedState)


      Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
      ' A missing or blank entry leaves the default of True.
      If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
        Me.IsNewRecord = Boolean.Parse(isNewRecord)
      End If

      Dim cs As String = CType(ViewState("CheckSum"), String)
      If Not cs Is Nothing AndAlso cs.Trim <> "" Then
        Me.CheckSum = cs
      End If

    End Sub

    Protected Overrides Function SaveViewState() As Object

      ' These entries are written before the base call so that they are part of the state it
      ' returns.
      Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()

      Me.ViewState("CheckSum") = Me.CheckSum

      Return MyBase.SaveViewState()
    End Function
#End Region

#Region "Event Handlers"
    Public Overridable Sub Order_DetailsRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

      Try

        DbUtils.StartTransaction

        ' A browser refresh resends the same postback; this check stops the delete from running a
        ' second time. The transaction is still committed.
        If Not Me.Page.IsPageRefresh Then

          Me.Delete()

        End If

        Me.Page.CommitTransaction(sender)

      Catch ex As Exception
        ' On failure the work is rolled back, and the ErrorOnPage flag stops PreRender from
        ' rebinding over the alert.
        Me.Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True

      
                    ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try

    End Sub

#End Region

#Region "Public Properties"

    Public Overridable Property PreviousUIData() As Hashtable
      Get
        Return Me._PreviousUIData
      End Get
      Set(ByVal value As Hashtable)
        Me._PreviousUIData = value
      End Set
    End Property

    Public Overridable Property IsNewRecord() As Boolean
      Get
        Return Me._IsNewRecord
      End Get
      Set(ByVal value As Boolean)
        Me._IsNewRecord = value
      End Set
    End Property

    Public Overridable Property DataChanged() As Boolean
      Get
        Return Me._DataChanged
      End Get
      Set(ByVal value As Boolean)
        Me._DataChanged = value
      End Set
    End Property

    Public Overridable Property ResetData() As Boolean
      Get
        Return Me._ResetData
      End Get
      Set(ByVal value As Boolean)
        Me._ResetData = value
      End Set
    End Property

    ''' <summary>
    ''' Kept in view state under a fixed key so it survives postbacks. Nothing or blank means the
    ''' row has no stored record.
    ''' </summary>
    Public Property RecordUniqueId() As String
      Get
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

    Public Overridable Property CheckSum() As String
      Get
        Return Me._checkSum
      End Get
      Set(ByVal value as String)
        Me._checkSum = value
      End Set
    End Property

#Region "Paging Properties"

    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set(ByVal value As Integer)
        Me._TotalPages = value
      End Set
    End Property

    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set(ByVal value As Integer)
        Me._PageIndex = value
      End Set
    End Property

    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property

#End Region

#End Region

#Region "Control Properties"

    ''' <summary>
    ''' Each control property searches this row's child tree by ID on every access, so reading the
    ''' same property twice repeats the search.
    ''' </summary>
    Public ReadOnly Property Discount() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Discount"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Order_DetailsRecordRowSelection() As Global.System.Web.UI.WebControls.CheckBox
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Order_DetailsRecordRowSelection"), Global.System.Web.UI.WebControls.CheckBox)
      End Get
    End Property
    Public ReadOnly Property Order_DetailsRowDeleteButton() As Global.System.Web.UI.WebControls.ImageButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Order_DetailsRowDeleteButton"), Global.System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    Public ReadOnly Property ProductID() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "ProductID"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Quantity() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Quantity"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property UnitPrice() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "UnitPrice"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property ExtendedPrice() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "ExtendedPrice"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property

#End Region

#Region " Helper Functions " 

    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Any error from GetRecord is ignored. It only matters when the URL contains a "{"
    ''' placeholder, which needs a record to fill in.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
		Dim rec As Order_DetailsRecord = Nothing
		
		Try
			rec = GetRecord()
		Catch 
		End Try
		
		If rec Is Nothing AndAlso url.IndexOf("{") >=0 Then
			' Localization.
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
		End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

		''' <summary>
		''' Prefers the already-loaded record and falls back to fetching by key. Unlike LoadData, a
		''' blank but non-Nothing key is still passed to the fetch.
		''' </summary>
		Public Overridable Function GetRecord() As Order_DetailsRecord
			if Not DataSource Is Nothing Then
				Return DataSource
			End If
				
			if Not Me.RecordUniqueId Is Nothing Then
				Return BaseOrder_DetailsTable.GetRecord(Me.RecordUniqueId, True) 
			End If
			
			Return Nothing
			
		End Function

    ''' <summary>
    ''' Gives the page as the application's page type, so the page helpers used throughout this
    ''' class can be called.
    ''' </summary>
    Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
      Get
        Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
      End Get
    End Property

#End Region

  End Class

End Namespace
