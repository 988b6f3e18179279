' Shows one Products record as a row of read-only literals inside a ProductsTableControl, and can
' reload, save or delete that record. Only the record's key (RecordUniqueId), IsNewRecord and
' CheckSum survive postbacks, in ViewState. The record itself is fetched again by LoadData on each
' request that needs it, and DataBind copies it into the literals through one Set method per
' column. At PreRender the row reloads and rebinds inside a database transaction when the page is
' refreshed or the DataChanged or ResetData flags are set. SaveData and Delete raise those flags
' on both the row and its parent table, so both reload before rendering.
#Region "Imports statements"

Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

#End Region

  
Namespace Controls.EmailProductsTable


''' <summary>
''' Row handler for one Products record; the literal controls it fills are looked up by ID at run
''' time, so the markup must contain controls with the matching IDs.
''' </summary>
Public Class BaseProductsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Holds a Hashtable exposed through PreviousUIData; nothing in this class reads or fills
        ''' it.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()
        ''' <summary>
        ''' Starts True so a row that has never been bound counts as new, which makes Delete a no-op
        ''' until DataBind sees a created record.
        ''' </summary>
        Private _IsNewRecord As Boolean = True
        Private _DataChanged As Boolean = False
        Private _ResetData As Boolean = False
        ''' <summary>
        ''' Kept only in memory, not in ViewState, so it is Nothing at the start of every request
        ''' until LoadData or a caller assigns it.
        ''' </summary>
        Private _DataSource As ValraNix.Business.ProductsRecord
        Private _checkSum As String
        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _DisplayLastPage As Boolean

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Runs on every load, before any data is bound.
            Page.LoadFocusScripts(Me)
        End Sub

        Public Overridable Sub LoadData()
       
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' Looks up the existing record by the XML key string that DataBind stored in
                ' RecordUniqueId.
                Me.DataSource = ValraNix.Business.BaseProductsTable.GetRecord(Me.RecordUniqueId, True)

            Else
                'No RecordUniqueId passed in so create a new record.
                Me.DataSource = New ValraNix.Business.ProductsRecord()
            End If
        End Sub

        ''' <summary>
        ''' Fills the literals from DataSource and then brings IsNewRecord and RecordUniqueId in
        ''' line with the record, so later postbacks, Delete and GetRecord can find it again.
        ''' </summary>
        Public Overrides Sub DataBind()
            
            ' The DataBind method binds the user interface controls to
            ' the values from a database record.

            ' Call the Set methods for each controls on the panel
            MyBase.DataBind()

            ' With no record there is nothing to show, and IsNewRecord and RecordUniqueId keep
            ' their previous values.
            If Me.DataSource Is Nothing Then Return

            SetCategoryID() 
            SetDiscontinued() 
            SetProductName() 
            SetQuantityPerUnit() 
            SetReorderLevel() 
            SetSupplierID() 
            SetUnitPrice() 
            SetUnitsInStock() 
            SetUnitsOnOrder() 

            ' Reset to True first so that an unsaved record bound after a saved one is marked new
            ' again.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                
                ' Replaces the stored key with the bound record's own key, so it also covers a
                ' record that LoadData created without a key.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
            
        End Sub


        Public Overridable Sub SetCategoryID()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CategoryIDSpecified Then
                ' Formats the stored value and then HTML-encodes it before it goes into the
                ' literal.
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.CategoryID)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CategoryID.Text = formattedValue
            Else
                ' When the column has no value, the column default is formatted and written
                ' without HTML encoding.
                Me.CategoryID.Text = ValraNix.Business.ProductsTable.CategoryID.Format(ValraNix.Business.ProductsTable.CategoryID.DefaultValue)
            End If

            ' This check runs after encoding, so "&nbsp;" reaches the page as an entity and an
            ' empty or whitespace-only cell is never written blank.
            If Me.CategoryID.Text Is Nothing OrElse Me.CategoryID.Text.Trim = "" Then
                 Me.CategoryID.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetDiscontinued()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DiscontinuedSpecified Then
                ' The "Yes,No" format string is passed in both branches, so a stored value and the
                ' default render in the same style.
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.Discontinued, "Yes,No")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Discontinued.Text = formattedValue
            Else
                Me.Discontinued.Text = ValraNix.Business.ProductsTable.Discontinued.Format(ValraNix.Business.ProductsTable.Discontinued.DefaultValue, "Yes,No")
            End If

            If Me.Discontinued.Text Is Nothing OrElse Me.Discontinued.Text.Trim = "" Then
                 Me.Discontinued.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetProductName()
            
            ' This branch is chosen by IsCreated rather than by ProductNameSpecified, so any saved
            ' record takes the formula path, even one with no name.
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                Dim outOfStock As Boolean = False
                ' If the evaluator's result text does not parse as a Boolean, TryParse leaves
                ' outOfStock False and the name is drawn normally; for UnitsInStock = 0 the
                ' formula is true and the name is shown in red.
                Boolean.TryParse(EvaluateFormula("UnitsInStock <= 0", Me.DataSource, Nothing), outOfStock)
                ' The name is encoded before it is wrapped, so only the font tag added below
                ' reaches the page as markup.
                Dim encodedName As String = HttpUtility.HtmlEncode(Me.DataSource.Format(ValraNix.Business.ProductsTable.ProductName))
                Dim customText As String
                If outOfStock Then
                    customText = "<font color='red'>" & encodedName & "</font>"
                Else
                    ' In-stock names get a trailing space; e.g. "Chai" becomes "Chai " while an
                    ' out-of-stock "Chai" becomes <font color='red'>Chai</font>.
                    customText = encodedName & " "
                End If
                Me.ProductName.Text = customText
            Else
                Me.ProductName.Text = ValraNix.Business.ProductsTable.ProductName.Format(ValraNix.Business.ProductsTable.ProductName.DefaultValue)
            End If

            If Me.ProductName.Text Is Nothing OrElse Me.ProductName.Text.Trim = "" Then
                 Me.ProductName.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetQuantityPerUnit()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.QuantityPerUnitSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.QuantityPerUnit)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.QuantityPerUnit.Text = formattedValue
            Else
                Me.QuantityPerUnit.Text = ValraNix.Business.ProductsTable.QuantityPerUnit.Format(ValraNix.Business.ProductsTable.QuantityPerUnit.DefaultValue)
            End If

            If Me.QuantityPerUnit.Text Is Nothing OrElse Me.QuantityPerUnit.Text.Trim = "" Then
                 Me.QuantityPerUnit.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetReorderLevel()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ReorderLevelSpecified Then
                ' "G" is passed in both branches so the stored value and the default use the same
                ' number format.
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.ReorderLevel, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ReorderLevel.Text = formattedValue
            Else
                Me.ReorderLevel.Text = ValraNix.Business.ProductsTable.ReorderLevel.Format(ValraNix.Business.ProductsTable.ReorderLevel.DefaultValue, "G")
            End If

            If Me.ReorderLevel.Text Is Nothing OrElse Me.ReorderLevel.Text.Trim = "" Then
                 Me.ReorderLevel.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetSupplierID()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.SupplierIDSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.SupplierID)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.SupplierID.Text = formattedValue
            Else
                Me.SupplierID.Text = ValraNix.Business.ProductsTable.SupplierID.Format(ValraNix.Business.ProductsTable.SupplierID.DefaultValue)
            End If

            If Me.SupplierID.Text Is Nothing OrElse Me.SupplierID.Text.Trim = "" Then
                 Me.SupplierID.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUnitPrice()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
                ' Read as a .NET custom numeric format, the part after the semicolon applies to
                ' negatives: 1234.5 gives $1,234.50 and -3 gives ($3.00).
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.UnitPrice.Text = formattedValue
            Else
                Me.UnitPrice.Text = ValraNix.Business.ProductsTable.UnitPrice.Format(ValraNix.Business.ProductsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If

            If Me.UnitPrice.Text Is Nothing OrElse Me.UnitPrice.Text.Trim = "" Then
                 Me.UnitPrice.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUnitsInStock()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                ' For a saved record the formula chooses the markup: UnitsInStock = 0 yields the
                ' number inside a red font tag, UnitsInStock = 12 yields "12 " with a trailing
                ' space. The result goes into the literal unencoded, and "G" formats it through
                ' EvaluateFormula.
                Dim customText As String = EvaluateFormula("IF (UnitsInStock <= 0, ""<font color='red'>""+ UnitsInStock +""</font>"" , UnitsInStock + "" "")", Me.DataSource, "G")
                Me.UnitsInStock.Text = customText
            Else
                Me.UnitsInStock.Text = ValraNix.Business.ProductsTable.UnitsInStock.Format(ValraNix.Business.ProductsTable.UnitsInStock.DefaultValue, "G")
            End If

            If Me.UnitsInStock.Text Is Nothing OrElse Me.UnitsInStock.Text.Trim = "" Then
                 Me.UnitsInStock.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUnitsOnOrder()
            
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UnitsOnOrderSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.UnitsOnOrder, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.UnitsOnOrder.Text = formattedValue
            Else
                Me.UnitsOnOrder.Text = ValraNix.Business.ProductsTable.UnitsOnOrder.Format(ValraNix.Business.ProductsTable.UnitsOnOrder.DefaultValue, "G")
            End If

            If Me.UnitsOnOrder.Text Is Nothing OrElse Me.UnitsOnOrder.Text.Trim = "" Then
                 Me.UnitsOnOrder.Text = "&nbsp;"
            End If
        End Sub


        
        ''' <summary>
        ''' Evaluates a formula against a record and returns its text, "" when the result is
        ''' Nothing, or the result formatted by BaseFormulaUtils when a format string is given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing , Optional ByVal format As String = Nothing) As String
            Dim evaluator As New FormulaEvaluator()
            If dataSourceForEvaluate Is Nothing Then
                ' Passing Nothing as the record falls back to this row's DataSource, which is how
                ' SetProductName calls it.
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            ' Gives the evaluator access to this row as the calling control.
            evaluator.CallingControl = Me
            Dim value As Object = evaluator.Evaluate(formula)
            If value Is Nothing Then
                Return ""
            End If
            If Not format Is Nothing Then
                Return ValraNix.Data.BaseFormulaUtils.Format(value, format)
            End If
            Return value.ToString
        End Function

        ''' <summary>
        ''' Called at PreRender inside the transaction; it does nothing in this class.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub
        
        ''' <summary>
        ''' Writes the row back to the database; the order is reload, validate, copy from the UI,
        ''' then save only when some value changed.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the user interface into the datasource
            'and then commit changes to the database.

            'Read database record from the database.
            LoadData()

            ' Validate the data
            Me.Validate()

            ' Runs after LoadData, so anything a Get method writes lands on the freshly loaded
            ' record that IsAnyValueChanged then checks.
            GetUIData()
                 
            If Me.DataSource.IsAnyValueChanged Then  
        
                Me.DataSource.Save()          
                ' Requires the row to sit inside a parent found under the name
                ' "ProductsTableControl" whose type is ProductsTableControl; DirectCast fails
                ' otherwise.
                DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
                DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True                 
            End If

            ' These flags are set even when nothing was saved, so the row still reloads and
            ' rebinds at PreRender.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' Calls one Get method per column in the same order as DataBind's Set methods; each Get
        ''' method does nothing in this class.
        ''' </summary>
        Public Overridable Sub GetUIData()
            GetCategoryID() 
            GetDiscontinued() 
            GetProductName() 
            GetQuantityPerUnit() 
            GetReorderLevel() 
            GetSupplierID() 
            GetUnitPrice() 
            GetUnitsInStock() 
            GetUnitsOnOrder() 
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


      
        Public Overridable Function CreateWhereClause() As WhereClause
        
        Return Nothing
      End Function
      
        ''' <summary>
        ''' SaveData calls this after reloading the record and before GetUIData; it does nothing in
        ''' this class.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' A row whose record was never created is skipped, since there is no database row to
        ''' remove.
        ''' </summary>
        Public Overridable Sub Delete()
            'Deletes the record managed by this row handler
            If Me.IsNewRecord Then
                Return
            End If
            ' Rebuilds the primary key from the XML string that DataBind stored from the record's
            ' ID.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
            ValraNix.Business.BaseProductsTable.DeleteRecord(pkValue)
            ' Marks the parent table so it reloads at PreRender and the deleted row drops out of
            ' the list.
            DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
            DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True

        End Sub

        ' Handler for the PreRender event.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' StartTransaction comes before the refresh and EndTransaction sits in Finally, so the
            ' transaction is closed on success and on error.
            Try
                DbUtils.StartTransaction

                Me.RegisterPostback()

                ' An error already on the page blocks the reload, so the row is not rebound over
                ' the state that caused it.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Refresh data if required.
                    ' The Row should be reloaded from the database if:
                    '		IsPageRefresh is true - the data in the database may have changed.
                    '		DataChanged is true - the prerender event of a dependent control may have changed this data.
                    '		ResetData is true - the parent table indicates that the data needs to be reloaded
                    '           from the database

                    LoadData()
                    DataBind()
                End If
            Catch ex As Exception
                ' Any failure during refresh is shown to the user as a script alert carrying the
                ' exception message instead of breaking the page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
        
        ''' <summary>
        ''' Restores the values that SaveViewState wrote as strings; a missing or blank entry leaves
        ''' the current value, so IsNewRecord stays True.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordText As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
                ' Boolean.Parse accepts "True" or "False", the text produced by ToString in
                ' SaveViewState.
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
            Dim checkSumText As String = CType(Me.ViewState("CheckSum"), String)
            If Not checkSumText Is Nothing AndAlso checkSumText.Trim <> "" Then
                Me.CheckSum = checkSumText
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Written before MyBase.SaveViewState runs, so these entries are included in the saved
            ' state.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            Me.ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState
        End Function

      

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
        ''' Stored in ViewState under its own key, so the record key survives postbacks while
        ''' DataSource does not.
        ''' </summary>
        Public Property RecordUniqueId() As String 
            Get
                Return CType(Me.ViewState("BaseProductsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseProductsTableControlRow_Rec") = value
            End Set
        End Property

        Public Property DataSource() As ValraNix.Business.ProductsRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As ValraNix.Business.ProductsRecord)
                Me._DataSource = value
            End Set
        End Property

        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property

        
        
        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are held only in fields, so they reset on
        ''' every request.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
		
        ' Controls

        
        Public ReadOnly Property CategoryID() As System.Web.UI.WebControls.Literal 
            Get
                ' Each access searches the control tree again by ID, so a Set method that reads
                ' Text several times repeats the search.
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CategoryID"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property Discontinued() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Discontinued"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property ProductName() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ProductName"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property QuantityPerUnit() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "QuantityPerUnit"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property ReorderLevel() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ReorderLevel"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property SupplierID() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SupplierID"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UnitPrice"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property UnitsInStock() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UnitsInStock"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public ReadOnly Property UnitsOnOrder() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UnitsOnOrder"), System.Web.UI.WebControls.Literal)  
            End Get
        End Property
             
        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            
            ' Hands the URL to the page and passes this row along as the source for expression
            ' values.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
		
        ''' <summary>
        ''' Fills expressions in a URL from this row's record; a URL with no "{" still works when no
        ''' record can be found.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            	
            Dim rec As ValraNix.Business.ProductsRecord = Nothing
            Try
                ' Any failure to get the record is swallowed here, and rec stays Nothing.
                rec = GetRecord()
            Catch
            End Try
            ' A URL containing "{" needs record values, so a missing record raises the resource
            ' error; "Edit.aspx" alone goes through with rec Nothing.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                 Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
		
        
        
        ''' <summary>
        ''' Prefers the record already held in memory and goes to the database only when DataSource
        ''' is Nothing.
        ''' </summary>
        Public Overridable Function GetRecord() As ValraNix.Business.ProductsRecord
            
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
                  
            ' Unlike LoadData, this only tests for Nothing, so an empty key string is still passed
            ' to the lookup.
            If Not Me.RecordUniqueId Is Nothing Then
                Return ValraNix.Business.BaseProductsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            ' Reached only when there is neither a loaded record nor a stored key.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
        End Function
             
        
        ''' <summary>
        ''' Shadows Control.Page with the application page type; CType fails if the host page is not
        ''' a BaseApplicationPage.
        ''' </summary>
        Public Overloads ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
             

    End Class

    
End Namespace
