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
Imports ValraNix.Data

#End Region

  
Namespace Controls.ShowCategoriesTableInTable

#Region "Section 1: Do not modify this section."
    
''' <summary>
''' One product row inside a category row. It shows the product's fields, and it saves or deletes
''' the record keyed by RecordUniqueId.
''' </summary>
Public Class BaseProductsTableControlRow
        Inherits BaseApplicationRecordControl

#End Region


#Region "Section 3: Do not modify this section."


        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
                  Handles MyBase.Init
            ' NOTE: If this control contains block collapse controls, and this control 
            '      can be cloned, then place the code in the Page_Init method instead of here.

        End Sub

#End Region



#Region "Page_Load Function"


        Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load

            ' The loading of data is done in Page_PreRender, 
            ' except on a postback from sort, next page or previous page links.
            Page.LoadFocusScripts(Me)

        End Sub

#End Region

#Region "LoadData Method"


        Public Overridable Sub LoadData()
            ' Read data from database. Returns an object of data type 
            If Not (RecordUniqueId Is Nothing) AndAlso RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseProductsTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Me.DataSource = New ProductsRecord()
        End Sub

#End Region

#Region "DataBind Method"


        Public Overrides Sub DataBind()
            ' This sub does all of the work to set the data values after all of the data is loaded.  
            ' This sub should not call CurrentPage.GetResourceValue because the culture has not yet been set.  
            ' Any literal string values should be set in SetStaticValues instead.
            ' Let the base class handle any tasks
            MyBase.DataBind()

            ' The Data Source should have been set before getting to this point.
            If Me.DataSource Is Nothing Then
                ' Without a DataSource, the fields, IsNewRecord and RecordUniqueId keep their
                ' earlier values.
                Return
            End If

            ' Perform field-by-field formatting and setup. 
            Me.SetDiscontinued()
            Me.SetProductName()
            Me.SetQuantityPerUnit()
            Me.SetReorderLevel()
            Me.SetSupplierID()
            Me.SetUnitPrice()
            Me.SetUnitsInStock()
            Me.SetUnitsOnOrder()
            ' A row counts as new unless the record reports IsCreated. Delete relies on this flag,
            ' either set here or restored from ViewState.
            Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' The key is kept in XML form. Delete turns it back into a key with
                ' KeyValue.XmlToKey, and LoadData passes it to GetRecord.
                RecordUniqueId = Me.DataSource.GetID.ToXmlString()

            End If

        End Sub

#End Region


#Region "Set Methods for Display Fields"

        Public Overridable Sub SetDiscontinued()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.DiscontinuedSpecified Then
                formattedValue = Me.DataSource.Format(BaseProductsTable.Discontinued, "Yes,No")
                ' Only the record's value is HtmlEncoded.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.Discontinued.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.Discontinued.Text = BaseProductsTable.Discontinued.Format(BaseProductsTable.Discontinued.DefaultValue, "Yes,No")
            End If

            ' Blank text becomes "&nbsp;" so the cell still renders content. This must stay after
            ' the encoding step, or the entity would show as plain text. The same pattern repeats
            ' in each Set method below.
            If ((Me.Discontinued.Text Is Nothing) OrElse (Me.Discontinued.Text.Trim = "")) Then
                Me.Discontinued.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetProductName()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ProductNameSpecified Then
                formattedValue = Me.DataSource.Format(BaseProductsTable.ProductName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.ProductName.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.ProductName.Text = BaseProductsTable.ProductName.Format(BaseProductsTable.ProductName.DefaultValue)
            End If

            If ((Me.ProductName.Text Is Nothing) OrElse (Me.ProductName.Text.Trim = "")) Then
                Me.ProductName.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetQuantityPerUnit()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.QuantityPerUnitSpecified Then
                formattedValue = Me.DataSource.Format(BaseProductsTable.QuantityPerUnit)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.QuantityPerUnit.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.QuantityPerUnit.Text = BaseProductsTable.QuantityPerUnit.Format(BaseProductsTable.QuantityPerUnit.DefaultValue)
            End If

            If ((Me.QuantityPerUnit.Text Is Nothing) OrElse (Me.QuantityPerUnit.Text.Trim = "")) Then
                Me.QuantityPerUnit.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetReorderLevel()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ReorderLevelSpecified Then
                formattedValue = Me.DataSource.Format(BaseProductsTable.ReorderLevel, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.ReorderLevel.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.ReorderLevel.Text = BaseProductsTable.ReorderLevel.Format(BaseProductsTable.ReorderLevel.DefaultValue, "G")
            End If

            If ((Me.ReorderLevel.Text Is Nothing) OrElse (Me.ReorderLevel.Text.Trim = "")) Then
                Me.ReorderLevel.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetSupplierID()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.SupplierIDSpecified Then
                formattedValue = Me.DataSource.Format(BaseProductsTable.SupplierID)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.SupplierID.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.SupplierID.Text = BaseProductsTable.SupplierID.Format(BaseProductsTable.SupplierID.DefaultValue)
            End If

            If ((Me.SupplierID.Text Is Nothing) OrElse (Me.SupplierID.Text.Trim = "")) Then
                Me.SupplierID.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUnitPrice()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UnitPriceSpecified Then
                ' In .NET custom numeric format the part after ';' is the pattern for negatives.
                ' So 1234.5 reads "$1,234.50" and -12 reads "($12.00)".
                formattedValue = Me.DataSource.Format(BaseProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.UnitPrice.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.UnitPrice.Text = BaseProductsTable.UnitPrice.Format(BaseProductsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If

            If ((Me.UnitPrice.Text Is Nothing) OrElse (Me.UnitPrice.Text.Trim = "")) Then
                Me.UnitPrice.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUnitsInStock()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UnitsInStockSpecified Then
                formattedValue = Me.DataSource.Format(BaseProductsTable.UnitsInStock, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.UnitsInStock.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.UnitsInStock.Text = BaseProductsTable.UnitsInStock.Format(BaseProductsTable.UnitsInStock.DefaultValue, "G")
            End If

            If ((Me.UnitsInStock.Text Is Nothing) OrElse (Me.UnitsInStock.Text.Trim = "")) Then
                Me.UnitsInStock.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUnitsOnOrder()
            Dim formattedValue As String
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UnitsOnOrderSpecified Then
                formattedValue = Me.DataSource.Format(BaseProductsTable.UnitsOnOrder, "G")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                Me.UnitsOnOrder.Text = formattedValue
            Else
                ' The Format method will return the formatted Default Value
                Me.UnitsOnOrder.Text = BaseProductsTable.UnitsOnOrder.Format(BaseProductsTable.UnitsOnOrder.DefaultValue, "G")
            End If

            If ((Me.UnitsOnOrder.Text Is Nothing) OrElse (Me.UnitsOnOrder.Text.Trim = "")) Then
                Me.UnitsOnOrder.Text = "&nbsp;"
            End If
        End Sub

#End Region

#Region "Evaluate Expressions"


        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                        Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, _
                        Optional ByVal format As String = Nothing) As String

            Dim calculation As New FormulaEvaluator
            ' Formulas evaluate against this row's record unless another record is passed in.
            If dataSourceForEvaluate Is Nothing Then
                calculation.DataSource = Me.DataSource
            Else
                calculation.DataSource = dataSourceForEvaluate
            End If
            calculation.CallingControl = Me
            Dim result As Object = calculation.Evaluate(formula)
            ' A formula that yields Nothing renders as an empty string. The format is applied only
            ' when one is given.
            If result Is Nothing Then
                Return ""
            End If
            If Not format Is Nothing Then
                Return BaseFormulaUtils.Format(result, format)
            Else
                Return result.ToString
            End If
        End Function

#End Region

#Region "Control Methods"


        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' Reads the input values and saves the record into the database
        ''' </summary>
        ''' <remarks>
        ''' Handles UI data read for the record displayed by this control and saves it to the database. 
        ''' 
        ''' The function should be called from a postback event handler that intends to save data.
        ''' errors while saving data: <see cref="CommonUtils.RegisterJScriptAlert" />
        ''' </remarks>
        Public Overridable Sub SaveData()
            ' Load the data from the database into the DataSource object (an instance of the Record object).
            ' This is to avoid concurrency problems.
            Me.LoadData()

            ' The control row should be in a parent table / child table relationship with another
            ' control row. The parent record Id should have been set when this control row was initialized.
            ' Set the value of the parent record in the record object. Get the Id of the parent control row object using
            ' the recordUniqueId of this control row object.
            Dim parent As ShowCategoriesTableInTable.CategoriesTableControlRow = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CategoriesTableControlRow"), ShowCategoriesTableInTable.CategoriesTableControlRow)
            ' The parent row is found by its type name and loaded on demand. If there is no
            ' parent, or it has no record even after loading, an error is thrown before any field
            ' is read or saved.
            If Not IsNothing(parent) AndAlso IsNothing(parent.DataSource) Then
                parent.LoadData()
            End If
            If IsNothing(parent) OrElse IsNothing(parent.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If
            ' The product takes its CategoryID from the enclosing category row, so it is always
            ' stored under the category it is listed with, whatever the record held before.
            Me.DataSource.CategoryID = parent.DataSource.CategoryID

            ' The DataSource should contain a valid Record object.  This will be true
            ' if loadData has run before getting to this point.
            ' Validate the data before saving.
            Me.Validate()

            ' Read data from UI
            Me.GetUIData()

            ' Save the record into the database
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                ' The row must sit inside a ProductsTableControl. Otherwise the cast yields
                ' Nothing and setting the flag throws NullReferenceException.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ShowCategoriesTableInTable.ProductsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ShowCategoriesTableInTable.ProductsTableControl).ResetData = True
            End If
            ' These flags are set even when nothing was saved, so PreRender reloads and rebinds
            ' this row after every save attempt.
            Me.DataChanged = True
            Me.ResetData = True

        End Sub

        ''' <summary>
        ''' Reads the data from the UI.
        ''' </summary>
        Public Overridable Sub GetUIData()

            Me.GetDiscontinued()
            Me.GetProductName()
            Me.GetQuantityPerUnit()
            Me.GetReorderLevel()
            Me.GetSupplierID()
            Me.GetUnitPrice()
            Me.GetUnitsInStock()
            Me.GetUnitsOnOrder()

        End Sub

        Public Overridable Sub GetDiscontinued()

            ' write code to retrieve data from the UI and set the 'Discontinued' field.

        End Sub

        Public Overridable Sub GetProductName()

            ' write code to retrieve data from the UI and set the 'ProductName' field.

        End Sub

        Public Overridable Sub GetQuantityPerUnit()

            ' write code to retrieve data from the UI and set the 'QuantityPerUnit' field.

        End Sub

        Public Overridable Sub GetReorderLevel()

            ' write code to retrieve data from the UI and set the 'ReorderLevel' field.

        End Sub

        Public Overridable Sub GetSupplierID()

            ' write code to retrieve data from the UI and set the 'SupplierID' field.

        End Sub

        Public Overridable Sub GetUnitPrice()

            ' write code to retrieve data from the UI and set the 'UnitPrice' field.

        End Sub

        Public Overridable Sub GetUnitsInStock()

            ' write code to retrieve data from the UI and set the 'UnitsInStock' field.

        End Sub

        Public Overridable Sub GetUnitsOnOrder()

            ' write code to retrieve data from the UI and set the 'UnitsOnOrder' field.

        End Sub

        Public Overridable Function CreateWhereClause() As WhereClause

            Return Nothing
        End Function

        Public Overridable Sub Validate()
            ' Add custom validation on the page.  The "Validate" method of the active 
            ' Row templates will also be called separate from this.    
        End Sub

        ''' <summary>
        ''' This function deletes the record that was loaded into the DataSource object.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Check the database for pre-existing record.
            If Me.IsNewRecord Then
                Return
            End If

            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            ' Delete the record from the database.
            BaseProductsTable.DeleteRecord(pkValue)
            ' The enclosing table is flagged so it re-reads its rows after the delete.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ShowCategoriesTableInTable.ProductsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ShowCategoriesTableInTable.ProductsTableControl).ResetData = True
        End Sub


#End Region

#Region "PreRender Method"

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles MyBase.PreRender

            Try
                ' The transaction wraps both the load and the bind. EndTransaction is in Finally,
                ' so it also runs when LoadData or DataBind throws.
                DbUtils.StartTransaction()
                Me.RegisterPostback()

                ' Rebinding happens only when the page has no error and a refresh, a data change
                ' or a reset asks for it. Otherwise the row keeps the values it showed before.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load the data here so that all of the code in the if statement 
                    ' does not have to run in the page-init stage of the life cycle. 
                    Me.LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

#End Region

#Region "State Management"


        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' IsNewRecord is overwritten only when a non-blank value was stored. Otherwise it
            ' keeps its default of True. The value round-trips through Boolean.ToString and
            ' Boolean.Parse.
            Dim isNewRecordStr As String = CType(Me.ViewState("IsNewRecord"), String)
            If (Not isNewRecordStr Is Nothing) AndAlso (isNewRecordStr.Trim <> "") Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
            End If

            Dim checkSumStr As String = CType(Me.ViewState("CheckSum"), String)
            If (Not checkSumStr Is Nothing) AndAlso (checkSumStr.Trim <> "") Then
                Me.CheckSum = checkSumStr
            End If


        End Sub

        Protected Overrides Function SaveViewState() As Object

            ' These entries are written before MyBase.SaveViewState so that they are part of the
            ' state it returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            Me.ViewState("CheckSum") = Me.CheckSum



            Return MyBase.SaveViewState()


        End Function

#End Region


#Region "Public Properties"

        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As System.Collections.Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As New System.Collections.Hashtable



        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                _IsNewRecord = value
            End Set
        End Property
        Private _IsNewRecord As Boolean = True

        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(ByVal value As Boolean)
                _DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False

        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(ByVal value As Boolean)
                _ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = False

        Public Property RecordUniqueId() As String
            Get
                ' The record id lives in ViewState, so it survives postbacks. DataChanged and
                ' ResetData do not, and start as False on every request.
                Return CType(Me.ViewState("BaseProductsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseProductsTableControlRow_Rec") = value
            End Set
        End Property

        Public Property DataSource() As ValraNix.Business.ProductsRecord
            Get
                Return _DataSource
            End Get
            Set(ByVal value As ValraNix.Business.ProductsRecord)
                _DataSource = value
            End Set
        End Property
        Private _DataSource As ValraNix.Business.ProductsRecord

        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property
        Private _checkSum As String


        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

        Public ReadOnly Property Discontinued() As System.Web.UI.WebControls.Literal
            Get
                ' Each access searches the child controls again. If there is no control with this
                ' ID, the result is Nothing, and the Set methods would then throw.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Discontinued"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ProductName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductName"), System.Web.UI.WebControls.Literal)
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



#End Region


#Region "Helper Functions"


        Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As ProductsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try

            ' A failure to fetch the record is ignored here. It only becomes an error when the url
            ' holds "{" expressions that need a record. The url must not be Nothing.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overridable Function GetRecord() As ValraNix.Business.ProductsRecord

            ' A loaded DataSource is preferred. Otherwise the record is fetched by its id, and
            ' Nothing is returned when neither exists. Unlike LoadData, a blank but non-Nothing id
            ' is still passed to GetRecord.
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return ValraNix.Business.BaseProductsTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return Nothing
        End Function
#End Region

#Region "Properties"


        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' The cast throws InvalidCastException if this control is hosted on a page that
                ' does not derive from BaseApplicationPage.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


#End Region

    End Class

End Namespace
