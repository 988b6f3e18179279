' Shows one order record as a row of read-only text inside an orders table, and can save or delete
' that record. LoadData picks the record, either by the key kept in RecordUniqueId or as a new
' unsaved OrdersRecord. DataBind then calls one Set method per field; each one formats the value,
' HTML-encodes it and writes it to a Literal or Label that is found by id. On PreRender the
' control reloads and rebinds inside a database transaction when the page was refreshed or a flag
' asks for it. SaveData and Delete set the parent OrdersTableControl's DataChanged and ResetData
' flags so the table reloads its rows. IsNewRecord, CheckSum and RecordUniqueId are kept in
' ViewState between postbacks; DataSource and the paging values are kept only for the current
' request.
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

Namespace Controls.PrintCustomers

    ''' <summary>
    ''' The BaseOrdersTableControlRow class is the User Interface class for the base user controls associated with each 
    ''' record in the OrdersTableControl
    ''' </summary>
    Public Class BaseOrdersTableControlRow
        Inherits BaseApplicationRecordControl

#Region "Section 2: Do not modify this section."


        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            ' Uses the shadowed Page property, so the hosting page must be a BaseApplicationPage
            ' or the cast inside that property throws.
            Page.LoadFocusScripts(Me)

        End Sub


        ''' <summary>
        ''' A key that is only whitespace counts as no key, so LoadData assigns a new, unsaved
        ''' OrdersRecord instead of querying the table. SaveData also calls this method first, so a
        ''' save always starts from the stored record and not from whatever DataSource held before.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table.
            If (Not Me.RecordUniqueId Is Nothing) AndAlso (Me.RecordUniqueId.Trim <> "") Then
                ' The early Return is needed; without it the fetched record would be replaced at
                ' once by the new empty record below.
                Me.DataSource = Business.OrdersTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            Me.DataSource = New OrdersRecord()


        End Sub

        ''' <summary>
        ''' Every Set method reads DataSource, so LoadData (or some other way of setting DataSource)
        ''' must run before this method. PreRender does this by calling LoadData right before
        ''' DataBind.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to 
            ' the values from the database record, by calling the Set methods for 
            ' all of the user interface controls.  The Set methods are also
            ' responsible for setting any granular projection settings as well.
            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' A missing record leaves every control and IsNewRecord exactly as they were,
                ' instead of showing default values.
                Return
            End If

            ' Call the Set methods for each controls on the panel
            Me.SetCreatedBy()
            Me.SetCreatedByLabel()
            Me.SetCreatedOn()
            Me.SetCreatedOnLabel()
            Me.SetEmployeeID()
            Me.SetFreight()
            Me.SetOrderDate()
            Me.SetRequiredDate()
            Me.SetShipAddress()
            Me.SetShipCity()
            Me.SetShipCountry()
            Me.SetShipName()
            Me.SetShippedDate()
            Me.SetShipPostalCode()
            Me.SetShipRegion()
            Me.SetShipVia()
            Me.SetUpdatedBy()
            Me.SetUpdatedByLabel()
            Me.SetUpdatedOn()
            Me.SetUpdatedOnLabel()

            ' setting this here (rather than above) in case it throws an error during databind

            Me.IsNewRecord = True
            ' Only a record that reports IsCreated, meaning it already exists in storage, counts
            ' as existing. Its key is stored again as XML text, the same form that LoadData and
            ' GetRecord pass to OrdersTable.GetRecord and that Delete turns back into a key with
            ' KeyValue.XmlToKey.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If

            Dim processingOrder As Boolean = False

        End Sub

        ''' <summary>
        ''' Every Set method below follows the same pattern. If the field is set on the record, its
        ''' formatted value is HTML-encoded and shown. Otherwise the column's default value is
        ''' formatted and shown; that text is not encoded. Text that ends up Nothing or only
        ''' whitespace becomes a non-breaking space.
        ''' </summary>
        Public Overridable Sub SetCreatedBy()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreatedBySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.CreatedBy)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CreatedBy.Text = formattedValue
            Else
                Me.CreatedBy.Text = OrdersTable.CreatedBy.Format(OrdersTable.CreatedBy.DefaultValue)
            End If
            If Me.CreatedBy.Text Is Nothing OrElse Me.CreatedBy.Text.Trim = "" Then
                ' This is written after the encoding step, so it renders as a real non-breaking
                ' space and not as the visible text "&nbsp;". It keeps the cell from collapsing
                ' when the field is empty.
                Me.CreatedBy.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetCreatedOn()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreatedOnSpecified Then
                ' Created and updated dates pass "d" as an explicit format string. OrderDate,
                ' RequiredDate and ShippedDate pass none, so those use whatever format the column
                ' itself defines.
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.CreatedOn, "d")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CreatedOn.Text = formattedValue
            Else
                Me.CreatedOn.Text = OrdersTable.CreatedOn.Format(OrdersTable.CreatedOn.DefaultValue, "d")
            End If
            If Me.CreatedOn.Text Is Nothing OrElse Me.CreatedOn.Text.Trim = "" Then
                Me.CreatedOn.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetEmployeeID()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployeeIDSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.EmployeeID)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.EmployeeID.Text = formattedValue
            Else
                Me.EmployeeID.Text = OrdersTable.EmployeeID.Format(OrdersTable.EmployeeID.DefaultValue)
            End If
            If Me.EmployeeID.Text Is Nothing OrElse Me.EmployeeID.Text.Trim = "" Then
                Me.EmployeeID.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetFreight()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FreightSpecified Then
                ' The two sections separated by ";" format positive and negative amounts
                ' differently. Read as a .NET custom numeric format, 1234.5 becomes "$1,234.50"
                ' and -12.3 becomes "($12.30)". HtmlEncode does not change these characters.
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Freight.Text = formattedValue
            Else
                ' The default value uses the same currency format, so an order with no freight
                ' still shows in the same style, for example "$0.00" if the default is zero.
                Me.Freight.Text = OrdersTable.Freight.Format(OrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            If Me.Freight.Text Is Nothing OrElse Me.Freight.Text.Trim = "" Then
                Me.Freight.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetOrderDate()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.OrderDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.OrderDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.OrderDate.Text = formattedValue
            Else
                Me.OrderDate.Text = OrdersTable.OrderDate.Format(OrdersTable.OrderDate.DefaultValue)
            End If
            If Me.OrderDate.Text Is Nothing OrElse Me.OrderDate.Text.Trim = "" Then
                Me.OrderDate.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetRequiredDate()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RequiredDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.RequiredDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.RequiredDate.Text = formattedValue
            Else
                Me.RequiredDate.Text = OrdersTable.RequiredDate.Format(OrdersTable.RequiredDate.DefaultValue)
            End If
            If Me.RequiredDate.Text Is Nothing OrElse Me.RequiredDate.Text.Trim = "" Then
                Me.RequiredDate.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipAddress()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipAddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipAddress)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipAddress.Text = formattedValue
            Else
                Me.ShipAddress.Text = OrdersTable.ShipAddress.Format(OrdersTable.ShipAddress.DefaultValue)
            End If
            If Me.ShipAddress.Text Is Nothing OrElse Me.ShipAddress.Text.Trim = "" Then
                Me.ShipAddress.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipCity()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCitySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCity)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipCity.Text = formattedValue
            Else
                Me.ShipCity.Text = OrdersTable.ShipCity.Format(OrdersTable.ShipCity.DefaultValue)
            End If
            If Me.ShipCity.Text Is Nothing OrElse Me.ShipCity.Text.Trim = "" Then
                Me.ShipCity.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipCountry()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCountrySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCountry)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipCountry.Text = formattedValue
            Else
                Me.ShipCountry.Text = OrdersTable.ShipCountry.Format(OrdersTable.ShipCountry.DefaultValue)
            End If
            If Me.ShipCountry.Text Is Nothing OrElse Me.ShipCountry.Text.Trim = "" Then
                Me.ShipCountry.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipName()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipName.Text = formattedValue
            Else
                Me.ShipName.Text = OrdersTable.ShipName.Format(OrdersTable.ShipName.DefaultValue)
            End If
            If Me.ShipName.Text Is Nothing OrElse Me.ShipName.Text.Trim = "" Then
                Me.ShipName.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShippedDate()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShippedDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShippedDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShippedDate.Text = formattedValue
            Else
                Me.ShippedDate.Text = OrdersTable.ShippedDate.Format(OrdersTable.ShippedDate.DefaultValue)
            End If
            If Me.ShippedDate.Text Is Nothing OrElse Me.ShippedDate.Text.Trim = "" Then
                Me.ShippedDate.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipPostalCode()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipPostalCodeSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipPostalCode)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipPostalCode.Text = formattedValue
            Else
                Me.ShipPostalCode.Text = OrdersTable.ShipPostalCode.Format(OrdersTable.ShipPostalCode.DefaultValue)
            End If
            If Me.ShipPostalCode.Text Is Nothing OrElse Me.ShipPostalCode.Text.Trim = "" Then
                Me.ShipPostalCode.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipRegion()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipRegionSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipRegion)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipRegion.Text = formattedValue
            Else
                Me.ShipRegion.Text = OrdersTable.ShipRegion.Format(OrdersTable.ShipRegion.DefaultValue)
            End If
            If Me.ShipRegion.Text Is Nothing OrElse Me.ShipRegion.Text.Trim = "" Then
                Me.ShipRegion.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetShipVia()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipViaSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipVia)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipVia.Text = formattedValue
            Else
                Me.ShipVia.Text = OrdersTable.ShipVia.Format(OrdersTable.ShipVia.DefaultValue)
            End If
            If Me.ShipVia.Text Is Nothing OrElse Me.ShipVia.Text.Trim = "" Then
                Me.ShipVia.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUpdatedBy()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UpdatedBySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.UpdatedBy)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.UpdatedBy.Text = formattedValue
            Else
                Me.UpdatedBy.Text = OrdersTable.UpdatedBy.Format(OrdersTable.UpdatedBy.DefaultValue)
            End If
            If Me.UpdatedBy.Text Is Nothing OrElse Me.UpdatedBy.Text.Trim = "" Then
                Me.UpdatedBy.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUpdatedOn()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UpdatedOnSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.UpdatedOn, "d")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.UpdatedOn.Text = formattedValue
            Else
                Me.UpdatedOn.Text = OrdersTable.UpdatedOn.Format(OrdersTable.UpdatedOn.DefaultValue, "d")
            End If
            If Me.UpdatedOn.Text Is Nothing OrElse Me.UpdatedOn.Text.Trim = "" Then
                Me.UpdatedOn.Text = "&nbsp;"
            End If
        End Sub


        Public Overridable Sub SetCreatedByLabel()
            ' Passing Nothing for both optional arguments makes EvaluateFormula use this row's
            ' record and return plain ToString text. The formula here is only a quoted literal, so
            ' the caption does not depend on the record's data.
            Me.CreatedByLabel.Text = Me.EvaluateFormula("""Created By:""", Nothing, Nothing)
        End Sub

        Public Overridable Sub SetCreatedOnLabel()
            ' The formula joins two literals. A Label renders its text without encoding, so the
            ' leading "<br>" acts as a line break and puts this caption under the one before it.
            Me.CreatedOnLabel.Text = Me.EvaluateFormula("""<br>"" + ""Created On:""", Nothing, Nothing)
        End Sub

        Public Overridable Sub SetUpdatedByLabel()
            Me.UpdatedByLabel.Text = Me.EvaluateFormula("""<br>"" + ""Updated By:""", Nothing, Nothing)
        End Sub

        Public Overridable Sub SetUpdatedOnLabel()
            Me.UpdatedOnLabel.Text = Me.EvaluateFormula("""<br>"" + ""Updated On:""", Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' A new FormulaEvaluator is created on every call, so nothing carries over between
        ''' evaluations. Formulas are evaluated against the given record, or against this row's
        ''' DataSource when none is given. CallingControl is set so the evaluator can refer back to
        ''' this row.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String _
             , Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing _
             , Optional ByVal format As String = Nothing) As String

            Dim ev As FormulaEvaluator = New FormulaEvaluator()

            If dataSourceForEvaluate Is Nothing Then
                ev.DataSource = Me.DataSource
            Else
                ev.DataSource = dataSourceForEvaluate
            End If
            ev.CallingControl = Me

            Dim retObj As Object = ev.Evaluate(formula)

            ' A Nothing result becomes an empty string, so callers that assign it to control text
            ' never receive Nothing.
            If retObj Is Nothing Then
                Return ""
            End If


            ' When a format is given, it is applied by FormulaUtils.Format to the raw result
            ' object. Otherwise the result's own ToString is used.
            If Not format Is Nothing Then
                Return FormulaUtils.Format(retObj, format)
            Else
                Return retObj.ToString
            End If

        End Function

        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' A save runs in this order: reload the record, attach the customer key, validate, copy UI
        ''' values in, and then save only if something changed. After a save the parent table is
        ''' marked to reload. This row is marked for rebinding even when nothing was saved.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
            '    that fields that are not displayed are also properly initialized.
            Me.LoadData()

            ' The following code links gets the parent control from the current control 
            ' to find controls used in foriegn-key relationships.
            Dim keyRecCustomersCustomerIDControlRecordControl As CustomersRecordControl = CType(Page.FindControlRecursively("CustomersRecordControl"), CustomersRecordControl)
            ' DataSource is not kept between requests, so on a postback the customer control may
            ' not have loaded its record yet. It is loaded here so its CustomerID can be read.
            If Not IsNothing(keyRecCustomersCustomerIDControlRecordControl) Then
                If IsNothing(keyRecCustomersCustomerIDControlRecordControl.DataSource) Then
                    keyRecCustomersCustomerIDControlRecordControl.LoadData()
                End If
            End If

            ' The customer control is searched for by id across the whole page, not among this
            ' row's parents. If it is missing, or its record is still Nothing after loading, the
            ' save stops with a localized error before anything is written.
            If IsNothing(keyRecCustomersCustomerIDControlRecordControl) OrElse IsNothing(keyRecCustomersCustomerIDControlRecordControl.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix")) 'No parent record id found for the control.
            End If

            ' Every saved order takes the CustomerID of the customer record shown on the page,
            ' whatever CustomerID the loaded record had before.
            Me.DataSource.CustomerID = keyRecCustomersCustomerIDControlRecordControl.DataSource.CustomerID

            ' Validate the data before saving
            Me.Validate()

            ' 2. Retrieve the values from the UI controls
            '    Only retrieve the values that can be modified.
            GetUIData()

            ' 3. Save the record, only if changes have been made. 

            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                ' The parent is found by the id "OrdersTableControl" and cast. Setting both flags
                ' makes the table reload and rebind its rows, so the saved values show in the
                ' list.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
            End If
            ' These flags are set whether or not anything was saved, so this row's PreRender
            ' reloads and rebinds it during the same request.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' Each Get method called here has an empty body, so in this class GetUIData copies no UI
        ''' values into the record. They are overridable hooks, and any override runs in the fixed
        ''' order listed.
        ''' </summary>
        Public Overridable Sub GetUIData()

            Me.GetCreatedBy()
            Me.GetCreatedOn()
            Me.GetEmployeeID()
            Me.GetFreight()
            Me.GetOrderDate()
            Me.GetRequiredDate()
            Me.GetShipAddress()
            Me.GetShipCity()
            Me.GetShipCountry()
            Me.GetShipName()
            Me.GetShippedDate()
            Me.GetShipPostalCode()
            Me.GetShipRegion()
            Me.GetShipVia()
            Me.GetUpdatedBy()
            Me.GetUpdatedOn()
        End Sub

        Public Overridable Sub GetCreatedBy()

        End Sub
        Public Overridable Sub GetCreatedOn()

        End Sub
        Public Overridable Sub GetEmployeeID()

        End Sub
        Public Overridable Sub GetFreight()

        End Sub
        Public Overridable Sub GetOrderDate()

        End Sub
        Public Overridable Sub GetRequiredDate()

        End Sub
        Public Overridable Sub GetShipAddress()

        End Sub
        Public Overridable Sub GetShipCity()

        End Sub
        Public Overridable Sub GetShipCountry()

        End Sub
        Public Overridable Sub GetShipName()

        End Sub
        Public Overridable Sub GetShippedDate()

        End Sub
        Public Overridable Sub GetShipPostalCode()

        End Sub
        Public Overridable Sub GetShipRegion()

        End Sub
        Public Overridable Sub GetShipVia()

        End Sub
        Public Overridable Sub GetUpdatedBy()

        End Sub
        Public Overridable Sub GetUpdatedOn()

        End Sub

        ' Create the where clause for this table.
        Public Overridable Function CreateWhereClause() As WhereClause

            ' Returning Nothing means this row adds no filter of its own to any query that asks it
            ' for one.
            Return Nothing

        End Function


        Public Overridable Sub Validate()
            ' Add custom validation for all of the fields, by comparing the values in the UI controls
            ' with the values in the database.

        End Sub

        ''' <summary>
        ''' Delete uses the key that DataBind stored in RecordUniqueId. It does not reset this row's
        ''' own flags; only the parent table is told to reload.
        ''' </summary>
        Public Overridable Sub Delete()

            ' 1. Make sure that we are not creating a new record.
            If Me.IsNewRecord Then
                ' A row that was never saved has no stored key, so there is nothing to delete and
                ' no database call is made.
                Return
            End If

            ' 2. Delete the record.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            Business.OrdersTable.DeleteRecord(pk)
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True

        End Sub

#Region "Helper Properties and Functions"

        ''' <summary>
        ''' The base state is loaded first so that ViewState holds the values saved earlier. The
        ''' local variable named IsNewRecord hides the property, which is why the property is
        ''' reached through Me.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim IsNewRecord As String = CStr(ViewState("IsNewRecord"))
            ' The value is restored only when a non-blank string was saved. Boolean.Parse then
            ' reads the "True" or "False" that SaveViewState wrote.
            If Not IsNewRecord Is Nothing AndAlso IsNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(IsNewRecord)
            End If
            Dim Data_CheckSum As String = CStr(ViewState("CheckSum"))
            If Not Data_CheckSum Is Nothing AndAlso Data_CheckSum.Trim <> "" Then
                Me.CheckSum = Data_CheckSum
            End If

        End Sub

        ''' <summary>
        ''' The values are put into ViewState before the base SaveViewState runs, so they are
        ''' included in the state it returns. Writing them afterward would leave them out.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' Rebinding runs inside a transaction that is always closed in Finally, even when an
        ''' exception is caught. Any exception is shown to the user as a JavaScript alert instead of
        ''' failing the page.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            Try
                DbUtils.StartTransaction()
                ' When the page already reports an error, the row is not reloaded, so what is
                ' currently shown stays as it is. Otherwise a page refresh, or either flag set by
                ' SaveData or Delete, triggers a fresh load and bind.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data from the record.
                    Me.LoadData()
                    Me.DataBind()
                End If
                ' This code must be included on all User Control methods so that the PreRender
                ' method is called.
                Me.RegisterPostback()
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Each row instance starts with its own empty Hashtable. The property below can replace
        ''' it.
        ''' </summary>
        Protected _PreviousUIData As New Hashtable()

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property


        ''' <summary>
        ''' A row counts as new until DataBind finds a created record; only this flag is written to
        ''' ViewState. DataChanged and ResetData are not persisted, so they start as False on every
        ''' request.
        ''' </summary>
        Public Overridable Property IsNewRecord() As Boolean = True
        Public Overridable Property DataChanged() As Boolean = False
        Public Overridable Property ResetData() As Boolean = False

        ''' <summary>
        ''' The key is kept in ViewState under a name specific to this class, so it survives
        ''' postbacks. LoadData, GetRecord, Delete and DataBind all read or write it.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseOrdersTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseOrdersTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' The record is held only in memory for the current request, so each request must set it
        ''' again through LoadData.
        ''' </summary>
        Private _DataSource As OrdersRecord

        Public Property DataSource() As OrdersRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As OrdersRecord)
                Me._DataSource = value
            End Set
        End Property

        Private _checkSum As String

        ''' <summary>
        ''' The checksum is carried across postbacks by SaveViewState and LoadViewState. Nothing in
        ''' this class computes or compares it.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property

        ' Allmost all Control have a property name AllowPaging. This property is used when control produce
        ' more than one row and the space needs to be divided in pages.
        ' When used with grid, the parent control must be grid and this property should not be used.
        ' 
        Private _TotalPages As Integer

        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not saved in
        ''' ViewState, so they go back to zero or False on each request.
        ''' </summary>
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

#Region "Base Properties"

        ''' <summary>
        ''' Each of these properties searches this control's subtree by id every time it is read,
        ''' and nothing is cached. The cast fixes the expected type: CreatedBy must be a Literal,
        ''' and CreatedByLabel below must be a Label.
        ''' </summary>
        Public ReadOnly Property CreatedBy() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedBy"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' The caption properties return Labels, which the label Set methods fill with formula
        ''' results. The value properties return Literals, which hold the encoded field text.
        ''' </summary>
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

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Redirect URLs are handled by the page's expression evaluator, with this row passed in as
        ''' the control to evaluate against.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Any exception from GetRecord is swallowed, and rec stays Nothing.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As OrdersRecord = Nothing
            Try
                rec = Me.GetRecord
            Catch ex As Exception
            End Try
            ' A "{" in the URL means it has placeholders that need record data, so a missing
            ' record gives a localized error. A URL with no "{" is still evaluated, with a Nothing
            ' record.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' The in-memory record is returned first. A record is fetched by key only when none is
        ''' loaded. Unlike LoadData, this method does not skip a blank but non-Nothing key, so that
        ''' key is still passed to OrdersTable.GetRecord.
        ''' </summary>
        Public Overridable Function GetRecord() As OrdersRecord

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return Business.OrdersTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Base Page is hidden so that members such as LoadFocusScripts, GetResourceValue,
        ''' ErrorOnPage and IsPageRefresh can be used without a cast at each call. The CType throws
        ''' if the hosting page is not a BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


#End Region

#End Region

    End Class

End Namespace
