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

Namespace Controls.ShowCustomers

''' <summary>
''' Shows one Orders record as a row of read-only Literal cells inside an orders table that sits
''' under a customer record control. DataBind calls a Set method for each column, and each of those
''' formats the record's value or the column default into its Literal. The primary key is kept in
''' ViewState as an XML string in RecordUniqueId, because DataSource is not kept between requests.
''' LoadData, GetRecord and Delete use that key to find the stored row again. SaveData ties the
''' record to the parent customer's CustomerID, saves it if any value changed, and sets the changed
''' and reset flags. Control_PreRender reads those flags and reloads and rebinds the row inside a
''' database transaction.
''' </summary>
Public Class BaseOrdersTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Section 1: Do not modify this section."

        Public Overridable Property PreviousUIData() As Hashtable = New Hashtable

        ''' <summary>
        ''' Starts as True. DataBind sets it to False only for a record that IsCreated. Delete does
        ''' nothing while it is True. SaveViewState stores it as a string and LoadViewState restores
        ''' it, so it survives postbacks.
        ''' </summary>
        Public Overridable Property IsNewRecord() As Boolean = true
        ''' <summary>
        ''' SaveData sets DataChanged and ResetData to True. Control_PreRender checks them, so
        ''' either one makes the row reload and rebind before it renders.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean = false
        Public Overridable Property ResetData() As Boolean = false

        ''' <summary>
        ''' Kept in ViewState under a fixed key, so it survives postbacks when DataSource does not.
        ''' It holds the primary key as the XML string written by DataBind. LoadData, GetRecord and
        ''' Delete turn it back into a record or a key. If it is Nothing or blank, LoadData treats
        ''' the row as having no stored record.
        ''' </summary>
        public property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseOrdersTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseOrdersTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Held in a plain field and not in ViewState. On each postback it stays Nothing until
        ''' LoadData or a caller assigns it.
        ''' </summary>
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
        ''' Saved to ViewState by SaveViewState and read back by LoadViewState. On load it is
        ''' overwritten only when the stored value is not blank.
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

        ''' <summary>
        ''' The base binding runs first. With no DataSource the method returns early, and every
        ''' Literal keeps the text it already had. Each Set call writes only its own Literal, so
        ''' their order does not matter.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind

            If DataSource Is Nothing Then Return
            Call Me.SetCreatedBy()
            Call Me.SetCreatedOn()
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
            Call Me.SetUpdatedOn()

            ' Reset on every bind, so a record that is not yet created counts as new. Only a
            ' created record writes RecordUniqueId, so binding an unsaved record leaves any
            ' earlier id in place.
            Me.IsNewRecord = True
            If DataSource.IsCreated Then
                Dim pk As BaseClasses.Data.PrimaryKeyRecord = CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord)
                Me.IsNewRecord = False

                ' Storing the key as XML lets LoadData and GetRecord fetch the record on a later
                ' request, and lets Delete rebuild the key with KeyValue.XmlToKey.
                Me.RecordUniqueId = pk.GetID().ToXmlString()
            End If

            Dim IsFirstTimeLoad As Boolean = False

        End Sub

        ''' <summary>
        ''' The same steps are used for every column below. If the record has the field specified,
        ''' it is formatted through the record and HTML-encoded. Otherwise the column's default
        ''' value is formatted, without encoding. Any result that is Nothing or only whitespace
        ''' becomes "&amp;nbsp;", so the cell shows a non-breaking space instead of nothing. For
        ''' example, a CreatedBy of "  " trims to "" and is shown as "&amp;nbsp;".
        ''' </summary>
        Public Overridable Sub SetCreatedBy()
            If DataSource IsNot Nothing AndAlso DataSource.CreatedBySpecified Then
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.CreatedBy)
                ' A Literal writes its Text straight into the page by default. Without encoding, a
                ' stored value such as "<b>" would be read as markup instead of shown as text.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CreatedBy.Text = formattedValue
            Else
                Me.CreatedBy.Text = BaseOrdersTable.CreatedBy.Format(BaseOrdersTable.CreatedBy.DefaultValue)
            End If
            If Me.CreatedBy.Text Is Nothing OrElse Me.CreatedBy.Text.Trim = "" Then
                    Me.CreatedBy.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetCreatedOn()
            If DataSource IsNot Nothing AndAlso DataSource.CreatedOnSpecified Then
                ' "d" is the .NET short date pattern, so only the date part is shown, in the order
                ' the current culture uses. A time of day stored with it is dropped.
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.CreatedOn, "d")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CreatedOn.Text = formattedValue
            Else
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
                Me.EmployeeID.Text = BaseOrdersTable.EmployeeID.Format(BaseOrdersTable.EmployeeID.DefaultValue)
            End If
            If Me.EmployeeID.Text Is Nothing OrElse Me.EmployeeID.Text.Trim = "" Then
                    Me.EmployeeID.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetFreight()
            If DataSource IsNot Nothing AndAlso DataSource.FreightSpecified Then
                ' Read as a .NET custom numeric format with two sections. Zero and positive values
                ' use the first section and negative values use the second, with the minus sign
                ' replaced by parentheses. For example, 1234.5 becomes "$1,234.50" and -12.3
                ' becomes "($12.30)".
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Freight.Text = formattedValue
            Else
                ' The default value uses the same currency pattern, so a missing freight amount
                ' looks like a real one.
                Me.Freight.Text = BaseOrdersTable.Freight.Format(BaseOrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            If Me.Freight.Text Is Nothing OrElse Me.Freight.Text.Trim = "" Then
                    Me.Freight.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetOrderDate()
            If DataSource IsNot Nothing AndAlso DataSource.OrderDateSpecified Then
                ' No format argument is passed, so OrderDate and the other dates below use the
                ' column's own formatting. CreatedOn and UpdatedOn instead force the short date
                ' pattern "d".
                Dim formattedValue As String = DataSource.Format(BaseOrdersTable.OrderDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.OrderDate.Text = formattedValue
            Else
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
                Me.ShipAddress.Text = BaseOrdersTable.ShipAddress.Format(BaseOrdersTable.ShipAddress.DefaultValue)
            End If
            ' Blank ship fields end as "&nbsp;" here as well. That includes a record value that
            ' became empty after encoding and a blank column default.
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
                ' The fallback also passes "d", so a default UpdatedOn shows as a short date just
                ' like a stored one.
                Me.UpdatedOn.Text = BaseOrdersTable.UpdatedOn.Format(BaseOrdersTable.UpdatedOn.DefaultValue, "d")
            End If
            If Me.UpdatedOn.Text Is Nothing OrElse Me.UpdatedOn.Text.Trim = "" Then
                    Me.UpdatedOn.Text = "&nbsp;"
            End If
        End Sub

        ''' <summary>
        ''' The formula is evaluated against the given record, or against this row's DataSource when
        ''' none is passed. CallingControl lets the evaluator work relative to this row. A Nothing
        ''' result returns "". A format string is applied only when one is supplied; otherwise the
        ''' result's ToString is returned.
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

        ''' <summary>
        ''' Called from Control_PreRender inside the transaction, before any reload. It does nothing
        ''' in this class.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' The steps must run in this order. LoadData gets the stored record, or a new one when
        ''' there is no id. The record is then tied to the parent customer and Validate runs.
        ''' GetUIData copies control values in, and the record is saved only if a value changed.
        ''' </summary>
        Public Overridable Sub SaveData()
            LoadData()   ' load the data object

            ' The parent is looked up by ID anywhere on the page. If it exists but its DataSource
            ' is not loaded yet, it is loaded here. If it is still missing after that, an
            ' exception is thrown, so an order is never saved without a customer.
            Dim parent As CustomersRecordControl = CType(Me.Page.FindControlRecursively("CustomersRecordControl"), CustomersRecordControl)
            If Not IsNothing(parent) AndAlso IsNothing(parent.DataSource) Then
                parent.LoadData()
            End If
            If IsNothing(parent) OrElse IsNothing(parent.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix")) ' Cannot save this item without specifying a master record id
            End If
            ' The foreign key is copied from the parent on every save, so the row always belongs
            ' to the customer shown at the time.
            CType(Me.DataSource, ValraNix.Business.OrdersRecord).CustomerID = _
                    CType(parent.DataSource, ValraNix.Business.CustomersRecord).CustomerID

            ' Validate runs after the parent link is set and before the UI values are read. An
            ' override that throws stops the save, because SaveData does not catch the exception.
            Validate()

            GetUIData()
            ' Save runs only when a value changed, and only then are the enclosing
            ' OrdersTableControl's flags set. The row's own flags below are set either way, so the
            ' row reloads at PreRender even when nothing was saved.
            If CType(Me.DataSource, BaseClasses.Data.BaseRecord).IsAnyValueChanged Then

                Me.DataSource.Save()
                ' Looks up the enclosing OrdersTableControl by name and marks it as changed and
                ' due for reset. The lookup is repeated for each of the two flags.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
            End If

            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' Each Get method below does nothing in this class. An override that copies control values
        ''' into DataSource runs at this point in SaveData, before IsAnyValueChanged decides whether
        ''' to save.
        ''' </summary>
        Public Overridable Sub GetUIData()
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
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Return Nothing
        End Function

        ''' <summary>
        ''' A non-blank RecordUniqueId fetches the stored record by its XML key. Otherwise
        ''' DataSource becomes a fresh OrdersRecord, which SaveData then fills and saves as a new
        ''' row.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = ValraNix.Business.BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Me.DataSource = New ValraNix.Business.OrdersRecord()
        End Sub

        ''' <summary>
        ''' SaveData calls this before reading UI values. It does nothing in this class.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' A new record has no stored key, so it returns without doing anything. Otherwise it
        ''' rebuilds the key from RecordUniqueId and deletes that row. This relies on DataBind
        ''' having set the id for a created record. The enclosing table is then flagged to reload.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord Then

                Return
            End If

            Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
            ValraNix.Business.BaseOrdersTable.DeleteRecord(pk)
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True

        End Sub

        ''' <summary>
        ''' Any exception from GetRecord is swallowed and rec stays Nothing. The error is raised
        ''' only when the url contains "{", which marks a placeholder that needs record data. A url
        ''' with no brace is passed on with a Nothing record.
        ''' </summary>
        Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
             Dim rec As ValraNix.Business.OrdersRecord = Nothing
             Try
                 rec = Me.GetRecord()
             Catch ex As Exception
             End Try
             If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' Returns the record already in memory if there is one. Otherwise it fetches by
        ''' RecordUniqueId, and returns Nothing when neither is available. Unlike LoadData, it does
        ''' not assign the fetched record to DataSource.
        ''' </summary>
        Public Overridable Function GetRecord() As ValraNix.Business.OrdersRecord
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

        ''' <summary>
        ''' Asks the page to add its focus scripts for this row on every load.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            Me.Page.LoadFocusScripts(Me)

        End Sub

        ''' <summary>
        ''' A transaction is started and always ended in Finally. A reload and rebind happen only
        ''' when the page has no error and there was a refresh or one of the row's flags is set.
        ''' They are needed because DataSource is not kept between requests. Any exception becomes a
        ''' script alert showing its message and is not rethrown, so the page still renders.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender as object, ByVal e as System.EventArgs) Handles MyBase.PreRender
            Try
                BaseClasses.Utils.DbUtils.StartTransaction()
                Call Me.RegisterPostback()

                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    LoadData()
                    DataBind()
                End If

              Catch ex as Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
              End Try
        End Sub

        ''' <summary>
        ''' The base method runs first, so the ViewState bag is filled before it is read.
        ''' IsNewRecord was stored as "True" or "False" and is parsed back. A missing or blank value
        ''' leaves the current value as it is.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecord As  String = CType(ViewState("IsNewRecord"), String)
            If Not (isNewRecord Is Nothing) AndAlso  isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If

            Dim rrowIds As String = CType(ViewState("CheckSum"), String)
            If Not (rrowIds Is Nothing) AndAlso  rrowIds.Trim <> "" Then
                Me.CheckSum = rrowIds
            End If
        End Sub

        ''' <summary>
        ''' The values are written before the base call because the base method serializes the
        ''' ViewState bag. Anything written after it would not be saved.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' Each accessor searches the row's control tree by ID every time it is read and caches
        ''' nothing. The Set methods write .Text on the result, so each Literal they use must exist
        ''' in the row with that ID and type.
        ''' </summary>
        Public ReadOnly Property CreatedBy() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedBy"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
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
        ''' <summary>
        ''' The only accessor here that returns a CheckBox instead of a Literal. No Set or Get
        ''' method in this class uses it.
        ''' </summary>
        Public ReadOnly Property OrdersRecordRowSelection() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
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
        Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' Hands URL expression evaluation to the page, passing this row as the control the
        ''' expressions are evaluated against.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Shadows Page with the application page type, so calls such as GetResourceValue,
        ''' ErrorOnPage and EvaluateExpressions compile. The CType throws if the hosting page is not
        ''' a BaseApplicationPage.
        ''' </summary>
        Public ReadOnly Shadows Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page,ValraNix.UI.BaseApplicationPage)
            End Get
        End Property
#End Region

End Class

End Namespace
