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

  
Namespace Controls.PrintCustomers

#Region "Base Class BaseCustomersRecordControl"

''' <summary>
'''  A base class that provides data bindings and event handlers for 
''' the <see cref="CustomersRecordControl"/> control .
''' </summary>
Public Class BaseCustomersRecordControl
         Inherits BaseApplicationRecordControl
#Region "Shortcut Properties"
		''' <summary>
		''' Each shortcut property searches the control tree on every access. It returns Nothing
		''' when no control has the ID and throws when the control found is not a Literal.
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
    ''' Reads a record from the database and assigns it to the DataSource property.
    ''' </summary>
    Public Overridable Sub LoadData()
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' After the first bind, RecordUniqueId is kept in ViewState, so postbacks reload the
            ' same customer by key without reading the query string again.
            Me.DataSource = CustomersTable.GetRecord(Me.RecordUniqueId, True)
        Else

            Dim pc As Panel
            Dim wc As WhereClause = Me.CreateWhereClause()
            pc = CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), Panel)
            If Not pc Is Nothing Then
                pc.Visible = True
            End If

            If wc Is Nothing OrElse wc.RunQuery = False Then
                ' A blank record is used when there is no query to run. It is not created, so
                ' DataBind marks the control as a new record and the fields show their defaults.
                Me.DataSource = New CustomersRecord()
                If Not pc Is Nothing Then
                    pc.Visible = False
                End If
            Else
                ' Only the first returned row is used. It is fetched again by its key below, so
                ' DataSource holds a record loaded through GetRecord rather than the row from the
                ' query.
                Dim recList As CustomersRecord() = CustomersTable.GetRecords(wc, Nothing, 0, 2)

                If recList.Length = 0 Then
                    ' When no customer matches, DataSource is left as it was. If it is still
                    ' Nothing, DataBind returns before any field setter runs, and the panel is
                    ' hidden.
                    wc.RunQuery = False
                    If Not pc Is Nothing Then
                        pc.Visible = False
                    End If
                Else
                    Me.DataSource = CustomersTable.GetRecord(recList(0).GetID.ToXmlString, True)
                End If
            End If
        End If
    End Sub

    Public Overrides Sub DataBind()
        ' The DataSource should be set before calling this method.
        MyBase.DataBind()

        ' The field setters and the orders binding need a record, so nothing past this point runs
        ' until LoadData has set one.
        If Me.DataSource Is Nothing Then
            Return
        End If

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

        Me.IsNewRecord = True
        ' Only a record that exists in the table gives a key, and that key is what later
        ' postbacks, GetRecord and Delete use.
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If

        ' Load and bind data to web controls
    Dim Orderstc As OrdersTableControl
    Dim FindControlError As Boolean = False

    FindControlError = False
        ' The search starts from the page, not this control, so the orders table may sit anywhere
        ' on the page. A control with this ID must exist, or the calls below throw.
        Orderstc = CType(MiscUtils.FindControlRecursively(Me.Page, "OrdersTableControl"), OrdersTableControl) 
    ' FindControlError is always False here, so the orders list is reset only on a page refresh
    ' before it reloads.
    If FindControlError OrElse Me.Page.IsPageRefresh Then
        Orderstc.ResetControl() 
    End If
    Orderstc.LoadData() 
    Orderstc.DataBind() 

    End Sub

#Region "Set Methods"

    Public Overridable Sub SetAddress()
        ' The Address must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Address)
            
            ' A Literal writes its Text into the page without encoding, so the value is encoded
            ' here to keep customer data from being rendered as markup.
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Address.Text = formattedValue
        Else
            Me.Address.Text = CustomersTable.Address.Format(CustomersTable.Address.DefaultValue)
        End If
    ' The check runs after formatting and encoding, so an empty or whitespace-only value becomes a
    ' non-breaking space and the cell still renders. It is raw HTML that works because a Literal
    ' writes it unencoded.
    If Me.Address.Text = Nothing OrElse Me.Address.Text.Trim = "" Then
        Me.Address.Text = "&nbsp;" 
    End If


    End Sub

    Public Overridable Sub SetCity()
        ' The City must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The CompanyName must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The ContactName must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The ContactTitle must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The Country must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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

    Public Overridable Sub SetCustomerID()
        ' The CustomerID must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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

    Public Overridable Sub SetEmailAddress()
        ' The EmailAddress must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The Fax must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The Phone must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The PostalCode must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
        ' The Region must be set in DataBinding event.
        ' Otherwise it will not be available in the DataSource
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
    ''' Resets this control to its default values.
    ''' </summary>
    Public Overridable Sub ResetControl()
    End Sub
		
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

        ' The dataSourceForEvaluate parameter is used to pass the current datasource in case
        ' of evaluating in Select Query Events.
        ' Otherwise Page.GetRecord may return  old values of datasource in case of in-line editing web controls

        Dim ev As New FormulaEvaluator

        ' A passed record takes priority so the formula sees current values instead of those in
        ' DataSource.
        If dataSourceForEvaluate Is Nothing Then
            ev.DataSource = Me.DataSource
        Else
            ev.DataSource = dataSourceForEvaluate
        End If

        ev.CallingControl = Me


        Dim result As Object = ev.Evaluate(formula)


        ' The result is null in case of Exception.

        If (result Is Nothing) Then Return ""


        If (Not format Is Nothing) Then
            Return FormulaUtils.Format(result, format)
        End If

        Return result.ToString()

    End Function


    Public Overridable Sub RegisterPostback()
        ' Here you can register your Page or Form to invoke client side validation
        ' Common javascript function __ModifyPostAndGet() is defined in BaseApplicationPage
        ' In order to implement your custom client side validation functionality define a javascript function 
        ' with name __CustomValidate(form) in an .aspx page. This function is always called 
        ' before submitting the page to server.

    End Sub

    Public Overridable Sub SaveData()

        ' LoadData is called to make sure that we are saving the latest copy of the data
        Me.LoadData()

        Dim pc As Panel = CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), Panel)
        ' A hidden panel means LoadData found no customer, so there is nothing to save.
        If Not IsNothing(pc) AndAlso pc.Visible = False Then
            Return
        End If

        If IsNothing(Me.DataSource) Then
            ' If this record is not loaded, just return.
            Return
        End If

        Me.Validate()
        Me.GetUIData()

        ' Save is called only when a value changed, but the flags below are set either way so
        ' PreRender rebinds.
        If (Me.DataSource.IsAnyValueChanged) Then
            Me.DataSource.Save()
        End If

        Me.DataChanged = True
        Me.ResetData = True

        ' Save data in the child table controls
    Dim tc As OrdersTableControl
    ' The child orders table must be on the page, because its SaveData is called without a check.
    tc = CType(MiscUtils.FindControlRecursively(Me.Page, "OrdersTableControl"), OrdersTableControl)
    tc.SaveData() 

    End Sub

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
    ' Address can not be set from UI

    End Sub
    Public Overridable Sub GetCity()
    ' City can not be set from UI

    End Sub
    Public Overridable Sub GetCompanyName()
    ' CompanyName can not be set from UI

    End Sub
    Public Overridable Sub GetContactName()
    ' ContactName can not be set from UI

    End Sub
    Public Overridable Sub GetContactTitle()
    ' ContactTitle can not be set from UI

    End Sub
    Public Overridable Sub GetCountry()
    ' Country can not be set from UI

    End Sub
    Public Overridable Sub GetCustomerID()
    ' CustomerID can not be set from UI

    End Sub
    Public Overridable Sub GetEmailAddress()
    ' EmailAddress can not be set from UI

    End Sub
    Public Overridable Sub GetFax()
    ' Fax can not be set from UI

    End Sub
    Public Overridable Sub GetPhone()
    ' Phone can not be set from UI

    End Sub
    Public Overridable Sub GetPostalCode()
    ' PostalCode can not be set from UI

    End Sub
    Public Overridable Sub GetRegion()
    ' Region can not be set from UI

    End Sub

    ''' <summary>
    ''' Creates a where clause to be used when querying data for the
    ''' CustomersRecordControl control.
    ''' </summary>
    ''' <remarks>
    ''' The format of the where clause for both the mssql and mysql providers looks like the following: 
    ''' <code>
    '''    Return New WhereClause( _
    '''      CustomersTable.XXXXXXX.Equals("0") _
    '''      .AndExpr(CustomersTable.YYYYYYY.Equals("1")) _
    '''    )
    ''' </code>
    ''' Note that for Oracle the number "1" should be defined as 1D0 (one D zero). In the
    ''' above example:
    ''' <code>
    '''      CustomersTable.YYYYYYY.Equals("1") 
    ''' </code>
    ''' should read 
    ''' <code>
    '''      CustomersTable.YYYYYYY.Equals(1D0) 
    ''' </code>
    ''' You can modify the WhereClause object before it is returned to the caller
    ''' function.  For example, you can change <code>&lt;&gt; ""</code>
    ''' to <code>.Equals("")</code> to query on the empty string.
    ''' 
    ''' The where clause can be built from a combination of arguments from 
    ''' a) query string, b) hidden variables and c) other methods of passing values
    ''' to a page. For example:
    ''' <code>
    ''' If (Me.Page.Request.Params("MyTableField") = null||
    '''       Me.Page.Request.Params("MyTableField").trim = "") Then
    '''      Throw new Exception (ResourceManager.GetString("Err:UrlParamMissing").Replace("{URL}", "MyTableField"))
    ''' End If
    ''' Return New WhereClause(CustomerTable.MyTableField.Equals(Me.Page.Request.Params("MyTableField")))
    ''' </code>
    ''' Note that Me.Page.Request.Params is a name value pair collection that works for GET (query string)
    ''' and POST (when variable is passed from a submitted control such as a hidden variable) and that
    ''' it can handle more than one name value pair with the same name.
    ''' 
    ''' Alternatively you can modify the generated page to read a query string in a different way:
    ''' <code>
    ''' Me.Page.Request.QueryString.GetValues("MyTableField")
    ''' </code>
    ''' </remarks>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' This clears any filter left on the shared table instance before the record query runs.
        CustomersTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
		Dim val As String
			' The customer is chosen only by the "Customers" query-string parameter. If it is
			' missing or blank, a localized error naming that parameter is thrown.
			val = Me.Page.Request.QueryString("Customers")
            If val Is Nothing OrElse val.Trim = "" Then
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "ValraNix").Replace("{URL}", "Customers"))
            End If

            Dim _sesProjParam_CustomersTable_CustomerID As String = val
            ' This keeps the raw parameter in session under this key, overwriting any earlier
            ' value for the session.
            System.Web.HttpContext.Current.Session("QueryString in PrintCustomers") = _sesProjParam_CustomersTable_CustomerID
            ' The parameter may be either an XML-encoded key or a plain customer ID. Both end up
            ' as an equality filter on CustomerID.
            If KeyValue.IsXmlKey(val) Then
                Dim pkVal As KeyValue = KeyValue.XmlToKey(_sesProjParam_CustomersTable_CustomerID)
                wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, pkVal.GetColumnValue(CustomersTable.CustomerID).ToString())
            Else
                wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, val)
            End If


        Return wc
    End Function

    ''' <summary>
    ''' Creates a where clause to be used when querying data for the
    ''' CustomersRecordControl control with a set of parameters.
    ''' </summary>
    ''' <returns>A where clause.</returns>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ' You can modify this function to build where clause based on Search text, fromSearchControl (which is the ID of the 
        ' Search Text Box). BaseTable.ReverseTransformSearchText can be used to transform the searchText.

        CustomersTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
    
        Dim AppRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        ' This returns an empty where clause, so the search overload adds no filter of its own.
        Return wc
    End Function

    ''' <summary>
    ''' Updates the "suggestion" list in the auto type ahead search feature
    ''' </summary>
    ''' <param name="prefixText">The prefix text to search for in the resultItem.</param>
    ''' <param name="resultItem">Individual item in the search result  from which the "suggestions" will be generated.</param>
    ''' <param name="columnLength">length of the the suggested item text to be displayed.</param>
    ''' <param name="AutoTypeAheadDisplayFoundText">Indicates the expected behavior of the displayed found text.</param>
    ''' <param name="autoTypeAheadSearch">Indicates the expected behavior of auto type ahead search.</param>
    ''' <param name="AutoTypeAheadWordSeparators">Word separators for auto type ahead drop down list box.</param>
    ''' <param name="resultList">The list where the generated suggestions to be added.</param>
    ''' <returns>Returns a boolean value indicating whether or not suggestions were generated.</returns>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

        ' IndexOf gives -1 when the prefix is absent and 0 when the item starts with it. Both
        ' strings are uppercased with the current culture so the comparison ignores case.
        Dim indexOfMatchedString As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim prefixMatched As Boolean ' indicate if the prefix matches any part of the resultItem.
        Dim formattedText As String = ""
        Dim regularExpressionMatched As Boolean = False ' indicate if there is a regular expression match
        Dim foundPhraseInMiddleOfText As Boolean = False

        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) _
           And (Not (indexOfMatchedString = 0)) Then

            ' Handle "Words Beginning with Search String" case.
            ' check if any part of the resultItem matches AutoTypeAheadWordSeparators followed by prefixText
            Dim wordStartRegex As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' AutoTypeAheadWordSeparators is joined into a regex pattern as it is, so any regex
            ' syntax in it acts as pattern syntax; prefixText is matched literally.
            If wordStartRegex.IsMatch(resultItem) Then
                indexOfMatchedString = (wordStartRegex.Match(resultItem).Index)
                regularExpressionMatched = True
            End If

            ' Make sure that the character the indexOfMatchedString points to is not a spcae character.
            If ((resultItem.Chars(indexOfMatchedString).ToString()) <> " ") Then
                ' indexOfMatchedString should point to either "" or the WordSeparator char.
                ' check if the word containing the matched string is preceded with other word separator
                ' Include all word separators that appear before the matched word.
                Dim wordPrefixRegex As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If wordPrefixRegex.IsMatch(resultItem) Then
                    indexOfMatchedString = (wordPrefixRegex.Match(resultItem).Index)
                    regularExpressionMatched = True
                End If
            End If
        End If

        ' A suggestion is produced when the prefix starts the item, when a word-start regex
        ' matched, or always in "anywhereinstring" mode.
        If ((indexOfMatchedString = 0) Or regularExpressionMatched Or (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))) Then ' Search text matched

            If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                ' found phrase will be displayed at the beginning

                ' beginning of the string has to be the beginning of the matched string
                Dim anywhereWordRegex As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' Count the number of characters from the begining of 
                ' of the match to the end of the string
                If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) _
                    AndAlso anywhereWordRegex.IsMatch(resultItem) Then
                    indexOfMatchedString = (anywhereWordRegex.Match(resultItem).Index)
                    regularExpressionMatched = True
                End If

                ' Example: a 30-character item matched at 10 with columnLength 25 leaves 20
                ' characters, which fit, so the result is "..." plus those 20. A 40-character item
                ' with columnLength 20 gives 17 characters plus "...", or "..." plus 14 plus "..."
                ' when the match is not at 0, so both total 20.
                If (Len(resultItem) - indexOfMatchedString) <= columnLength Then
                    ' Length of Text to be displayed is less than column length
                    If (indexOfMatchedString = 0) Then
                        ' Match was found at the beginning of the search result
                        formattedText = resultItem
                    Else
                        ' Match was found beyond the beginning of the search result
                        ' Add ... to indicate there is more text at the beginning
                        formattedText = "..." & resultItem.Substring(indexOfMatchedString, Len(resultItem) - indexOfMatchedString)
                    End If
                Else
                    ' Length of Text to be displayed is more than column length
                    If (indexOfMatchedString = 0) Then
                        ' Add ... to indicate there is more text at the end
                        formattedText = resultItem.Substring(indexOfMatchedString, (columnLength - 3)) & "..."
                    Else
                        ' Add ... to indicate there is more text at the beginning and the end
                        formattedText = "..." & resultItem.Substring(indexOfMatchedString, (columnLength - 6)) & "..."
                    End If
                End If

            ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then

                ' Found phrase will be in the middle, phrase where text is found will be in the middle of text displayed.
                Dim columnLengthBy2 As Integer = columnLength / 2

                If (Len(resultItem) <= columnLength) Then
                    ' Length of Text to be displayed is less than column length (1 char = 1 byte in English)
                    ' pad, if required, front and back to make sure the found text is in the middle.
                    formattedText = resultItem
                Else
                    ' Length of Text to be displayed is more than column length
                    If ((indexOfMatchedString) + Len(prefixText) = columnLength) Then
                        ' Phrase found at the end
                        formattedText = resultItem.Substring(0, columnLength) & "..."
                        foundPhraseInMiddleOfText = True
                    ElseIf (Len(resultItem) - indexOfMatchedString) < columnLengthBy2 Then
                        ' Phrase found within column length from the last word
                        ' In this case, we cannot have found phrase in the middle of the display
                        ' without having extra blank spaces at the end of the display
                        formattedText = "..." & resultItem.Substring(Len(resultItem) - columnLength)
                        ' Set the flag to indicate that phrase is found in the middle of the text
                        foundPhraseInMiddleOfText = True
                    ElseIf (indexOfMatchedString <= columnLengthBy2) Then
                        ' Phrase found within first few words
                        formattedText = resultItem.Substring(0, columnLength) & "..."
                    Else
                        ' Phrase found at the middle
                        formattedText = "..." & resultItem.Substring(indexOfMatchedString - columnLengthBy2, columnLength) & "..."
                        foundPhraseInMiddleOfText = True
                    End If
                End If
                ' End if (len(resultItem) <= columnLength)

            ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then

                ' Found phrase will be at the end.
                ' Find the end of the matching word
                Dim whitespaceRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' This moves the index from the start of the match to the next whitespace after
                ' it, which is the end of the matched word. For "red apple pie" matched at 4, the
                ' index becomes 9, so a wide enough column shows "red apple...".
                If whitespaceRegex.IsMatch(resultItem, indexOfMatchedString + 1) Then
                    indexOfMatchedString = whitespaceRegex.Match(resultItem, (indexOfMatchedString + 1)).Index
                Else
                    ' The prefix at the end of the result string
                    indexOfMatchedString = resultItem.Length
                End If

                ' There is a chance that indexOfMatchedPhrase >= Len(resultItem)
                ' This may happen when the resultItem contains special characters that are rendered into different form.
                ' For example, crlf in RTF is rendered as /par, \r\n in HTML is rendered as <br>
                If (indexOfMatchedString > Len(resultItem)) Then
                    indexOfMatchedString = Len(resultItem)
                End If

                ' Past the column width, only the last columnLength - 3 (or - 6) characters before
                ' the word end are kept, so the total with the dots equals columnLength.
                If (indexOfMatchedString <= columnLength) Then
                    ' Length of Text to be displayed is less than column length (1 char = 1 byte in English)

                    If (indexOfMatchedString = Len(resultItem)) Then
                        ' This is one word item and the phrase is at the end
                        ' Word was not truncated
                        formattedText = resultItem.Substring(0, indexOfMatchedString)

                    Else
                        ' Not a single word item
                        ' Word was truncated
                        formattedText = resultItem.Substring(0, indexOfMatchedString) & "..."
                    End If
                Else
                    ' Length of Text to be displayed is more than column length
                    If (indexOfMatchedString = Len(resultItem)) Then
                        ' This is one word item and the phrase is at the end
                        ' Word was not truncated
                        formattedText = "..." & resultItem.Substring(indexOfMatchedString - (columnLength - 3), (columnLength - 3))

                    Else
                        ' Not a single word item
                        ' Word was truncated
                        formattedText = "..." & resultItem.Substring(indexOfMatchedString - (columnLength - 6), (columnLength - 6)) & "..."
                    End If
                End If
            End If

            ' Clean the line breaks. Make sure that the prefixText is within the formattedText that is going to be returned
            Dim rgLineBreak1 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' RightToLeft makes this pattern scan backward from its start position, so matching
            ' from indexOfSearchPhrase finds the last line break before the phrase rather than the
            ' first one after it.
            Dim rgLineBreak2 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim indexOfSearchPhrase As Integer = formattedText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

            Dim indexOfLineBreakAfterPhrase As Integer = -1 ' contains the index of the first line break after the prefix
            ' The cut below keeps text only up to the first line break after the phrase, so the
            ' phrase's index stays valid for the backward search that follows.
            If indexOfSearchPhrase >= 0 AndAlso (rgLineBreak1.IsMatch(formattedText, indexOfSearchPhrase)) Then
                indexOfLineBreakAfterPhrase = (rgLineBreak1.Match(formattedText, indexOfSearchPhrase).Index)
            End If

            If (indexOfLineBreakAfterPhrase > -1) Then
                ' Cut the formatted text so that it contains at the most the end of the 
                ' line where prefix appears
                If (formattedText.EndsWith("...")) Then
                    formattedText = formattedText.Substring(0, indexOfLineBreakAfterPhrase) & "..."
                Else
                    formattedText = formattedText.Substring(0, indexOfLineBreakAfterPhrase)
                End If
            End If

            Dim indexOfLineBreakBeforePhrase As Integer = -1 ' contains the index of the last line break before the prefix
            If indexOfSearchPhrase >= 0 AndAlso (rgLineBreak2.IsMatch(formattedText, indexOfSearchPhrase)) Then
                indexOfLineBreakBeforePhrase = (rgLineBreak2.Match(formattedText, indexOfSearchPhrase).Index)
            End If

            If (indexOfLineBreakBeforePhrase > -1) Then
                ' Cut the formatted text so that it contains at the most the end of the 
                ' line where prefix appears
                If (formattedText.StartsWith("...")) Then
                    ' The match length is 2 for vbCrLf and 1 for vbLf, so this skips the whole
                    ' break; the leading "..." is put back because the cut removed it.
                    formattedText = "..." & formattedText.Substring(indexOfLineBreakBeforePhrase + rgLineBreak2.Match(formattedText, indexOfSearchPhrase).Length)
                Else
                    formattedText = formattedText.Substring(indexOfLineBreakBeforePhrase + rgLineBreak2.Match(formattedText, indexOfSearchPhrase).Length)
                End If
            End If

            ' make sure the result list does not contain the formatted text already
            If ((Not formattedText Is Nothing) AndAlso (Not resultList.Contains(formattedText))) Then
                resultList.Add(formattedText)
                prefixMatched = True
            End If

        End If ' if (indexOfMatchedString = 0 Or regularExpressionMatched Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))

        Return prefixMatched

    End Function
    ''' <summary>
    ''' Validation for the Customers
    ''' </summary>
    Public Overridable Sub Validate()
	
    End Sub

		
    Public Overridable Sub Delete()
        ' A record that was never created has no key in RecordUniqueId, so there is nothing to
        ' delete.
        If (Me.IsNewRecord = True) Then Return 

        ' RecordUniqueId holds the XML form of the key written by DataBind.
        Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        CustomersTable.DeleteRecord(pk)

    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.PreRender

        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()

            ' A reload happens only on a refresh or after data changed or was reset, and never
            ' after an earlier error on the page.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data on Postback from other pages.
                Me.LoadData()
                Me.DataBind()
            
            End If

        Catch ex As Exception
            ' Setting ErrorOnPage stops later reloads in this request. The message is shown to the
            ' user as a script alert instead of propagating.
            Me.Page.ErrorOnPage = True

        
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message) 
        Finally
            ' The transaction started above is ended whether or not loading succeeded.
            DbUtils.EndTransaction
        End Try
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' The value is the Boolean text written by SaveViewState ("True" or "False"). When it is
        ' absent or blank, the current IsNewRecord is kept.
        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' This is written before the base call so the values are part of the state returned below.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Public Properties"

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

    Private _IsNewRecord As Boolean = True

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

    Public Property RecordUniqueId() As String
        Get
            ' This value lives in ViewState, so it survives postbacks, unlike DataSource, which is
            ' rebuilt each request.
            Return CType(ViewState("BaseCustomersRecordControl_Rec"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("BaseCustomersRecordControl_Rec") = Value
        End Set
    End Property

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

    ''' <summary>
    ''' Pages of Data.
    ''' </summary>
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

    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal Value As Integer)
            ' TotalPages is recomputed only when PageSize is already positive, so PageSize must be
            ' set before TotalRecords. For example, 45 records at 20 per page gives Ceiling(2.25),
            ' which is 3.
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
    ''' Returns the Page object that contains this User Control.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' The cast assumes the hosting page derives from BaseApplicationPage. Any other page
            ' type throws here.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
		End Property

    ''' <summary>
    ''' This function takes a string with embedded expressions (in terms of column names), and evaluates
    ''' those expressions based on this records's data.
    ''' </summary>
    ''' <param name="url">The string to be processed.</param>
    ''' <returns>The string with embedded expressions replaced by the calculated strings.</returns>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' In case of multiple expressions, one for each row in parentTable, then rowNumber gives the row number
    ''' for which we are evaluating the expression.
    ''' NOTE: Expressions work only with foreign keys to the main table.
    ''' This function takes a string with embedded expressions (in terms of column names), and evaluates
    ''' those expressions based on this records's data.
    ''' </summary>
    ''' <param name="url">The string to be processed.</param>
    ''' <returns>The string with embedded expressions replaced by the calculated strings.</returns>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As CustomersRecord = Nothing
        ' Any failure in GetRecord is ignored here. It only matters when the url has a "{"
        ' expression that needs a record.
        Try
          rec = Me.GetRecord
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overridable Function GetRecord() As CustomersRecord
        ' The bound record comes first, then a reload by the stored key. When neither exists, a
        ' localized error is thrown.
        If (Not Me.DataSource Is Nothing) Then
            Return Me.DataSource
        End If

        If (Not Me.RecordUniqueId Is Nothing) Then
            Return CustomersTable.GetRecord(Me.RecordUniqueId, True)
        End If

        ' Localization.
    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
    End Function
			
End Class


#End Region

End Namespace
