' Displays one order-detail record (discount, product, quantity and unit price) as a row inside a
' nested table under an order row. LoadData either fetches the record whose key is kept in view
' state or starts a new empty record. DataBind then fills each read-only Literal through its Set
' method and records the key for the next postback. SaveData reloads the record, links it to the
' enclosing order row's OrderID and saves it only when a value changed. It then flags this row and
' the enclosing Order_DetailsTableControl so that PreRender reloads and rebinds them inside a
' transaction. IsNewRecord and CheckSum survive postbacks through SaveViewState and LoadViewState.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

Imports ValraNix.UI.Controls.ShowOrdersTableInTable

#End Region

Namespace Controls.ShowOrdersTableInTable

#Region "BaseOrder_DetailsTableControlRow Class"
'This class is used to represent Order_Details RecordControl.
'It contains the code for the ValraNix.Business business object.
'The actual Order_DetailsTableControlRow class will be inherited from this class.
Public Class BaseOrder_DetailsTableControlRow
        Inherits BaseApplicationRecordControl

#Region "Variables and Properties"


    
#Region "Previous UI Propertoes"
        ''' <summary>
        ''' Starts as an empty Hashtable for each instance, so a reader gets Nothing only if a
        ''' caller assigns Nothing; nothing else in this class uses it.
        ''' </summary>
        Private _PreviousUIData As New Hashtable

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
#End Region


        ''' <summary>
        ''' Defaults to True and becomes False only in DataBind, when the bound record already
        ''' exists; Delete does nothing while it is True, and its value is carried across postbacks
        ''' in view state.
        ''' </summary>
        Private _IsNewRecord As Boolean = True

        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return Me._IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                Me._IsNewRecord = value
            End Set
        End Property

        
        ''' <summary>
        ''' Set by SaveData and read by Control_PreRender, where True forces a reload and rebind of
        ''' this row.
        ''' </summary>
        Private _DataChanged As Boolean = False

        Public Overridable Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like DataChanged, it is set after a save and makes Control_PreRender reload and rebind
        ''' the row.
        ''' </summary>
        Private _ResetData As Boolean = False

        Public Overridable Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the record key in XML string form, written by DataBind; because it lives in
        ''' ViewState, LoadData, GetRecord and Delete can find the same record again on a later
        ''' postback.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseOrder_DetailsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseOrder_DetailsTableControlRow_Rec") = value
            End Set
        End Property

#Region "Data Properties"

        ''' <summary>
        ''' Kept only in memory, so on each request it is Nothing until LoadData or a caller sets
        ''' it.
        ''' </summary>
        Private _DataSource As Order_DetailsRecord

        Public Property DataSource() As Order_DetailsRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As Order_DetailsRecord)
                Me._DataSource = value
            End Set
        End Property

    
        ''' <summary>
        ''' Round-tripped through view state by SaveViewState and LoadViewState; LoadViewState
        ''' leaves it unchanged when the stored value is missing or blank.
        ''' </summary>
        Private _checkSum As String
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property


        ''' <summary>
        ''' These paging values are plain fields outside view state, so they go back to their
        ''' defaults on every request.
        ''' </summary>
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

#Region "Control Properties"

        ''' <summary>
        ''' Each of these accessors does a fresh recursive search by control ID on every access, so
        ''' every read and write in the Set methods repeats the search.
        ''' </summary>
        Public ReadOnly Property Discount() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Discount"),System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ProductID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductID"),System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Quantity() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Quantity"),System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPrice"),System.Web.UI.WebControls.Literal)
            End Get
        End Property


#End Region

#End Region

#Region "Event Handlers"

        Protected Overridable Sub Control_Init( sender As Object,  e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load( sender As Object,  e As System.EventArgs) Handles MyBase.Load
            Page.LoadFocusScripts(Me)
        End Sub

        ''' <summary>
        ''' A non-blank key loads the stored record; a missing or blank key yields a new
        ''' Order_DetailsRecord, which is how a row for a record not yet saved starts out.
        ''' </summary>
        Public Overridable Sub LoadData() 
            If Not RecordUniqueId Is Nothing AndAlso Not RecordUniqueId.Trim = "" Then
                Me.DataSource = BaseOrder_DetailsTable.GetRecord(Me.RecordUniqueId, True)
                Exit Sub
            End If
            Me.DataSource = New Order_DetailsRecord()
            
        End Sub

        Public Overrides Sub DataBind() 
            ' The DataBind method binds the data from the database to the UI widgets on the Row Template.
            ' The binding is done in two parts, first binding the data using the Database Widget DataBind
            ' function, which reads the widget attributes specified at design time. Then custom code is added
            ' that provides user value formatting and other data manipulation.

            MyBase.DataBind() 
            ' Without a record there is nothing to format, so the literals keep whatever the base
            ' binding left in them.
            If Me.DataSource Is Nothing Then 
                Return
            End If
      
            ' The four Set methods each write only their own literal, so their order does not
            ' matter.
            Me.SetDiscount()
            Me.SetProductID()
            Me.SetQuantity()
            Me.SetUnitPrice()

            ' Reset to True first, so a row rebound to a record not yet created cannot keep a
            ' False left over from an earlier binding.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' Stores the key as XML so that LoadData, GetRecord and Delete can rebuild it
                ' later through GetRecord or KeyValue.XmlToKey.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
            Dim shouldDisable As Boolean = False


        End Sub


#Region "Set Value Handlers"

    
        ''' <summary>
        ''' "P0" shows the value as a whole percentage; for example, 0.15 becomes 15% in a culture
        ''' such as en-US. A specified value is HTML-encoded because a Literal writes its text
        ''' unchanged into the page.
        ''' </summary>
        Public Overridable Sub SetDiscount() 
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.DiscountSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Discount, "P0")    
                	  formattedValue = HttpUtility.HtmlEncode(formattedValue)
	                  Me.Discount.Text = formattedValue
            Else
                Me.Discount.Text = Order_DetailsTable.Discount.Format(Order_DetailsTable.Discount.DefaultValue, "P0")
            End If
            ' The value "&nbsp;" is raw markup, so it is assigned after encoding and must not be
            ' encoded itself.
            If Me.Discount.Text Is Nothing OrElse Me.Discount.Text.Trim = "" Then
                ' Work-around to avoid blank cell look.
                Me.Discount.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetProductID() 
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ProductIDSpecified Then
                ' No format string is passed, so the product ID is formatted the default way for
                ' that column.
                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.ProductID)    
                	  formattedValue = HttpUtility.HtmlEncode(formattedValue)
	                  Me.ProductID.Text = formattedValue
            Else
                Me.ProductID.Text = Order_DetailsTable.ProductID.Format(Order_DetailsTable.ProductID.DefaultValue)
            End If
            If Me.ProductID.Text Is Nothing OrElse Me.ProductID.Text.Trim = "" Then
                ' Work-around to avoid blank cell look.
                Me.ProductID.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetQuantity() 
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.QuantitySpecified Then
                ' "G" is the general numeric format, so a quantity such as 12 shows as 12 with no
                ' grouping or fixed decimals.
                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.Quantity, "G")    
                	  formattedValue = HttpUtility.HtmlEncode(formattedValue)
	                  Me.Quantity.Text = formattedValue
            Else
                Me.Quantity.Text = Order_DetailsTable.Quantity.Format(Order_DetailsTable.Quantity.DefaultValue, "G")
            End If
            If Me.Quantity.Text Is Nothing OrElse Me.Quantity.Text.Trim = "" Then
                ' Work-around to avoid blank cell look.
                Me.Quantity.Text = "&nbsp;"
            End If
        End Sub
        Public Overridable Sub SetUnitPrice() 
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UnitPriceSpecified Then
                ' In this custom format the "$" is copied literally and the part after the
                ' semicolon handles negatives, so 1234.5 shows as $1,234.50 and -12 shows as
                ' ($12.00).
                Dim formattedValue As String = Me.DataSource.Format(Order_DetailsTable.UnitPrice, "$#,##0.00;($#,##0.00)")    
                	  formattedValue = HttpUtility.HtmlEncode(formattedValue)
	                  Me.UnitPrice.Text = formattedValue
            Else
                Me.UnitPrice.Text = Order_DetailsTable.UnitPrice.Format(Order_DetailsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            If Me.UnitPrice.Text Is Nothing OrElse Me.UnitPrice.Text.Trim = "" Then
                ' Work-around to avoid blank cell look.
                Me.UnitPrice.Text = "&nbsp;"
            End If
        End Sub

    
#End Region

#Region "Evaluate Expressions"

        ''' <summary>
        ''' Evaluates against this row's own record unless another record is passed in. A Nothing
        ''' result becomes an empty string, and a given format string is applied through
        ''' BaseFormulaUtils.Format instead of ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As New FormulaEvaluator
            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            evaluator.CallingControl = Me
            Dim result = evaluator.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            End If
            
            If Not format Is Nothing Then
                Return BaseFormulaUtils.Format(result, format)
            End If
            
            Return result.ToString()
                
        End Function

#End Region


        ''' <summary>
        ''' An overridable hook with no body, called at the start of every PreRender pass.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

        Public Overridable Sub SaveData()
      
            ' Reloading first means the changes are applied to the stored record, or to a new one
            ' when no key exists yet.
            Me.LoadData()
            Dim parentRecCtl As OrdersTableControlRow
            ' Finds the enclosing order row; if that row has not loaded its record yet it is
            ' loaded here, and when there is still no parent record the save stops with a
            ' localized error.
            parentRecCtl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"),OrdersTableControlRow)
            ' Load the parent record if it is null.
            If Not IsNothing(parentRecCtl) AndAlso IsNothing(parentRecCtl.DataSource) Then
                parentRecCtl.LoadData()
            End If
            If IsNothing(parentRecCtl) OrElse IsNothing(parentRecCtl.DataSource) Then
                'This line is executed when the Parent Table is NOT a SingleRecord
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If
            'This line is executed when the Parent Table is a SingleRecord
      
            Me.DataSource.OrderID = parentRecCtl.DataSource.OrderID
      
            ' Validation runs before the UI values are collected, on the record as it was loaded
            ' and linked to its order.
            Me.Validate()

            Me.GetUIData()
            
            ' A save happens only when something changed, yet the row flags below are set either
            ' way, so PreRender rebinds the row after every SaveData call.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                ' The enclosing table control is flagged too, so it reloads its rows after the
                ' save.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"),Order_DetailsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"),Order_DetailsTableControl).ResetData = True
            End If
            Me.DataChanged = True
            Me.ResetData = True
           
      
        End Sub

        ''' <summary>
        ''' Each getter is an empty overridable hook here, so by default no value is read back from
        ''' the read-only literals into the record.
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

        ''' <summary>
        ''' Returns Nothing, so a caller gets no filter from this row unless a subclass overrides
        ''' it.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause 
      
            Return Nothing
        End Function
        
        Public Overridable Sub Validate()
            'Add custom validation in Order_DetailsTableControlRow.vb file.
        End Sub

        Public Overridable Sub Delete()

            ' A new record has no stored key to delete, so the method returns without touching the
            ' database.
            If Me.IsNewRecord Then
                Return
            End If
      
            ' Rebuilds the key from the XML form that DataBind stored, then deletes the record and
            ' flags the enclosing table control to reload.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            BaseOrder_DetailsTable.DeleteRecord(pkValue)

            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"),Order_DetailsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "Order_DetailsTableControl"),Order_DetailsTableControl).ResetData = True
        End Sub

        ''' <summary>
        ''' EndTransaction is in Finally, so the transaction opened here is closed even when binding
        ''' throws. Any exception is shown to the user as a script alert instead of propagating.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' The reload is skipped when the page already has an error, so the values the user
                ' saw are not replaced.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then  
                    ' Reload the page if the data have been changed. This ensures that all
                    ' related data even on the parent pages are reloaded.
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Hands the URL to the page together with this control, so the page can resolve
        ''' expressions in the context of this row.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As Order_DetailsRecord = Nothing
            Try
                ' A failure to get the record is ignored; it matters only if the URL contains a
                ' "{" placeholder, in which case a localized error is thrown. A URL without braces
                ' is evaluated with a Nothing record.
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' Prefers the in-memory record, then a fetch by the stored key, and otherwise returns
        ''' Nothing; a fetched record is not stored back into DataSource.
        ''' </summary>
        Public Overloads Overridable Function GetRecord() As Order_DetailsRecord

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseOrder_DetailsTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Exposes the page as BaseApplicationPage for its application members; CType throws
        ''' InvalidCastException if the control is placed on any other page type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

#Region "State Management"

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)

            ' The base restore runs first so that ViewState holds the saved values before they are
            ' read.
            MyBase.LoadViewState(savedState)

            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not isNewRecord Is Nothing AndAlso _
                 isNewRecord.Trim <> "" Then
                ' The flag is stored as the text of a Boolean and parsed back; a missing or blank
                ' value keeps the default of True.
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso _
                 myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        Protected Overrides Function SaveViewState() As Object

            ' The values are written before the base call so that they are part of the state it
            ' returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()

        End Function


#End Region

    End Class
#End Region
  
  
End Namespace
