#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Linq

Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

#End Region

Namespace Controls.ShowCustomers

#Region "Base Class BaseCustomersRecordControl"

''' <summary>
''' Shows one customer as read-only text. LoadData picks the record, DataBind writes each field into
''' its Literal and then reloads OrdersTableControl, and Control_PreRender runs that load-and-bind
''' pair only when a flag or a page refresh asks for it.
''' </summary>
Public Class BaseCustomersRecordControl
         Inherits BaseApplicationRecordControl
#Region "Shortcut Properties"
		''' <summary>
		''' Each of these accessors searches the control tree on every call; nothing is cached, and
		''' a missing control gives Nothing.
		''' </summary>
		Public ReadOnly Property Address() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), Literal)
			End Get
		End Property
		Public ReadOnly Property AddressLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property City() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), Literal)
			End Get
		End Property
		Public ReadOnly Property CityLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property CompanyName() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), Literal)
			End Get
		End Property
		Public ReadOnly Property CompanyNameLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyNameLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property ContactName() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), Literal)
			End Get
		End Property
		Public ReadOnly Property ContactNameLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactNameLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property ContactTitle() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), Literal)
			End Get
		End Property
		Public ReadOnly Property ContactTitleLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitleLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property Country() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), Literal)
			End Get
		End Property
		Public ReadOnly Property CountryLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property CustomerID() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), Literal)
			End Get
		End Property
		Public ReadOnly Property CustomerIDLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property CustomersTitle() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersTitle"), Literal)
			End Get
		End Property
		Public ReadOnly Property EmailAddress() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), Literal)
			End Get
		End Property
		Public ReadOnly Property EmailAddressLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property Fax() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Fax"), Literal)
			End Get
		End Property
		Public ReadOnly Property FaxLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property Phone() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), Literal)
			End Get
		End Property
		Public ReadOnly Property PhoneLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property PostalCode() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), Literal)
			End Get
		End Property
		Public ReadOnly Property PostalCodeLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), Literal)
			End Get
		End Property
		Public ReadOnly Property Region() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), Literal)
			End Get
		End Property
		Public ReadOnly Property RegionLabel() As Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), Literal)
			End Get
		End Property
#End Region

#Region "Event Handlers"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Picks the record in one of two ways: by RecordUniqueId when view state holds one from an
    ''' earlier DataBind, otherwise by the where clause built from the query string. RecordUniqueId
    ''' therefore takes precedence on postbacks.
    ''' </summary>
    Public Overridable Sub LoadData()
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = CustomersTable.GetRecord(Me.RecordUniqueId, True)
        Else

            ' The record panel is made visible first and hidden again below only when no record
            ' can be shown.
            Dim pc As Panel
            Dim wc As WhereClause = Me.CreateWhereClause()
            pc = CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), Panel)
            If Not pc Is Nothing Then
                pc.Visible = True
            End If

            ' With no query to run, an unsaved CustomersRecord is bound so DataBind still has a
            ' DataSource, and every Set method then falls back to column defaults while the panel
            ' stays hidden.
            If wc Is Nothing OrElse wc.RunQuery = False Then
                Me.DataSource = New CustomersRecord()
                If Not pc Is Nothing Then
                    pc.Visible = False
                End If
            Else
                ' Reads page 0 with a page size of 2, so at most two matches come back, and only
                ' the first is used.
                Dim recList As CustomersRecord() = CustomersTable.GetRecords(wc, Nothing, 0, 2)

                ' With no match, RunQuery is turned off and DataSource keeps whatever it held
                ' before, which is Nothing on a fresh request. DataBind then returns early.
                If recList.Length = 0 Then
                    wc.RunQuery = False
                    If Not pc Is Nothing Then
                        pc.Visible = False
                    End If
                Else
                    ' The match is read again by its key XML through GetRecord with True, the same
                    ' call the first branch uses.
                    Me.DataSource = CustomersTable.GetRecord(recList(0).GetID.ToXmlString, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls MyBase.DataBind first, then fills the field literals, then records whether the record
    ''' exists, and only then binds the orders grid, whose filter reads this control's record.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' Nothing is bound when LoadData found no record, so the literals keep their earlier text.
        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Each field setter is paired with an empty label hook in the same fixed order.
        Me.SetAddress()
        Me.SetAddressLabel()
        Me.SetCity()
        Me.SetCityLabel()
        Me.SetCompanyName()
        Me.SetCompanyNameLabel()
        Me.SetContactName()
        Me.SetContactNameLabel()
        Me.SetContactTitle()
        Me.SetContactTitleLabel()
        Me.SetCountry()
        Me.SetCountryLabel()
        Me.SetCustomerID()
        Me.SetCustomerIDLabel()
        Me.SetEmailAddress()
        Me.SetEmailAddressLabel()
        Me.SetFax()
        Me.SetFaxLabel()
        Me.SetPhone()
        Me.SetPhoneLabel()
        Me.SetPostalCode()
        Me.SetPostalCodeLabel()
        Me.SetRegion()
        Me.SetRegionLabel()

        ' A record read from the table has IsCreated True, so IsNewRecord becomes False and its
        ' key XML goes to view state. The blank record from LoadData leaves IsNewRecord True and
        ' RecordUniqueId unchanged.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If

    ' OrdersTableControl is looked up from the page root, not inside this control.
    Dim Orderstc As OrdersTableControl
    Dim FindControlError As Boolean = False

    ' FindControlError stays False here, so ResetControl runs only on a page refresh and puts the
    ' grid back on its first page and starting sort.
    FindControlError = False
        Orderstc = CType(MiscUtils.FindControlRecursively(Me.Page, "OrdersTableControl"), OrdersTableControl)
    If FindControlError OrElse Me.Page.IsPageRefresh Then
        Orderstc.ResetControl()
    End If
    ' The grid's where clause takes CustomerID from this control's GetRecord, so it must load
    ' after DataSource is set above. Otherwise it would show the previous customer's orders or
    ' none.
    Orderstc.LoadData()
    Orderstc.DataBind()

    End Sub

#Region "Set Methods"

    ''' <summary>
    ''' A value present in the record is formatted by the record and HTML-encoded, so "A &amp; B" is
    ''' shown as "A &amp;amp; B". A missing value shows the column default formatted by the column,
    ''' which is not encoded.
    ''' </summary>
    Public Overridable Sub SetAddress()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Address)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Address.Text = formattedValue
        Else
            Me.Address.Text = CustomersTable.Address.Format(CustomersTable.Address.DefaultValue)
        End If
    ' Empty or all-space text becomes a non-breaking space, so the field never renders as an empty
    ' element. Every field setter below ends the same way.
    If Me.Address.Text = Nothing OrElse Me.Address.Text.Trim = "" Then
        Me.Address.Text = "&nbsp;"
    End If

    End Sub

    ''' <summary>
    ''' Same steps as SetAddress for City: encoded record value, otherwise the column default, and
    ''' &amp;nbsp; when blank.
    ''' </summary>
    Public Overridable Sub SetCity()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.City)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.City.Text = formattedValue
        Else
            Me.City.Text = CustomersTable.City.Format(CustomersTable.City.DefaultValue)
        End If
    If Me.City.Text = Nothing OrElse Me.City.Text.Trim = "" Then
        Me.City.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetCompanyName()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CompanyNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.CompanyName)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.CompanyName.Text = formattedValue
        Else
            Me.CompanyName.Text = CustomersTable.CompanyName.Format(CustomersTable.CompanyName.DefaultValue)
        End If
    If Me.CompanyName.Text = Nothing OrElse Me.CompanyName.Text.Trim = "" Then
        Me.CompanyName.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetContactName()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ContactNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.ContactName)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.ContactName.Text = formattedValue
        Else
            Me.ContactName.Text = CustomersTable.ContactName.Format(CustomersTable.ContactName.DefaultValue)
        End If
    If Me.ContactName.Text = Nothing OrElse Me.ContactName.Text.Trim = "" Then
        Me.ContactName.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetContactTitle()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ContactTitleSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.ContactTitle)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.ContactTitle.Text = formattedValue
        Else
            Me.ContactTitle.Text = CustomersTable.ContactTitle.Format(CustomersTable.ContactTitle.DefaultValue)
        End If
    If Me.ContactTitle.Text = Nothing OrElse Me.ContactTitle.Text.Trim = "" Then
        Me.ContactTitle.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetCountry()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CountrySpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Country)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Country.Text = formattedValue
        Else
            Me.Country.Text = CustomersTable.Country.Format(CustomersTable.Country.DefaultValue)
        End If
    If Me.Country.Text = Nothing OrElse Me.Country.Text.Trim = "" Then
        Me.Country.Text = "&nbsp;"
    End If

    End Sub

    ''' <summary>
    ''' The key column goes through the same formatting and encoding as the other fields; the XML
    ''' key kept in RecordUniqueId is set separately in DataBind.
    ''' </summary>
    Public Overridable Sub SetCustomerID()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CustomerIDSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.CustomerID)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.CustomerID.Text = formattedValue
        Else
            Me.CustomerID.Text = CustomersTable.CustomerID.Format(CustomersTable.CustomerID.DefaultValue)
        End If
    If Me.CustomerID.Text = Nothing OrElse Me.CustomerID.Text.Trim = "" Then
        Me.CustomerID.Text = "&nbsp;"
    End If

    End Sub

    ''' <summary>
    ''' The address is shown as encoded text, not as a link.
    ''' </summary>
    Public Overridable Sub SetEmailAddress()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.EmailAddress)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.EmailAddress.Text = formattedValue
        Else
            Me.EmailAddress.Text = CustomersTable.EmailAddress.Format(CustomersTable.EmailAddress.DefaultValue)
        End If
    If Me.EmailAddress.Text = Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
        Me.EmailAddress.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetFax()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FaxSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Fax)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Fax.Text = formattedValue
        Else
            Me.Fax.Text = CustomersTable.Fax.Format(CustomersTable.Fax.DefaultValue)
        End If
    If Me.Fax.Text = Nothing OrElse Me.Fax.Text.Trim = "" Then
        Me.Fax.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetPhone()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhoneSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Phone)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Phone.Text = formattedValue
        Else
            Me.Phone.Text = CustomersTable.Phone.Format(CustomersTable.Phone.DefaultValue)
        End If
    If Me.Phone.Text = Nothing OrElse Me.Phone.Text.Trim = "" Then
        Me.Phone.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetPostalCode()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PostalCodeSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.PostalCode)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.PostalCode.Text = formattedValue
        Else
            Me.PostalCode.Text = CustomersTable.PostalCode.Format(CustomersTable.PostalCode.DefaultValue)
        End If
    If Me.PostalCode.Text = Nothing OrElse Me.PostalCode.Text.Trim = "" Then
        Me.PostalCode.Text = "&nbsp;"
    End If

    End Sub

    Public Overridable Sub SetRegion()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RegionSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Region)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Region.Text = formattedValue
        Else
            Me.Region.Text = CustomersTable.Region.Format(CustomersTable.Region.DefaultValue)
        End If
    If Me.Region.Text = Nothing OrElse Me.Region.Text.Trim = "" Then
        Me.Region.Text = "&nbsp;"
    End If

    End Sub

    ''' <summary>
    ''' Empty label hooks, called from DataBind after their field. Override one to change that
    ''' caption.
    ''' </summary>
    Public Overridable Sub SetAddressLabel()
    End Sub
    Public Overridable Sub SetCityLabel()
    End Sub
    Public Overridable Sub SetCompanyNameLabel()
    End Sub
    Public Overridable Sub SetContactNameLabel()
    End Sub
    Public Overridable Sub SetContactTitleLabel()
    End Sub
    Public Overridable Sub SetCountryLabel()
    End Sub
    Public Overridable Sub SetCustomerIDLabel()
    End Sub
    Public Overridable Sub SetEmailAddressLabel()
    End Sub
    Public Overridable Sub SetFaxLabel()
    End Sub
    Public Overridable Sub SetPhoneLabel()
    End Sub
    Public Overridable Sub SetPostalCodeLabel()
    End Sub
    Public Overridable Sub SetRegionLabel()
    End Sub

#End Region

    ''' <summary>
    ''' Empty here. DataBind calls ResetControl on the orders grid, not on this control.
    ''' </summary>
    Public Overridable Sub ResetControl()
    End Sub

    ''' <summary>
    ''' Evaluates a formula against the given record, or against this control's DataSource when none
    ''' is passed. A Nothing result gives an empty string, and format, when given, is applied
    ''' through FormulaUtils.Format instead of ToString.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

        Dim ev As New FormulaEvaluator

        If dataSourceForEvaluate Is Nothing Then
            ev.DataSource = Me.DataSource
        Else
            ev.DataSource = dataSourceForEvaluate
        End If

        ev.CallingControl = Me

        Dim result As Object = ev.Evaluate(formula)

        If (result Is Nothing) Then Return ""

        If (Not format Is Nothing) Then
            Return FormulaUtils.Format(result, format)
        End If

        Return result.ToString()

    End Function

    Public Overridable Sub RegisterPostback()

    End Sub

    ''' <summary>
    ''' LoadData runs first so DataSource reflects the current query string or view-state key before
    ''' anything is saved.
    ''' </summary>
    Public Overridable Sub SaveData()

        Me.LoadData()

        Dim pc As Panel = CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), Panel)
        ' A hidden panel means LoadData found no customer, so nothing is saved, and the orders
        ' grid is not saved either.
        If Not IsNothing(pc) AndAlso pc.Visible = False Then
            Return
        End If

        If IsNothing(Me.DataSource) Then
            Return
        End If

        ' Validate and GetUIData are empty hooks here, so unless a subclass fills them in, nothing
        ' from the page reaches the record and IsAnyValueChanged stays False.
        Me.Validate()
        Me.GetUIData()

        ' Save runs only when a value changed, so an untouched record causes no write.
        If (Me.DataSource.IsAnyValueChanged) Then
            Me.DataSource.Save()
        End If

        ' Both flags make Control_PreRender reload and rebind this control after the save.
        Me.DataChanged = True
        Me.ResetData = True

    ' The orders grid is saved after the customer, whether or not the customer record changed.
    Dim tc As OrdersTableControl
    tc = CType(MiscUtils.FindControlRecursively(Me.Page, "OrdersTableControl"), OrdersTableControl)
    tc.SaveData()

    End Sub

    ''' <summary>
    ''' Reads the fields back in a fixed order by calling the Get hooks, which are all empty here.
    ''' </summary>
    Public Overridable Sub GetUIData()

		Me.GetAddress()
		Me.GetCity()
		Me.GetCompanyName()
		Me.GetContactName()
		Me.GetContactTitle()
		Me.GetCountry()
		Me.GetCustomerID()
		Me.GetEmailAddress()
		Me.GetFax()
		Me.GetPhone()
		Me.GetPostalCode()
		Me.GetRegion()

    End Sub

    Public Overridable Sub GetAddress()

    End Sub
    Public Overridable Sub GetCity()

    End Sub
    Public Overridable Sub GetCompanyName()

    End Sub
    Public Overridable Sub GetContactName()

    End Sub
    Public Overridable Sub GetContactTitle()

    End Sub
    Public Overridable Sub GetCountry()

    End Sub
    Public Overridable Sub GetCustomerID()

    End Sub
    Public Overridable Sub GetEmailAddress()

    End Sub
    Public Overridable Sub GetFax()

    End Sub
    Public Overridable Sub GetPhone()

    End Sub
    Public Overridable Sub GetPostalCode()

    End Sub
    Public Overridable Sub GetRegion()

    End Sub

    ''' <summary>
    ''' Builds the customer filter from the "Customers" query-string parameter, which is required.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Any inner filter set on CustomersTable.Instance is cleared so that it does not narrow
        ' this lookup.
        CustomersTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
		Dim val As String
			val = Me.Page.Request.QueryString("Customers")
            If val Is Nothing OrElse val.Trim = "" Then
                ' The resource message has {URL} replaced with the parameter name, so the user
                ' sees which parameter is missing.
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "ValraNix").Replace("{URL}", "Customers"))
            End If

            Dim _sesProjParam_CustomersTable_CustomerID As String = val
            ' The raw parameter is kept in session before it is parsed, so it is stored even when
            ' it is not key XML.
            System.Web.HttpContext.Current.Session("QueryString in ShowCustomers") = _sesProjParam_CustomersTable_CustomerID
            ' The parameter can be key XML, whose CustomerID value is pulled out, or a plain value
            ' such as "C01" that is compared as it stands.
            If KeyValue.IsXmlKey(val) Then
                Dim pkVal As KeyValue = KeyValue.XmlToKey(_sesProjParam_CustomersTable_CustomerID)
                wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, pkVal.GetColumnValue(CustomersTable.CustomerID).ToString())
            Else
                wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, val)
            End If

        Return wc
    End Function


    ''' <summary>
    ''' Empty hook called by SaveData before GetUIData.
    ''' </summary>
    Public Overridable Sub Validate()

    End Sub

    ''' <summary>
    ''' A record never read from the table has no key, so there is nothing to delete.
    ''' </summary>
    Public Overridable Sub Delete()
        If (Me.IsNewRecord = True) Then Return

        ' RecordUniqueId holds the key XML that DataBind wrote, which XmlToKey turns back into a
        ' KeyValue.
        Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        CustomersTable.DeleteRecord(pk)

    End Sub

    ''' <summary>
    ''' One transaction covers the postback setup and the whole reload. EndTransaction in Finally
    ''' runs even when loading fails.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.PreRender

        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()

            ' Reloads only after a save, a reset or a page refresh, and never once an error has
            ' been flagged, so the error alert is not rebound over.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()

            End If

        Catch ex As Exception
            ' A failure flags ErrorOnPage, which stops later reloads in this request, and is shown
            ' as a browser alert so the page still renders.
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    ''' <summary>
    ''' Restores the new-record flag and the checksum written by SaveViewState. Missing or blank
    ''' entries keep the field defaults.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            ' SaveViewState writes Boolean.ToString, so the stored text is "True" or "False",
            ' which Boolean.Parse reads back.
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    ''' <summary>
    ''' The entries are written before MyBase.SaveViewState so they are part of the state it
    ''' returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Starts as an empty Hashtable rather than Nothing, so callers can read it without a null
    ''' check.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal Value As Hashtable)
            Me._PreviousUIData = Value
        End Set
    End Property

    Private _PreviousUIData As Hashtable = New Hashtable()

    Public Overridable Property IsNewRecord() As Boolean
        Get
            Return Me._IsNewRecord
        End Get
        Set(ByVal Value As Boolean)
            Me._IsNewRecord = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True until DataBind finds a record that exists.
    ''' </summary>
    Private _IsNewRecord As Boolean = True

    ''' <summary>
    ''' Either this flag or ResetData makes Control_PreRender reload and rebind; SaveData sets both.
    ''' </summary>
    Public Overridable Property DataChanged() As Boolean
        Get
            Return Me._DataChanged
        End Get
        Set(ByVal Value As Boolean)
            Me._DataChanged = Value
        End Set
    End Property

    Private _DataChanged As Boolean = False

    Public Overridable Property ResetData() As Boolean
        Get
            Return Me._ResetData
        End Get
        Set(ByVal Value As Boolean)
            Me._ResetData = Value
        End Set
    End Property

    Private _ResetData As Boolean = False

    ''' <summary>
    ''' Kept in view state, not in a field, so the shown record's key survives postbacks and
    ''' LoadData can read it back by key.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseCustomersRecordControl_Rec"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("BaseCustomersRecordControl_Rec") = Value
        End Set
    End Property

    ''' <summary>
    ''' Not kept in view state; LoadData has to set it again on each request that binds.
    ''' </summary>
    Private _DataSource As CustomersRecord

    Public Property DataSource() As CustomersRecord
        Get
            Return Me._DataSource
        End Get
        Set(ByVal Value As CustomersRecord)
            Me._DataSource = Value
        End Set
    End Property

    Private _checkSum As String

    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal Value As String)
            Me._checkSum = Value
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal Value As Integer)
            _TotalPages = Value
        End Set
    End Property
    Dim _TotalPages As Integer

    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal Value As Integer)
            _PageIndex = Value
        End Set
    End Property
    Dim _PageIndex As Integer

    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set(ByVal Value As Integer)
            _PageSize = Value
        End Set
    End Property
    Dim _PageSize As Integer

    ''' <summary>
    ''' VB's "/" divides as Double, so Ceiling rounds any remainder up: 23 records at PageSize 10
    ''' give 2.3, so 3 pages. With PageSize 0 or less, TotalPages keeps its old value.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal Value As Integer)
            If PageSize > 0 Then
                TotalPages = CType(Math.Ceiling(Value / PageSize), Integer)
            End If
            _TotalRecords = Value
        End Set
    End Property
    Dim _TotalRecords As Integer

    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal Value As Boolean)
            _DisplayLastPage = Value
        End Set
    End Property
    Dim _DisplayLastPage As Boolean
#End Region

    ''' <summary>
    ''' Shadows the base Page with the application page type. CType throws if the control is placed
    ''' on any other page class.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
		End Property

    ''' <summary>
    ''' Hands URL expansion to the page, which receives this control so its own placeholders can be
    ''' filled.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' A URL with no "{" passes through even when no record can be found. A URL with a placeholder
    ''' needs a record, and otherwise the resource error is thrown.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As CustomersRecord = Nothing
        Try
          ' GetRecord throws when neither a DataSource nor a key is present. The empty Catch turns
          ' that into a Nothing record, which the check below handles.
          rec = Me.GetRecord
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    ''' <summary>
    ''' Returns the bound record if there is one, otherwise reads it again by the view-state key,
    ''' and throws only when both are missing.
    ''' </summary>
    Public Overridable Function GetRecord() As CustomersRecord
        If (Not Me.DataSource Is Nothing) Then
            Return Me.DataSource
        End If

        If (Not Me.RecordUniqueId Is Nothing) Then
            ' A fresh read on each call; the result is not stored in DataSource.
            Return CustomersTable.GetRecord(Me.RecordUniqueId, True)
        End If

    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
    End Function

End Class

#End Region

End Namespace
