' Shows one products record as a table row and handles its copy, edit and delete buttons. In
' PreRender, LoadData fetches the record by RecordUniqueId or makes a blank ProductsRecord, and
' DataBind writes each column into a Literal through the Set* methods. The copy and edit handlers
' expand {PK} in a target URL through EvaluateExpressions and redirect to it. Delete removes the
' record by its key and flags the enclosing ProductsTableControl. RecordUniqueId, IsNewRecord and
' CheckSum persist through ViewState, while DataSource, DataChanged and ResetData live for one
' request only. The PreRender reload and each button handler run between DbUtils.StartTransaction
' and DbUtils.EndTransaction.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business


#End Region

  
Namespace Controls.ShowProductsTable

#Region "Section 1: Do not modify this section."
    
''' <summary>
''' Base row control for the products table. Its binding, reading, saving and button methods are
''' Overridable, so a derived class can replace one column or one action and keep the rest.
''' </summary>
Public Class BaseProductsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Left empty so a derived class can hook into Init, which runs before Load wires the
        ''' buttons.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            Me.Page.LoadFocusScripts(Me)

      
            ' A false return from confirm cancels the client-side click.
            ' ProductsRowDeleteButton_Click therefore runs only after the user accepts the
            ' localized prompt.
            Me.ProductsRowDeleteButton.Attributes.Add("onClick", "return (confirm('" + Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") + "'));")

        ' The handlers are attached on every Load, postbacks included. ASP.NET raises control
        ' postback events after Load, so the click still reaches these methods.
        AddHandler ProductsRowCopyButton.Click, AddressOf ProductsRowCopyButton_Click
        AddHandler ProductsRowDeleteButton.Click, AddressOf ProductsRowDeleteButton_Click
        AddHandler ProductsRowEditButton.Click, AddressOf ProductsRowEditButton_Click

        End Sub

        ''' <summary>
        ''' Sets DataSource for this request. A non-blank key gives the stored record. Anything else
        ''' gives a blank record, and DataBind then leaves IsNewRecord True unless that record
        ''' reports IsCreated.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read the record from the database.
            If (Not Me.RecordUniqueId Is Nothing) AndAlso (Not Me.RecordUniqueId.Trim = "") Then
          ' RecordUniqueId holds the XML key text that DataBind writes from GetID.ToXmlString, so
          ' the key makes a round trip through ViewState.
          Me.DataSource = ProductsTable.GetRecord(Me.RecordUniqueId, True)
          ' Leaving here keeps the blank-record fallback below from replacing the fetched record.
          Exit Sub
            End If

            ' Also reached for a key of only whitespace. For example, "  " trims to "" and gives a
            ' blank record.
            Me.DataSource = New ProductsRecord()
        
        
        End Sub

        ''' <summary>
        ''' MyBase.DataBind runs first. Then each Set* call overwrites its Literal text with the
        ''' formatted column value.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to actual values from
            ' the database record.

            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record, nothing is written, and the Literals and the IsNewRecord flag
                ' keep their current values.
                Exit Sub
            End If

            ' Setup the data binding for each column on the panel.
        
            Me.SetCategoryID()
        
            Me.SetDiscontinued()
        
            Me.SetProductName()
        
            Me.SetQuantityPerUnit()
        
            Me.SetReorderLevel()
        
            Me.SetSupplierID()
        
            Me.SetUnitPrice()
        
            Me.SetUnitsInStock()
        
            Me.SetUnitsOnOrder()
            
            ' Reset to True before the test, so each bind works out the flag from the current
            ' record and drops any value restored from ViewState.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' Whenever the record exists, the key kept in ViewState is refreshed from the
                ' record itself, so LoadData, Delete and GetRecord on later postbacks find this
                ' same record.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If

        Dim hasCheckSum As Boolean = False
      
        End Sub

        ''' <summary>
        ''' Each Set* method follows this pattern. A value present in the record is formatted and
        ''' HTML-encoded. Otherwise the column's DefaultValue is formatted, and an empty result
        ''' becomes a non-breaking space.
        ''' </summary>
        Public Overridable Sub SetCategoryID()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CategoryIDSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.CategoryID)
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.CategoryID.Text = formattedValue
            Else
                ' Runs when DataSource is Nothing or the column has no value in the record, for
                ' example in a blank new record.
                Me.CategoryID.Text = ProductsTable.CategoryID.Format(ProductsTable.CategoryID.DefaultValue)
            End If
            
          If Me.CategoryID.Text Is Nothing OrElse Me.CategoryID.Text.Trim() = "" Then
            ' The placeholder is set after encoding. Encoding it would display the text "&nbsp;"
            ' instead of a space. A non-breaking space keeps the table cell from rendering empty.
            Me.CategoryID.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetDiscontinued()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DiscontinuedSpecified Then
            ' "Yes,No" is the format argument passed for this boolean column, in both the
            ' stored-value and default branches.
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.Discontinued, "Yes,No")
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Discontinued.Text = formattedValue
            Else
                Me.Discontinued.Text = ProductsTable.Discontinued.Format(ProductsTable.Discontinued.DefaultValue, "Yes,No")
            End If
            
          If Me.Discontinued.Text Is Nothing OrElse Me.Discontinued.Text.Trim() = "" Then
            Me.Discontinued.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetProductName()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ProductNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.ProductName)
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.ProductName.Text = formattedValue
            Else
                Me.ProductName.Text = ProductsTable.ProductName.Format(ProductsTable.ProductName.DefaultValue)
            End If
            
          If Me.ProductName.Text Is Nothing OrElse Me.ProductName.Text.Trim() = "" Then
            Me.ProductName.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetQuantityPerUnit()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.QuantityPerUnitSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.QuantityPerUnit)
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.QuantityPerUnit.Text = formattedValue
            Else
                Me.QuantityPerUnit.Text = ProductsTable.QuantityPerUnit.Format(ProductsTable.QuantityPerUnit.DefaultValue)
            End If
            
          If Me.QuantityPerUnit.Text Is Nothing OrElse Me.QuantityPerUnit.Text.Trim() = "" Then
            Me.QuantityPerUnit.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetReorderLevel()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ReorderLevelSpecified Then
            ' The standard "G" format prints an integer without group separators, so 1500 shows as
            ' "1500".
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.ReorderLevel, "G")
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.ReorderLevel.Text = formattedValue
            Else
                Me.ReorderLevel.Text = ProductsTable.ReorderLevel.Format(ProductsTable.ReorderLevel.DefaultValue, "G")
            End If
            
          If Me.ReorderLevel.Text Is Nothing OrElse Me.ReorderLevel.Text.Trim() = "" Then
            Me.ReorderLevel.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetSupplierID()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SupplierIDSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.SupplierID)
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.SupplierID.Text = formattedValue
            Else
                Me.SupplierID.Text = ProductsTable.SupplierID.Format(ProductsTable.SupplierID.DefaultValue)
            End If
            
          If Me.SupplierID.Text Is Nothing OrElse Me.SupplierID.Text.Trim() = "" Then
            Me.SupplierID.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetUnitPrice()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
            ' A custom .NET format with a positive and a negative section. 1234.5 shows as
            ' "$1,234.50", -12 shows as "($12.00)" with no minus sign, and 0 uses the first
            ' section to give "$0.00".
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.UnitPrice.Text = formattedValue
            Else
                Me.UnitPrice.Text = ProductsTable.UnitPrice.Format(ProductsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            
          If Me.UnitPrice.Text Is Nothing OrElse Me.UnitPrice.Text.Trim() = "" Then
            Me.UnitPrice.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetUnitsInStock()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitsInStockSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.UnitsInStock, "G")
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.UnitsInStock.Text = formattedValue
            Else
                Me.UnitsInStock.Text = ProductsTable.UnitsInStock.Format(ProductsTable.UnitsInStock.DefaultValue, "G")
            End If
            
          If Me.UnitsInStock.Text Is Nothing OrElse Me.UnitsInStock.Text.Trim() = "" Then
            Me.UnitsInStock.Text = "&nbsp;"
          End If

        End Sub

        Public Overridable Sub SetUnitsOnOrder()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitsOnOrderSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.UnitsOnOrder, "G")
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.UnitsOnOrder.Text = formattedValue
            Else
                Me.UnitsOnOrder.Text = ProductsTable.UnitsOnOrder.Format(ProductsTable.UnitsOnOrder.DefaultValue, "G")
            End If
            
          If Me.UnitsOnOrder.Text Is Nothing OrElse Me.UnitsOnOrder.Text.Trim() = "" Then
            Me.UnitsOnOrder.Text = "&nbsp;"
          End If

        End Sub

        ''' <summary>
        ''' A new evaluator is built on each call. It uses this row's record unless another record
        ''' is passed in. A Nothing result gives "". Otherwise the result goes through
        ''' BaseFormulaUtils.Format when format is given, or through ToString, so 5 with no format
        ''' gives "5".
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As New ValraNix.UI.FormulaEvaluator()

            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            evaluator.CallingControl = Me    

            Dim value As Object = evaluator.Evaluate(formula)
            If value Is Nothing Then
                Return ""
            End If

            If (Not format Is Nothing) Then
                Return ValraNix.Data.BaseFormulaUtils.Format(value, format)
            End If

            Return value.ToString()

        End Function

        ''' <summary>
        ''' Empty hook that PreRender calls inside its transaction, before it decides whether to
        ''' reload.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub

        ''' <summary>
        ''' The order matters. LoadData fetches a fresh record by key, Validate may throw and stop
        ''' the save, and GetUIData copies input into that record. Save runs only if some value
        ''' changed. This row is flagged either way, so its PreRender reloads and rebinds.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Read the record from the database.
            ' GetRecord will never return a null. It will return an empty
            ' record with IsCreated = False if it does not exist in the database. 
          Me.LoadData()

            ' Validate the data before attempting the save
            Me.Validate()

            ' Read data from the form.
            Me.GetUIData()

            ' Commit the data to the database
      
          If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
        ' The enclosing table control is found by the name "ProductsTableControl" and gets both
        ' flags only when a save actually happened.
        DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
        DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True
      End If
        ' Set even when nothing was saved, so the PreRender check below always reloads this row
        ' after SaveData.
        Me.DataChanged = True
        Me.ResetData = True
      
        End Sub

        ''' <summary>
        ''' Calls one Get* method per column, in the same column order as DataBind. Each Get* is
        ''' empty in this class, because the row shows read-only Literals. A derived class overrides
        ''' them to copy input into DataSource.
        ''' </summary>
        Public Overridable Sub GetUIData()
      
            Me.GetCategoryID()
            Me.GetDiscontinued()
            Me.GetProductName()
            Me.GetQuantityPerUnit()
            Me.GetReorderLevel()
            Me.GetSupplierID()
            Me.GetUnitPrice()
            Me.GetUnitsInStock()
            Me.GetUnitsOnOrder()
      
        End Sub

        Public Overridable Sub GetCategoryID()

        End Sub

        Public Overridable Sub GetDiscontinued()

        End Sub

        Public Overridable Sub GetProductName()

        End Sub

        Public Overridable Sub GetQuantityPerUnit()

        End Sub

        Public Overridable Sub GetReorderLevel()

        End Sub

        Public Overridable Sub GetSupplierID()

        End Sub

        Public Overridable Sub GetUnitPrice()

        End Sub

        Public Overridable Sub GetUnitsInStock()

        End Sub

        Public Overridable Sub GetUnitsOnOrder()

        End Sub

        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            ' CreateWhereClause is used in the table control to populate the where clause
            ' when the query is executed against the database.
            ' This function is implemented in the most derived class.
            Return Nothing
        End Function

        Public Overridable Sub Validate()
            ' The Validate method is called by SaveData to allow for complex validations
            ' on the data.  Errors are indicated by throwing exceptions.
      
        End Sub

        ''' <summary>
        ''' A row that was never stored has nothing to delete, so the method returns without
        ''' touching the database or the parent flags.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Get the record for deleting

            If Me.IsNewRecord() Then
                Return
            End If

            ' Turns the XML key text written by DataBind back into a key value. A blank or missing
            ' RecordUniqueId on a row marked as stored would reach this call.
            Dim key As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)

            ' Delete the record and any related data from the database.
            ProductsTable.DeleteRecord(key)

            ' Flags go to the enclosing table control, not to this row, so the table control is
            ' the one that learns its row set changed.
            DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
            DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True
            
        End Sub

        ''' <summary>
        ''' Runs after the click handlers, so flags set there are seen here. Any exception during
        ''' the reload is shown to the user as a script alert under the key "BUTTON_CLICK_MESSAGE".
        ''' The Finally ends the transaction on both paths.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

            Try
                DbUtils.StartTransaction
        Me.RegisterPostback()


                ' When a handler has set ErrorOnPage, the reload is skipped, so the row is not
                ' rebound over the error state. A plain postback with no refresh and neither flag
                ' set skips the reload too.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the controls if:
                    '   a. A postback occured on the page and this control registered for it, or
                    '   b. this is a page refresh, or
                    '   c. the data in this control changed.

                    ' Reload the data
                    Me.LoadData()

                    ' Rebind the data to the user interface
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub

    ''' <summary>
    ''' Restores the two values SaveViewState stored. A missing or blank entry leaves the field's
    ''' default, which is True for IsNewRecord. Boolean.Parse accepts the "True" or "False" text
    ''' that Boolean.ToString produced.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)

            If Not isNewRecordText Is Nothing _
                   AndAlso (Not isNewRecordText.Trim = "") Then

                Me.IsNewRecord = CType(Boolean.Parse(isNewRecordText), Boolean)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)

            If Not myCheckSum Is Nothing _
                   AndAlso (Not myCheckSum.Trim = "") Then

                Me.CheckSum = myCheckSum
            End If

    End Sub

        ''' <summary>
        ''' The entries are written before MyBase.SaveViewState, so they are part of the state that
        ''' call returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' A per-instance Hashtable that is not written to ViewState, so each request starts with
        ''' an empty table.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get

            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set

        End Property

        ''' <summary>
        ''' Defaults to True, so a row counts as new until DataBind or LoadViewState says otherwise.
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
        ''' Per-request flag, not persisted. When True, it makes PreRender reload and rebind this
        ''' row.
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
        ''' Per-request flag with the same effect in PreRender as DataChanged. SaveData sets both.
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
        ''' Kept in ViewState under a key specific to this class, so the record's XML key survives
        ''' postbacks while DataSource does not.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseProductsTableControlRow_Rec"), String)
            End Get

            Set(ByVal value As String)
                Me.ViewState("BaseProductsTableControlRow_Rec") = value
            End Set

        End Property

        ''' <summary>
        ''' A plain field that starts as Nothing on each request until LoadData or a caller assigns
        ''' a record.
        ''' </summary>
        Public Property DataSource() As ValraNix.Business.ProductsRecord
            Get
                Return Me._DataSource
            End Get

            Set(ByVal value As ValraNix.Business.ProductsRecord)
                Me._DataSource = value
            End Set

        End Property

        Private _DataSource As ValraNix.Business.ProductsRecord

        ''' <summary>
        ''' Backing field for CheckSum. LoadViewState and SaveViewState carry its value across
        ''' postbacks.
        ''' </summary>
        Private _checkSum As String

        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get

            Set(ByVal Value As String)
                Me._checkSum = Value
            End Set

        End Property

        ''' <summary>
        ''' Plain fields with no ViewState backing, so their values last only for the current
        ''' request.
        ''' </summary>
        Private _TotalPages As Integer

        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal Value As Integer)
                _TotalPages = value
            End Set
        End Property

        Private _PageIndex As Integer

        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal Value As Integer)
                _PageIndex = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property

        ''' <summary>
        ''' Each accessor searches the control tree recursively by ID on every read, and the Set*
        ''' methods read their Literal several times. CType raises an error if the control found has
        ''' another type.
        ''' </summary>
        Public ReadOnly Property CategoryID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoryID"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property Discontinued() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Discontinued"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ProductName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ProductsRecordRowSelection() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        Public ReadOnly Property ProductsRowCopyButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsRowCopyButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property ProductsRowDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property ProductsRowEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsRowEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property QuantityPerUnit() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnit"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ReorderLevel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property SupplierID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SupplierID"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitPrice"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property UnitsInStock() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStock"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property UnitsOnOrder() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrder"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' Passes this row as the evaluation context, so the page can expand URL placeholders
        ''' against this row's record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Any failure in GetRecord is swallowed here. Only a URL that contains "{" needs a record.
        ''' "../Products/EditProducts.aspx?Products={PK}" with no record throws the localized error,
        ''' while a URL without braces goes on with rec as Nothing.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

            Dim rec As ValraNix.Business.ProductsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            ' Hands off to the four-argument overload, passing the record, which may be Nothing.
            Return EvaluateExpressions(url, arg, rec, bEncrypt)

        End Function

        ''' <summary>
        ''' Prefers the record already in memory and then fetches by key. Unlike LoadData, a blank
        ''' but non-Nothing key still goes to the fetch. With neither a record nor a key, it throws
        ''' a localized error.
        ''' </summary>
        Public Overridable Function GetRecord() As ValraNix.Business.ProductsRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return ValraNix.Business.ProductsTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))

        End Function

        ''' <summary>
        ''' Hides the base Page property with a typed one. DirectCast throws InvalidCastException if
        ''' the row sits on a page that is not a BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get

        End Property

#Region " Button Event Handlers "

        ''' <summary>
        ''' Opens the add page pre-filled from this row. {PK} is expanded first by this row and then
        ''' by the page, and the transaction is committed before the redirect.
        ''' </summary>
        Public Overridable Sub ProductsRowCopyButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Dim _url As String = "../Products/AddProducts.aspx?Products={PK}"
            Dim _bCommits As Boolean = True
            Dim _TargetKey As String = Nothing
            Dim _RecCtl As String = Nothing
            Dim _NextCtl As String = Nothing
            Dim _ActCtl As String = Nothing

            Try
                DbUtils.StartTransaction
          _url = Me.ModifyRedirectUrl(_url, "", False)
          _url = Me.Page.ModifyRedirectUrl(_url, "", False)
            
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                'An error has occurred in the code, or the page is being redirected so close out of this processing and do the redirect instead of processing the record.
                Me.Page.RollBackTransaction(sender)
                ' Marks the request as failed. This stops the redirect below and makes PreRender
                ' skip its reload.
                _bCommits = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            ' Redirect is called after the Finally, outside the Try. Its ThreadAbortException is
            ' therefore not caught by the Catch above and reported as a button error.
            if _bCommits
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(_url)
            ElseIf _TargetKey IsNot Nothing AndAlso Not _bCommits  'implied redirect is true unless the page is in a popup
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        
        End Sub

        ''' <summary>
        ''' Deletes this row's record inside a transaction. The delete is skipped when the request
        ''' is a page refresh, so resubmitting the page does not repeat it.
        ''' </summary>
        Public Overridable Sub ProductsRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction
          If Not Me.Page.IsPageRefresh Then
            Me.Delete()
          End If
            
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                'An error has occurred in the code, or the page is being redirected so close out of this processing and do the redirect instead of processing the record.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        
        End Sub

        ''' <summary>
        ''' Same flow as the copy handler, but {PK} is expanded into the edit page URL, so the user
        ''' opens this record for editing.
        ''' </summary>
        Public Overridable Sub ProductsRowEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Dim _url As String = "../Products/EditProducts.aspx?Products={PK}"
            Dim _bCommits As Boolean = True
            Dim _TargetKey As String = Nothing
            Dim _RecCtl As String = Nothing
            Dim _NextCtl As String = Nothing
            Dim _ActCtl As String = Nothing

            Try
                DbUtils.StartTransaction
          _url = Me.ModifyRedirectUrl(_url, "", False)
          _url = Me.Page.ModifyRedirectUrl(_url, "", False)
            
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                'An error has occurred in the code, or the page is being redirected so close out of this processing and do the redirect instead of processing the record.
                Me.Page.RollBackTransaction(sender)
                _bCommits = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            if _bCommits
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(_url)
            ElseIf _TargetKey IsNot Nothing AndAlso Not _bCommits  'implied redirect is true unless the page is in a popup
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        
        End Sub

#End Region
    End Class

#End Region

End Namespace
