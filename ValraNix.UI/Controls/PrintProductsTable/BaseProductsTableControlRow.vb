#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

#End Region


Namespace Controls.PrintProductsTable

#Region "Section 1: Do not modify this section."

''' <summary>
''' Base row of the printable products table; it shows one ProductsRecord as read-only Literal text
''' and is identified across postbacks by RecordUniqueId.
''' </summary>
Public Class BaseProductsTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' To customize, override this method in ProductsTableControlRow.

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Setting the Browser Focus and Default Button

            ' To customize, override this method in ProductsTableControlRow.
            Me.Page.LoadFocusScripts(Me)
        End Sub

        Private _PreviousUIData As New Hashtable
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

        Private _DataChanged As Boolean = False
        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(ByVal value As Boolean)
                _DataChanged = value
            End Set
        End Property

        Private _ResetData As Boolean = False
        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(ByVal value As Boolean)
                _ResetData = value
            End Set
        End Property

        Public Property RecordUniqueId() As String
            Get
                ' Held in ViewState so the row can reload its record on a postback without its
                ' DataSource; LoadData, Delete and GetRecord all depend on it.
                Return ViewState("BaseProductsTableControlRow_Rec")
            End Get
            Set(ByVal value As String)
                ViewState("BaseProductsTableControlRow_Rec") = value
            End Set
        End Property

        Private _DataSource As Global.ValraNix.Business.ProductsRecord
        Public Property DataSource() As Global.ValraNix.Business.ProductsRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As Global.ValraNix.Business.ProductsRecord)
                Me._DataSource = value
            End Set
        End Property

        Private _checkSum As String
        ''' <summary>
        ''' CheckSum survives postbacks only through SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property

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

        Public Overridable Sub LoadData()
            ' Read data from database.
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = Global.ValraNix.Business.BaseProductsTable.GetRecord(Me.RecordUniqueId, True)
            Else
                Me.DataSource = New Global.ValraNix.Business.ProductsRecord
            End If

        End Sub

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the database record, making the data available for presentation.
            ' The DataBind method also sets data-dependent properties on the user 
            ' interface controls such as data ranges.  The PreRender event is a 
            ' conventient place to call this method, but it is not required.
            MyBase.DataBind()

            ' With no DataSource only the base binding runs, so the field Literals keep whatever
            ' text they already had.
            If Me.DataSource Is Nothing Then
                Exit Sub
            End If

            Me.SetCategoryID()
            Me.SetDiscontinued()
            Me.SetProductName()
            Me.SetQuantityPerUnit()
            Me.SetReorderLevel()
            Me.SetSupplierID()
            Me.SetUnitPrice()
            Me.SetUnitsInStock()
            Me.SetUnitsOnOrder()

            ' Update the UI Only for existing records.
            ' New records don't have a primary key until "Save" is clicked
            ' and the data is saved into the database.
            Me.IsNewRecord = True
            ' Only a record that exists in the database has a key; a new one leaves IsNewRecord
            ' True, which makes Delete return without doing anything.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                ' The key is stored as XML text so that Delete can turn it back into a KeyValue
                ' with KeyValue.XmlToKey.
                Me.RecordUniqueId = DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID().ToXmlString()

            End If

            ' Setting the CheckSum for Multi-User Editing Support

            Dim chk As Boolean = False
        End Sub

        Public Overridable Sub SetCategoryID()

            ' Display the CategoryID.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CategoryIDSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.CategoryID)
                ' A Literal writes its Text to the page as is, so the value is encoded here. The
                ' encoding happens before the blank check below, so the "&nbsp;" set there is not
                ' encoded.
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.CategoryID.Text = formattedValue
            Else
                Me.CategoryID.Text = Global.ValraNix.Business.ProductsTable.CategoryID.Format(Global.ValraNix.Business.ProductsTable.CategoryID.DefaultValue)
            End If
            ' An empty or whitespace value becomes a non-breaking space so the printed cell still
            ' renders instead of collapsing.
            If Me.CategoryID.Text Is Nothing OrElse Me.CategoryID.Text.Trim = "" Then
                Me.CategoryID.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetDiscontinued()

            ' Display the Discontinued.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DiscontinuedSpecified Then
                
                ' "Yes,No" supplies the two words shown for the flag in place of the raw boolean
                ' value.
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.Discontinued, "Yes,No")
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.Discontinued.Text = formattedValue
            Else
                Me.Discontinued.Text = Global.ValraNix.Business.ProductsTable.Discontinued.Format(Global.ValraNix.Business.ProductsTable.Discontinued.DefaultValue, "Yes,No")
            End If
            If Me.Discontinued.Text Is Nothing OrElse Me.Discontinued.Text.Trim = "" Then
                Me.Discontinued.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetProductName()

            ' Display the ProductName.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ProductNameSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.ProductName)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ProductName.Text = formattedValue
            Else
                Me.ProductName.Text = Global.ValraNix.Business.ProductsTable.ProductName.Format(Global.ValraNix.Business.ProductsTable.ProductName.DefaultValue)
            End If
            If Me.ProductName.Text Is Nothing OrElse Me.ProductName.Text.Trim = "" Then
                Me.ProductName.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetQuantityPerUnit()

            ' Display the QuantityPerUnit.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.QuantityPerUnitSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.QuantityPerUnit)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.QuantityPerUnit.Text = formattedValue
            Else
                Me.QuantityPerUnit.Text = Global.ValraNix.Business.ProductsTable.QuantityPerUnit.Format(Global.ValraNix.Business.ProductsTable.QuantityPerUnit.DefaultValue)
            End If
            If Me.QuantityPerUnit.Text Is Nothing OrElse Me.QuantityPerUnit.Text.Trim = "" Then
                Me.QuantityPerUnit.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetReorderLevel()

            ' Display the ReorderLevel.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ReorderLevelSpecified Then
                
                ' "G" is the general numeric format, so a level of 25 prints as "25" with no
                ' grouping or decimals.
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.ReorderLevel, "G")
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ReorderLevel.Text = formattedValue
            Else
                Me.ReorderLevel.Text = Global.ValraNix.Business.ProductsTable.ReorderLevel.Format(Global.ValraNix.Business.ProductsTable.ReorderLevel.DefaultValue, "G")
            End If
            If Me.ReorderLevel.Text Is Nothing OrElse Me.ReorderLevel.Text.Trim = "" Then
                Me.ReorderLevel.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetSupplierID()

            ' Display the SupplierID.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SupplierIDSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.SupplierID)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.SupplierID.Text = formattedValue
            Else
                Me.SupplierID.Text = Global.ValraNix.Business.ProductsTable.SupplierID.Format(Global.ValraNix.Business.ProductsTable.SupplierID.DefaultValue)
            End If
            If Me.SupplierID.Text Is Nothing OrElse Me.SupplierID.Text.Trim = "" Then
                Me.SupplierID.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetUnitPrice()

            ' Display the UnitPrice.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitPriceSpecified Then
                
                ' Custom .NET numeric format with a section for negatives: 1234.5 prints as
                ' "$1,234.50" and -18 prints as "($18.00)". The "$" is a literal character, so the
                ' current culture's currency symbol is not used.
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.UnitPrice, "$#,##0.00;($#,##0.00)")
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.UnitPrice.Text = formattedValue
            Else
                ' The default value is formatted with the same pattern so that blank and filled
                ' rows look alike.
                Me.UnitPrice.Text = Global.ValraNix.Business.ProductsTable.UnitPrice.Format(Global.ValraNix.Business.ProductsTable.UnitPrice.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            If Me.UnitPrice.Text Is Nothing OrElse Me.UnitPrice.Text.Trim = "" Then
                Me.UnitPrice.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetUnitsInStock()

            ' Display the UnitsInStock.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitsInStockSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.UnitsInStock, "G")
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.UnitsInStock.Text = formattedValue
            Else
                Me.UnitsInStock.Text = Global.ValraNix.Business.ProductsTable.UnitsInStock.Format(Global.ValraNix.Business.ProductsTable.UnitsInStock.DefaultValue, "G")
            End If
            If Me.UnitsInStock.Text Is Nothing OrElse Me.UnitsInStock.Text.Trim = "" Then
                Me.UnitsInStock.Text = "&nbsp;"
            End If          
        End Sub
        Public Overridable Sub SetUnitsOnOrder()

            ' Display the UnitsOnOrder.

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UnitsOnOrderSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(Global.ValraNix.Business.ProductsTable.UnitsOnOrder, "G")
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.UnitsOnOrder.Text = formattedValue
            Else
                Me.UnitsOnOrder.Text = Global.ValraNix.Business.ProductsTable.UnitsOnOrder.Format(Global.ValraNix.Business.ProductsTable.UnitsOnOrder.DefaultValue, "G")
            End If
            If Me.UnitsOnOrder.Text Is Nothing OrElse Me.UnitsOnOrder.Text.Trim = "" Then
                Me.UnitsOnOrder.Text = "&nbsp;"
            End If          
        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' To customize this function, override it in ProductsTableControlRow.

            Dim evaluator As FormulaEvaluator = New FormulaEvaluator()

            ' The formula is evaluated against this row's record unless the caller passes another
            ' record.
            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If

            evaluator.CallingControl = Me

            Dim value As Object = evaluator.Evaluate(formula)

            ' A null result becomes an empty string. The format argument is applied only when one
            ' is given; otherwise ToString is used.
            If value Is Nothing Then
                Return ""
            End If

            If Not format Is Nothing Then
                Return Global.ValraNix.Data.BaseFormulaUtils.Format(value, format)
            End If

            Return value.ToString()

        End Function

        Public Overridable Sub RegisterPostback()
            ' Registering the PostBack event.
       
        End Sub

        ''' <summary>
        ''' The order matters. LoadData reloads the stored record first, so GetUIData overlays the
        ''' UI values onto the latest database values rather than onto a copy that may be stale.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Saves the data in the user interface to the record in the database.
            Me.LoadData()
      
            ' Validate runs before any UI value reaches the record, so an exception thrown here
            ' stops the save before the record is touched.
            Me.Validate()

            ' The LoadData() + GetUIData() + Save() 
            ' paradigm ensures that you are saving the 
            ' most current data to the record.
        
            ' Load the data from the database into the data source object.
            ' This is done here to get the most recent data, in case it
            ' has changed since the page was originally loaded.  This call
            ' is required before the GetUIData() call.

          
            ' Populates the database record with data from the user interface.
            Me.GetUIData()

            ' Save the data into the database, but only if data has been changed.
            ' This check avoids unnecessary database update commands.
            If Me.DataSource.IsAnyValueChanged Then
        
                ' Perform the actual Save operation.
                Me.DataSource.Save()

                ' After saving the data to the database, update the table's DataChanged and ResetData 
                ' flags to indicate that its data has been changed.  The DataChanged flag (when set to True) 
                ' tells the table to requery the database when the table has its DataBind() method called.
                ' The ResetData flag (when set to True) tells the table loads its data into the user
                ' interface controls regardless of the fact that it is allready loaded.  Both flags are 
                ' usually set at the same time.

                ' Set the DataChanged property for the parent control object.
                
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
                ' GetParentControlObject is looked up by name. If this row is not inside a
                ' ProductsTableControl, the cast gives Nothing and setting the flag throws.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True
            End If

            ' Set the DataChanged flag to True.
            ' This ensures that the records in the table will be requeried when the table's DataBind() method is called.
            Me.DataChanged = True
            ' This row's own flags are set even when nothing was saved, so its next PreRender
            ' still reloads and rebinds it.
            Me.ResetData = True


        End Sub

        ''' <summary>
        ''' Each Get method has an empty body in this class. The record receives UI values only
        ''' where an override copies them, and the Save in SaveData runs only if IsAnyValueChanged
        ''' then reports a change.
        ''' </summary>
        Public Overridable Sub GetUIData()

            ' Populates the database record with data from the user 
            ' interface objects.  GetUIData() calls a method for each 
            ' user interface control in the row.

      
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
            ' This method retrieves the value from the 
            ' CategoryID user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetDiscontinued()
            ' This method retrieves the value from the 
            ' Discontinued user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetProductName()
            ' This method retrieves the value from the 
            ' ProductName user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetQuantityPerUnit()
            ' This method retrieves the value from the 
            ' QuantityPerUnit user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetReorderLevel()
            ' This method retrieves the value from the 
            ' ReorderLevel user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetSupplierID()
            ' This method retrieves the value from the 
            ' SupplierID user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetUnitPrice()
            ' This method retrieves the value from the 
            ' UnitPrice user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetUnitsInStock()
            ' This method retrieves the value from the 
            ' UnitsInStock user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub
        Public Overridable Sub GetUnitsOnOrder()
            ' This method retrieves the value from the 
            ' UnitsOnOrder user interface field and updates
            ' the database record.  However, you should not 
            ' modify the value in the database record here.  
            ' Modifying the database record should only be done as part of the Save operation.
        End Sub

        ''' <summary>
        ''' The row loads its record by RecordUniqueId alone, so no filter is supplied here.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

            Return Nothing
        End Function

        Public Overridable Sub Validate()
            ' To customize the validation, override this method in ProductsTableControlRow.
   
        End Sub

        ''' <summary>
        ''' Deletes by the key saved in ViewState, not by the current DataSource, so it works on a
        ''' postback before LoadData has run.
        ''' </summary>
        Public Overridable Sub Delete()

            ' If this is a new record, there is nothing to do.
            If Me.IsNewRecord Then
                ' A new record has no key in the database, and RecordUniqueId may not hold one.
                Exit Sub
            End If

            ' Get a key value to delete this record.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            ' Delete the row.
            Global.ValraNix.Business.BaseProductsTable.DeleteRecord(pkValue)

            ' After deleting the record, update the table's DataChanged 
            ' and ResetData flags to indicate that its data has been changed.  
            ' The DataChanged flag (when set to True) tells the table to requery 
            ' the database when the table has its DataBind() method called.
            ' The ResetData flag (when set to True) tells the table that you have
            ' prepared its data for DataBind and it does not have to requery the 
            ' database.  Setting ResetData to True while DataChanged is also 
            ' True is an error and will cause the DataBind method to throw
            ' an exception.  (Never set ResetData to True when DataChanged is also
            ' set to True.)

            ' Set the DataChanged property for the parent control object.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).DataChanged = True
            ' As in SaveData, both parent lookups require an enclosing ProductsTableControl.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ProductsTableControl"), ProductsTableControl).ResetData = True

        End Sub


        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' The PreRender event only fires before the page is saved.  If you need 
            ' to perform any initialization for every page access, do it here.

            Try
                ' A transaction is opened for the reload, and the Finally block always closes it,
                ' including when an exception is turned into an alert.
                DbUtils.StartTransaction()


                Me.RegisterPostback()
           
                ' The reload is triggered by the DataChanged or ResetData flags that SaveData
                ' sets, or by a page refresh.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse
                                        Me.DataChanged OrElse
                                        Me.ResetData) Then
            
                    ' Reload the data from the database and update the page.
                    ' Also, reload the data when the page is refreshed
                    ' to ensure that the grid contains the current data
                    ' If an error occured on the page, don't load the data
                    ' from the database or else the error message will be lost
                    ' and the end user will not know what when wrong.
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

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            ' The base call has to run first because it restores ViewState; until then the entries
            ' read below are not present.
            MyBase.LoadViewState(savedState)

            ' The value is stored as the text "True" or "False" by SaveViewState. A missing or
            ' blank entry leaves IsNewRecord at its default of True.
            Dim isNewRecordValue As String = ViewState("IsNewRecord")
            If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = ViewState("CheckSum")
            ' A blank stored checksum keeps the current value rather than clearing it.
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        Protected Overrides Function SaveViewState() As Object

            ' These entries must be written before MyBase.SaveViewState serializes ViewState;
            ' anything written afterwards would not reach the next postback.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()

        End Function


#Region "Helper Properties"
        
        Public ReadOnly Property CategoryID() As System.Web.UI.WebControls.Literal
            Get
                ' The control is searched for on every access and not cached. If the markup has no
                ' control of that id, the getter returns Nothing, and the Set method for that
                ' field throws when it sets Text.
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

        Public Overloads Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)

        End Function

        Public Overloads Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As Global.ValraNix.Business.ProductsRecord = Nothing
            Try
                ' A failure to get the record is ignored here. It matters only when the URL
                ' contains "{" placeholders that need record values.
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            ' A URL without placeholders is still evaluated, with a null record.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
      
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' Lookup order: the bound DataSource first, then a database read by RecordUniqueId. When
        ''' neither is available an exception is thrown.
        ''' </summary>
        Public Overridable Function GetRecord() As Global.ValraNix.Business.ProductsRecord
        
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
      
            If Not Me.RecordUniqueId Is Nothing Then
                Return Global.ValraNix.Business.BaseProductsTable.GetRecord(Me.RecordUniqueId, True)
            End If
      
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))

        End Function 

        ''' <summary>
        ''' The base Page is narrowed to BaseApplicationPage, so this row must be hosted on such a
        ''' page or this getter fails. LoadFocusScripts, ErrorOnPage and GetResourceValue are all
        ''' reached through it.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return MyBase.Page
            End Get
        End Property

        
#End Region

      

    End Class

#End Region

  
End Namespace
