#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports BaseClasses.Web.UI.WebControls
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

Namespace Controls.SelectEditEmployees

#Region "Section 1: Do not modify this section."

    ''' <summary>
    ''' One editable row of an orders grid, bound to a single OrdersRecord; it fills its text boxes
    ''' and drop-downs from that record, copies them back on save, and hands edit, view and delete
    ''' actions on to the enclosing OrdersTableControl1 and the page.
    ''' </summary>
    Public Class BaseOrdersTableControl1Row
        Inherits BaseApplicationRecordControl

#End Region

#Region "Section 2: Do not modify this section."

        ''' <summary>
        ''' Empty by default; child controls are reached through the lookup properties below rather
        ''' than set up here.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        ''' <summary>
        ''' Wires the row's buttons and inputs on every load, because AddHandler registrations are
        ''' not kept between requests and a postback event would find no handler otherwise.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Page.LoadFocusScripts(Me)

            ' The browser's confirm() result is returned from onClick, so choosing Cancel stops
            ' the postback and the server click handler never runs; the localized text is placed
            ' inside a single-quoted script string.
            OrdersRowDeleteButton1.Attributes.Add("onClick", "return (confirm('" & Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")

            ' The delete, edit and view handlers run only if the matching button raised the
            ' postback; the text-box handlers below are empty hooks a subclass can override.
            AddHandler OrdersRowDeleteButton1.Click, AddressOf OrdersRowDeleteButton1_Click
            AddHandler OrdersRowEditButton1.Click, AddressOf OrdersRowEditButton1_Click
            AddHandler OrdersRowViewButton1.Click, AddressOf OrdersRowViewButton1_Click
            AddHandler CustomerID1.SelectedIndexChanged, AddressOf CustomerID1_SelectedIndexChanged
            AddHandler EmployeeID.SelectedIndexChanged, AddressOf EmployeeID_SelectedIndexChanged
            AddHandler ShipVia1.SelectedIndexChanged, AddressOf ShipVia1_SelectedIndexChanged
            AddHandler UpdatedBy1.SelectedIndexChanged, AddressOf UpdatedBy1_SelectedIndexChanged
            AddHandler CreatedOn1.TextChanged, AddressOf CreatedOn1_TextChanged
            AddHandler Freight1.TextChanged, AddressOf Freight1_TextChanged
            AddHandler OrderDate1.TextChanged, AddressOf OrderDate1_TextChanged
            AddHandler RequiredDate1.TextChanged, AddressOf RequiredDate1_TextChanged
            AddHandler ShipAddress1.TextChanged, AddressOf ShipAddress1_TextChanged
            AddHandler ShipCity1.TextChanged, AddressOf ShipCity1_TextChanged
            AddHandler ShipCountry1.TextChanged, AddressOf ShipCountry1_TextChanged
            AddHandler ShipName1.TextChanged, AddressOf ShipName1_TextChanged
            AddHandler ShippedDate1.TextChanged, AddressOf ShippedDate1_TextChanged
            AddHandler ShipPostalCode1.TextChanged, AddressOf ShipPostalCode1_TextChanged
            AddHandler ShipRegion1.TextChanged, AddressOf ShipRegion1_TextChanged
            AddHandler UpdatedOn1.TextChanged, AddressOf UpdatedOn1_TextChanged
        End Sub

        ''' <summary>
        ''' Values keyed by child-control ID; every Set method below checks this table first and,
        ''' when it holds the control's ID, shows that value instead of the record's.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty table, so ContainsKey is safe unless a caller assigns Nothing.
        ''' </summary>
        Private _PreviousUIData As New Hashtable

        ''' <summary>
        ''' True until DataBind finds that the bound record already exists; Delete and the delete
        ''' button skip stored-record work while it is True.
        ''' </summary>
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
            End Get
            Set(value As Boolean)
                _IsNewRecord = value
            End Set
        End Property
        Private _IsNewRecord As Boolean = True

        ''' <summary>
        ''' Set by SaveData; together with ResetData it makes PreRender reload and rebind this row.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(value As Boolean)
                _DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False

        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(value As Boolean)
                _ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = False

        ''' <summary>
        ''' Kept in view state so the row can find its record again on a postback, when DataSource
        ''' is no longer in memory; DataBind fills it with the XML form of the record's key and
        ''' Delete turns it back into a key.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseOrdersTableControl1Row_Rec"), String)
            End Get
            Set(value As String)
                Me.ViewState("BaseOrdersTableControl1Row_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Held only for the current request; after a postback it stays Nothing until LoadData or a
        ''' caller sets it.
        ''' </summary>
        Public Property DataSource() As ValraNix.Business.OrdersRecord
            Get
                Return _DataSource
            End Get
            Set(value As ValraNix.Business.OrdersRecord)
                _DataSource = value
            End Set
        End Property
        Private _DataSource As ValraNix.Business.OrdersRecord

#End Region

#Region "CheckSum Implementation"

        ''' <summary>
        ''' Carried across postbacks through SaveViewState and LoadViewState; nothing shown here
        ''' computes or compares it.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(value As String)
                _checkSum = value
            End Set
        End Property

        Private _checkSum As String

#End Region

#Region "Shared Code for Paging"

        ''' <summary>
        ''' These paging values are plain fields, so they last for one request only; nothing in this
        ''' row stores them in view state.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(value As Integer)
                _TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(value As Integer)
                _PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

#End Region

#Region "Control Properties."

        ''' <summary>
        ''' Each control property searches the row's control tree by ID on every access instead of
        ''' caching the result, so a rebuilt child is still found.
        ''' </summary>
        Public ReadOnly Property CreatedOn1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOn1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property CustomerID1() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID1"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        Public ReadOnly Property Freight1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Freight1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property OrderDate1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDate1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property OrdersRecordRowSelection1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRecordRowSelection1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        Public ReadOnly Property OrdersRowDeleteButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowDeleteButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property OrdersRowEditButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowEditButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property OrdersRowViewButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowViewButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property RequiredDate1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDate1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShipAddress1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddress1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShipCity1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCity1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShipCountry1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipCountry1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShipName1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipName1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShippedDate1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDate1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShipPostalCode1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipPostalCode1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShipRegion1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipRegion1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property ShipVia1() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipVia1"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        Public ReadOnly Property UpdatedBy1() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedBy1"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        Public ReadOnly Property UpdatedOn1() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOn1"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' DirectCast means the hosting page must derive from BaseApplicationPage; any other page
        ''' type raises InvalidCastException on first use.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

#Region "Nullable Navigate URL Variables"

        ''' <summary>
        ''' Redirect URLs are expanded by the page, which is passed this row so that placeholders
        ''' resolve against this row's record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt as Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Resolves placeholders in a URL against this row's record; a failing lookup counts as "no
        ''' record".
        ''' </summary>
        Public Overloads Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As ValraNix.Business.OrdersRecord = Nothing
            ' Any exception from GetRecord is swallowed here, so a bad key or database error turns
            ' into a missing record rather than stopping the request.
            Try
                rec = GetRecord()
            Catch
            End Try
            ' A URL with no brace has nothing to substitute and may go on without a record; for
            ' example "../Orders/EditOrders.aspx?Orders={PK}" contains "{" and so throws the
            ' localized "data source not initialized" error when no record can be found.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            ' Calls the four-argument overload from the base class with the record found above.
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Evaluates a formula against this row's record, or against another record when one is
        ''' passed, and returns text.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional format As String = Nothing) As String
            Dim eval As FormulaEvaluator = New FormulaEvaluator()

            ' An explicit record wins; otherwise the current DataSource is used, which may itself
            ' be Nothing.
            If dataSourceForEvaluate Is Nothing Then
                eval.DataSource = DataSource
            Else
                eval.DataSource = dataSourceForEvaluate
            End If

            ' The evaluator gets this row as its caller, so the formula can refer to the row's
            ' context.
            eval.CallingControl = Me

            Dim value As Object = eval.Evaluate(formula)

            ' A Nothing result becomes an empty string, so callers never need a null check.
            If value Is Nothing Then
                Return ""
            End If

            ' With a format, the value goes through FormulaUtils.Format; without one, plain
            ' ToString is used.
            If (Not format Is Nothing) Then
                Return FormulaUtils.Format(value, format)
            Else
                Return value.ToString()
            End If
        End Function

        ''' <summary>
        ''' Returns the in-memory record when present; otherwise it reloads by RecordUniqueId; it
        ''' returns Nothing when neither is set.
        ''' </summary>
        Public Overridable Function GetRecord() As OrdersRecord

            If DataSource IsNot Nothing Then
                Return DataSource
            End If

            ' On a postback DataSource is usually empty, so the key kept in view state is what
            ' finds the record.
            If RecordUniqueId IsNot Nothing Then
                Return BaseOrdersTable.GetRecord(RecordUniqueId, True)
            End If

            Return Nothing
        End Function

#End Region

#Region "Methods which are called during Postback Processing"

        ''' <summary>
        ''' Empty hook called at the start of PreRender for overrides that need to register controls
        ''' for postback.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' Rebinds the row late in the page cycle, after click and change handlers have had a
        ''' chance to set DataChanged or ResetData.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                ' LoadData and DataBind may hit the database, so they run inside a transaction
                ' that is always ended in Finally.
                DbUtils.StartTransaction()

                RegisterPostback()

                ' Rebinding is skipped when the page already has an error, so the user's entries
                ' stay on screen; otherwise it happens on a page refresh or when this row was
                ' flagged as changed or reset.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    LoadData()
                    DataBind()
                End If
            Catch ex As Exception
                ' Load or bind failures are shown to the user as a script alert instead of
                ' breaking the page render.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

#End Region

#Region "Methods for Saving or Deleting records."

        ''' <summary>
        ''' Replaces DataSource with a fresh copy of the stored record, or with a new empty
        ''' OrdersRecord when there is no key.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' A key made only of spaces counts as missing, so "  " gives a new record instead of a
            ' failed lookup.
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim() <> "" Then
                DataSource = BaseOrdersTable.GetRecord(RecordUniqueId, True)
            Else
                DataSource = New OrdersRecord()
            End If

        End Sub

        ''' <summary>
        ''' Pushes DataSource into every child control, then works out whether the record is new and
        ''' saves its key for later postbacks.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The base binding runs first so the field setters below have the last word on control
            ' values.
            MyBase.DataBind()
            ' With no record there is nothing to show; IsNewRecord and RecordUniqueId then keep
            ' their earlier values.
            If DataSource Is Nothing Then
               Return
            End If

            ' Each setter takes, in order, the value from PreviousUIData, then the record's value,
            ' then the column default.
            SetCreatedOn1()
            SetCustomerID1()
            SetEmployeeID()
            SetFreight1()
            SetOrderDate1()
            SetRequiredDate1()
            SetShipAddress1()
            SetShipCity1()
            SetShipCountry1()
            SetShipName1()
            SetShippedDate1()
            SetShipPostalCode1()
            SetShipRegion1()
            SetShipVia1()
            SetUpdatedBy1()
            SetUpdatedOn1()
            ' Reset on each bind so a row reused for a new record is not left marked as existing.
            IsNewRecord = True
            If DataSource.IsCreated Then   ' this will check the SystemColumn to identify if this record is new or already existing record.
                IsNewRecord = False
                ' The key is saved in XML text form; Delete and GetRecord read it back from view
                ' state on a later request.
                RecordUniqueId = DirectCast(DataSource, ValraNix.Business.OrdersRecord).GetID().ToXmlString()
            End If
        End Sub

        ''' <summary>
        ''' Shows the creation time using the "G" pattern, the general date with long time.
        ''' </summary>
        Public Overridable Sub SetCreatedOn1()
            ' A stored UI value wins and is written back as typed, unformatted.
            If Me.PreviousUIData.ContainsKey(Me.CreatedOn1.ID) Then
                Me.CreatedOn1.Text = Me.PreviousUIData(Me.CreatedOn1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CreatedOnSpecified Then
                ' For a record whose CreatedOn is set, the value is formatted from the record;
                ' otherwise the column's default value is formatted the same way, so the box is
                ' never left with old text.
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.CreatedOn, "G")
                Me.CreatedOn1.Text = formattedValue
            Else
                Me.CreatedOn1.Text = OrdersTable.CreatedOn.Format(OrdersTable.CreatedOn.DefaultValue, "G")
            End If
        End Sub

        ''' <summary>
        ''' Fills the customer list and picks the entry for the value chosen by the rules below; the
        ''' list is capped at 100 entries.
        ''' </summary>
        Public Overridable Sub SetCustomerID1()
            ' A stored Nothing is passed on as Nothing, so the list loads with no explicit
            ' selection instead of throwing on ToString.
            If Me.PreviousUIData.ContainsKey(Me.CustomerID1.ID) Then
                If Me.PreviousUIData(Me.CustomerID1.ID) Is Nothing Then
                    Me.PopulateCustomerID1DropDownList(Nothing, 100)
                Else
                    Me.PopulateCustomerID1DropDownList(Me.PreviousUIData(Me.CustomerID1.ID).ToString(), 100)
                End If
                Return
            End If

            ' The record's own customer is chosen when it is set on the record.
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CustomerIDSpecified Then
                Me.PopulateCustomerID1DropDownList(Me.DataSource.CustomerID, 100)
            ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                Me.PopulateCustomerID1DropDownList(Nothing, 100)
            Else
                ' Only a record not yet created gets the column's default value as its starting
                ' selection.
                Me.PopulateCustomerID1DropDownList(OrdersTable.CustomerID.DefaultValue, 100)
            End If
        End Sub

        ''' <summary>
        ''' Same three-step choice as the customer list; the numeric key is turned into text with
        ''' ToString so it can match list item values.
        ''' </summary>
        Public Overridable Sub SetEmployeeID()
            If Me.PreviousUIData.ContainsKey(Me.EmployeeID.ID) Then
                If Me.PreviousUIData(Me.EmployeeID.ID) Is Nothing Then
                    Me.PopulateEmployeeIDDropDownList(Nothing, 100)
                Else
                    Me.PopulateEmployeeIDDropDownList(Me.PreviousUIData(Me.EmployeeID.ID).ToString(), 100)
                End If
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployeeIDSpecified Then
                Me.PopulateEmployeeIDDropDownList(Me.DataSource.EmployeeID.ToString(), 100)
            ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                Me.PopulateEmployeeIDDropDownList(Nothing, 100)
            Else
                Me.PopulateEmployeeIDDropDownList(OrdersTable.EmployeeID.DefaultValue, 100)
            End If
        End Sub

        ''' <summary>
        ''' Freight is shown as money, using the pattern "$#,##0.00;($#,##0.00)".
        ''' </summary>
        Public Overridable Sub SetFreight1()
            If Me.PreviousUIData.ContainsKey(Me.Freight1.ID) Then
                Me.Freight1.Text = Me.PreviousUIData(Me.Freight1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FreightSpecified Then
                ' Read as a .NET custom numeric pattern, 1234.5 shows as "$1,234.50" and -12 as
                ' "($12.00)"; the part after the semicolon handles negative values.
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                Me.Freight1.Text = formattedValue
            Else
                Me.Freight1.Text = OrdersTable.Freight.Format(OrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
        End Sub

        ''' <summary>
        ''' Date boxes are filled from the record, or from the column default, using the column's
        ''' own default format.
        ''' </summary>
        Public Overridable Sub SetOrderDate1()
            If Me.PreviousUIData.ContainsKey(Me.OrderDate1.ID) Then
                Me.OrderDate1.Text = Me.PreviousUIData(Me.OrderDate1.ID).ToString()
                Return
            End If

            ' Adds a key-up script that gets the current culture's short date pattern in lower
            ' case with single quotes removed, because the pattern is placed inside a
            ' single-quoted script string; for example "M/d/yyyy" becomes "m/d/yyyy". A box
            ' restored from PreviousUIData returns early and does not get this attribute.
            Me.OrderDate1.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.OrderDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.OrderDate)
                Me.OrderDate1.Text = formattedValue
            Else
                Me.OrderDate1.Text = OrdersTable.OrderDate.Format(OrdersTable.OrderDate.DefaultValue)
            End If
        End Sub

        ''' <summary>
        ''' Same flow as the order date: a restored value first, then the key-up date script, then
        ''' the record value or the column default.
        ''' </summary>
        Public Overridable Sub SetRequiredDate1()
            If Me.PreviousUIData.ContainsKey(Me.RequiredDate1.ID) Then
                Me.RequiredDate1.Text = Me.PreviousUIData(Me.RequiredDate1.ID).ToString()
                Return
            End If

            Me.RequiredDate1.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RequiredDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.RequiredDate)
                Me.RequiredDate1.Text = formattedValue
            Else
                Me.RequiredDate1.Text = OrdersTable.RequiredDate.Format(OrdersTable.RequiredDate.DefaultValue)
            End If
        End Sub

        ''' <summary>
        ''' Plain text field: a restored value, else the record's formatted value, else the
        ''' formatted column default.
        ''' </summary>
        Public Overridable Sub SetShipAddress1()
            If Me.PreviousUIData.ContainsKey(Me.ShipAddress1.ID) Then
                Me.ShipAddress1.Text = Me.PreviousUIData(Me.ShipAddress1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipAddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipAddress)
                Me.ShipAddress1.Text = formattedValue
            Else
                Me.ShipAddress1.Text = OrdersTable.ShipAddress.Format(OrdersTable.ShipAddress.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetShipCity1()
            If Me.PreviousUIData.ContainsKey(Me.ShipCity1.ID) Then
                Me.ShipCity1.Text = Me.PreviousUIData(Me.ShipCity1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipCitySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCity)
                Me.ShipCity1.Text = formattedValue
            Else
                Me.ShipCity1.Text = OrdersTable.ShipCity.Format(OrdersTable.ShipCity.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetShipCountry1()
            If Me.PreviousUIData.ContainsKey(Me.ShipCountry1.ID) Then
                Me.ShipCountry1.Text = Me.PreviousUIData(Me.ShipCountry1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipCountrySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCountry)
                Me.ShipCountry1.Text = formattedValue
            Else
                Me.ShipCountry1.Text = OrdersTable.ShipCountry.Format(OrdersTable.ShipCountry.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetShipName1()
            If Me.PreviousUIData.ContainsKey(Me.ShipName1.ID) Then
                Me.ShipName1.Text = Me.PreviousUIData(Me.ShipName1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipName)
                Me.ShipName1.Text = formattedValue
            Else
                Me.ShipName1.Text = OrdersTable.ShipName.Format(OrdersTable.ShipName.DefaultValue)
            End If
        End Sub

        ''' <summary>
        ''' Same date handling as the order date, including the key-up script that only fresh binds
        ''' get.
        ''' </summary>
        Public Overridable Sub SetShippedDate1()
            If Me.PreviousUIData.ContainsKey(Me.ShippedDate1.ID) Then
                Me.ShippedDate1.Text = Me.PreviousUIData(Me.ShippedDate1.ID).ToString()
                Return
            End If

            Me.ShippedDate1.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShippedDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShippedDate)
                Me.ShippedDate1.Text = formattedValue
            Else
                Me.ShippedDate1.Text = OrdersTable.ShippedDate.Format(OrdersTable.ShippedDate.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetShipPostalCode1()
            If Me.PreviousUIData.ContainsKey(Me.ShipPostalCode1.ID) Then
                Me.ShipPostalCode1.Text = Me.PreviousUIData(Me.ShipPostalCode1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipPostalCodeSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipPostalCode)
                Me.ShipPostalCode1.Text = formattedValue
            Else
                Me.ShipPostalCode1.Text = OrdersTable.ShipPostalCode.Format(OrdersTable.ShipPostalCode.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetShipRegion1()
            If Me.PreviousUIData.ContainsKey(Me.ShipRegion1.ID) Then
                Me.ShipRegion1.Text = Me.PreviousUIData(Me.ShipRegion1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipRegionSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipRegion)
                Me.ShipRegion1.Text = formattedValue
            Else
                Me.ShipRegion1.Text = OrdersTable.ShipRegion.Format(OrdersTable.ShipRegion.DefaultValue)
            End If
        End Sub

        ''' <summary>
        ''' Shipper choice follows the same restored, record, created-but-empty, default order as
        ''' the other lists.
        ''' </summary>
        Public Overridable Sub SetShipVia1()
            If Me.PreviousUIData.ContainsKey(Me.ShipVia1.ID) Then
                If Me.PreviousUIData(Me.ShipVia1.ID) Is Nothing Then
                    Me.PopulateShipVia1DropDownList(Nothing, 100)
                Else
                    Me.PopulateShipVia1DropDownList(Me.PreviousUIData(Me.ShipVia1.ID).ToString(), 100)
                End If
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipViaSpecified Then
                Me.PopulateShipVia1DropDownList(Me.DataSource.ShipVia.ToString(), 100)
            ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                Me.PopulateShipVia1DropDownList(Nothing, 100)
            Else
                Me.PopulateShipVia1DropDownList(OrdersTable.ShipVia.DefaultValue, 100)
            End If
        End Sub

        ''' <summary>
        ''' Chooses from the employee list; the stored value is turned into text so it can match the
        ''' item values built from employee IDs.
        ''' </summary>
        Public Overridable Sub SetUpdatedBy1()
            If Me.PreviousUIData.ContainsKey(Me.UpdatedBy1.ID) Then
                If Me.PreviousUIData(Me.UpdatedBy1.ID) Is Nothing Then
                    Me.PopulateUpdatedBy1DropDownList(Nothing, 100)
                Else
                    Me.PopulateUpdatedBy1DropDownList(Me.PreviousUIData(Me.UpdatedBy1.ID).ToString(), 100)
                End If
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UpdatedBySpecified Then
                Me.PopulateUpdatedBy1DropDownList(Me.DataSource.UpdatedBy.ToString(), 100)
            ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                Me.PopulateUpdatedBy1DropDownList(Nothing, 100)
            Else
                Me.PopulateUpdatedBy1DropDownList(OrdersTable.UpdatedBy.DefaultValue, 100)
            End If
        End Sub

        ''' <summary>
        ''' Shown with the "G" general date and long time pattern, like CreatedOn1.
        ''' </summary>
        Public Overridable Sub SetUpdatedOn1()
            If Me.PreviousUIData.ContainsKey(Me.UpdatedOn1.ID) Then
                Me.UpdatedOn1.Text = Me.PreviousUIData(Me.UpdatedOn1.ID).ToString()
                Return
            End If

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UpdatedOnSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.UpdatedOn, "G")
                Me.UpdatedOn1.Text = formattedValue
            Else
                Me.UpdatedOn1.Text = OrdersTable.UpdatedOn.Format(OrdersTable.UpdatedOn.DefaultValue, "G")
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty filter by default; overrides can add conditions to narrow the list, and
        ''' the populate method only queries when the returned clause reports RunQuery.
        ''' </summary>
        Public Overridable Function CreateWhereClause_CustomerID1DropDownList() As WhereClause
            Dim retWhere As New WhereClause()

            Return retWhere
        End Function
        Public Overridable Function CreateWhereClause_EmployeeIDDropDownList() As WhereClause
            Dim retWhere As New WhereClause()

            Return retWhere
        End Function
        Public Overridable Function CreateWhereClause_ShipVia1DropDownList() As WhereClause
            Dim retWhere As New WhereClause()

            Return retWhere
        End Function
        Public Overridable Function CreateWhereClause_UpdatedBy1DropDownList() As WhereClause
            Dim retWhere As New WhereClause()

            Return retWhere
        End Function
        ''' <summary>
        ''' Rebuilds the customer list from scratch: a placeholder item, then up to maxItems
        ''' customers sorted by company name, then an extra selected item when the wanted value was
        ''' not among those loaded.
        ''' </summary>
        Protected Overridable Sub PopulateCustomerID1DropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Clearing first means repeated binds never add the same entries twice.
            CustomerID1.Items.Clear()

            ' The placeholder always sits at index 0; its value is the fixed marker
            ' "--PLEASE_SELECT--", and the localized "please select" text is its label.
            CustomerID1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            Dim customersArr As CustomersRecord()
            Dim orderByClause As OrderBy
            Dim wc As WhereClause = CreateWhereClause_CustomerID1DropDownList()
            ' Customers are sorted by company name in ascending order, the same field used as each
            ' item's label.
            orderByClause = New OrderBy(False, True)
            orderByClause.Add(BaseCustomersTable.CompanyName, OrderByItem.OrderDir.Asc)
            customersArr = Nothing
            Dim recID As String
            Dim listFieldText As String

            ' With no query to run, only the placeholder is left, though the selected-value lookup
            ' further down still runs.
            If wc.RunQuery Then

                Dim numRecords As Integer = 0
                Dim pageNum As Integer = 0
                ' Reads pages of maxItems records each, starting at page 0, until the cap is
                ' reached or a short page shows that no more records exist.
                Do
                    customersArr = BaseCustomersTable.GetRecords(wc, orderByClause, pageNum, maxItems)
                    For Each customerRec As CustomersRecord In customersArr

                        recID = Nothing
                        listFieldText = Nothing

                        ' Records without a customer key are skipped, since an item with no value
                        ' could not be selected or saved.
                        If customerRec.CustomerIDSpecified Then
                            recID = customerRec.CustomerID

                            listFieldText = customerRec.Format(BaseCustomersTable.CompanyName)
                            ' A blank company name falls back to the key, so no item has an empty
                            ' label.
                            If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                                listFieldText = recID
                            End If
                            Dim item As New ListItem(listFieldText, recID)

                            ' Items with the same text and value are added only once, and only the
                            ' first maxItems are kept even if a page brings more.
                            If numRecords < maxItems AndAlso Not CustomerID1.Items.Contains(item) Then
                                CustomerID1.Items.Add(item)
                                numRecords += 1
                            End If
                        End If

                    Next
                    ' For example, with maxItems 100: page 0 returns 100 records, 98 of them
                    ' usable, so numRecords is 98 and page 1 is read; it returns 40, 2 more are
                    ' added to reach 100, and the loop stops on both counts.
                    pageNum += 1
                Loop While customersArr.Length = maxItems AndAlso numRecords < maxItems
            End If

            ' Returns when no value is wanted or when the value matches an item's value, or
            ' failing that its display text; only an unmatched value goes on to the lookup below.
            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(CustomerID1, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(CustomerID1, selectedValue) Then
                Return

            End If

            ' Looks for exactly the wanted customer key, so an item can be shown for a value that
            ' lies beyond the 100-item cap or outside the filter.
            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseCustomersTable.CustomerID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            ' A failed lookup is ignored, leaving the list as loaded without the extra item.
            Try
                Dim selectedArr As CustomersRecord() = BaseCustomersTable.GetRecords(selectedWhere, New OrderBy(False, False), 0, 1)

                If selectedArr IsNot Nothing AndAlso selectedArr.Length = 1 Then
                    ' The label comes from formatting the raw key through the orders column,
                    ' falling back to the key itself if that gives blank text.
                    listFieldText = OrdersTable.CustomerID.Format(selectedValue)
                    If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                        listFieldText = selectedValue
                    End If

                    Dim foreignItem As New ListItem(listFieldText, selectedValue)
                    foreignItem.Selected = True
                    CustomerID1.Items.Add(foreignItem)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Same build and fallback steps as the customer list, over employees sorted by last name,
        ''' with values taken from EmployeeID turned into text.
        ''' </summary>
        Protected Overridable Sub PopulateEmployeeIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            EmployeeID.Items.Clear()

            EmployeeID.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            Dim employeesArr As EmployeesRecord()
            Dim orderByClause As OrderBy
            Dim wc As WhereClause = CreateWhereClause_EmployeeIDDropDownList()
            orderByClause = New OrderBy(False, True)
            orderByClause.Add(BaseEmployeesTable.LastName, OrderByItem.OrderDir.Asc)
            employeesArr = Nothing
            Dim recID As String
            Dim listFieldText As String

            If wc.RunQuery Then

                Dim numRecords As Integer = 0
                Dim pageNum As Integer = 0
                Do
                    employeesArr = BaseEmployeesTable.GetRecords(wc, orderByClause, pageNum, maxItems)
                    For Each employeeRec As EmployeesRecord In employeesArr

                        recID = Nothing
                        listFieldText = Nothing

                        If employeeRec.EmployeeIDSpecified Then
                            ' Numeric IDs are turned into text so that item values compare as
                            ' strings with the selected value passed in.
                            recID = employeeRec.EmployeeID.ToString()

                            listFieldText = employeeRec.Format(BaseEmployeesTable.LastName)
                            If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                                listFieldText = recID
                            End If
                            Dim item As New ListItem(listFieldText, recID)

                            If numRecords < maxItems AndAlso Not EmployeeID.Items.Contains(item) Then
                                EmployeeID.Items.Add(item)
                                numRecords += 1
                            End If
                        End If

                    Next
                    pageNum += 1
                Loop While employeesArr.Length = maxItems AndAlso numRecords < maxItems
            End If

            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(EmployeeID, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(EmployeeID, selectedValue) Then
                Return

            End If

            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseEmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim selectedArr As EmployeesRecord() = BaseEmployeesTable.GetRecords(selectedWhere, New OrderBy(False, False), 0, 1)

                If selectedArr IsNot Nothing AndAlso selectedArr.Length = 1 Then
                    listFieldText = OrdersTable.EmployeeID.Format(selectedValue)
                    If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                        listFieldText = selectedValue
                    End If

                    Dim foreignItem As New ListItem(listFieldText, selectedValue)
                    foreignItem.Selected = True
                    EmployeeID.Items.Add(foreignItem)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the customer list, over shippers sorted by company name, with item values
        ''' taken from ShipperID.
        ''' </summary>
        Protected Overridable Sub PopulateShipVia1DropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            ShipVia1.Items.Clear()

            ShipVia1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            Dim shippersArr As ShippersRecord()
            Dim orderByClause As OrderBy
            Dim wc As WhereClause = CreateWhereClause_ShipVia1DropDownList()
            orderByClause = New OrderBy(False, True)
            orderByClause.Add(BaseShippersTable.CompanyName, OrderByItem.OrderDir.Asc)
            shippersArr = Nothing
            Dim recID As String
            Dim listFieldText As String

            If wc.RunQuery Then

                Dim numRecords As Integer = 0
                Dim pageNum As Integer = 0
                Do
                    shippersArr = BaseShippersTable.GetRecords(wc, orderByClause, pageNum, maxItems)
                    For Each shipperRec As ShippersRecord In shippersArr

                        recID = Nothing
                        listFieldText = Nothing

                        If shipperRec.ShipperIDSpecified Then
                            recID = shipperRec.ShipperID.ToString()

                            listFieldText = shipperRec.Format(BaseShippersTable.CompanyName)
                            If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                                listFieldText = recID
                            End If
                            Dim item As New ListItem(listFieldText, recID)

                            If numRecords < maxItems AndAlso Not ShipVia1.Items.Contains(item) Then
                                ShipVia1.Items.Add(item)
                                numRecords += 1
                            End If
                        End If

                    Next
                    pageNum += 1
                Loop While shippersArr.Length = maxItems AndAlso numRecords < maxItems
            End If

            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(ShipVia1, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(ShipVia1, selectedValue) Then
                Return

            End If

            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseShippersTable.ShipperID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim selectedArr As ShippersRecord() = BaseShippersTable.GetRecords(selectedWhere, New OrderBy(False, False), 0, 1)

                If selectedArr IsNot Nothing AndAlso selectedArr.Length = 1 Then
                    listFieldText = OrdersTable.ShipVia.Format(selectedValue)
                    If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                        listFieldText = selectedValue
                    End If

                    Dim foreignItem As New ListItem(listFieldText, selectedValue)
                    foreignItem.Selected = True
                    ShipVia1.Items.Add(foreignItem)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Builds the updated-by list from employees, the same way as the employee list, but keeps
        ''' its own selection and filter hook.
        ''' </summary>
        Protected Overridable Sub PopulateUpdatedBy1DropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            UpdatedBy1.Items.Clear()

            UpdatedBy1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            Dim employeesArr As EmployeesRecord()
            Dim orderByClause As OrderBy
            Dim wc As WhereClause = CreateWhereClause_UpdatedBy1DropDownList()
            orderByClause = New OrderBy(False, True)
            orderByClause.Add(BaseEmployeesTable.LastName, OrderByItem.OrderDir.Asc)
            employeesArr = Nothing
            Dim recID As String
            Dim listFieldText As String

            If wc.RunQuery Then

                Dim numRecords As Integer = 0
                Dim pageNum As Integer = 0
                Do
                    employeesArr = BaseEmployeesTable.GetRecords(wc, orderByClause, pageNum, maxItems)
                    For Each employeeRec As EmployeesRecord In employeesArr

                        recID = Nothing
                        listFieldText = Nothing

                        If employeeRec.EmployeeIDSpecified Then
                            recID = employeeRec.EmployeeID.ToString()

                            listFieldText = employeeRec.Format(BaseEmployeesTable.LastName)
                            If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                                listFieldText = recID
                            End If
                            Dim item As New ListItem(listFieldText, recID)

                            If numRecords < maxItems AndAlso Not UpdatedBy1.Items.Contains(item) Then
                                UpdatedBy1.Items.Add(item)
                                numRecords += 1
                            End If
                        End If

                    Next
                    pageNum += 1
                Loop While employeesArr.Length = maxItems AndAlso numRecords < maxItems
            End If

            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(UpdatedBy1, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(UpdatedBy1, selectedValue) Then
                Return

            End If

            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseEmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim selectedArr As EmployeesRecord() = BaseEmployeesTable.GetRecords(selectedWhere, New OrderBy(False, False), 0, 1)

                If selectedArr IsNot Nothing AndAlso selectedArr.Length = 1 Then
                    listFieldText = OrdersTable.UpdatedBy.Format(selectedValue)
                    If listFieldText Is Nothing OrElse listFieldText.Trim = "" Then
                        listFieldText = selectedValue
                    End If

                    Dim foreignItem As New ListItem(listFieldText, selectedValue)
                    foreignItem.Selected = True
                    UpdatedBy1.Items.Add(foreignItem)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Saves this row: it reloads the stored record, stamps the owning employee, copies the
        ''' inputs into the record and writes it only if something changed.
        ''' </summary>
        Public Overridable Sub SaveData()

            ' Starts from a fresh copy of the record (or a new one), so only values read back from
            ' the controls below can change it.
            LoadData()

            ' The parent employee control is found by ID anywhere on the page, not through this
            ' row's own parents.
            Dim parentCtl As ValraNix.UI.Controls.SelectEditEmployees.EmployeesRecordControl = CType(Me.Page.FindControlRecursively("EmployeesRecordControl"), ValraNix.UI.Controls.SelectEditEmployees.EmployeesRecordControl)
            If (Not IsNothing(parentCtl)) AndAlso (IsNothing(parentCtl.DataSource)) Then
                parentCtl.LoadData()
            End If
            ' Saving is refused with a localized error when no parent employee record can be
            ' found, even after trying to load it.
            If IsNothing(parentCtl) OrElse IsNothing(parentCtl.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If

            ' CreatedBy is set from the parent employee's ID on each save, before the UI values
            ' are read.
            DirectCast(Me.DataSource, OrdersRecord).CreatedBy = DirectCast(parentCtl.DataSource, EmployeesRecord).EmployeeID

            ' Empty validation hook; overrides may throw here to stop the save before any value is
            ' copied.
            Validate()

            ' Reads every input into DataSource; parse errors surface from here to the caller.
            GetUIData()

            ' An unchanged record is not written, so the table is only flagged for reload after a
            ' real save.
            If DataSource.IsAnyValueChanged Then
                DataSource.Save()
                ' The enclosing orders table is marked changed and reset so it reloads its rows in
                ' its own PreRender.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl1"), OrdersTableControl1).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl1"), OrdersTableControl1).ResetData = True
            End If
            ' The row itself is always flagged, so its PreRender rebinds from the database even
            ' when nothing was written.
            DataChanged = True
            ResetData = True

        End Sub
        ''' <summary>
        ''' Copies each input into the matching column of DataSource; the order is the same as in
        ''' DataBind, and DataSource must already be loaded.
        ''' </summary>
        Public Overridable Sub GetUIData()
            GetCreatedOn1()
            GetCustomerID1()
            GetEmployeeID()
            GetFreight1()
            GetOrderDate1()
            GetRequiredDate1()
            GetShipAddress1()
            GetShipCity1()
            GetShipCountry1()
            GetShipName1()
            GetShippedDate1()
            GetShipPostalCode1()
            GetShipRegion1()
            GetShipVia1()
            GetUpdatedBy1()
            GetUpdatedOn1()
        End Sub
        ''' <summary>
        ''' Parses the box text into the CreatedOn column; an empty DataSource would throw here.
        ''' </summary>
        Public Overridable Sub GetCreatedOn1()
            DataSource.Parse(CreatedOn1.Text, OrdersTable.CreatedOn)

        End Sub
        ''' <summary>
        ''' Drop-down values are read with MiscUtils.GetValueSelectedPageRequest; the placeholder's
        ''' "--PLEASE_SELECT--" value is passed to Parse as it is.
        ''' </summary>
        Public Overridable Sub GetCustomerID1()
            DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(CustomerID1), OrdersTable.CustomerID)

        End Sub
        Public Overridable Sub GetEmployeeID()
            DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(EmployeeID), OrdersTable.EmployeeID)

        End Sub
        Public Overridable Sub GetFreight1()
            DataSource.Parse(Freight1.Text, OrdersTable.Freight)

        End Sub
        Public Overridable Sub GetOrderDate1()
            DataSource.Parse(OrderDate1.Text, OrdersTable.OrderDate)

        End Sub
        Public Overridable Sub GetRequiredDate1()
            DataSource.Parse(RequiredDate1.Text, OrdersTable.RequiredDate)

        End Sub
        Public Overridable Sub GetShipAddress1()
            DataSource.Parse(ShipAddress1.Text, OrdersTable.ShipAddress)

        End Sub
        Public Overridable Sub GetShipCity1()
            DataSource.Parse(ShipCity1.Text, OrdersTable.ShipCity)

        End Sub
        Public Overridable Sub GetShipCountry1()
            DataSource.Parse(ShipCountry1.Text, OrdersTable.ShipCountry)

        End Sub
        Public Overridable Sub GetShipName1()
            DataSource.Parse(ShipName1.Text, OrdersTable.ShipName)

        End Sub
        Public Overridable Sub GetShippedDate1()
            DataSource.Parse(ShippedDate1.Text, OrdersTable.ShippedDate)

        End Sub
        Public Overridable Sub GetShipPostalCode1()
            DataSource.Parse(ShipPostalCode1.Text, OrdersTable.ShipPostalCode)

        End Sub
        Public Overridable Sub GetShipRegion1()
            DataSource.Parse(ShipRegion1.Text, OrdersTable.ShipRegion)

        End Sub
        Public Overridable Sub GetShipVia1()
            DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(ShipVia1), OrdersTable.ShipVia)

        End Sub
        Public Overridable Sub GetUpdatedBy1()
            DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(UpdatedBy1), OrdersTable.UpdatedBy)

        End Sub
        Public Overridable Sub GetUpdatedOn1()
            DataSource.Parse(UpdatedOn1.Text, OrdersTable.UpdatedOn)

        End Sub
        ''' <summary>
        ''' Returns Nothing; nothing shown here calls it.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause

            Return Nothing
        End Function

        ''' <summary>
        ''' Empty by default; SaveData calls it before reading the inputs.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub
        ''' <summary>
        ''' Deletes the stored record for this row at once and marks the enclosing table for reload.
        ''' </summary>
        Public Overridable Sub Delete()

            ' A record that was never stored has no key, so there is nothing to delete.
            If IsNewRecord Then
                Return
            End If

            ' Rebuilds the primary key from the XML text that DataBind put into view state.
            Dim pkVal As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            BaseOrdersTable.DeleteRecord(pkVal)

            ' The table is flagged twice, as changed and as reset, so its PreRender reloads
            ' without the deleted row.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl1"), OrdersTableControl1).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl1"), OrdersTableControl1).ResetData = True

        End Sub

#End Region

#Region "Methods to load and save the control's view state."

        ''' <summary>
        ''' Restores the values SaveViewState wrote; base state is loaded first so the ViewState
        ''' entries are there to read.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' The flag is kept as "True" or "False" text; a missing or blank entry keeps the
            ' default True.
            Dim orderString As String = CType(ViewState("IsNewRecord"), String)
            If orderString IsNot Nothing AndAlso orderString.Trim <> "" Then
                IsNewRecord = Boolean.Parse(orderString)
            End If
            ' A blank checksum is ignored, so an existing value is not overwritten with empty
            ' text.
            Dim sCheckSum As String = CType(ViewState("CheckSum"), String)
            If sCheckSum IsNot Nothing AndAlso sCheckSum.Trim <> "" Then
                CheckSum = sCheckSum
            End If
        End Sub

        ''' <summary>
        ''' The entries are written before the base call, because the base call saves the view-state
        ''' bag and anything added afterwards would be lost.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ViewState("IsNewRecord") = IsNewRecord.ToString()
            ViewState("CheckSum") = CheckSum

            Return MyBase.SaveViewState()

        End Function

#End Region

#Region "Generated Event Handlers"

        ''' <summary>
        ''' Marks the row for deletion rather than deleting it: a stored row is added to the table's
        ''' deleted-record list and hidden; a new row is just hidden.
        ''' </summary>
        Public Overridable Sub OrdersRowDeleteButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                DbUtils.StartTransaction

                ' A refreshed page repeats the last postback, so the delete is not queued twice.
                If Not Me.Page.IsPageRefresh Then
                    Dim tblCtl As OrdersTableControl1 = CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl1"), OrdersTableControl1)
                    If Not tblCtl Is Nothing Then
                        ' Rows not yet stored have no key to delete, so they are only hidden.
                        If Not IsNewRecord Then
                            ' Casting to OrdersTableControl1Row requires this row to be an
                            ' instance of that derived class.
                            tblCtl.AddToDeletedRecordIds(CType(Me, OrdersTableControl1Row))
                        End If

                        ' Hiding the row takes it off the page without a reload.
                        Visible = False
                    End If
                End If

                ' The transaction is committed through the page, with the button as sender; any
                ' exception rolls it back and is shown as an alert.
                Page.CommitTransaction(sender)

            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub

        ''' <summary>
        ''' Opens the order edit page for this row's record, with {PK} replaced by its key.
        ''' </summary>
        Public Overridable Sub OrdersRowEditButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Dim baseTempParam As String
            Dim dataSourceParameter As String
            Dim bControlHandledRedirect As Boolean
            Dim ModifiedRedirectUrl As String
            ' The {PK} placeholder needs a record; EvaluateExpressions throws if none can be
            ' found.
            Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
            bControlHandledRedirect = True
            ModifiedRedirectUrl = Nothing
            baseTempParam = Nothing
            dataSourceParameter = Nothing
            Dim arg As String = Nothing
            Try
                DbUtils.StartTransaction

                ' The URL is expanded by this row first, so record placeholders are filled, and
                ' then by the page for page-level expressions.
                url = ModifyRedirectUrl(url, "", False )
                url = Page.ModifyRedirectUrl(url,"", False )

                Page.CommitTransaction(sender)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                ' After an error the redirect is cancelled, so the page stays and shows the alert.
                bControlHandledRedirect = False
                Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

            ' The redirect happens only after Finally has ended the transaction; controls are
            ' marked to be saved in the session first.
            If bControlHandledRedirect Then
                Page.ShouldSaveControlsToSession = True
                ' Response.Redirect ends the current response, so no code after it in this request
                ' runs.
                Me.Page.Response.Redirect(url)
            Else
                If ModifiedRedirectUrl IsNot Nothing AndAlso Not bControlHandledRedirect Then
                    Page.ShouldSaveControlsToSession = True
                    Page.CloseWindow(True)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same flow as the edit button, but goes to the read-only order page.
        ''' </summary>
        Public Overridable Sub OrdersRowViewButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Dim baseTempParam As String
            Dim dataSourceParameter As String
            Dim bControlHandledRedirect As Boolean
            Dim ModifiedRedirectUrl As String
            Dim url As String = "../Orders/ShowOrders.aspx?Orders={PK}"
            bControlHandledRedirect = True
            ModifiedRedirectUrl = Nothing
            baseTempParam = Nothing
            dataSourceParameter = Nothing
            Dim arg As String = Nothing
            Try
                DbUtils.StartTransaction

                url = ModifyRedirectUrl(url, "", False )
                url = Page.ModifyRedirectUrl(url,"", False )

                Page.CommitTransaction(sender)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                bControlHandledRedirect = False
                Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

            If bControlHandledRedirect Then
                Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            Else
                If ModifiedRedirectUrl IsNot Nothing AndAlso Not bControlHandledRedirect Then
                    Page.ShouldSaveControlsToSession = True
                    Page.CloseWindow(True)
                End If
            End If

        End Sub

        ''' <summary>
        ''' On a change of selection, makes sure the posted customer value has a matching list item,
        ''' adding it from the database when it is missing.
        ''' </summary>
        Protected Overridable Sub CustomerID1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' A list holding only the placeholder has not been filled, so there is nothing to
            ' match against.
            If CustomerID1.Items.Count <= 1 Then
                Return
            End If

            Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(CustomerID1)
            ' Returns when the posted value is blank or already matches an item by value or by
            ' text.
            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(CustomerID1, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(CustomerID1, selectedValue) Then
                Return
            End If

            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseCustomersTable.CustomerID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            ' The lookup limits the result to one record and ignores errors, so an unknown or bad
            ' key leaves the list as it was.
            Try
                Dim customersArr() As CustomersRecord = BaseCustomersTable.GetRecords(selectedWhere, New OrderBy(false, false), 0, 1)
                If customersArr IsNot Nothing AndAlso customersArr.Length = 1 Then
                    Dim fieldText As String = OrdersTable.CustomerID.Format(selectedValue)

                    If fieldText Is Nothing OrElse fieldText.Trim() = "" Then
                        fieldText = selectedValue
                    End If

                    Dim selectedItem As New ListItem(fieldText, selectedValue)
                    selectedItem.Selected = true
                    CustomerID1.Items.Add(selectedItem)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Same matching and fallback as the customer handler, over employee IDs.
        ''' </summary>
        Protected Overridable Sub EmployeeID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            If EmployeeID.Items.Count <= 1 Then
                Return
            End If

            Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(EmployeeID)
            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(EmployeeID, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(EmployeeID, selectedValue) Then
                Return
            End If

            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseEmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim employeesArr() As EmployeesRecord = BaseEmployeesTable.GetRecords(selectedWhere, New OrderBy(false, false), 0, 1)
                If employeesArr IsNot Nothing AndAlso employeesArr.Length = 1 Then
                    Dim fieldText As String = OrdersTable.EmployeeID.Format(selectedValue)

                    If fieldText Is Nothing OrElse fieldText.Trim() = "" Then
                        fieldText = selectedValue
                    End If

                    Dim selectedItem As New ListItem(fieldText, selectedValue)
                    selectedItem.Selected = true
                    EmployeeID.Items.Add(selectedItem)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Same matching and fallback as the customer handler, over shipper IDs.
        ''' </summary>
        Protected Overridable Sub ShipVia1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            If ShipVia1.Items.Count <= 1 Then
                Return
            End If

            Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(ShipVia1)
            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(ShipVia1, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(ShipVia1, selectedValue) Then
                Return
            End If

            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseShippersTable.ShipperID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim shippersArr() As ShippersRecord = BaseShippersTable.GetRecords(selectedWhere, New OrderBy(false, false), 0, 1)
                If shippersArr IsNot Nothing AndAlso shippersArr.Length = 1 Then
                    Dim fieldText As String = OrdersTable.ShipVia.Format(selectedValue)

                    If fieldText Is Nothing OrElse fieldText.Trim() = "" Then
                        fieldText = selectedValue
                    End If

                    Dim selectedItem As New ListItem(fieldText, selectedValue)
                    selectedItem.Selected = true
                    ShipVia1.Items.Add(selectedItem)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Same as the employee handler, but for the updated-by list and its column format.
        ''' </summary>
        Protected Overridable Sub UpdatedBy1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            If UpdatedBy1.Items.Count <= 1 Then
                Return
            End If

            Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(UpdatedBy1)
            If selectedValue Is Nothing OrElse selectedValue.Trim = "" OrElse MiscUtils.SetSelectedValue(UpdatedBy1, selectedValue) OrElse MiscUtils.SetSelectedDisplayText(UpdatedBy1, selectedValue) Then
                Return
            End If

            Dim selectedFilter As New CompoundFilter()
            Dim selectedWhere As New WhereClause()
            selectedFilter.AddFilter(New ColumnValueFilter(BaseEmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
            selectedWhere.AddFilter(selectedFilter, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim employeesArr() As EmployeesRecord = BaseEmployeesTable.GetRecords(selectedWhere, New OrderBy(false, false), 0, 1)
                If employeesArr IsNot Nothing AndAlso employeesArr.Length = 1 Then
                    Dim fieldText As String = OrdersTable.UpdatedBy.Format(selectedValue)

                    If fieldText Is Nothing OrElse fieldText.Trim() = "" Then
                        fieldText = selectedValue
                    End If

                    Dim selectedItem As New ListItem(fieldText, selectedValue)
                    selectedItem.Selected = true
                    UpdatedBy1.Items.Add(selectedItem)
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' The text-changed handlers are empty by default and are wired in Control_Load so
        ''' subclasses can override them.
        ''' </summary>
        Protected Overridable Sub CreatedOn1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub Freight1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub OrderDate1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub RequiredDate1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub ShipAddress1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub ShipCity1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub ShipCountry1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub ShipName1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub ShippedDate1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub ShipPostalCode1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub ShipRegion1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
        Protected Overridable Sub UpdatedOn1_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

#End Region

    End Class

End Namespace
