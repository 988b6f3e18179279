' Binds one order record to the literals on the ShowOrders page and drives the
' Order_DetailsTableControl that shows its detail lines. LoadData picks the record by the key kept
' in view state when there is one, and otherwise by the Orders URL parameter through
' CreateWhereClause. DataBind then formats each field into its literal, stores the record key in
' view state, and loads and binds the child table. SaveData reloads the record, gathers UI values
' through overridable Get hooks, saves only changed values and sets the flags that make PreRender
' reload and rebind inside a transaction. The edit and customer buttons expand URL templates
' against the current record before redirecting, and FormatSuggestions trims type-ahead results to
' a column width.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports ValraNix.Business

#End Region

  
Namespace Controls.ShowOrders
  
#Region "Class BaseOrdersRecordControl"

'  The BaseOrdersRecordControl implements the DataBinding logic for the OrdersRecordControl user control.

Public Class BaseOrdersRecordControl
        Inherits BaseApplicationRecordControl

#Region "Variables and Properties"

#Region "Variables"


        ''' <summary>
        ''' Created as a new empty Hashtable for each control instance, so any entries last only as
        ''' long as the instance unless a caller stores the table elsewhere.
        ''' </summary>
        Private _PreviousUIData As New Hashtable
        ''' <summary>
        ''' Starts True. DataBind clears it only when the bound record reports IsCreated, Delete
        ''' does nothing while it is True, and it survives postbacks as a "True"/"False" string in
        ''' view state.
        ''' </summary>
        Private _IsNewRecord As Boolean = True
        ''' <summary>
        ''' Set by SaveData and read by Control_PreRender to force a reload and rebind. It is not
        ''' written to view state, so it only holds within the current request.
        ''' </summary>
        Private _DataChanged As Boolean = False
        ''' <summary>
        ''' Same lifetime as _DataChanged. SaveData sets it alongside DataChanged, and either one
        ''' alone is enough to make PreRender reload the data.
        ''' </summary>
        Private _ResetData As Boolean = False
        
#End Region

#Region "Public Properties"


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
        ''' Kept in view state rather than in a field, so it survives postbacks while DataSource
        ''' does not. DataBind fills it with the record's XML key string, and LoadData, GetRecord
        ''' and Delete all rebuild the key from it.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseOrdersRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseOrdersRecordControl_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the record for the current request only. LoadData or a caller must set it before
        ''' DataBind, because every Set method reads from it.
        ''' </summary>
        Public Property DataSource() As OrdersRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As OrdersRecord)
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' The value lives in a plain field between requests, but SaveViewState copies it into view
        ''' state and LoadViewState restores it, so it survives postbacks. Nothing in this class
        ''' computes it.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property


#End Region

#End Region


#Region "Event Handlers"


        ''' <summary>
        ''' Empty overridable hook on the Init event, kept so a derived control can add work at that
        ''' stage.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        ''' <summary>
        ''' The click handlers are attached on every Load, because handlers added with AddHandler
        ''' are not kept from one request to the next. Without this the edit button and the customer
        ''' link would post back with no effect.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            AddHandler Me.OrdersDialogEditButton.Click, AddressOf Me.OrdersDialogEditButton_Click
            AddHandler Me.CustomerID.Click, AddressOf Me.CustomerID_Click


        End Sub


        ''' <summary>
        ''' Backing field for DataSource. It is never persisted, so each request starts with Nothing
        ''' until LoadData runs.
        ''' </summary>
        Private _DataSource As OrdersRecord

        ''' <summary>
        ''' Backing field for CheckSum, refilled from view state in LoadViewState.
        ''' </summary>
        Private _checkSum As String
      

#End Region

#Region "Helper Properties"
        
        ''' <summary>
        ''' Normally derived rather than set directly: the TotalRecords setter recomputes it
        ''' whenever PageSize is positive.
        ''' </summary>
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

        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property
        Private _PageSize As Integer

        ''' <summary>
        ''' Setting this also derives TotalPages by rounding up. For example, PageSize 10 and value
        ''' 25 give 25 / 10 = 2.5, and Math.Ceiling turns that into 3 pages.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' PageSize must be set before TotalRecords or TotalPages is not updated. With
                ' PageSize at zero or below the division is skipped, since VB's "/" yields a
                ' Double and dividing by zero gives Infinity, which CInt cannot convert.
                If PageSize > 0 Then TotalPages = CInt(Math.Ceiling(value / PageSize))
                _TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

#End Region

#Region "Control Helper Functions"

        ''' <summary>
        ''' Chooses the record in order of preference. A non-blank RecordUniqueId from view state
        ''' wins; otherwise the URL-based WhereClause is run. The record panel is shown or hidden to
        ''' match whether a record was found, and SaveData later relies on that visibility.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into the DataSource, if necessary
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                ' Load by Primary Key.
                Me.DataSource = BaseOrdersTable.GetRecord(RecordUniqueId, True)
                ' Returning here leaves the panel's visibility as it was and skips
                ' CreateWhereClause, so on postbacks after the first bind the URL parameter is not
                ' needed.
                Return
            End If

            ' Load by mapping to URL Parameter
            Dim wc As WhereClause = CreateWhereClause()
            ' The panel is made visible first and hidden again below on each path that finds no
            ' record, so a panel hidden on an earlier request can reappear.
            Dim recCtl As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"), System.Web.UI.WebControls.Panel)
            If recCtl IsNot Nothing Then recCtl.Visible = True
            ' A Nothing clause or one with RunQuery False means no lookup is wanted. A blank
            ' OrdersRecord is bound so the Set methods fall back to column defaults, and the panel
            ' is hidden.
            If wc Is Nothing OrElse wc.RunQuery = False Then
                ' Again, if there is no record to load, just create a new
                ' record.  We don't need any Joined Records for a brand new record.
                Me.DataSource = New OrdersRecord()
                If recCtl IsNot Nothing Then recCtl.Visible = False
            Else
                ' Actually perform the database query here.
                Dim recList() As OrdersRecord = BaseOrdersTable.GetRecords(wc, Nothing, 0, 2)
                ' With no match, RunQuery is cleared and the panel hidden, but DataSource keeps
                ' whatever it held before, which is Nothing on a fresh control, so DataBind then
                ' binds nothing.
                If recList.Length = 0 Then
                    ' There is no record to load, so hide the record panel.
                    wc.RunQuery = False
                    If recCtl IsNot Nothing Then recCtl.Visible = False
                Else
                    ' Only the first row is used even when the query returns two. It is fetched
                    ' again by its own key through GetRecord(…, True) instead of binding
                    ' recList(0) directly.
                    Me.DataSource = BaseOrdersTable.GetRecord(recList(0).GetID.ToXmlString, True)
                End If
            End If
            Return
        End Sub

        ''' <summary>
        ''' Runs in a fixed order: base binding, then each value setter followed by its label hook,
        ''' then the new-record flag and key, and last the child details table, which therefore sees
        ''' the key that was just stored.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method loads the data and calls the SetControlProperties.
            ' This method is normally not overriden.  To customize the code, override
            ' the LoadData() and the SetControlProperties() methods.
            MyBase.DataBind()

            ' When LoadData found nothing, DataSource is Nothing and the whole block is skipped,
            ' so the literals keep their previous text and the child table is not bound.
            If Not Me.DataSource Is Nothing Then

                ' Setting the Controls Properties 
                Me.SetCreatedOn()
                Me.SetCreatedOnLabel()
                Me.SetCustomerID()
                Me.SetCustomerIDLabel()
                Me.SetEmployeeID()
                Me.SetEmployeeIDLabel()
                Me.SetFreight()
                Me.SetFreightLabel()
                Me.SetOrderDate()
                Me.SetOrderDateLabel()
                Me.SetRequiredDate()
                Me.SetRequiredDateLabel()
                Me.SetShipAddress()
                Me.SetShipAddressLabel()
                Me.SetShipCity()
                Me.SetShipCityLabel()
                Me.SetShipCountry()
                Me.SetShipCountryLabel()
                Me.SetShipName()
                Me.SetShipNameLabel()
                Me.SetShippedDate()
                Me.SetShippedDateLabel()
                Me.SetShipPostalCode()
                Me.SetShipPostalCodeLabel()
                Me.SetShipRegion()
                Me.SetShipRegionLabel()
                Me.SetShipVia()
                Me.SetShipViaLabel()
                Me.SetUpdatedOn()
                Me.SetUpdatedOnLabel()
                ' Reset to True first so that an unsaved record built by LoadData's blank-record
                ' path is treated as new, while RecordUniqueId keeps its old value.
                Me.IsNewRecord = True
                If Me.DataSource.IsCreated Then
                    Me.IsNewRecord = False
                    ' Storing the key here makes the next postback's LoadData take the primary-key
                    ' path instead of reading the URL again.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If

                Dim detailsTable As Order_DetailsTableControl
                Dim bDataBind As Boolean = False
                ' The lookup starts from the Page rather than from this control, so the child
                ' table is found wherever it sits on the page.
                detailsTable = CType(MiscUtils.FindControlRecursively(Me.Page, "Order_DetailsTableControl"), ValraNix.UI.Controls.ShowOrders.Order_DetailsTableControl)
                ' On a page refresh the child is reset before it reloads its data.
                If bDataBind OrElse Me.Page.IsPageRefresh Then detailsTable.ResetControl()
                detailsTable.LoadData()
                detailsTable.DataBind()
            End If

        End Sub

#Region "Get and Set Methods"

        ''' <summary>
        ''' The "d" pattern is the standard short-date format of the current culture, so the time of
        ''' day is dropped from the displayed value.
        ''' </summary>
        Public Overridable Sub SetCreatedOn()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CreatedOnSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.CreatedOn, "d")
                ' A Literal writes its Text into the page as it stands, so the formatted value is
                ' HTML-encoded first; a value holding "<" then shows as text rather than as
                ' markup.
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.CreatedOn.Text = formattedValue
            Else
                ' Used when the field is not specified, for example on a blank new record; the
                ' column's default value goes through the same "d" pattern.
                Me.CreatedOn.Text = BaseOrdersTable.CreatedOn.Format(BaseOrdersTable.CreatedOn.DefaultValue, "d")
            End If

            ' Runs after encoding, so the literal emits a real non-breaking space rather than
            ' nothing when the value is empty or only whitespace.
            If (Me.CreatedOn.Text = Nothing OrElse Me.CreatedOn.Text.Trim = "") Then Me.CreatedOn.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' This field is a LinkButton, not a Literal. Its HTML-encoded text is the clickable link
        ''' that CustomerID_Click handles.
        ''' </summary>
        Public Overridable Sub SetCustomerID()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CustomerIDSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.CustomerID)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.CustomerID.Text = formattedValue
            Else
                Me.CustomerID.Text = BaseOrdersTable.CustomerID.Format(BaseOrdersTable.CustomerID.DefaultValue)
            End If

  
        End Sub


        ''' <summary>
        ''' Same pattern as the other value setters: formatted value when specified, the column
        ''' default otherwise, then &amp;nbsp; for blank text.
        ''' </summary>
        Public Overridable Sub SetEmployeeID()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.EmployeeIDSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.EmployeeID)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.EmployeeID.Text = formattedValue
            Else
                Me.EmployeeID.Text = BaseOrdersTable.EmployeeID.Format(BaseOrdersTable.EmployeeID.DefaultValue)
            End If

            If (Me.EmployeeID.Text = Nothing OrElse Me.EmployeeID.Text.Trim = "") Then Me.EmployeeID.Text = "&nbsp;"

        End Sub


        ''' <summary>
        ''' The pattern is a .NET custom numeric format with a positive and a negative section. For
        ''' example, 1234.5 shows as "$1,234.50" and -12 shows as "($12.00)".
        ''' </summary>
        Public Overridable Sub SetFreight()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.FreightSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.Freight.Text = formattedValue
            Else
                Me.Freight.Text = BaseOrdersTable.Freight.Format(BaseOrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If

            If (Me.Freight.Text = Nothing OrElse Me.Freight.Text.Trim = "") Then Me.Freight.Text = "&nbsp;"

        End Sub


        ''' <summary>
        ''' No format string is passed here, so the column's own default formatting decides how the
        ''' date looks.
        ''' </summary>
        Public Overridable Sub SetOrderDate()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.OrderDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.OrderDate)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.OrderDate.Text = formattedValue
            Else
                Me.OrderDate.Text = BaseOrdersTable.OrderDate.Format(BaseOrdersTable.OrderDate.DefaultValue)
            End If

            If (Me.OrderDate.Text = Nothing OrElse Me.OrderDate.Text.Trim = "") Then Me.OrderDate.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetRequiredDate()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.RequiredDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.RequiredDate)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.RequiredDate.Text = formattedValue
            Else
                Me.RequiredDate.Text = BaseOrdersTable.RequiredDate.Format(BaseOrdersTable.RequiredDate.DefaultValue)
            End If

            If (Me.RequiredDate.Text = Nothing OrElse Me.RequiredDate.Text.Trim = "") Then Me.RequiredDate.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetShipAddress()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShipAddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipAddress)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShipAddress.Text = formattedValue
            Else
                Me.ShipAddress.Text = BaseOrdersTable.ShipAddress.Format(BaseOrdersTable.ShipAddress.DefaultValue)
            End If

            If (Me.ShipAddress.Text = Nothing OrElse Me.ShipAddress.Text.Trim = "") Then Me.ShipAddress.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetShipCity()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShipCitySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipCity)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShipCity.Text = formattedValue
            Else
                Me.ShipCity.Text = BaseOrdersTable.ShipCity.Format(BaseOrdersTable.ShipCity.DefaultValue)
            End If

            If (Me.ShipCity.Text = Nothing OrElse Me.ShipCity.Text.Trim = "") Then Me.ShipCity.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetShipCountry()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShipCountrySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipCountry)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShipCountry.Text = formattedValue
            Else
                Me.ShipCountry.Text = BaseOrdersTable.ShipCountry.Format(BaseOrdersTable.ShipCountry.DefaultValue)
            End If

            If (Me.ShipCountry.Text = Nothing OrElse Me.ShipCountry.Text.Trim = "") Then Me.ShipCountry.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetShipName()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShipNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipName)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShipName.Text = formattedValue
            Else
                Me.ShipName.Text = BaseOrdersTable.ShipName.Format(BaseOrdersTable.ShipName.DefaultValue)
            End If

            If (Me.ShipName.Text = Nothing OrElse Me.ShipName.Text.Trim = "") Then Me.ShipName.Text = "&nbsp;"

        End Sub


        ''' <summary>
        ''' A shipped date that is not specified falls back to the column default, and if that
        ''' formats to an empty string the literal shows &amp;nbsp;.
        ''' </summary>
        Public Overridable Sub SetShippedDate()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShippedDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShippedDate)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShippedDate.Text = formattedValue
            Else
                Me.ShippedDate.Text = BaseOrdersTable.ShippedDate.Format(BaseOrdersTable.ShippedDate.DefaultValue)
            End If

            If (Me.ShippedDate.Text = Nothing OrElse Me.ShippedDate.Text.Trim = "") Then Me.ShippedDate.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetShipPostalCode()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShipPostalCodeSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipPostalCode)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShipPostalCode.Text = formattedValue
            Else
                Me.ShipPostalCode.Text = BaseOrdersTable.ShipPostalCode.Format(BaseOrdersTable.ShipPostalCode.DefaultValue)
            End If

            If (Me.ShipPostalCode.Text = Nothing OrElse Me.ShipPostalCode.Text.Trim = "") Then Me.ShipPostalCode.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetShipRegion()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShipRegionSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipRegion)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShipRegion.Text = formattedValue
            Else
                Me.ShipRegion.Text = BaseOrdersTable.ShipRegion.Format(BaseOrdersTable.ShipRegion.DefaultValue)
            End If

            If (Me.ShipRegion.Text = Nothing OrElse Me.ShipRegion.Text.Trim = "") Then Me.ShipRegion.Text = "&nbsp;"

        End Sub


        Public Overridable Sub SetShipVia()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ShipViaSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipVia)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ShipVia.Text = formattedValue
            Else
                Me.ShipVia.Text = BaseOrdersTable.ShipVia.Format(BaseOrdersTable.ShipVia.DefaultValue)
            End If

            If (Me.ShipVia.Text = Nothing OrElse Me.ShipVia.Text.Trim = "") Then Me.ShipVia.Text = "&nbsp;"

        End Sub


        ''' <summary>
        ''' Uses the same short-date "d" pattern as CreatedOn, so both timestamps display alike.
        ''' </summary>
        Public Overridable Sub SetUpdatedOn()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UpdatedOnSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.UpdatedOn, "d")
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.UpdatedOn.Text = formattedValue
            Else
                Me.UpdatedOn.Text = BaseOrdersTable.UpdatedOn.Format(BaseOrdersTable.UpdatedOn.DefaultValue, "d")
            End If

            If (Me.UpdatedOn.Text = Nothing OrElse Me.UpdatedOn.Text.Trim = "") Then Me.UpdatedOn.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Label hooks like this one are called by DataBind right after the matching value setter.
        ''' They are empty here, so the labels keep whatever text they already hold unless a derived
        ''' control overrides them.
        ''' </summary>
        Public Overridable Sub SetCreatedOnLabel()
        End Sub

        Public Overridable Sub SetCustomerIDLabel()
        End Sub

        Public Overridable Sub SetEmployeeIDLabel()
        End Sub

        Public Overridable Sub SetFreightLabel()
        End Sub

        Public Overridable Sub SetOrderDateLabel()
        End Sub

        Public Overridable Sub SetRequiredDateLabel()
        End Sub

        Public Overridable Sub SetShipAddressLabel()
        End Sub

        Public Overridable Sub SetShipCityLabel()
        End Sub

        Public Overridable Sub SetShipCountryLabel()
        End Sub

        Public Overridable Sub SetShipNameLabel()
        End Sub

        Public Overridable Sub SetShippedDateLabel()
        End Sub

        Public Overridable Sub SetShipPostalCodeLabel()
        End Sub

        Public Overridable Sub SetShipRegionLabel()
        End Sub

        Public Overridable Sub SetShipViaLabel()
        End Sub

        Public Overridable Sub SetUpdatedOnLabel()
        End Sub

#End Region ' Get and Set Methods

#End Region

#Region "Control Functions"

        ''' <summary>
        ''' Empty here. DataBind calls ResetControl on the child details table, not on this control.
        ''' </summary>
        Public Overridable Sub ResetControl()
        End Sub


        ''' <summary>
        ''' Evaluates against the supplied record, or against the bound DataSource when none is
        ''' given, with this control set as the calling control.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim e As New FormulaEvaluator()
            If (dataSourceForEvaluate Is Nothing) Then
                e.DataSource = Me.DataSource        
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me
            Dim result As Object
            result = e.Evaluate(formula)
            ' A Nothing result becomes an empty string. Otherwise the result is passed through
            ' BaseFormulaUtils.Format when a format is given, or ToString when it is not.
            If result Is Nothing Then Return ""
            If Not format Is Nothing Then
                Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
            End If
            Return result.ToString
        End Function

        ''' <summary>
        ''' Empty hook, called by Control_PreRender inside its transaction on each request.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Reloads, gathers the UI values, saves changed values, sets the reload flags, then saves
        ''' the child table. The parent is saved before the child.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' LoadData runs first so the save applies to a freshly fetched record, and so the
            ' panel visibility it sets reflects whether a record exists.
            Me.LoadData()
            Dim recCtl As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"), System.Web.UI.WebControls.Panel)
            ' A panel that LoadData hid means no record was found, so nothing is saved, and the
            ' child table is skipped as well.
            If Not Microsoft.VisualBasic.IsNothing(recCtl) AndAlso recCtl.Visible = False Then Return
            If Microsoft.VisualBasic.IsNothing(Me.DataSource) Then Exit Sub
            ' Validate runs before any UI value is copied. It is empty here, but an override that
            ' throws stops the save before anything is written.
            Me.Validate()

            Me.GetUIData()
            ' Save is only called when the record reports a changed value, so posting back an
            ' untouched form does not write to the database.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If
            ' Both flags are set whether or not anything was saved, so Control_PreRender always
            ' reloads and rebinds after a save.
            Me.DataChanged = True
            Me.ResetData = True

            Dim childCtl As Order_DetailsTableControl
            childCtl = CType(MiscUtils.FindControlRecursively(Me.Page, "Order_DetailsTableControl"), ValraNix.UI.Controls.ShowOrders.Order_DetailsTableControl)
            childCtl.SaveData()

        End Sub


        ''' <summary>
        ''' Copies each field from the UI into DataSource in a fixed order. Every Get hook is empty
        ''' in this class, so values reach the record only through overrides.
        ''' </summary>
        Public Overridable Sub GetUIData()
            Me.GetCreatedOn()
            Me.GetCustomerID()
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
            Me.GetUpdatedOn()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetCreatedOn()
        End Sub
            
        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetCustomerID()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetEmployeeID()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetFreight()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetOrderDate()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetRequiredDate()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShipAddress()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShipCity()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShipCountry()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShipName()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShippedDate()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShipPostalCode()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShipRegion()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetShipVia()
        End Sub

        ' To customize, override this method in OrdersRecordControl.
        Public Overridable Sub GetUpdatedOn()
        End Sub

        ''' <summary>
        ''' Builds the URL-based filter used by LoadData: a single equality test on OrderID taken
        ''' from the Orders query-string parameter.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        
            ' Clears any inner filter on the shared table instance before the clause is built.
            OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
     
            ' The record is selected by the primary key passed in the URL.
            
            Dim urlValue As String = CType(Page, BaseApplicationPage).Request.QueryString("Orders")
            ' A missing or blank Orders parameter throws an exception whose localized message has
            ' {URL} replaced by "Orders". Because LoadData calls this method when no key is in
            ' view state, the first load of the page needs the parameter.
            If urlValue Is Nothing OrElse urlValue.Trim = "" Then
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "ValraNix").Replace("{URL}", "Orders"))
            End If
            ' The raw parameter is also kept in session under a fixed key, overwriting any earlier
            ' value in the same session.
            System.Web.HttpContext.Current.Session("QueryString in ShowOrders") = urlValue
            ' The parameter may be either an XML-serialized key or a plain value; both forms end
            ' up as the same OrderID comparison.
            If KeyValue.IsXmlKey(urlValue) Then
                'Get the Primary Key
                Dim targetKey As KeyValue = KeyValue.XmlToKey(urlValue)
                ' Only the OrderID column is read from the parsed key, and it is compared as its
                ' string form.
                wc.iAND(BaseOrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, targetKey.GetColumnValue(BaseOrdersTable.OrderID).ToString)
             
            Else
                ' A plain value is compared to OrderID as it stands; for example ?Orders=10248
                ' gives OrderID = "10248".
                wc.iAND(BaseOrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, urlValue)
                
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Clears the shared inner filter and returns a new WhereClause with no conditions added,
        ''' whatever search text is passed.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            
            OrdersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            
            Dim appRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
            Return wc
        End Function

        ''' <summary>
        ''' Turns one matching item into a display string trimmed around the match, adds it to
        ''' resultList if it is not already there, and returns True only when something was added.
        ''' The autoTypeAheadSearch mode decides where a match may start, and
        ''' AutoTypeAheadDisplayFoundText decides which part of the item is shown.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' Both strings are upper-cased with the current culture, so this is a case-insensitive
            ' search. The result is -1 when there is no match and 0 when the item starts with the
            ' prefix.
            Dim prefixLocation As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim resultText As String = ""
            Dim foundByWordsStartingWithSearchString As Boolean = False
            Dim atLeastOneResultFound As Boolean = False
            Dim regularExpression As Regex
            ' In words mode a match in the middle of the item must follow a word separator. "And"
            ' evaluates both sides, but only an item that does not start with the prefix is
            ' searched again.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And prefixLocation <> 0) Then
                ' AutoTypeAheadWordSeparators goes into the pattern unescaped, so it acts as a
                ' regex fragment that must match just before the escaped prefix. The match index
                ' then points at the separator, not at the prefix.
                regularExpression = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regularExpression.IsMatch(resultItem) Then
                    prefixLocation = regularExpression.Match(resultItem).Index
                    foundByWordsStartingWithSearchString = True
                End If
                'Display Partial words at the beginning of the string if the phrase is found in the middle of the word
                If (resultItem(prefixLocation).ToString() <> " ") Then
                    ' The leading \S* widens the match back to the start of the run of non-space
                    ' characters before the separator, so a partial word is shown from its
                    ' beginning.
                    Dim w As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If w.IsMatch(resultItem) Then
                        prefixLocation = w.Match(resultItem).Index
                        foundByWordsStartingWithSearchString = True
                    End If
                End If
            End If

            ' An item is formatted only when it starts with the prefix, was matched in words mode,
            ' or the mode is anywhereinstring. Any other item adds nothing and the method returns
            ' False.
            If (prefixLocation = 0 Or foundByWordsStartingWithSearchString Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                'Display the beginning of the string as part of the result	if AutoTypeAheadDisplayFoundText is set as	AtBeginningOfMatchedString
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then


                    ' In anywhereinstring mode, \S* moves the start back to the beginning of the
                    ' word that contains the match.
                    Dim regularExpr As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    'Display Partial words at the beginning of the string if the phrase is found in the middle of the word
                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regularExpr.IsMatch(resultItem)) Then
                        prefixLocation = regularExpr.Match(resultItem).Index
                        foundByWordsStartingWithSearchString = True
                    End If
                    'If the number of characters between prefixLocation and the end of the string are less than NumberOfCharsToDisplay only fetch those characters.
                    If ((Len(resultItem) - prefixLocation) <= columnLength) Then
                        'If the number of characters between prefixLocation and the beginning of the string are less than NumberOfCharsToDisplay display all the 
                        'characters from beginning of the after, else display (...)+ last (NumberOfCharsToDisplay - 3) characters
                        If (prefixLocation = 0) Then
                            resultText = resultItem
                        Else
                            ' For example, "Alpha Beta Gamma" (16 characters) with prefix "Beta"
                            ' at 6 and columnLength 10 leaves 10 characters, which fits, so the
                            ' result is "...Beta Gamma".
                            resultText = "..." & resultItem.Substring(prefixLocation, Len(resultItem) - prefixLocation)
                        End If
                    Else
                        'If the prefixLocation is in the beginning display (first (NumberOfCharsToDisplay - 3) characters + "...") else display 
                        ' ("..." + last (NumberOfCharsToDisplay - 6) characters + "...")
                        If (prefixLocation = 0) Then

                            ' For example, "Alpha Beta Gamma" with prefix "Al" and columnLength 10
                            ' does not fit, so the first 7 characters plus "..." give "Alpha
                            ' B...", exactly 10 characters.
                            resultText = resultItem.Substring(prefixLocation, columnLength - 3) & "..."
                        Else
                            ' A match in the middle that does not fit takes columnLength - 6
                            ' characters from the match, leaving room for an ellipsis on each
                            ' side.
                            resultText = "..." & resultItem.Substring(prefixLocation, columnLength - 6) & "..."
                        End If
                    End If
                    'Display the characters before the found string as part of the result if AutoTypeAheadDisplayFoundText is set as InMiddleOfMatch, characters after
                    'the match are adjusted automatically
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then

                    ' CInt rounds halves to the even number, so a columnLength of 11 gives 6 and a
                    ' columnLength of 9 gives 4.
                    Dim prefixInMiddle As Integer = CInt((columnLength / 2))
                    If (Len(resultItem) <= columnLength) Then
                        resultText = resultItem
                    ElseIf ((prefixLocation + Len(prefixText)) = columnLength) Then
                        ' Reached when the match ends exactly at columnLength, so the first
                        ' columnLength characters already contain the whole match.
                        resultText = resultItem.Substring(0, columnLength) & "..."
                    ElseIf ((Len(resultItem) - prefixLocation) < (prefixInMiddle)) Then
                        ' When fewer than half a column of characters follow the match, the last
                        ' columnLength characters are shown.
                        resultText = "..." & resultItem.Substring((Len(resultItem) - columnLength), columnLength)
                    ElseIf (prefixLocation <= prefixInMiddle) Then
                        ' When the match starts within the first half column, the window starts at
                        ' the beginning of the item.
                        resultText = resultItem.Substring(0, columnLength) & "..."
                    Else
                        ' Otherwise the window starts half a column before the match. For example,
                        ' a 30-character item with the match at 15 and columnLength 10 gives "..."
                        ' plus characters 10 to 19 plus "...".
                        resultText = "..." & resultItem.Substring(prefixLocation - prefixInMiddle, columnLength) & "..."
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then

                    ' This mode ends the shown text at the end of the word containing the match,
                    ' taken as the first whitespace after the match start.
                    Dim exp As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The search starts one character after the match start, so a whitespace at
                    ' the match start itself is skipped. Without a later whitespace, the end of
                    ' the item is used.
                    If (exp.IsMatch(resultItem, prefixLocation + 1)) Then
                        prefixLocation = exp.Match(resultItem, prefixLocation + 1).Index
                    Else
                        prefixLocation = resultItem.Length
                    End If
                    ' Clamps the end position to the item length so the Substring calls below stay
                    ' in range.
                    If (prefixLocation > Len(resultItem)) Then
                        prefixLocation = Len(resultItem)
                    End If
                    'If the number of characters between prefixLocation and the beginning of the string are less than NumberOfCharsToDisplay only fetch those characters.
                    If (prefixLocation <= columnLength) Then
                        'If the prefixLocation is in the end display all the characters else display characters + (...)
                        If (prefixLocation = Len(resultItem)) Then
                            resultText = resultItem.Substring(0, prefixLocation)
                        Else
                            ' For example, "Alpha Beta Gamma" with "Be" at 6 and columnLength 10
                            ' ends the word at 10, which fits, giving "Alpha Beta...".
                            resultText = resultItem.Substring(0, prefixLocation) & "..."
                        End If
                        'If the number of characters between prefixLocation and the beginning of the string are more than NumberOfCharsToDisplay 
                        'display (...)+ last (NumberOfCharsToDisplay - 3) characters
                    Else
                        If (prefixLocation = Len(resultItem)) Then
                            ' When the end position is past columnLength, the columnLength - 3
                            ' characters just before it are kept behind a leading "...".
                            resultText = "..." & resultItem.Substring(prefixLocation - (columnLength - 3), (columnLength - 3))
                        Else
                            resultText = "..." & resultItem.Substring(prefixLocation - (columnLength - 6), (columnLength - 6)) & "..."
                        End If
                    End If

                End If
                ' Remove any line breaks if found
                Dim prefixLocation1 As Integer = resultText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' Matches CRLF or a lone LF. The prefix's position in the trimmed text is found
                ' first, so a line break is looked for only from the match onward.
                Dim r1 As Regex = New Regex("(" & vbCrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
                Dim locationOfEscapeChar As Integer = -1
                If (prefixLocation1 > -1 AndAlso r1.IsMatch(resultText, prefixLocation1)) Then
                    ' Any line break at or after the match marks where the text is cut. Cutting
                    ' there cannot move the prefix, so prefixLocation1 stays valid for the
                    ' backward search below.
                    locationOfEscapeChar = r1.Match(resultText, prefixLocation1).Index
                End If

                ' A trailing ellipsis survives the cut, so a shortened result still shows that
                ' more text follows.
                If (locationOfEscapeChar > -1) Then
                    If (resultText.EndsWith("...")) Then
                        resultText = resultText.Substring(0, locationOfEscapeChar) & "..."
                    Else
                        resultText = resultText.Substring(0, locationOfEscapeChar)
                    End If
                End If


                ' With RightToLeft, searching from prefixLocation1 looks leftward, so this finds
                ' the nearest line break before the match.
                Dim r As Regex = New Regex("(" & vbCrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim locationOfStartEscapeChar As Integer = -1
                If (prefixLocation1 > -1 AndAlso r.IsMatch(resultText, prefixLocation1)) Then
                    locationOfStartEscapeChar = r.Match(resultText, prefixLocation1).Index
                End If
                If (locationOfStartEscapeChar > -1) Then
                    If (resultText.StartsWith("...")) Then
                        ' Everything up to and including that line break is dropped, and a leading
                        ' "..." is put back if the text had one.
                        resultText = "..." & resultText.Substring(locationOfStartEscapeChar + r.Match(resultText, prefixLocation1).Length)
                    Else
                        resultText = resultText.Substring(locationOfStartEscapeChar + r.Match(resultText, prefixLocation1).Length)
                    End If
                End If

                ' Duplicates are skipped, so two items that trim to the same text add only one
                ' suggestion, and the second call returns False.
                If Not resultText Is Nothing AndAlso Not resultList.Contains(resultText) Then
                    resultList.Add(resultText)
                    atLeastOneResultFound = True
                End If
            End If
            Return atLeastOneResultFound
        End Function

#End Region



#Region "Methods to Generate Control's Data"

#Region "Methods to Calculate Aggregates and Data for Summary Fields"

#End Region
#End Region

#Region "Validation"

        ''' <summary>
        ''' Empty here. SaveData calls it before reading the UI, so an override can throw to stop
        ''' the save.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

#End Region

#Region "Delete Method"

        ''' <summary>
        ''' Deletes by the primary key held in view state. A record never saved, with IsNewRecord
        ''' True, is left alone.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord = True Then
                Exit Sub
            End If
            ' The key comes from RecordUniqueId, which DataBind set from the record's XML key.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            BaseOrdersTable.DeleteRecord(pk)

        End Sub

#End Region

#Region "PreRender"


        ''' <summary>
        ''' Runs on each PreRender, so a save, a page refresh or a reset earlier in the request is
        ''' shown with fresh data.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

            Try
                ' RegisterPostback and the reload both run inside the transaction opened here, and
                ' the Finally block ends it on every path.
                DbUtils.StartTransaction()

                Me.RegisterPostback()

                ' No reload happens when the page has an error, so the values the user entered
                ' stay on screen. Otherwise a refresh or either flag set by SaveData triggers
                ' LoadData and DataBind.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Reload the data into the control
                    Me.LoadData()
                    Me.DataBind()

                End If

            Catch ex As Exception
                ' Exceptions are not rethrown; the message is shown to the user as a script alert
                ' under a fixed key.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub


#End Region

#Region "State Management"

        ''' <summary>
        ''' Restores the state written by SaveViewState, after the base has loaded view state so
        ''' that ViewState holds the saved values.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If (isNewRecord IsNot Nothing) AndAlso (isNewRecord.Trim <> "") Then
                ' Boolean.Parse accepts the "True"/"False" strings that SaveViewState writes.
                ' Blank or missing values keep the field's current value.
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If

            Dim chksum As String = CType(ViewState("CheckSum"), String)
            If (chksum IsNot Nothing) AndAlso (chksum.Trim <> "") Then
                Me.CheckSum = chksum
            End If

        End Sub
    
        ''' <summary>
        ''' The values are written before the base call, because the base call is what serializes
        ''' ViewState.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
      
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function


  
#End Region

#Region "Button Handlers"

        ''' <summary>
        ''' Expands the edit-page URL against this record inside a transaction and redirects only
        ''' when that succeeds.
        ''' </summary>
        Public Overridable Sub OrdersDialogEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

            ' {PK} is a placeholder replaced with the current record's key during expression
            ' evaluation.
            Dim retUrl As String = "../Orders/EditOrders.aspx?Orders={PK}" ' This is the URL that will be redirected to when the processing is complete.
            Dim bRedirect As Boolean = True

            Try
                DbUtils.StartTransaction()
                ' The URL is expanded twice, first by this control and then by the page, so tokens
                ' either one understands are replaced.
                retUrl = Me.ModifyRedirectUrl(retUrl, "", False)
                retUrl = Me.Page.ModifyRedirectUrl(retUrl, "", False)
                ' On success the transaction is committed before the Finally block ends it. On
                ' failure it is rolled back, the page is flagged with an error and no redirect
                ' happens.
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                bRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

            ' The redirect sits outside the Try, so the ThreadAbortException that
            ' Response.Redirect(url) raises to end the response is not caught and reported as an
            ' alert.
            If bRedirect Then
                ' Set just before redirecting, so it applies only when the redirect actually
                ' happens.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(retUrl)
            End If

        End Sub

        ''' <summary>
        ''' Same flow as the edit button, but the target is the customer page for this order's
        ''' customer.
        ''' </summary>
        Public Overridable Sub CustomerID_Click(ByVal sender As Object, ByVal args As System.EventArgs)

            ' The token names this control and a foreign key, so evaluation needs the current
            ' order record to resolve the customer.
            Dim retUrl As String = "../Customers/ShowCustomers.aspx?Customers={OrdersRecordControl:FK:CustomersOrders}" ' This is the URL that will be redirected to when the processing is complete.
            Dim bRedirect As Boolean = True

            Try
                DbUtils.StartTransaction()
                retUrl = Me.ModifyRedirectUrl(retUrl, "", False)
                retUrl = Me.Page.ModifyRedirectUrl(retUrl, "", False)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                bRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

            If bRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(retUrl)
            End If

        End Sub

#End Region

#Region "Helper Methods"

        ''' <summary>
        ''' Delegates to the page's evaluator and passes this control along with the URL.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function


        ''' <summary>
        ''' Resolves the record to evaluate against. A URL with no "{" token can still be evaluated
        ''' without a record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As OrdersRecord = Nothing
            Try
                ' Failures in GetRecord are swallowed here, leaving rec as Nothing so the check
                ' below decides whether that matters.
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            
            ' Any URL containing "{" needs a record, so the edit URL
            ' "../Orders/EditOrders.aspx?Orders={PK}" throws a localized error when no record can
            ' be found.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))

            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' Prefers the bound DataSource. Otherwise it loads by the key in view state, and it throws
        ''' a localized error when neither is available.
        ''' </summary>
        Public Overridable Function GetRecord() As OrdersRecord
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If

            If Me.RecordUniqueId IsNot Nothing Then
                Return BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))

        End Function

        ''' <summary>
        ''' Shadows the base Page with the application page type. DirectCast throws if the hosting
        ''' page is not a BaseApplicationPage.
        ''' </summary>
        Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
          Get
              Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
          End Get
        End Property

#End Region

#Region "Helper Properties"
  
        ''' <summary>
        ''' Each accessor searches the control tree by ID on every call rather than caching the
        ''' result, so each Set method searches several times. CType throws if a control with that
        ''' ID has a different type.
        ''' </summary>
        Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' Typed as a LinkButton because Control_Load attaches CustomerID_Click to its Click event.
        ''' </summary>
        Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property EmployeeIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Freight() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' An ImageButton, so its Click handler receives ImageClickEventArgs.
        ''' </summary>
        Public ReadOnly Property OrdersDialogEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersDialogEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrdersTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersTitle"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipCity() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCity"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipCountry() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountry"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipPostalCode() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCode"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipRegion() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegion"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipVia() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipVia"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ShipViaLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipViaLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property


#End Region

End Class

#End Region
  
End Namespace
