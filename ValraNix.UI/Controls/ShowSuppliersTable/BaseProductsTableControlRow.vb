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

Namespace Controls.ShowSuppliersTable

#Region "Section 1: Do not modify this section."
    
''' <summary>
''' Display row of a products table: each bound column is rendered into a Literal, and the row's key
''' is kept in ViewState as XML so the record can be reloaded, saved or deleted on later postbacks.
''' Work is driven from PreRender, which reloads and rebinds inside a database transaction when the
''' page is refreshed or data has changed.
''' </summary>
Public Class BaseProductsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      
        End Sub

        ''' <summary>
        ''' Asks the page to emit any focus script for this row once it has loaded.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            Me.Page.LoadFocusScripts(Me)

        End Sub

        ''' <summary>
        ''' Chooses between a stored record and a blank one. A key of Nothing, "" or "   " (which
        ''' trims to "") all give a new ProductsRecord.
        ''' </summary>
        Public Overridable Sub LoadData()
            If (Not Me.RecordUniqueId Is Nothing) AndAlso (Not Me.RecordUniqueId.Trim = "") Then
          ' The key is the XML string written by DataBind, so the record read here is the one last
          ' shown.
          Me.DataSource = ProductsTable.GetRecord(Me.RecordUniqueId, True)
          Exit Sub
            End If

            ' A blank record makes DataBind show column defaults, and IsNewRecord stays True
            ' because the record was never created.
            Me.DataSource = New ProductsRecord()

        End Sub

        ''' <summary>
        ''' Fills every Literal from DataSource, then works out whether the row is new and refreshes
        ''' its key.
        ''' </summary>
        Public Overrides Sub DataBind()

            ' The base binding runs first, so the Literals hold base-bound text before the setters
            ' below overwrite it.
            MyBase.DataBind()

            ' With no record there is nothing to format, and IsNewRecord and RecordUniqueId are
            ' left as they were.
            If Me.DataSource Is Nothing Then
                Exit Sub
            End If

            Me.SetCategoryID()
        
            Me.SetDiscontinued()
        
            Me.SetProductName()
        
            Me.SetQuantityPerUnit()
        
            Me.SetReorderLevel()
        
            Me.SetUnitPrice()
        
            Me.SetUnitsInStock()
        
            Me.SetUnitsOnOrder()
            
            ' Starts from True and clears it only for a record that already exists, so a blank
            ' record from LoadData counts as new.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' Rewrites the key from the record itself, so the next LoadData or Delete uses the
                ' same primary key.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If

        Dim hasCheckSum As Boolean = False
      
        End Sub

        ''' <summary>
        ''' Shows the record's value when it is specified and the column default otherwise. Each
        ''' setter below follows this same pattern.
        ''' </summary>
        Public Overridable Sub SetCategoryID()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CategoryIDSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(ProductsTable.CategoryID)
                        ' The Literal writes its text as raw markup, so record values are
                        ' HTML-encoded first.
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.CategoryID.Text = formattedValue
            Else
                Me.CategoryID.Text = ProductsTable.CategoryID.Format(ProductsTable.CategoryID.DefaultValue)
            End If
            
          ' A blank result becomes a non-breaking space, so the cell never renders empty.
          If Me.CategoryID.Text Is Nothing OrElse Me.CategoryID.Text.Trim() = "" Then
            Me.CategoryID.Text = "&nbsp;"
          End If

        End Sub

        ''' <summary>
        ''' The "Yes,No" argument is passed as the format for both the record value and the default,
        ''' so either path uses the same words.
        ''' </summary>
        Public Overridable Sub SetDiscontinued()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DiscontinuedSpecified Then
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

        ''' <summary>
        ''' Same pattern as SetCategoryID, with no format string.
        ''' </summary>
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

        ''' <summary>
        ''' Same pattern, with no format string.
        ''' </summary>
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

        ''' <summary>
        ''' "G" is passed as the numeric format for both branches.
        ''' </summary>
        Public Overridable Sub SetReorderLevel()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ReorderLevelSpecified Then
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

        ''' <summary>
        ''' The pattern has two sections split by ";". If read as a .NET custom numeric format,
        ''' 1234.5 shows as "$1,234.50" and -12.5 as "($12.50)".
        ''' </summary>
        Public Overridable Sub SetUnitPrice()
      
          If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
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

        ''' <summary>
        ''' Same pattern, using the "G" format.
        ''' </summary>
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

        ''' <summary>
        ''' Same pattern, using the "G" format.
        ''' </summary>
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
        ''' Evaluates a formula against a record and returns text. The record defaults to this row's
        ''' DataSource.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As New ValraNix.UI.FormulaEvaluator()

            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            ' Gives the evaluator this row as context for the formula.
            evaluator.CallingControl = Me    

            Dim value As Object = evaluator.Evaluate(formula)
            ' A formula that yields Nothing returns "", not Nothing, and the format is not
            ' applied.
            If value Is Nothing Then
                Return ""
            End If

            ' When no format is given, the value's own ToString is returned.
            If (Not format Is Nothing) Then
                Return ValraNix.Data.BaseFormulaUtils.Format(value, format)
            End If

            Return value.ToString()

        End Function

        ''' <summary>
        ''' Overridable hook called from PreRender before data is reloaded. As shown, its body does
        ''' nothing.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub

        ''' <summary>
        ''' Reloads the record, runs Validate, copies UI values into it, and saves only when a value
        ''' has changed.
        ''' </summary>
        Public Overridable Sub SaveData()
          ' Reloading first means changes are applied to the current stored copy, or to a blank
          ' record when there is no key.
          Me.LoadData()

            Me.Validate()

            Me.GetUIData()

          If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
        ' Flags the enclosing ProductsTableControl so it reloads and rebinds after a save. The
        ' cast throws if the found parent is of another type.
        DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
        DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True
      End If
        ' The row's own flags are set even when nothing was saved, so its PreRender will still
        ' reload and rebind.
        Me.DataChanged = True
        Me.ResetData = True
      
        End Sub

        ''' <summary>
        ''' Calls each per-column reader in a fixed order. As shown, each reader is an empty
        ''' overridable hook.
        ''' </summary>
        Public Overridable Sub GetUIData()
      
            Me.GetCategoryID()
            Me.GetDiscontinued()
            Me.GetProductName()
            Me.GetQuantityPerUnit()
            Me.GetReorderLevel()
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

        Public Overridable Sub GetUnitPrice()

        End Sub

        Public Overridable Sub GetUnitsInStock()

        End Sub

        Public Overridable Sub GetUnitsOnOrder()

        End Sub

        ''' <summary>
        ''' Returns Nothing, so this row supplies no filter of its own.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Return Nothing
        End Function

        ''' <summary>
        ''' Overridable hook run by SaveData before UI values are read. As shown, its body does
        ''' nothing.
        ''' </summary>
        Public Overridable Sub Validate()
      
        End Sub

        ''' <summary>
        ''' Deletes the stored record for this row and tells the parent table to refresh.
        ''' </summary>
        Public Overridable Sub Delete()

            ' A new row has no stored record, so there is nothing to delete and the parent is not
            ' flagged.
            If Me.IsNewRecord() Then
                Return
            End If

            ' Rebuilds the key from the XML that DataBind stored in RecordUniqueId.
            Dim key As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)

            ProductsTable.DeleteRecord(key)

            ' Sets both flags on the parent, so it reloads its rows on its next refresh.
            DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
            DirectCast(MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True
            
        End Sub

        ''' <summary>
        ''' Reloads and rebinds late in the page cycle, after event handlers have had a chance to
        ''' set DataChanged or ResetData.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

            Try
                ' Reading and binding run inside one transaction, and the Finally block ends it
                ' even when an error occurs.
                DbUtils.StartTransaction
        Me.RegisterPostback()

                ' Rebinding is skipped while the page reports an error, so the posted state stays
                ' on screen.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then

                    Me.LoadData()

                    Me.DataBind()
                End If

            Catch ex As Exception
                ' The exception is not rethrown; its message is shown to the user as a script
                ' alert.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub

    ''' <summary>
    ''' Restores the new-record flag and checksum saved by SaveViewState.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)

            ' Only a non-blank value is parsed. Boolean.Parse reads back the "True" or "False"
            ' written by SaveViewState, and any other text throws.
            If Not isNewRecordText Is Nothing _
                   AndAlso (Not isNewRecordText.Trim = "") Then

                Me.IsNewRecord = CType(Boolean.Parse(isNewRecordText), Boolean)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)

            ' A blank or missing checksum leaves CheckSum unchanged.
            If Not myCheckSum Is Nothing _
                   AndAlso (Not myCheckSum.Trim = "") Then

                Me.CheckSum = myCheckSum
            End If

    End Sub

        ''' <summary>
        ''' These values are written before the base call, so they are part of the state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' Starts empty on every request, because it is not stored in ViewState.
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
        ''' Defaults to True and is cleared by DataBind for created records. It is kept across
        ''' postbacks through ViewState.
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
        ''' Set by SaveData and read in PreRender to force a reload. It is not stored in ViewState,
        ''' so it resets on each request.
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
        ''' Works together with DataChanged. Either flag triggers a reload and rebind in PreRender.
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
        ''' The key is stored in ViewState under a fixed name, so it survives postbacks. LoadData,
        ''' GetRecord and Delete all depend on it.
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
        ''' The record currently bound to the row. It is held only in memory and is rebuilt by
        ''' LoadData on each request that needs it.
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

        Private _checkSum As String

        ''' <summary>
        ''' Kept across postbacks through SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get

            Set(ByVal Value As String)
                Me._checkSum = Value
            End Set

        End Property

        ''' <summary>
        ''' Plain in-memory values that this class itself does not read.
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
        ''' Each access searches the control tree again by ID. CType returns Nothing if no control
        ''' is found.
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
        ''' Hands URL expression evaluation to the page, with this row as context.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Resolves the row's record, then evaluates the URL against it.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

            Dim rec As ValraNix.Business.ProductsRecord = Nothing
            ' Errors from GetRecord are discarded here. A missing record only matters when the URL
            ' contains "{".
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            ' A URL without "{" is evaluated even when no record could be found.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            ' Calls the four-argument overload with the resolved record, which may be Nothing.
            Return EvaluateExpressions(url, arg, rec, bEncrypt)

        End Function

        ''' <summary>
        ''' Returns the first available record: the bound DataSource, then a fresh read by key, or
        ''' else an error.
        ''' </summary>
        Public Overridable Function GetRecord() As ValraNix.Business.ProductsRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            ' Unlike LoadData, this check does not trim, so a blank key is still passed to
            ' GetRecord.
            If Not Me.RecordUniqueId Is Nothing Then
                Return ValraNix.Business.ProductsTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))

        End Function

        ''' <summary>
        ''' Hides the base Page property with the application page type. DirectCast throws if the
        ''' host page is of another type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get

        End Property

    End Class

#End Region

End Namespace
