#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.SearchCustomers
  
''' <summary>
''' One row of the customer's orders list. It shows a single OrdersRecord in read-only literals, and
''' it keeps the order's key in ViewState so the copy, edit, view and delete buttons can act on it
''' after a postback.
''' </summary>
Public Class BaseOrdersTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Section 1: Do not modify this section."

        Public Overridable Property PreviousUIData() As Hashtable = New Hashtable
        
        ''' <summary>
        ''' This flag round-trips through ViewState in SaveViewState and LoadViewState, and Delete
        ''' does nothing while it is True.
        ''' </summary>
        Public Overridable Property IsNewRecord() As Boolean = true
        ''' <summary>
        ''' Setting either flag makes Control_PreRender reload and rebind the row.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean = false
        Public Overridable Property ResetData() As Boolean = false
        
        public property RecordUniqueId() As String
            Get
                ' A value that is Nothing or blank means the row holds no stored order, and
                ' LoadData then creates a new record.
                Return CType(ViewState("BaseOrdersTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseOrdersTableControlRow_Rec") = value
            End Set
        End Property
    
        Public Property DataSource() As ValraNix.Business.OrdersRecord
            Get
                Return _DataSource
            End Get
            Set(ByVal value As ValraNix.Business.OrdersRecord)
                _DataSource = value
            End Set
        End Property
        Private _DataSource As ValraNix.Business.OrdersRecord

        ''' <summary>
        ''' The checksum is carried across postbacks in ViewState under "CheckSum".
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal Value As String)
                _checkSum = Value
            End Set
        End Property
        Private _checkSum As String

        Public Property TotalPages() As Integer
        Public Property PageIndex() As Integer
        Public Property DisplayLastPage() As Boolean

        ' Your derived class should override this method if you wish to bind your record to controls. This implementation
        ' is designed to just "bind" your primary key if you have saved it as the record id in the HTML.
        Public Overrides Sub DataBind()
            MyBase.DataBind
                         
            ' MyBase.DataBind has already run for the child controls when this returns. With no
            ' record, the field literals, IsNewRecord and RecordUniqueId keep their previous
            ' values.
            If DataSource Is Nothing Then Return
            Call Me.SetCreatedBy()
            Call Me.SetCreatedByLabel()
            Call Me.SetCreatedOn()
            Call Me.SetCreatedOnLabel()
            Call Me.SetEmployeeID()
            Call Me.SetFreight()
            Call Me.SetOrderDate()
            Call Me.SetRequiredDate()
            Call Me.SetShipAddress()
            Call Me.SetShipCity()
            Call Me.SetShipCountry()
            Call Me.SetShipName()
            Call Me.SetShippedDate()
            Call Me.SetShipPostalCode()
            Call Me.SetShipRegion()
            Call Me.SetShipVia()
            Call Me.SetUpdatedBy()
            Call Me.SetUpdatedByLabel()
            Call Me.SetUpdatedOn()
            Call Me.SetUpdatedOnLabel()
            
            ' IsNewRecord is reset to True on every bind, and only a record that already exists in
            ' the database clears it and gets an id. A record that was never created therefore
            ' leaves any earlier RecordUniqueId in place while being marked new.
            Me.IsNewRecord = True
            If DataSource.IsCreated Then
                Dim pk As BaseClasses.Data.PrimaryKeyRecord = CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord)
                Me.IsNewRecord = False
                    
                ' The key is kept as an XML string in ViewState so it survives the postback.
                ' Delete turns it back into a key with KeyValue.XmlToKey, and LoadData and
                ' GetRecord pass it to BaseOrdersTable.GetRecord. Whatever format is written here
                ' must stay readable by those three.
                Me.RecordUniqueId = pk.GetID().ToXmlString()
            End If
                
                
            Dim IsFirstTimeLoad As Boolean = False
        
        End Sub
        
        Public Overridable Sub SetCreatedBy()
            ' The "Specified" flag separates a value that is set from one that is absent. An
            ' absent value, or no record at all, shows the column's default value instead.
            If DataSource IsNot Nothing AndAlso DataSource.CreatedBySpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.CreatedBy)
                ' A Literal renders its Text as-is, so stored values are HTML-encoded here before
                ' display. Any change that skips this step lets record text become markup.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CreatedBy.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.CreatedBy.Text = BaseOrdersTable.CreatedBy.Format(BaseOrdersTable.CreatedBy.DefaultValue)
            End If
            ' This check runs after encoding, so "&nbsp;" is written unencoded and renders as a
            ' space. That keeps an empty or blank value from collapsing the cell, and it applies
            ' to the default-value branch too.
            If Me.CreatedBy.Text Is Nothing OrElse Me.CreatedBy.Text.Trim = "" Then
                    Me.CreatedBy.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetCreatedOn()
            If DataSource IsNot Nothing AndAlso DataSource.CreatedOnSpecified Then      
                ' The "d" pattern gives the short date for the current culture and drops the time
                ' part.
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.CreatedOn, "d")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CreatedOn.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.CreatedOn.Text = BaseOrdersTable.CreatedOn.Format(BaseOrdersTable.CreatedOn.DefaultValue, "d")
            End If
            If Me.CreatedOn.Text Is Nothing OrElse Me.CreatedOn.Text.Trim = "" Then
                    Me.CreatedOn.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetEmployeeID()
            If DataSource IsNot Nothing AndAlso DataSource.EmployeeIDSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.EmployeeID)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.EmployeeID.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.EmployeeID.Text = BaseOrdersTable.EmployeeID.Format(BaseOrdersTable.EmployeeID.DefaultValue)
            End If
            If Me.EmployeeID.Text Is Nothing OrElse Me.EmployeeID.Text.Trim = "" Then
                    Me.EmployeeID.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetFreight()
            If DataSource IsNot Nothing AndAlso DataSource.FreightSpecified Then      
                ' Positive and negative values use separate sections of this format string. For
                ' example, 1234.5 shows as "$1,234.50" and -1234.5 shows as "($1,234.50)". The "$"
                ' is a literal character, not the culture's currency symbol.
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Freight.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.Freight.Text = BaseOrdersTable.Freight.Format(BaseOrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            If Me.Freight.Text Is Nothing OrElse Me.Freight.Text.Trim = "" Then
                    Me.Freight.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetOrderDate()
            If DataSource IsNot Nothing AndAlso DataSource.OrderDateSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.OrderDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.OrderDate.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.OrderDate.Text = BaseOrdersTable.OrderDate.Format(BaseOrdersTable.OrderDate.DefaultValue)
            End If
            If Me.OrderDate.Text Is Nothing OrElse Me.OrderDate.Text.Trim = "" Then
                    Me.OrderDate.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetRequiredDate()
            If DataSource IsNot Nothing AndAlso DataSource.RequiredDateSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.RequiredDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.RequiredDate.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.RequiredDate.Text = BaseOrdersTable.RequiredDate.Format(BaseOrdersTable.RequiredDate.DefaultValue)
            End If
            If Me.RequiredDate.Text Is Nothing OrElse Me.RequiredDate.Text.Trim = "" Then
                    Me.RequiredDate.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipAddress()
            If DataSource IsNot Nothing AndAlso DataSource.ShipAddressSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShipAddress)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipAddress.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShipAddress.Text = BaseOrdersTable.ShipAddress.Format(BaseOrdersTable.ShipAddress.DefaultValue)
            End If
            If Me.ShipAddress.Text Is Nothing OrElse Me.ShipAddress.Text.Trim = "" Then
                    Me.ShipAddress.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipCity()
            If DataSource IsNot Nothing AndAlso DataSource.ShipCitySpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShipCity)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipCity.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShipCity.Text = BaseOrdersTable.ShipCity.Format(BaseOrdersTable.ShipCity.DefaultValue)
            End If
            If Me.ShipCity.Text Is Nothing OrElse Me.ShipCity.Text.Trim = "" Then
                    Me.ShipCity.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipCountry()
            If DataSource IsNot Nothing AndAlso DataSource.ShipCountrySpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShipCountry)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipCountry.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShipCountry.Text = BaseOrdersTable.ShipCountry.Format(BaseOrdersTable.ShipCountry.DefaultValue)
            End If
            If Me.ShipCountry.Text Is Nothing OrElse Me.ShipCountry.Text.Trim = "" Then
                    Me.ShipCountry.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipName()
            If DataSource IsNot Nothing AndAlso DataSource.ShipNameSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShipName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipName.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShipName.Text = BaseOrdersTable.ShipName.Format(BaseOrdersTable.ShipName.DefaultValue)
            End If
            If Me.ShipName.Text Is Nothing OrElse Me.ShipName.Text.Trim = "" Then
                    Me.ShipName.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShippedDate()
            If DataSource IsNot Nothing AndAlso DataSource.ShippedDateSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShippedDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShippedDate.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShippedDate.Text = BaseOrdersTable.ShippedDate.Format(BaseOrdersTable.ShippedDate.DefaultValue)
            End If
            If Me.ShippedDate.Text Is Nothing OrElse Me.ShippedDate.Text.Trim = "" Then
                    Me.ShippedDate.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipPostalCode()
            If DataSource IsNot Nothing AndAlso DataSource.ShipPostalCodeSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShipPostalCode)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipPostalCode.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShipPostalCode.Text = BaseOrdersTable.ShipPostalCode.Format(BaseOrdersTable.ShipPostalCode.DefaultValue)
            End If
            If Me.ShipPostalCode.Text Is Nothing OrElse Me.ShipPostalCode.Text.Trim = "" Then
                    Me.ShipPostalCode.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipRegion()
            If DataSource IsNot Nothing AndAlso DataSource.ShipRegionSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShipRegion)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipRegion.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShipRegion.Text = BaseOrdersTable.ShipRegion.Format(BaseOrdersTable.ShipRegion.DefaultValue)
            End If
            If Me.ShipRegion.Text Is Nothing OrElse Me.ShipRegion.Text.Trim = "" Then
                    Me.ShipRegion.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipVia()
            If DataSource IsNot Nothing AndAlso DataSource.ShipViaSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShipVia)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipVia.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.ShipVia.Text = BaseOrdersTable.ShipVia.Format(BaseOrdersTable.ShipVia.DefaultValue)
            End If
            If Me.ShipVia.Text Is Nothing OrElse Me.ShipVia.Text.Trim = "" Then
                    Me.ShipVia.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUpdatedBy()
            If DataSource IsNot Nothing AndAlso DataSource.UpdatedBySpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.UpdatedBy)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.UpdatedBy.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.UpdatedBy.Text = BaseOrdersTable.UpdatedBy.Format(BaseOrdersTable.UpdatedBy.DefaultValue)
            End If
            If Me.UpdatedBy.Text Is Nothing OrElse Me.UpdatedBy.Text.Trim = "" Then
                    Me.UpdatedBy.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUpdatedOn()
            If DataSource IsNot Nothing AndAlso DataSource.UpdatedOnSpecified Then      
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.UpdatedOn, "d")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.UpdatedOn.Text = formattedValue
            Else
                ' If the record is not loaded or is new, use the default value as specified on the Field Properties dialog
                Me.UpdatedOn.Text = BaseOrdersTable.UpdatedOn.Format(BaseOrdersTable.UpdatedOn.DefaultValue, "d")
            End If
            If Me.UpdatedOn.Text Is Nothing OrElse Me.UpdatedOn.Text.Trim = "" Then
                    Me.UpdatedOn.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetCreatedByLabel()
            Me.CreatedByLabel.Text = Me.EvaluateFormula("""Created By:""", Nothing, Nothing)
        End Sub

        Public Overridable Sub SetCreatedOnLabel()
            ' The formula is a quoted string expression, and the "<br>" prefix puts the label on a
            ' new line. Label renders its Text without encoding, so the tag takes effect.
            Me.CreatedOnLabel.Text = Me.EvaluateFormula("""<br>"" + ""Created On:""", Nothing, Nothing)
        End Sub

        Public Overridable Sub SetUpdatedByLabel()
            Me.UpdatedByLabel.Text = Me.EvaluateFormula("""<br>"" + ""Updated By: """, Nothing, Nothing)
        End Sub

        Public Overridable Sub SetUpdatedOnLabel()
            Me.UpdatedOnLabel.Text = Me.EvaluateFormula("""<br>"" + ""Updated On: """, Nothing, Nothing)
        End Sub


        ''' <summary>
        ''' When no record is passed in, the formula is evaluated against this row's DataSource. A
        ''' Nothing result becomes "". The format is applied only when one is given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As New FormulaEvaluator()
            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            evaluator.CallingControl = Me
            
            Dim result As Object = evaluator.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            End If
            If format IsNot Nothing Then
                Return BaseFormulaUtils.Format(result, format)
            End If
            Return result.ToString()
        End Function
        
        ' Since the child row has some UI, it must participate in the saving process. 
        Public Overridable Sub RegisterPostback()
        End Sub

        ' Your derived class should override this method if you wish to save form values into the record
        Public Overridable Sub SaveData()
            ' SaveData reloads the record from RecordUniqueId before anything else, or starts a
            ' new OrdersRecord when the id is blank. Values in DataSource from earlier in the
            ' request are therefore discarded.
            LoadData()   ' load the data object
            
            ' Try to load the ForeignKey value from the parent if it is not set.
            ' Look in the parent to see if it has a DataSource property that matches
            ' the foreign key type for this child record.
            Dim parent As CustomersRecordControl = CType(Me.Page.FindControlRecursively("CustomersRecordControl"), CustomersRecordControl)
            ' The parent customer control is looked up by the ID "CustomersRecordControl" anywhere
            ' on the page. The parent is loaded only if it has not loaded itself yet.
            If Not IsNothing(parent) AndAlso IsNothing(parent.DataSource) Then
                parent.LoadData()
            End If
            ' An order cannot be saved without its customer. The exception message comes from the
            ' "Err:NoParentRecId" resource.
            If IsNothing(parent) OrElse IsNothing(parent.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix")) ' Cannot save this item without specifying a master record id
            End If
            'Start of ValidateRequiredForeignkeyValue 
            CType(Me.DataSource, ValraNix.Business.OrdersRecord).CustomerID = _
                    CType(parent.DataSource, ValraNix.Business.CustomersRecord).CustomerID
            'End of ValidateRequiredForeignkeyValue 
            
            Validate()

            GetUIData()
            ' Save runs only when some field value changed, so an unchanged row causes no database
            ' write.
            If CType(Me.DataSource, BaseClasses.Data.BaseRecord).IsAnyValueChanged Then
                
                Me.DataSource.Save()
                ' These flags on the enclosing OrdersTableControl make the whole table reload, so
                ' the list reflects the save.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
            End If
            
              
            ' These flags are set even when nothing was saved. They always make Control_PreRender
            ' reload and rebind this row.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub
        
        ' Gets all the values of the UI controls and places them within the fields of
        ' the DataSource.
        Public Overridable Sub GetUIData()
            ' The order of these calls follows the column order. Each Get method fills one field
            ' of DataSource from its control.
            Call Me.GetCreatedBy()
            Call Me.GetCreatedOn()
            Call Me.GetEmployeeID()
            Call Me.GetFreight()
            Call Me.GetOrderDate()
            Call Me.GetRequiredDate()
            Call Me.GetShipAddress()
            Call Me.GetShipCity()
            Call Me.GetShipCountry()
            Call Me.GetShipName()
            Call Me.GetShippedDate()
            Call Me.GetShipPostalCode()
            Call Me.GetShipRegion()
            Call Me.GetShipVia()
            Call Me.GetUpdatedBy()
            Call Me.GetUpdatedOn()

        End Sub

        Public Overridable Sub GetCreatedBy()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetCreatedOn()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetEmployeeID()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetFreight()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetOrderDate()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetRequiredDate()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShipAddress()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShipCity()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShipCountry()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShipName()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShippedDate()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShipPostalCode()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShipRegion()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetShipVia()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetUpdatedBy()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub

        Public Overridable Sub GetUpdatedOn()
            ' NOTE: For Dropdowns, you must map the list of items on the UI to those in the DataSource.
            '       You may need to customize this function to get your UI values to the record properly.
            
            
        End Sub
        ' Create a where clause for a query that uses the data from the currently displayed record as the key.
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Return Nothing
        End Function

        ' This loads the data from the database into the data source object.
        ' If you need to specify any joins or sub-queries in order to
        ' obtain the correct record for this page, you will need to modify the YourRecord method
        ' (in record.vb) instead of here. This method should remain relatively unchanged unless you have a 
        ' search record on your page or are populating multiple data sources on one page.
        Public Overridable Sub LoadData()
            ' A non-blank RecordUniqueId means an existing order, which is fetched from the
            ' database. Otherwise a new, empty OrdersRecord becomes the DataSource.
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = ValraNix.Business.BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Me.DataSource = New ValraNix.Business.OrdersRecord()
        End Sub
    
        ' Your derived class should override this method if you wish to provide custom validation
        ' or other actions prior to record deletion.
        Public Overridable Sub Validate()
        End Sub
        

        ' This deletes the record and expects that you have a Where Clause that
       '  identifies what record to load.  You may want to override this method
        ' to provide for "foreign key cascade" or other dependencies.
        Public Overridable Sub Delete()
            ' A new record has never been stored, so there is nothing to delete and no key to
            ' read.
            If Me.IsNewRecord Then
                                                           
                Return
            End If
            
            Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
            ValraNix.Business.BaseOrdersTable.DeleteRecord(pk)
            ' The enclosing table is flagged so that it reloads and the deleted row disappears.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
 
        End Sub
        
'Param "arg" is an optional json string to pass to the redirected url at runtime.
'Param "bEncrypt", if true, will encrypt every query string name/value using the Encrypt/Decrypt passphrase setting in Web.Config
        Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
             ' Try to get the current record. Note: the record should already be loaded by the inherited page.
             Dim rec As ValraNix.Business.OrdersRecord = Nothing
             ' Any failure to get the record is swallowed here. A missing record only matters when
             ' the URL contains a "{" token that needs record values, and then the
             ' "Err:RecDataSrcNotInitialized" message is thrown instead.
             Try
                 rec = Me.GetRecord()
             Catch ex As Exception
             End Try
             If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
   
            ' The record passed here may be Nothing when the URL has no "{" tokens.
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ' Returns the data source record as an ValraNix.Business.OrdersRecord.
        ' 
        Public Overridable Function GetRecord() As ValraNix.Business.OrdersRecord
                ' GetRecord prefers the DataSource already loaded. Otherwise it fetches the record
                ' by RecordUniqueId without storing the result in DataSource, so repeated calls
                ' fetch again. It returns Nothing when there is neither a DataSource nor an id.
                If Not Me.DataSource Is Nothing Then
                    Return Me.DataSource
                End If
                
                If Not Me.RecordUniqueId Is Nothing Then
                    Return ValraNix.Business.BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
                End If
                Return Nothing
        End Function


        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' Focus scripts are registered for this row's controls on every load.
            Me.Page.LoadFocusScripts(Me)
                   
            ' The delete button's client onClick returns the result of confirm(). A false return
            ' cancels the postback, so OrdersRowDeleteButton_Click runs only after the user
            ' presses OK. The message text comes from the "DeleteRecordConfirm" resource.
            Me.OrdersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" + Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") + "'));")
            ' These handlers are attached in code, not in markup, so they must be attached again
            ' on every request. Postback click events are raised after Load, so attaching them
            ' here in Control_Load is early enough. Moving this to PreRender would make the
            ' buttons stop firing.
            AddHandler Me.OrdersRowCopyButton.Click, AddressOf OrdersRowCopyButton_Click
            AddHandler Me.OrdersRowDeleteButton.Click, AddressOf OrdersRowDeleteButton_Click
            AddHandler Me.OrdersRowEditButton.Click, AddressOf OrdersRowEditButton_Click
            AddHandler Me.OrdersRowViewButton.Click, AddressOf OrdersRowViewButton_Click
        End Sub
    
        Protected Overridable Sub Control_PreRender(ByVal sender as object, ByVal e as System.EventArgs) Handles MyBase.PreRender
            Try
                ' Reloading in PreRender runs inside its own transaction. EndTransaction in the
                ' Finally pairs with this StartTransaction on every path.
                BaseClasses.Utils.DbUtils.StartTransaction()
                Call Me.RegisterPostback()
                

                ' The row is not rebound when the page already has an error. This leaves the error
                ' state in place. Otherwise the row rebinds on a refresh or when SaveData or
                ' another step set DataChanged or ResetData.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the data source.
                    LoadData()
                    DataBind()
                End If
      
              Catch ex as Exception
                ' Exceptions are not rethrown. They are shown to the user as a script alert
                ' registered under the key "BUTTON_CLICK_MESSAGE".
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
              End Try
        End Sub


        ' Set the rowid values in the ViewState for use during postback.
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
               
            ' IsNewRecord is stored as "True" or "False" by SaveViewState and read back with
            ' Boolean.Parse. A missing or blank entry leaves the property at its default of True.
            Dim isNewRecord As  String = CType(ViewState("IsNewRecord"), String)
            If Not (isNewRecord Is Nothing) AndAlso  isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If

            Dim rrowIds As String = CType(ViewState("CheckSum"), String)
            If Not (rrowIds Is Nothing) AndAlso  rrowIds.Trim <> "" Then
                Me.CheckSum = rrowIds
            End If
        End Sub
    
        Protected Overrides Function SaveViewState() As Object
            ' The values are written into ViewState before MyBase.SaveViewState runs, so they are
            ' included in the state it returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
               
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for button clicks


        ' event handler for ImageButton
        Public Overridable Sub OrdersRowCopyButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
                
            ' CommandName: Copy to new record
            Dim url As String = "../Orders/AddOrders.aspx?Orders={PK}"
                  
            Dim formUID As String = Nothing
            Dim bSuccess As Boolean = True
            Dim formKeys As String = Nothing
            Dim arglist As String = Nothing
            Dim strOrdersParams As String = Nothing
              
            Try
                BaseClasses.Utils.DbUtils.StartTransaction()
                'Warning!!! 
                ' Replace the second and third argument to the call to ModifyRedirectUrl() with the appropriate values
                ' The second argument is sent in for the field Copy - Parameter of the CommandField 
                ' The third argument should be set to false if you do not want the field values of the current record to be added to the query string.
                url = Me.ModifyRedirectUrl(url, "",False)
                ' The first ModifyRedirectUrl call goes through this row and passes Me. Tokens
                ' such as {PK} are filled from this row's order, not from another record on the
                ' page. The page-level call then processes the result.
                url = Me.Page.ModifyRedirectUrl(url, "",False)
            
                ' No exceptions.  Commit the transaction 
                Me.Page.CommitTransaction(sender)
              
            Catch ex As Exception
                ' On failure, bSuccess is False, so no redirect happens and the error is shown as
                ' an alert instead.
                Me.Page.RollBackTransaction(sender)
                
                ' An error has occurred.
                 bSuccess = False
                Me.Page.ErrorOnPage = True
                  
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try

            ' Only transfer if the transaction was successful
            If bSuccess Then
                Me.Page.ShouldSaveControlsToSession = True
                ' Response.Redirect(url) ends the response by throwing ThreadAbortException. It is
                ' called here, after the Try block, because inside the Try the Catch would treat
                ' that exception as a failure and roll back. ShouldSaveControlsToSession is set
                ' first so it is in place before the response ends.
                Me.Page.Response.Redirect(url)
            ElseIf Not formUID Is Nothing AndAlso Not bSuccess Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
        ' event handler for ImageButton
        Public Overridable Sub OrdersRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
                
            ' CommandName: Delete
            Try
                BaseClasses.Utils.DbUtils.StartTransaction()
                
                ' A browser refresh can resubmit the last postback. Delete is skipped when the
                ' page detects a refresh, so the same click does not delete twice. The transaction
                ' is still committed either way.
                If Not Me.Page.IsPageRefresh Then
            
                    Call Me.Delete()
                                
                    
                End If
                
                Me.Page.CommitTransaction(sender)
          
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                
                ' ErrorOnPage stops Control_PreRender from reloading and rebinding this row after
                ' the failed delete.
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
        End Sub
        ' event handler for ImageButton
        Public Overridable Sub OrdersRowEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
                
            ' CommandName: Edit
            Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
                  
            Dim formUID As String = Nothing
            Dim bSuccess As Boolean = True
            Dim formKeys As String = Nothing
            Dim arglist As String = Nothing
            Dim strOrdersParams As String = Nothing
              
            Try
                BaseClasses.Utils.DbUtils.StartTransaction()
                'Warning!!! 
                ' Replace the second and third argument to the call to ModifyRedirectUrl() with the appropriate values
                ' The second argument is sent in for the field Details Page - Parameter of the CommandField 
                ' The third argument should be set to false if you do not want the field values of the current record to be added to the query string.
                url = Me.ModifyRedirectUrl(url, "",False)
                ' This is the same two-step URL evaluation as in the copy handler, here producing
                ' the edit page URL for this row's order.
                url = Me.Page.ModifyRedirectUrl(url, "",False)
            
                ' No exceptions.  Commit the transaction 
                Me.Page.CommitTransaction(sender)
              
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                
                ' An error has occurred.
                 bSuccess = False
                Me.Page.ErrorOnPage = True
                  
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try

            ' Only transfer if the transaction was successful
            If bSuccess Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf Not formUID Is Nothing AndAlso Not bSuccess Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
        ' event handler for ImageButton
        Public Overridable Sub OrdersRowViewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
                
            ' CommandName: View Details
            Dim url As String = "../Orders/ShowOrders.aspx?Orders={PK}"
                  
            Dim formUID As String = Nothing
            Dim bSuccess As Boolean = True
            Dim formKeys As String = Nothing
            Dim arglist As String = Nothing
            Dim strOrdersParams As String = Nothing
              
            Try
                BaseClasses.Utils.DbUtils.StartTransaction()
                'Warning!!! 
                ' Replace the second and third argument to the call to ModifyRedirectUrl() with the appropriate values
                ' The second argument is sent in for the field View Details - Parameter of the CommandField 
                ' The third argument should be set to false if you do not want the field values of the current record to be added to the query string.
                url = Me.ModifyRedirectUrl(url, "",False)
                ' This is the same two-step URL evaluation as in the copy handler, here producing
                ' the details page URL for this row's order.
                url = Me.Page.ModifyRedirectUrl(url, "",False)
            
                ' No exceptions.  Commit the transaction 
                Me.Page.CommitTransaction(sender)
              
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                
                ' An error has occurred.
                 bSuccess = False
                Me.Page.ErrorOnPage = True
                  
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try

            ' Only transfer if the transaction was successful
            If bSuccess Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf Not formUID Is Nothing AndAlso Not bSuccess Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub

       
        ''' <summary>
        ''' Each control property searches the row's child controls by ID on every access. When the
        ''' ID is absent from the markup, the property returns Nothing and the Set methods fail on
        ''' .Text.
        ''' </summary>
        Public ReadOnly Property CreatedBy() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedBy"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property CreatedByLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedByLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property
        Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property
        Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property Freight() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property OrdersRecordRowSelection() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        Public ReadOnly Property OrdersRowCopyButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowCopyButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property OrdersRowDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property OrdersRowEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property OrdersRowViewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowViewButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShipCity() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCity"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShipCountry() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountry"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShipName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShipPostalCode() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipPostalCode"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShipRegion() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipRegion"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property ShipVia() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipVia"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property UpdatedBy() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedBy"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property UpdatedByLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedByLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property
        Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            ' Passing Me lets the page resolve URL tokens against this row's record.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ' overloading for convenience.
        Public ReadOnly Shadows Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                ' This cast throws InvalidCastException if the row is placed on a page that does
                ' not derive from BaseApplicationPage.
                Return CType(MyBase.Page,ValraNix.UI.BaseApplicationPage)
            End Get
        End Property
#End Region

    
End Class
  
End Namespace
