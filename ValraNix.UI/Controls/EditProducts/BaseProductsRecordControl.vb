Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business

Namespace Controls.EditProducts

''' <summary>
''' Base record control for editing one Products row: it loads the record, binds it to the named
''' child controls, fills the category and supplier lists, and saves or deletes the record. The
''' methods are Overridable so EditProductsRecordControl can customise them.
''' </summary>
Public Class BaseProductsRecordControl
        Inherits BaseApplicationRecordControl

#Region "Public Properties"

        Protected _PreviousUIData As New Hashtable()
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property

        Private _IsNewRecord As Boolean = True
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                _IsNewRecord = value
            End Set
        End Property
        'Indicates that data changed after last Page_Load (e.g. Save button was clicked)
        Private _DataChanged As Boolean = False
        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(ByVal value As Boolean)
                _DataChanged = value
            End Set
        End Property
        'Indicates that edited data was reset to default values (e.g. Reset button was clicked)
        Private _ResetData As Boolean = False
        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(ByVal value As Boolean)
                _ResetData = value
            End Set
        End Property

        ' Variable for storing the record's unique ID.
        Public Property RecordUniqueId() As String
            Get
                ' On a first request this returns Nothing. After a record has been bound, it holds
                ' the record's XML key across postbacks.
                Return ViewState("BaseProductsRecordControl_Rec")
            End Get
            Set(ByVal value As String)
                ViewState("BaseProductsRecordControl_Rec") = value
            End Set
        End Property

        'The DataSource that this control is bound to.
        Private _DataSource As ValraNix.Business.ProductsRecord
        Public Property DataSource() As ValraNix.Business.ProductsRecord
            Get
                Return _DataSource
            End Get
            Set(ByVal value As ValraNix.Business.ProductsRecord)
                _DataSource = value
            End Set
        End Property

        Private _checkSum As String
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property

#Region "Section for Multiple Record retrieval"
        Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property

        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property

        Private _PageSize As Integer
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property

        Private _TotalRecords As Integer
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' Put PageSize before TotalRecords. Otherwise TotalPages is not recomputed. Slash
                ' is floating division here, so 25 records with PageSize 10 gives Ceiling(2.5) = 3
                ' pages. A PageSize of zero or less leaves TotalPages untouched and avoids
                ' dividing by zero.
                If PageSize > 0 Then _
                    TotalPages = Math.Ceiling(value / PageSize)
                _TotalRecords = value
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
#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Each helper property searches the control tree on every access. It returns Nothing when
        ''' no child has that ID.
        ''' </summary>
        Public ReadOnly Property CategoryID() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CategoryID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property CategoryIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CategoryIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Discontinued() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Discontinued"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

        Public ReadOnly Property DiscontinuedLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DiscontinuedLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ProductName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ProductName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property ProductNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ProductNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ProductsTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ProductsTitle"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property QuantityPerUnit() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "QuantityPerUnit"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property QuantityPerUnitLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "QuantityPerUnitLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ReorderLevel() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ReorderLevel"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property ReorderLevelLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ReorderLevelLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property SupplierID() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SupplierID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property SupplierIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SupplierIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property UnitPrice() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UnitPrice"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property UnitPriceLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UnitPriceLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property UnitsInStock() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UnitsInStock"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property UnitsInStockLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UnitsInStockLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property UnitsOnOrder() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UnitsOnOrder"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property UnitsOnOrderLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UnitsOnOrderLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As ProductsRecord = Nothing
            ' Errors from GetRecord are swallowed here, so a missing record shows up as rec being
            ' Nothing.
            Try
                rec = Me.GetRecord
            Catch ex As Exception
            End Try
            ' An error is thrown only when the URL contains "{" placeholders, since those need a
            ' record. A URL without placeholders is evaluated even when no record is available.
            If (rec Is Nothing AndAlso url.IndexOf("{") >= 0) Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' DataSource is used first, then the key stored in ViewState. With neither, a localized
        ''' error is thrown. Unlike LoadData, a blank key string is passed on here.
        ''' </summary>
        Public Overridable Function GetRecord() As ProductsRecord
            'Return DataSource as the record that this control is bound to.
            'The DataSource is set by the Data Source Page.

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            Dim uniqueId As String = Me.RecordUniqueId
            If (uniqueId IsNot Nothing) Then
                Return ProductsTable.GetRecord(uniqueId, True)
            End If

            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
        End Function

        ''' <summary>
        ''' The hosting page must be a BaseApplicationPage. Members such as GetResourceValue and
        ''' ErrorOnPage are reached through this property.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return MyBase.Page
            End Get
        End Property

#End Region

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' To customize, override this method in EditProductsRecordControl.vb.

    End Sub

    ''' <summary>
    ''' Handlers added in code are not kept between requests, so they are attached again on every
    ''' Load. Each named control must exist, or the lookup returns Nothing and AddHandler fails.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' To customize, override this method in EditProductsRecordControl.vb.

        AddHandler CategoryID.SelectedIndexChanged, AddressOf CategoryID_SelectedIndexChanged
        AddHandler SupplierID.SelectedIndexChanged, AddressOf SupplierID_SelectedIndexChanged
        AddHandler Discontinued.CheckedChanged, AddressOf Discontinued_CheckedChanged
        AddHandler ProductName.TextChanged, AddressOf ProductName_TextChanged
        AddHandler QuantityPerUnit.TextChanged, AddressOf QuantityPerUnit_TextChanged
        AddHandler ReorderLevel.TextChanged, AddressOf ReorderLevel_TextChanged
        AddHandler UnitPrice.TextChanged, AddressOf UnitPrice_TextChanged
        AddHandler UnitsInStock.TextChanged, AddressOf UnitsInStock_TextChanged
        AddHandler UnitsOnOrder.TextChanged, AddressOf UnitsOnOrder_TextChanged

    End Sub

    Public Overridable Sub LoadData()
        ' To customize, override this method in EditProductsRecordControl.vb.

        ' Load the data in the DataSource.  
        ' When LoadData returns, the DataSource is expected to be filled with the data of the associated database record.
        If Me.RecordUniqueId IsNot Nothing AndAlso Not Me.RecordUniqueId.Trim = "" Then
            Me.DataSource = ProductsTable.GetRecord(Me.RecordUniqueId, True)

            Return
        End If

        Dim wc As WhereClause
        wc = Me.CreateWhereClause()
        ' The panel is made visible before the lookup and hidden again when no record is found.
        ' SaveData relies on that visibility.
        Dim ctrl As Panel = CType(MiscUtils.FindControlRecursively(Me, "ProductsRecordControlPanel"), Panel)
        If ctrl IsNot Nothing Then
          ctrl.Visible = True
        End If
        ' When there is no key clause to run, the control binds a fresh, unsaved record and hides
        ' the record panel.
        If wc Is Nothing OrElse Not wc.RunQuery Then
          ' Initialize an empty record
            Me.DataSource = New ProductsRecord
            If ctrl IsNot Nothing Then
            ctrl.Visible = False
            End If
            Return
        End If

        ' Retrieve the record from the database
        Dim recList() As ProductsRecord = ProductsTable.GetRecords(wc, _
            Nothing, 0, 2)
        If recList.Length = 0 Then
            ' Nothing matched the key. DataSource is left as it was, so on a first request it
            ' stays Nothing and DataBind binds nothing.
            wc.RunQuery = False
            If ctrl IsNot Nothing Then
                 ctrl.Visible = False
            End If
           
            Return
        End If

        Dim pk1 As PrimaryKey = recList(0).GetID
        ' The record is re-read by its primary key, so DataSource holds the row loaded the same
        ' way as in the RecordUniqueId path above.
        Me.DataSource = ProductsTable.GetRecord(pk1.ToXmlString, True)

    End Sub

    Public Overrides Sub DataBind()

        ' The DataBind method binds the user interface controls to the values from the record.
        ' To customize the binding, override the individual Set<column> methods in EditProductsRecordControl.vb  
        ' (e.g. SetTitle, SetDescription).
        MyBase.DataBind()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If


    Call SetCategoryID()
    Call SetCategoryIDLabel()

    Call SetDiscontinued()
    Call SetDiscontinuedLabel()

    Call SetProductName()
    Call SetProductNameLabel()

    Call SetQuantityPerUnit()
    Call SetQuantityPerUnitLabel()

    Call SetReorderLevel()
    Call SetReorderLevelLabel()

    Call SetSupplierID()
    Call SetSupplierIDLabel()

    Call SetUnitPrice()
    Call SetUnitPriceLabel()

    Call SetUnitsInStock()
    Call SetUnitsInStockLabel()

    Call SetUnitsOnOrder()
    Call SetUnitsOnOrderLabel()


        ' IsNewRecord is recomputed on every bind. A saved record also stores its key, so later
        ' LoadData and Delete calls find the same row.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If

        Dim isSelectedViewVisible As Boolean = False

    End Sub

    Public Overridable Sub SetCategoryID()
      ' Three cases are handled here. A stored value is selected. A saved record with a null
      ' CategoryID shows no selection. A new record starts from the column default. At most 100
      ' categories are listed.
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.CategoryIDSpecified Then
          PopulateCategoryIDDropDownList(Me.DataSource.CategoryID.ToString(), 100)
      Else
          If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then
              PopulateCategoryIDDropDownList(Nothing, 100)
          Else
              PopulateCategoryIDDropDownList(ValraNix.Business.ProductsTable.CategoryID.DefaultValue, 100)
          End If
      End If

    End Sub


    ' The SetCategoryID method sets the CategoryID field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetDiscontinued()
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.DiscontinuedSpecified Then
          Me.Discontinued.Checked = Me.DataSource.Discontinued
      Else
          If Not Me.DataSource.IsCreated Then
          ' A new record starts from the column default, parsed to a Boolean.
          Me.Discontinued.Checked = ValraNix.Business.ProductsTable.Discontinued.ParseValue(ValraNix.Business.ProductsTable.Discontinued.DefaultValue).ToBoolean()
          End If
      End If

    End Sub


    ' The SetDiscontinued method sets the Discontinued field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetProductName()
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.ProductNameSpecified Then
          Dim tmpValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.ProductName)
          Me.ProductName.Text = tmpValue
      Else
          ' This fallback serves both new records and saved records where the column is null.
          Me.ProductName.Text = ValraNix.Business.ProductsTable.ProductName.Format(ValraNix.Business.ProductsTable.ProductName.DefaultValue)
      End If

    End Sub


    ' The SetProductName method sets the ProductName field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetQuantityPerUnit()
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.QuantityPerUnitSpecified Then
          Dim tmpValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.QuantityPerUnit)
          Me.QuantityPerUnit.Text = tmpValue
      Else
          Me.QuantityPerUnit.Text = ValraNix.Business.ProductsTable.QuantityPerUnit.Format(ValraNix.Business.ProductsTable.QuantityPerUnit.DefaultValue)
      End If

    End Sub


    ' The SetQuantityPerUnit method sets the QuantityPerUnit field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetReorderLevel()
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.ReorderLevelSpecified Then
          ' "G" is the general numeric format, so whole counts show without separators or
          ' decimals.
          Dim tmpValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.ReorderLevel, "G")
          Me.ReorderLevel.Text = tmpValue
      Else
          Me.ReorderLevel.Text = ValraNix.Business.ProductsTable.ReorderLevel.Format(ValraNix.Business.ProductsTable.ReorderLevel.DefaultValue, "G")
      End If

    End Sub


    ' The SetReorderLevel method sets the ReorderLevel field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetSupplierID()
      ' Same three cases as SetCategoryID, applied to the supplier list.
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.SupplierIDSpecified Then
          PopulateSupplierIDDropDownList(Me.DataSource.SupplierID.ToString(), 100)
      Else
          If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then
              PopulateSupplierIDDropDownList(Nothing, 100)
          Else
              PopulateSupplierIDDropDownList(ValraNix.Business.ProductsTable.SupplierID.DefaultValue, 100)
          End If
      End If

    End Sub


    ' The SetSupplierID method sets the SupplierID field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetUnitPrice()
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.UnitPriceSpecified Then
          ' This is a .NET custom numeric format with a negative section. For example, 1234.5
          ' shows as "$1,234.50" and -3 shows as "($3.00)".
          Dim tmpValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
          Me.UnitPrice.Text = tmpValue
      Else
          Me.UnitPrice.Text = ValraNix.Business.ProductsTable.UnitPrice.Format(ValraNix.Business.ProductsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
      End If

    End Sub


    ' The SetUnitPrice method sets the UnitPrice field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetUnitsInStock()
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.UnitsInStockSpecified Then
          Dim tmpValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.UnitsInStock, "G")
          Me.UnitsInStock.Text = tmpValue
      Else
          Me.UnitsInStock.Text = ValraNix.Business.ProductsTable.UnitsInStock.Format(ValraNix.Business.ProductsTable.UnitsInStock.DefaultValue, "G")
      End If

    End Sub


    ' The SetUnitsInStock method sets the UnitsInStock field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    Public Overridable Sub SetUnitsOnOrder()
      If Not Me.DataSource Is Nothing AndAlso  Me.DataSource.UnitsOnOrderSpecified Then
          Dim tmpValue As String = Me.DataSource.Format(ValraNix.Business.ProductsTable.UnitsOnOrder, "G")
          Me.UnitsOnOrder.Text = tmpValue
      Else
          Me.UnitsOnOrder.Text = ValraNix.Business.ProductsTable.UnitsOnOrder.Format(ValraNix.Business.ProductsTable.UnitsOnOrder.DefaultValue, "G")
      End If

    End Sub


    ' The SetUnitsOnOrder method sets the UnitsOnOrder field's value from the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the field's value.

    ' To customize the control's appearance, override this method in EditProductsRecordControl.vb.
    Public Overridable Sub SetCategoryIDLabel()

    End Sub

    Public Overridable Sub SetDiscontinuedLabel()

    End Sub

    Public Overridable Sub SetProductNameLabel()

    End Sub

    Public Overridable Sub SetQuantityPerUnitLabel()

    End Sub

    Public Overridable Sub SetReorderLevelLabel()

    End Sub

    Public Overridable Sub SetSupplierIDLabel()

    End Sub

    Public Overridable Sub SetUnitPriceLabel()

    End Sub

    Public Overridable Sub SetUnitsInStockLabel()

    End Sub

    Public Overridable Sub SetUnitsOnOrderLabel()

    End Sub

    ' To customize the appearance of other user interface items, override this method in EditProductsRecordControl.vb.
    Public Overridable Sub ResetControl()

        ' Reset form fields to default values.

    End Sub

    ''' <summary>
    ''' Without an explicit record, the formula is evaluated against DataSource. A Nothing result
    ''' becomes an empty string, and the format is applied only when one is given.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
        Dim eval As New FormulaEvaluator
        If dataSourceForEvaluate Is Nothing Then
            eval.DataSource = Me.DataSource
        Else
            eval.DataSource = dataSourceForEvaluate
        End If
        eval.CallingControl = Me
        Dim evalObj As Object = eval.Evaluate(formula)
        If evalObj Is Nothing Then
            Return ""
        Else
            If format IsNot Nothing Then
                Return Data.BaseFormulaUtils.Format(evalObj, format)
            Else
                Return evalObj.ToString
            End If
        End If
    End Function

    Public Overridable Sub RegisterPostback()
        ' To customize, override this method in EditProductsRecordControl.vb.

    End Sub

    ''' <summary>
    ''' The record is reloaded before the UI values are applied. The saved row therefore combines
    ''' current database values with what the user entered.
    ''' </summary>
    Public Overridable Sub SaveData()

        ' To customize, override this method in EditProductsRecordControl.vb.
        Me.LoadData()
        
        Dim recPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "ProductsRecordControlPanel"), Panel)
        ' A hidden panel means LoadData found no record, so nothing is saved.
        If Not IsNothing(recPanel) AndAlso Not recPanel.Visible Then
            Return
        End If
        
        ' Save the data in the DataSource. 
        If Not Me.DataSource Is Nothing Then
            ' Validate runs before the UI values are copied into the record. The base Validate
            ' does nothing, so overrides must throw to stop the save.
            Me.Validate()
            Me.GetUIData()

            ' The row is written only when a value actually changed. The flags below are still
            ' set, so the control rebinds either way.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

            ' Setting the DataChanged to True results in the page being refreshed with the
            ' most recent data from the database.  This happens in PreRender event based
            ' on the current sort, search and filter criteria.
            Me.DataChanged = True
            Me.ResetData = True
        End If
    End Sub

    ''' <summary>
    ''' The order of these calls matches the order in DataBind. Each Get method writes straight into
    ''' DataSource, which must not be Nothing.
    ''' </summary>
    Public Overridable Sub GetUIData()
        ' To customize, override this method in EditProductsRecordControl.vb.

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

    ' The GetCategoryID method retrieves the CategoryID field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetCategoryID()
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.CategoryID), ValraNix.Business.ProductsTable.CategoryID)
    End Sub

    ' The GetDiscontinued method retrieves the Discontinued field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetDiscontinued()
        Me.DataSource.Discontinued = Me.Discontinued.Checked
    End Sub

    ' The GetProductName method retrieves the ProductName field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetProductName()
        Me.DataSource.Parse(Me.ProductName.Text, ValraNix.Business.ProductsTable.ProductName)
    End Sub

    ' The GetQuantityPerUnit method retrieves the QuantityPerUnit field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetQuantityPerUnit()
        Me.DataSource.Parse(Me.QuantityPerUnit.Text, ValraNix.Business.ProductsTable.QuantityPerUnit)
    End Sub

    ' The GetReorderLevel method retrieves the ReorderLevel field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetReorderLevel()
        Me.DataSource.Parse(Me.ReorderLevel.Text, ValraNix.Business.ProductsTable.ReorderLevel)
    End Sub

    ' The GetSupplierID method retrieves the SupplierID field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetSupplierID()
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.SupplierID), ValraNix.Business.ProductsTable.SupplierID)
    End Sub

    ' The GetUnitPrice method retrieves the UnitPrice field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetUnitPrice()
        Me.DataSource.Parse(Me.UnitPrice.Text, ValraNix.Business.ProductsTable.UnitPrice)
    End Sub

    ' The GetUnitsInStock method retrieves the UnitsInStock field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetUnitsInStock()
        Me.DataSource.Parse(Me.UnitsInStock.Text, ValraNix.Business.ProductsTable.UnitsInStock)
    End Sub

    ' The GetUnitsOnOrder method retrieves the UnitsOnOrder field's value from the UI into the DataSource.  
    ' This function can be overridden in EditProductsRecordControl to customize the retrieval from the control.
    Public Overridable Sub GetUnitsOnOrder()
        Me.DataSource.Parse(Me.UnitsOnOrder.Text, ValraNix.Business.ProductsTable.UnitsOnOrder)
    End Sub

    Public Overridable Function CreateWhereClause() As WhereClause
        ' To customize, override this method in EditProductsRecordControl.vb.

        ' Create a where clause for the primary key.
        ' This function will return the where clause as used in LoadData to extract the record from the database.

        ValraNix.Business.ProductsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim qs As String
        ' The "Products" query parameter is required. An empty or whitespace value throws a
        ' localized error with {URL} replaced by the parameter name.
        qs = Me.Page.Request.QueryString("Products")
        If qs Is Nothing OrElse qs.Trim() = "" Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "ValraNix").Replace("{URL}", "Products"))
        End If
        ' The raw parameter is kept in session under "QueryString in EditProducts" for use outside
        ' this control.
        System.Web.HttpContext.Current.Session("QueryString in EditProducts") = qs
        ' The parameter may be an XML key or a bare ProductID value. In both cases the clause
        ' compares ProductID for equality.
        If KeyValue.IsXmlKey(qs) Then
            Dim pk As KeyValue = KeyValue.XmlToKey(qs)
                wc.iAND(ValraNix.Business.ProductsTable.ProductID, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValue(ValraNix.Business.ProductsTable.ProductID).ToString)
        Else
            wc.iAND(ValraNix.Business.ProductsTable.ProductID, BaseFilter.ComparisonOperator.EqualsTo, qs)
        End If
        Return wc
    End Function

    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ValraNix.Business.ProductsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        ' Compose the WHERE clause consiting of:
        ' 1. Static clause defined at design time.
        ' 2. User selected search criteria.
        ' 3. User selected filter criteria.


        Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")

        Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
        ' The match is case-insensitive under the current culture. startCharPosition is -1 when
        ' prefixText is not found, and 0 when the item starts with it.
        Dim startCharPosition As Int32 = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        ' format stays empty when AutoTypeAheadDisplayFoundText matches none of the three display
        ' modes.
        Dim format As String = ""
        Dim matched As Boolean = False
        Dim match As Boolean = False
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startCharPosition <> 0 Then
            Dim delimiterRegExp As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            Dim secondaryStartCharPosition As Int32 = startCharPosition
            'Find the starting index of the word containing prefixText.
            If (delimiterRegExp.IsMatch(resultItem)) Then
                startCharPosition = delimiterRegExp.Match(resultItem).Index
                match = True
            End If

            If Not resultItem.Chars(startCharPosition).ToString().Equals(" ") Then
                Dim startWordRegExp As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (startWordRegExp.IsMatch(resultItem)) Then
                    startCharPosition = startWordRegExp.Match(resultItem).Index
                    match = True
                End If
            End If
        End If

        ' A suggestion is produced only when the match is at the start, a word match was found, or
        ' the mode allows matches anywhere. Otherwise the function returns False and nothing is
        ' added.
        If startCharPosition = 0 Or match Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                'Find the starting index of the word containing prefixText.
                Dim regExp As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    If (regExp.IsMatch(resultItem)) Then
                        startCharPosition = regExp.Match(resultItem).Index
                        match = True
                    End If
                End If

                ' This truncates to columnLength characters including the ellipses. With
                ' columnLength 20 and a 50-character item, a match at 0 gives 17 characters plus
                ' "...". A later match gives "..." plus 14 characters plus "...".
                If Len(resultItem) - startCharPosition <= columnLength Then
                    If startCharPosition = 0 Then
                        format = resultItem
                    Else
                        format = "..." & resultItem.Substring(startCharPosition, Len(resultItem) - startCharPosition)
                    End If
                Else
                    If startCharPosition = 0 Then
                        format = resultItem.Substring(startCharPosition, columnLength - 3) & "..."
                    Else
                        format = "..." & resultItem.Substring(startCharPosition, columnLength - 6) & "..."
                    End If
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Assigning to an Integer rounds half to even. A columnLength of 21 gives 10, and
                ' 23 gives 12.
                Dim halfValue As Integer = columnLength / 2
                If Len(resultItem) <= columnLength Then
                    format = resultItem
                ElseIf startCharPosition + Len(prefixText) = columnLength Then
                    format = resultItem.Substring(0, columnLength) & "..."
                ElseIf Len(resultItem) - startCharPosition < halfValue Then
                    format = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                ElseIf startCharPosition <= halfValue Then
                    format = resultItem.Substring(0, columnLength) & "..."
                Else
                    ' This shows a window centred on the match. With columnLength 20, a start of
                    ' 30 and a length of 60, characters 20 to 39 are shown, with ellipses on both
                    ' sides.
                    format = "..." & resultItem.Substring(startCharPosition - halfValue, columnLength) & "..."
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                'Find the space after the word containing prefixText.
                Dim endCharPosition As Int32
                ' The text is cut at the first whitespace after the match start. For "red apple
                ' pie" with prefix "app" and columnLength 10, the cut falls at 9, giving "red
                ' apple...".
                Dim delimiterRegExp As New Regex("\s", RegexOptions.IgnoreCase)
                If (delimiterRegExp.IsMatch(resultItem, startCharPosition + 1)) Then
                    startCharPosition = delimiterRegExp.Match(resultItem, startCharPosition + 1).Index
                Else
                    startCharPosition = resultItem.Length
                End If
                If startCharPosition > Len(resultItem) Then
                    startCharPosition = Len(resultItem)
                End If
                If startCharPosition <= columnLength Then
                    If startCharPosition = Len(resultItem) Then
                        format = resultItem.Substring(0, startCharPosition)
                    Else
                        format = resultItem.Substring(0, startCharPosition) & "..."
                    End If
                Else
                    If startCharPosition = Len(resultItem) Then
                        format = "..." & resultItem.Substring(startCharPosition - (columnLength - 3), columnLength - 3)
                    Else
                        format = "..." & resultItem.Substring(startCharPosition - (columnLength - 6), columnLength - 6) & "..."
                    End If
                End If
            End If

            ' The steps below keep only the line containing the match. They cut at the first line
            ' break after it and at the last line break before it, and keep the ellipses already
            ' present.
            Dim searchIndex As Int32 = format.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            Dim endlineRegExp As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim endIndex As Int32 = -1
            If searchIndex >= 0 AndAlso endlineRegExp.IsMatch(format, searchIndex) Then
                endIndex = endlineRegExp.Match(format, searchIndex).Index
            End If

            If endIndex > -1 Then
                If format.EndsWith("...") Then
                    format = format.Substring(0, endIndex) & "..."
                Else
                    format = format.Substring(0, endIndex)
                End If
            End If

            Dim startlineRegExp As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim startIndex As Int32 = -1
            If searchIndex >= 0 AndAlso startlineRegExp.IsMatch(format, searchIndex) Then
                startIndex = startlineRegExp.Match(format, searchIndex).Index
            End If

            If startIndex > -1 Then
                If format.StartsWith("...") Then
                    format = "..." & format.Substring(startIndex + startlineRegExp.Match(format, searchIndex).Length)
                Else
                    format = format.Substring(startIndex + startlineRegExp.Match(format, searchIndex).Length)
                End If
            End If
            ' Identical display strings are added only once. The return value is True only when
            ' this call added an entry.
            If Not format Is Nothing AndAlso Not resultList.Contains(format) Then
                resultList.Add(format)
                matched = True
            End If
        End If
        Return matched
    End Function

    Public Overridable Sub Validate()
        ' To customize, override this method in EditProductsRecordControl.vb.
    End Sub

    ''' <summary>
    ''' An unsaved record has no key to delete, so the call returns without doing anything.
    ''' </summary>
    Public Overridable Sub Delete()
        ' To customize, override this method in EditProductsRecordControl.vb.

        If Me.IsNewRecord Then
            Return
        End If

        ' Delete the data in the DataSource. 
        Dim recPK As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        ' The key comes from RecordUniqueId, which DataBind sets only for records that already
        ' exist.
        ValraNix.Business.ProductsTable.DeleteRecord(recPK)
    End Sub

    ''' <summary>
    ''' LoadData and DataBind run inside one transaction. EndTransaction is in Finally, so the
    ''' transaction ends even when loading fails.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' This event occurs just before the record control is displayed.  Here you can set up any dependencies
        ' between data in the record control - for example, a search criteria on one field might determine the
        ' items visibility on other fields.
        ' Normally the LoadData and DataBind methods are called for you.  To prevent this for a given record control
        ' set the DataChanged property to True in the BaseRecord.PreRender event of the record control's parent
        ' page. To customize how LoadData and DataBind are called override the CallDataBind methods in page.
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback
            ' Rebinding is skipped when the page reports an error. The controls then keep the
            ' values the user posted.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData
                Me.DataBind
            End If
        Catch ex As Exception
            ' Exceptions are shown to the user as a script alert instead of propagating out of
            ' PreRender.
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    ''' <summary>
    ''' Empty saved values keep the defaults: IsNewRecord stays True and CheckSum stays unset.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim isNewRecordText As String = ViewState("IsNewRecord")
        If Not (isNewRecordText Is Nothing OrElse isNewRecordText.Trim = "") Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If
        Dim cs As String = Me.ViewState("CheckSum")
        If Not (cs Is Nothing OrElse cs.Trim = "") Then
            Me.CheckSum = cs
        End If

    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' ViewState is written before the base call, because only entries set before
        ' MyBase.SaveViewState are persisted.
        Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        Me.ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

    'Create a where clause for the filter CategoryID.
    'This function is called by LoadData to create a where clause to search the underlying database
    'to populate the list of values displayed by the CategoryID listbox.
    'Returns the WhereClause object to filter the category list.
    '  Available variables are listed below (prefix with "Page." e.g. Page.UserId).
    '    UserId As Integer - ID for the current user (or -4 for anonymous user)
    '    UserName As String - Username for current user (or "Anonymous")
    '    TabID As Integer - ID of the current tab
    '    TabIndex As Integer - Index of the current tab
    Public Overridable Function CreateWhereClause_CategoryIDDropDownList() As WhereClause
        ' An empty clause means every category is a candidate. The populate method still caps the
        ' list at maxItems.
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    'Create a where clause for the filter SupplierID.
    'This function is called by LoadData to create a where clause to search the underlying database
    'to populate the list of values displayed by the SupplierID listbox.
    'Returns the WhereClause object to filter the supplier list.
    '  Available variables are listed below (prefix with "Page." e.g. Page.UserId).
    '    UserId As Integer - ID for the current user (or -4 for anonymous user)
    '    UserName As String - Username for current user (or "Anonymous")
    '    TabID As Integer - ID of the current tab
    '    TabIndex As Integer - Index of the current tab
    Public Overridable Function CreateWhereClause_SupplierIDDropDownList() As WhereClause
        ' An empty clause means every supplier is a candidate. The populate method still caps the
        ' list at maxItems.
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    ' Fill the CategoryID list.
    Protected Overridable Sub PopulateCategoryIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
        ' Clearing first means each bind rebuilds the list from scratch. The placeholder always
        ' sits at index 0 with the value "--PLEASE_SELECT--".
        Me.CategoryID.Items.Clear()
        Me.CategoryID.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--")) ' Txt:PleaseSelect

        ' Setup the WHERE clause.
        Dim wc As WhereClause = Me.CreateWhereClause_CategoryIDDropDownList()
        Dim orderByClause As OrderBy = New OrderBy(false, true)
        orderByClause.Add(ValraNix.Business.CategoriesTable.CategoryName, OrderByItem.OrderDir.Asc)

        Dim itemValue As String = Nothing
        Dim itemText As String = Nothing

        Dim arrRecords() As ValraNix.Business.CategoriesRecord = Nothing
        ' Reading continues while the last batch came back full and fewer than maxItems items were
        ' added. With maxItems 100 and a full first batch with no skips, the loop ends after one
        ' batch. It goes on only when duplicates or rows without a CategoryID were skipped.
        If wc.RunQuery Then
            Dim itemAdded As Integer = 0
            Dim offset As Integer = 0
            Do
                arrRecords = ValraNix.Business.CategoriesTable.GetRecords(wc, orderByClause, offset, maxItems)

                For Each rec As ValraNix.Business.CategoriesRecord In arrRecords
                    itemValue = Nothing
                    itemText = Nothing

                    If rec.CategoryIDSpecified Then
                        itemValue = rec.CategoryID.ToString()
                        itemText = rec.Format(ValraNix.Business.CategoriesTable.CategoryName)
                        ' A blank category name falls back to showing the ID, so no list entry has
                        ' empty text.
                        If itemText Is Nothing OrElse itemText.Trim = "" Then itemText = itemValue
                        Dim newItem As ListItem = New ListItem(itemText, itemValue)
                        ' ListItem equality compares both Text and Value, so only an exact
                        ' text-and-value repeat is skipped. The itemAdded check caps the list at
                        ' maxItems, not counting the placeholder.
                        If (itemAdded < maxItems) AndAlso Not Me.CategoryID.Items.Contains(newItem) Then
                            Me.CategoryID.Items.Add(newItem)
                            itemAdded += 1
                        End If
                    End If
                Next
                offset += 1
            Loop While (arrRecords.Length = maxItems AndAlso itemAdded < maxItems)
        End If

        ' The selected value may not be among the loaded items, for example when it lies past the
        ' first maxItems rows. It is matched by value first, then by display text. If neither
        ' matches, the category is looked up by ID and appended as a selected item.
        If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" AndAlso  _
                 Not MiscUtils.SetSelectedValue(Me.CategoryID, selectedValue) AndAlso _
                 Not MiscUtils.SetSelectedDisplayText(Me.CategoryID, selectedValue) Then
            Dim cf As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim subWc As WhereClause = New WhereClause()
            cf.AddFilter(New ColumnValueFilter(ValraNix.Business.CategoriesTable.CategoryID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            subWc.AddFilter(cf, CompoundFilter.CompoundingOperators.And_Operator)
            ' A failed lookup is ignored on purpose. The list then keeps the placeholder
            ' selection, and rendering the page does not fail.
            Try
                Dim recList() As ValraNix.Business.CategoriesRecord = ValraNix.Business.CategoriesTable.GetRecords(subWc, New OrderBy(False, False), 0, 1)
                If (Not recList Is Nothing AndAlso recList.Length = 1) Then
                    ' The text comes from ProductsTable.CategoryID.Format rather than from the
                    ' category record, so it matches how the product column displays the ID.
                    itemText = ValraNix.Business.ProductsTable.CategoryID.Format(selectedValue)
                    If itemText Is Nothing OrElse itemText.Trim = "" Then itemText = selectedValue
                    Dim itemIsSelected As New ListItem(itemText, selectedValue)
                    itemIsSelected.Selected = True
                    Me.CategoryID.Items.Add(itemIsSelected)
                End If
            Catch
            End Try
        End If
    End Sub

    ' Fill the SupplierID list.
    Protected Overridable Sub PopulateSupplierIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
        ' Same steps as PopulateCategoryIDDropDownList, with suppliers ordered by CompanyName and
        ' keyed by SupplierID.
        Me.SupplierID.Items.Clear()
        Me.SupplierID.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--")) ' Txt:PleaseSelect

        ' Setup the WHERE clause.
        Dim wc As WhereClause = Me.CreateWhereClause_SupplierIDDropDownList()
        Dim orderByClause As OrderBy = New OrderBy(false, true)
        orderByClause.Add(ValraNix.Business.SuppliersTable.CompanyName, OrderByItem.OrderDir.Asc)

        Dim itemValue As String = Nothing
        Dim itemText As String = Nothing

        Dim arrRecords() As ValraNix.Business.SuppliersRecord = Nothing
        If wc.RunQuery Then
            Dim itemAdded As Integer = 0
            Dim offset As Integer = 0
            Do
                arrRecords = ValraNix.Business.SuppliersTable.GetRecords(wc, orderByClause, offset, maxItems)

                For Each rec As ValraNix.Business.SuppliersRecord In arrRecords
                    itemValue = Nothing
                    itemText = Nothing

                    If rec.SupplierIDSpecified Then
                        itemValue = rec.SupplierID.ToString()
                        itemText = rec.Format(ValraNix.Business.SuppliersTable.CompanyName)
                        If itemText Is Nothing OrElse itemText.Trim = "" Then itemText = itemValue
                        Dim newItem As ListItem = New ListItem(itemText, itemValue)
                        If (itemAdded < maxItems) AndAlso Not Me.SupplierID.Items.Contains(newItem) Then
                            Me.SupplierID.Items.Add(newItem)
                            itemAdded += 1
                        End If
                    End If
                Next
                offset += 1
            Loop While (arrRecords.Length = maxItems AndAlso itemAdded < maxItems)
        End If

        ' A selected supplier outside the loaded items is matched by value, then by text, then
        ' looked up and appended as a selected item. Lookup failures are ignored.
        If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" AndAlso  _
                 Not MiscUtils.SetSelectedValue(Me.SupplierID, selectedValue) AndAlso _
                 Not MiscUtils.SetSelectedDisplayText(Me.SupplierID, selectedValue) Then
            Dim cf As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim subWc As WhereClause = New WhereClause()
            cf.AddFilter(New ColumnValueFilter(ValraNix.Business.SuppliersTable.SupplierID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            subWc.AddFilter(cf, CompoundFilter.CompoundingOperators.And_Operator)
            Try
                Dim recList() As ValraNix.Business.SuppliersRecord = ValraNix.Business.SuppliersTable.GetRecords(subWc, New OrderBy(False, False), 0, 1)
                If (Not recList Is Nothing AndAlso recList.Length = 1) Then
                    itemText = ValraNix.Business.ProductsTable.SupplierID.Format(selectedValue)
                    If itemText Is Nothing OrElse itemText.Trim = "" Then itemText = selectedValue
                    Dim itemIsSelected As New ListItem(itemText, selectedValue)
                    itemIsSelected.Selected = True
                    Me.SupplierID.Items.Add(itemIsSelected)
                End If
            Catch
            End Try
        End If
    End Sub

    ' Handles changes to the CategoryID control's value by updating any dependent fields.
    Protected Overridable Sub CategoryID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' Count > 1 means the list holds more than the placeholder, so it has been populated
        ' before the selection is reconciled.
        If (Me.CategoryID.Items.Count > 1) Then

        ' The posted value may not be in the list, for example when it came from beyond the loaded
        ' rows. It is re-added by the same lookup used in PopulateCategoryIDDropDownList.
        Dim fieldValue As String = MiscUtils.GetValueSelectedPageRequest(Me.CategoryID)
        ' Check whether the selected value exists in the list
        ' The value may not be set yet in the list bcos the query criteria may not match
        ' with the selected item (Or otherwise) of the List.
        If Not fieldValue Is Nothing AndAlso fieldValue.Trim <> "" AndAlso _
                 Not MiscUtils.SetSelectedValue(Me.CategoryID, fieldValue) AndAlso _
                 Not MiscUtils.SetSelectedDisplayText(Me.CategoryID, fieldValue) Then
            Dim cf As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim subWc As WhereClause = New WhereClause()
            cf.AddFilter(New ColumnValueFilter(ValraNix.Business.CategoriesTable.CategoryID, fieldValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            subWc.AddFilter(cf, CompoundFilter.CompoundingOperators.And_Operator)
            Try
                Dim recList() As ValraNix.Business.CategoriesRecord = ValraNix.Business.CategoriesTable.GetRecords(subWc, New OrderBy(False, False), 0, 1)
                If (Not recList Is Nothing AndAlso recList.Length = 1) Then
                    Dim itemText As String = ValraNix.Business.ProductsTable.CategoryID.Format(fieldValue)
                    If itemText Is Nothing OrElse itemText.Trim = "" Then itemText = fieldValue
                    Dim itemIsSelected As New ListItem(itemText, fieldValue)
                    itemIsSelected.Selected = True
                    Me.CategoryID.Items.Add(itemIsSelected)
                End If
            Catch

            End Try
        End If
        End If
    End Sub

    ' Handles changes to the SupplierID control's value by updating any dependent fields.
    Protected Overridable Sub SupplierID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' Same reconciliation as CategoryID_SelectedIndexChanged, run against the supplier list.
        If (Me.SupplierID.Items.Count > 1) Then

        Dim fieldValue As String = MiscUtils.GetValueSelectedPageRequest(Me.SupplierID)
        ' Check whether the selected value exists in the list
        ' The value may not be set yet in the list bcos the query criteria may not match
        ' with the selected item (Or otherwise) of the List.
        If Not fieldValue Is Nothing AndAlso fieldValue.Trim <> "" AndAlso _
                 Not MiscUtils.SetSelectedValue(Me.SupplierID, fieldValue) AndAlso _
                 Not MiscUtils.SetSelectedDisplayText(Me.SupplierID, fieldValue) Then
            Dim cf As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim subWc As WhereClause = New WhereClause()
            cf.AddFilter(New ColumnValueFilter(ValraNix.Business.SuppliersTable.SupplierID, fieldValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            subWc.AddFilter(cf, CompoundFilter.CompoundingOperators.And_Operator)
            Try
                Dim recList() As ValraNix.Business.SuppliersRecord = ValraNix.Business.SuppliersTable.GetRecords(subWc, New OrderBy(False, False), 0, 1)
                If (Not recList Is Nothing AndAlso recList.Length = 1) Then
                    Dim itemText As String = ValraNix.Business.ProductsTable.SupplierID.Format(fieldValue)
                    If itemText Is Nothing OrElse itemText.Trim = "" Then itemText = fieldValue
                    Dim itemIsSelected As New ListItem(itemText, fieldValue)
                    itemIsSelected.Selected = True
                    Me.SupplierID.Items.Add(itemIsSelected)
                End If
            Catch

            End Try
        End If
        End If
    End Sub

    ' Handles changes to the Discontinued control's value by updating any dependent fields.
    Protected Overridable Sub Discontinued_CheckedChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    ' Handles changes to the ProductName control's value by updating any dependent fields.
    Protected Overridable Sub ProductName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    ' Handles changes to the QuantityPerUnit control's value by updating any dependent fields.
    Protected Overridable Sub QuantityPerUnit_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    ' Handles changes to the ReorderLevel control's value by updating any dependent fields.
    Protected Overridable Sub ReorderLevel_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    ' Handles changes to the UnitPrice control's value by updating any dependent fields.
    Protected Overridable Sub UnitPrice_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    ' Handles changes to the UnitsInStock control's value by updating any dependent fields.
    Protected Overridable Sub UnitsInStock_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    ' Handles changes to the UnitsOnOrder control's value by updating any dependent fields.
    Protected Overridable Sub UnitsOnOrder_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub


#End Region

End Class

End Namespace
