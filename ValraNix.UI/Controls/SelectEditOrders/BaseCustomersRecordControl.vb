' Shows and edits the single customer record linked to the order in the page's
' OrdersRecordControl. CreateWhereClause reads that order's CustomerID, builds an equality filter
' and stores the key in session. LoadData runs the filter and loads the first match, hiding the
' record panel when there is no match. On PreRender, inside a transaction, the control reloads and
' DataBind formats each column into its text box; SaveData goes the other way, parsing the text
' boxes back into the record through GetUIData and saving only changed values. IsNewRecord,
' CheckSum and RecordUniqueId survive postbacks through view state, and Delete and GetRecord rely
' on RecordUniqueId.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


#End Region

  
Namespace Controls.SelectEditOrders


#Region "Section 1: Do not modify this section."

''' <summary>
''' Keeps the current CustomersRecord in DataSource for one request only; the record's key travels
''' between requests in view state as RecordUniqueId.
''' </summary>
Public Class BaseCustomersRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Bound to Init but does no work; subclasses can override it to add setup that must run
        ''' before Load.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub
        
#End Region

#Region "Section 2: Do not modify this section."

        ''' <summary>
        ''' Runs on every request, so the handlers are wired again after each postback. Each text
        ''' box property searches the control tree by ID, so every one of these twelve controls must
        ''' exist in the panel template, or AddHandler receives Nothing and throws.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

			' Setup the filter and search events.
      

    
            AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
            AddHandler Me.City.TextChanged, AddressOf City_TextChanged
            AddHandler Me.CompanyName.TextChanged, AddressOf CompanyName_TextChanged
            AddHandler Me.ContactName.TextChanged, AddressOf ContactName_TextChanged
            AddHandler Me.ContactTitle.TextChanged, AddressOf ContactTitle_TextChanged
            AddHandler Me.Country.TextChanged, AddressOf Country_TextChanged
            AddHandler Me.CustomerID.TextChanged, AddressOf CustomerID_TextChanged
            AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
            AddHandler Me.Fax.TextChanged, AddressOf Fax_TextChanged
            AddHandler Me.Phone.TextChanged, AddressOf Phone_TextChanged
            AddHandler Me.PostalCode.TextChanged, AddressOf PostalCode_TextChanged
            AddHandler Me.Region.TextChanged, AddressOf Region_TextChanged

        End Sub

        ''' <summary>
        ''' Builds the filter with CreateWhereClause, then chooses one of three outcomes: no filter
        ''' or a filter marked not to run (empty record, panel hidden), no matching rows (panel
        ''' hidden), or a match (record loaded by its ID). SaveData and Control_PreRender both call
        ''' it before they use DataSource.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Control Initialization.
            ' Actions: 
            '   Execute query based on Where Clauses (if any).
            '   Load the data into the DataSource.
      
            Dim wc As WhereClause = Me.CreateWhereClause()

            ' The panel is made visible first, so only the no-data branches below hide it. A
            ' missing panel is tolerated, and then only DataSource shows that there is no data.
            Dim PanelRecord As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), Panel)
            If PanelRecord IsNot Nothing Then
                PanelRecord.Visible = True
            End If

            ' A new, empty CustomersRecord is assigned instead of Nothing, so DataBind and the Set
            ' methods still get an object to read from.
            If wc Is Nothing Then
                ' No where clause passed in. No data available for this control. 
                Me.DataSource = New CustomersRecord()
                If PanelRecord IsNot Nothing Then
                    PanelRecord.Visible = False
                End If
                Return
            Else
                ' RunQuery is False when CreateWhereClause found no parent order customer, so no
                ' database call is made for that case.
                If Not wc.RunQuery Then
                    ' Do Not Run the query and return No Records.			
                    Me.DataSource = New CustomersRecord()
                    If PanelRecord IsNot Nothing Then
                        PanelRecord.Visible = False
                    End If
                    Return
                End If
            End If
            ' Only the first returned record is used. Its ID is then used to fetch the full record
            ' again with GetRecord.
            Dim recs() As CustomersRecord = CustomersTable.GetRecords(wc, Nothing, 0, 2)
            ' On an empty result DataSource is left unchanged, unlike the two branches above. The
            ' hidden panel is what SaveData checks to skip saving.
            If recs.Length = 0 Then
                wc.RunQuery = False
                If PanelRecord IsNot Nothing Then
                PanelRecord.Visible = False
                End If
                Return
            End If

            ' Load the requested record into DataSource.


            Me.DataSource = CustomersTable.GetRecord(recs(0).GetID().ToXmlString(), True)

        End Sub

        ''' <summary>
        ''' The base DataBind runs first and paints the buttons, even when there is no record. After
        ''' that the Set methods push values into the text boxes, and the new-record flags are
        ''' worked out from the loaded record.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the database record.
            ' It calls SetXXX methods for each column on the panel to set the value as well as the label 
            ' user interface control if it exists on the panel.


            ' This calls the OnDataBinding method which paints the buttons
            MyBase.DataBind()

            ' With no DataSource the text boxes keep whatever text they already had, and
            ' IsNewRecord and RecordUniqueId are not touched.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Call the Set methods for each controls on the panel


      
            Me.SetAddress()
            ' Each label setter is an empty, overridable hook, so the Literal label controls are
            ' left as the markup defines them.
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
            Me.SetCustomerIDLabel1()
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
            ' A record counts as new unless the data layer reports it as created. Only a created
            ' record gets a RecordUniqueId, the XML form of its key, which Delete and GetRecord
            ' later turn back into a lookup.
            Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                Me.RecordUniqueId = DataSource.GetID.ToXmlString()
            End If
            Dim hasNewParentReferences As Boolean = False
        End Sub

        ''' <summary>
        ''' Each column setter follows the same two-way rule: when the record has a value for the
        ''' column, the record formats it; otherwise the column's default value is formatted
        ''' instead. As a result the text box never keeps stale text from an earlier bind.
        ''' </summary>
        Public Overridable Sub SetAddress()

            ' The DataSource null check is repeated here because the Set methods are public and
            ' overridable and may be called outside DataBind.
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.AddressSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Address)
                Me.Address.Text = formattedValue
                Return
            End If
            
            
            ' The fallback goes through the column's own Format, so the default is displayed with
            ' the same formatting rules as a stored value.
            Me.Address.Text = CustomersTable.Address.Format(CustomersTable.Address.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule as SetAddress, applied to the City column.
        ''' </summary>
        Public Overridable Sub SetCity()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.CitySpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.City)
                Me.City.Text = formattedValue
                Return
            End If
            
            
            Me.City.Text = CustomersTable.City.Format(CustomersTable.City.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same rule for CompanyName; the text box property does a fresh recursive search on each
        ''' access, so this method searches twice.
        ''' </summary>
        Public Overridable Sub SetCompanyName()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.CompanyNameSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.CompanyName)
                Me.CompanyName.Text = formattedValue
                Return
            End If
            
            
            Me.CompanyName.Text = CustomersTable.CompanyName.Format(CustomersTable.CompanyName.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the ContactName column.
        ''' </summary>
        Public Overridable Sub SetContactName()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.ContactNameSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.ContactName)
                Me.ContactName.Text = formattedValue
                Return
            End If
            
            
            Me.ContactName.Text = CustomersTable.ContactName.Format(CustomersTable.ContactName.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the ContactTitle column.
        ''' </summary>
        Public Overridable Sub SetContactTitle()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.ContactTitleSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.ContactTitle)
                Me.ContactTitle.Text = formattedValue
                Return
            End If
            
            
            Me.ContactTitle.Text = CustomersTable.ContactTitle.Format(CustomersTable.ContactTitle.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the Country column.
        ''' </summary>
        Public Overridable Sub SetCountry()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.CountrySpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Country)
                Me.Country.Text = formattedValue
                Return
            End If
            
            
            Me.Country.Text = CustomersTable.Country.Format(CustomersTable.Country.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same rule for CustomerID. The text box filled here is parsed back by GetCustomerID
        ''' during SaveData.
        ''' </summary>
        Public Overridable Sub SetCustomerID()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.CustomerIDSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.CustomerID)
                Me.CustomerID.Text = formattedValue
                Return
            End If
            
            
            Me.CustomerID.Text = CustomersTable.CustomerID.Format(CustomersTable.CustomerID.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the EmailAddress column.
        ''' </summary>
        Public Overridable Sub SetEmailAddress()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.EmailAddressSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.EmailAddress)
                Me.EmailAddress.Text = formattedValue
                Return
            End If
            
            
            Me.EmailAddress.Text = CustomersTable.EmailAddress.Format(CustomersTable.EmailAddress.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the Fax column.
        ''' </summary>
        Public Overridable Sub SetFax()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.FaxSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Fax)
                Me.Fax.Text = formattedValue
                Return
            End If
            
            
            Me.Fax.Text = CustomersTable.Fax.Format(CustomersTable.Fax.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the Phone column.
        ''' </summary>
        Public Overridable Sub SetPhone()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.PhoneSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Phone)
                Me.Phone.Text = formattedValue
                Return
            End If
            
            
            Me.Phone.Text = CustomersTable.Phone.Format(CustomersTable.Phone.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the PostalCode column.
        ''' </summary>
        Public Overridable Sub SetPostalCode()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.PostalCodeSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.PostalCode)
                Me.PostalCode.Text = formattedValue
                Return
            End If
            
            
            Me.PostalCode.Text = CustomersTable.PostalCode.Format(CustomersTable.PostalCode.DefaultValue)
        End Sub
        ''' <summary>
        ''' Same specified-or-default rule for the Region column.
        ''' </summary>
        Public Overridable Sub SetRegion()

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.RegionSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(CustomersTable.Region)
                Me.Region.Text = formattedValue
                Return
            End If
            
            
            Me.Region.Text = CustomersTable.Region.Format(CustomersTable.Region.DefaultValue)
        End Sub


        ''' <summary>
        ''' DataBind calls every label setter right after its matching value setter, so an override
        ''' here runs at that point in the bind.
        ''' </summary>
        Public Overridable Sub SetAddressLabel()
            ' The SetAddressLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetCityLabel()
            ' The SetCityLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetCompanyNameLabel()
            ' The SetCompanyNameLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetContactNameLabel()
            ' The SetContactNameLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetContactTitleLabel()
            ' The SetContactTitleLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetCountryLabel()
            ' The SetCountryLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        ''' <summary>
        ''' The suffix 1 matches the control ID CustomerIDLabel1 that the CustomerIDLabel1 property
        ''' looks up.
        ''' </summary>
        Public Overridable Sub SetCustomerIDLabel1()
            ' The SetCustomerIDLabel1 method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetEmailAddressLabel()
            ' The SetEmailAddressLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetFaxLabel()
            ' The SetFaxLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetPhoneLabel()
            ' The SetPhoneLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetPostalCodeLabel()
            ' The SetPostalCodeLabel method is used to set the label user interface control on the panel if one exists.

        End Sub

        Public Overridable Sub SetRegionLabel()
            ' The SetRegionLabel method is used to set the label user interface control on the panel if one exists.

        End Sub


        ''' <summary>
        ''' Empty overridable hook; nothing in this control calls it.
        ''' </summary>
        Public Overridable Sub ResetControl()
            ' Typically this method is used for Search controls.
            ' It resets the values of the controls.
      
        End Sub

        ''' <summary>
        ''' Evaluates a formula against this control's record, or against the record passed in, and
        ''' turns the result into text. Nothing becomes an empty string; otherwise the value is
        ''' formatted with the optional format string, or with ToString when no format is given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim fe As FormulaEvaluator = New FormulaEvaluator()

            ' When no record is passed in, the current DataSource is used, which may be Nothing if
            ' LoadData has not run yet.
            If dataSourceForEvaluate Is Nothing Then
                fe.DataSource = Me.DataSource
            Else
                fe.DataSource = dataSourceForEvaluate
            End If
            ' The evaluator is given this control as its caller, so formulas can refer to the
            ' control as well as to the record.
            fe.CallingControl = Me

            Dim evalutedValue As Object
            evalutedValue = fe.Evaluate(formula)

            ' An empty string, not Nothing, is returned so callers can assign the result straight
            ' to a Text property.
            If evalutedValue Is Nothing Then
                Return ""
            End If

            If Not format Is Nothing Then
                Return BaseFormulaUtils.Format(evalutedValue, format)
            Else
                Return evalutedValue.ToString()
            End If
        End Function

        ''' <summary>
        ''' Empty hook that Control_PreRender calls first, before any data is loaded, inside the
        ''' transaction.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' Order matters: reload the record, stop if there is none, take CustomerID from the parent
        ''' order control, validate, copy the UI values in, and save only if something changed.
        ''' Reloading first means the update goes to the stored record rather than a new record
        ''' being inserted on each save.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' SaveData method.
            ' Load the data from the database.  You do not want the user to accidently insert multiple records.
            Me.LoadData()

            'Make Sure that the DataSource is initialized.
            Dim panelRecord As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), Panel)
            ' A hidden panel means LoadData found no customer, so the method returns without
            ' saving and without raising an error.
            If ((Not IsNothing(panelRecord)) _
                        AndAlso (Not panelRecord.Visible)) Then
                Return
            End If

            ' Guards the case where LoadData returned from the empty-result branch without
            ' assigning a DataSource.
            If (IsNothing(Me.DataSource)) Then
                Return
            End If

            ' The parent order control is found anywhere on the page by its ID. It is loaded on
            ' demand, because its own load may not have run yet at this point in the request.
            Dim theRecordControl1 As OrdersRecordControl = ((CType(Me.Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)))
            If (Not IsNothing(theRecordControl1)) Then
                If IsNothing(theRecordControl1.DataSource) Then 
                    theRecordControl1.LoadData()
                End If
            End If
            
            ' Without a parent order record the customer cannot be linked, so a localized error
            ' from the ValraNix resources is thrown to the caller.
            If (IsNothing(theRecordControl1)) OrElse _
            (IsNothing(theRecordControl1.DataSource)) Then
                Throw new System.Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If
            
            ' The link column is copied from the order. GetUIData runs after this line and also
            ' parses the CustomerID text box into the same column.
            Me.DataSource.CustomerID = theRecordControl1.DataSource.CustomerID


            ' Validate the data before saving.  This calls the Validate method later in this class.
            Me.Validate()

            ' Copy the data from the UI controls to the DataSource.
            Me.GetUIData()

            ' Save the record to the database.
            If (Me.DataSource.IsAnyValueChanged) Then Me.DataSource.Save()
            ' Both flags make Control_PreRender reload and rebind later in the same request, so
            ' the page shows the saved values. The Save call above runs only when
            ' IsAnyValueChanged reports a change.
            Me.DataChanged = True
            Me.ResetData = True

        End Sub

        ''' <summary>
        ''' Mirrors DataBind in reverse. Each Get method parses one text box into its column, so
        ''' DataSource must be set before this runs, as SaveData ensures.
        ''' </summary>
        Public Overridable Sub GetUIData()
            'Copy the data from the UI controls to the DataSource.

      
            Me.GetAddress()
            ' Each call is overridable on its own, so a subclass can change how one column is read
            ' without replacing GetUIData.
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

        ''' <summary>
        ''' Parse converts the raw text using the column's rules. Empty text or text that cannot be
        ''' converted is handled by the record's Parse, not here.
        ''' </summary>
        Public Overridable Sub GetAddress()

            Me.DataSource.Parse(Address.Text, CustomersTable.Address)
        End Sub
        Public Overridable Sub GetCity()

            Me.DataSource.Parse(City.Text, CustomersTable.City)
        End Sub
        Public Overridable Sub GetCompanyName()

            Me.DataSource.Parse(CompanyName.Text, CustomersTable.CompanyName)
        End Sub
        Public Overridable Sub GetContactName()

            Me.DataSource.Parse(ContactName.Text, CustomersTable.ContactName)
        End Sub
        Public Overridable Sub GetContactTitle()

            Me.DataSource.Parse(ContactTitle.Text, CustomersTable.ContactTitle)
        End Sub
        Public Overridable Sub GetCountry()

            Me.DataSource.Parse(Country.Text, CustomersTable.Country)
        End Sub
        ''' <summary>
        ''' This parse overwrites the CustomerID that SaveData copied from the order record just
        ''' before GetUIData was called.
        ''' </summary>
        Public Overridable Sub GetCustomerID()

            Me.DataSource.Parse(CustomerID.Text, CustomersTable.CustomerID)
        End Sub
        Public Overridable Sub GetEmailAddress()

            Me.DataSource.Parse(EmailAddress.Text, CustomersTable.EmailAddress)
        End Sub
        Public Overridable Sub GetFax()

            Me.DataSource.Parse(Fax.Text, CustomersTable.Fax)
        End Sub
        Public Overridable Sub GetPhone()

            Me.DataSource.Parse(Phone.Text, CustomersTable.Phone)
        End Sub
        Public Overridable Sub GetPostalCode()

            Me.DataSource.Parse(PostalCode.Text, CustomersTable.PostalCode)
        End Sub
        Public Overridable Sub GetRegion()

            Me.DataSource.Parse(Region.Text, CustomersTable.Region)
        End Sub


        ''' <summary>
        ''' Builds the filter that ties this control to the page's order: an equality test on
        ''' CustomerID. It also writes that key into session for the search overload below. When the
        ''' order or its CustomerID is missing, it returns a clause with RunQuery set to False.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            ' Clears the inner filter on the shared CustomersTable instance, so a filter left from
            ' an earlier use does not narrow this query.
            CustomersTable.Instance.InnerFilter = Nothing

      
            Dim wc As WhereClause = New WhereClause()
            ' CreateWhereClause() Compose the WHERE clause consiting of:
            ' 1. Static clauses defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            Dim keyOrig1 As KeyValue = New KeyValue()

                ' The order control is looked up from the page root, not from this control, so it
                ' can sit anywhere on the page.
                Dim ctrlOrig1 As OrdersRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "OrdersRecordControl"), OrdersRecordControl)
                ' All three must be present: the control, its current record, and a non-null
                ' CustomerID on that record. GetRecord is called again for each use, so it may
                ' reach the database more than once.
                If Not IsNothing(ctrlOrig1) AndAlso Not IsNothing(ctrlOrig1.GetRecord()) AndAlso Not IsNothing(ctrlOrig1.GetRecord().CustomerID) Then
                    ' The value is compared as a string, so the match depends on how CustomerID
                    ' converts with ToString.
                    wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, ctrlOrig1.GetRecord().CustomerID.ToString())
                    ' The same value goes into a KeyValue under the column's internal name, so it
                    ' can be serialized to XML below.
                    keyOrig1.AddElement(CustomersTable.CustomerID.InternalName, ctrlOrig1.GetRecord().CustomerID.ToString())
                Else
                    ' On the early return the session entry is not updated, so any key stored on
                    ' an earlier request stays in session.
                    wc.RunQuery = False
                    Return wc
                End If

            ' The session key is shared by every instance of this control in the same user
            ' session.
            HttpContext.Current.Session("CustomersRecordControlWhereClause") = keyOrig1.ToXmlString()


            Return wc
        End Function

        ''' <summary>
        ''' Rebuilds the CustomerID filter from the XML key that the parameterless overload stored
        ''' in session. It does not consult the order control. With no session key, or a key without
        ''' CustomerID, it returns an empty clause, and RunQuery is left at its default.
        ''' </summary>
        Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
            CustomersTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
      
            ' CreateWhereClause() Compose the WHERE clause consiting of:
            ' 1. Static clauses defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            Dim keySession As String

            keySession = DirectCast(HttpContext.Current.Session("CustomersRecordControlWhereClause"), String)
            ' IsXmlKey is checked before parsing, so a session value of another format is ignored
            ' instead of being passed to XmlToKey.
            If (Not keySession Is Nothing) AndAlso (KeyValue.IsXmlKey(keySession)) Then
                Dim keyValues As KeyValue = KeyValue.XmlToKey(keySession)

                ' Only the CustomerID column is read from the stored key; any other columns in it
                ' are ignored.
                If Not IsNothing(keyValues) AndAlso keyValues.ContainsColumn(CustomersTable.CustomerID) Then
                        wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, keyValues.GetColumnValue(CustomersTable.CustomerID).ToString())
                End If
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Turns one matching item into a display snippet of about columnLength characters, with
        ''' "..." marking cut text. The snippet is cut back to the line that holds the prefix, and
        ''' it is added to resultList only when it is new. Returns True only when an item was added,
        ''' so a duplicate or an item that fails the match rules returns False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' The case-insensitive search upper-cases both strings in the current thread culture.
        ' Position 0 means the item starts with the prefix; -1 means the prefix was not found.
        Dim position As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim result as string = ""
           Dim OldformattedResult As String
           Dim retValue As Boolean = False
          'FindPosition of the search item
            Dim searchStringFound As Boolean = False
            ' In word-start mode with a match that is not at the very start, the prefix only
            ' counts when a separator comes right before it. AutoTypeAheadWordSeparators is
            ' inserted into the pattern unescaped, so it must be a valid regex fragment such as a
            ' character class.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And position <> 0 Then
                Dim firstSeparatorRegex as New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                
                ' Position moves to the separator that starts the match. For example, with
                ' separators [-], item "abc-def" and prefix "de", the match "-de" is at index 3.
                If firstSeparatorRegex.IsMatch(resultItem) Then
                    position = firstSeparatorRegex.Match(resultItem).Index
                    searchStringFound = True
                End If
                ' When the character there is not a space, \S* stretches the match back to the
                ' start of the whole non-space run. In the example above "\S*[-]de" matches
                ' "abc-de", so position becomes 0.
                If resultItem(position).ToString <> " " Then
                    Dim secondSeparatorRegex As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If secondSeparatorRegex.IsMatch(resultItem) Then
                        position = secondSeparatorRegex.Match(resultItem).Index
                        searchStringFound = True
                    End If
                End If
           End If
            ' An item is accepted when it starts with the prefix, when a separator match was
            ' found, or in anywhere mode. Otherwise retValue stays False and nothing is added.
            If position = 0 Or searchStringFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        
            ' Beginning mode shows text starting at the matched word. Its length is capped by
            ' columnLength, where "..." costs 3 characters at each cut end.
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim startRegExp As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' In anywhere mode, position moves back to the start of the word that contains the
                ' prefix. For example, "rework" with prefix "wo" starts at "re".
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso startRegExp.IsMatch(resultItem) Then
                    position = startRegExp.Match(resultItem).Index
                    searchStringFound = True
                End If
                ' Example with columnLength 10 and item "hello world wide" (16 characters): at
                ' position 6 the tail is 10 characters and fits, giving "...world wide". At
                ' position 0 the item is too long, giving "hello w..." (7 characters plus the
                ' ellipsis).
                If (Len(resultItem) - position) <= columnLength Then
                    If position = 0 Then
                        result = resultItem
                    Else
                        result = "..." & resultItem.Substring(position, Len(resultItem) - position)
                    End If
                Else
                    
                    If position = 0 Then
                        result = resultItem.Substring(position, columnLength - 3) & "..."
                    Else
                        result = "..." & resultItem.Substring(position, columnLength - 6) & "..."
                    End If
                End If
            Else  If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' CInt rounds half to even, so columnLength 10 gives 5 and columnLength 5 gives 2.
                ' This half-width decides whether the window starts at the beginning, ends at the
                ' end, or is centred.
                Dim lenthMinusPositionSelection as Integer = CInt(columnLength / 2)
                 ' Items no longer than columnLength are shown whole, with no ellipsis.
                 If Len(resultItem) <= columnLength Then
                            result = resultItem
                 Else
                        ' When the prefix ends exactly at columnLength, the first columnLength
                        ' characters already contain it.
                        If position + Len(prefixText) = columnLength Then
                           result = resultItem.Substring(0, columnLength) & "..."
                        ElseIf (Len(resultItem) - position) < lenthMinusPositionSelection Then
                            result = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                        ElseIf position <= lenthMinusPositionSelection Then
                            result = resultItem.Substring(0, columnLength) & "..."
                        Else
                            ' Centred case. Example: a 30-character item, columnLength 10 and
                            ' position 12 give "..." plus the characters at 7 to 16, plus "...".
                            result = "..." + resultItem.Substring(position - lenthMinusPositionSelection, columnLength) & "..."
                        End If
              
                 End If
            Else If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                 ' End mode extends position to the first whitespace found from one past the match
                 ' start, which is the end of the matched word, or to the item's length when no
                 ' whitespace follows.
                 Dim spaceRegExp As New System.Text.RegularExpressions.Regex("\s",System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                 If spaceRegExp.IsMatch(resultItem, position + 1) Then
                        position = spaceRegExp.Match(resultItem, position + 1).Index
                 Else
                        position = resultItem.Length
                 End If
            
                 If position > Len(resultItem) Then
                     position = Len(resultItem)
                 End If
                  
                 ' When the word end lies within columnLength, the snippet is taken from the item
                 ' start. For example, "alpha beta gamma" with prefix "be" gives position 10 and
                 ' "alpha beta...". Otherwise it shows the columnLength minus 3 or 6 characters
                 ' ending at position.
                 If position <= columnLength Then
                    If position = Len(resultItem) Then
                           result = resultItem.Substring(0, position)
                    Else
                           result = resultItem.Substring(0, position) & "..."
                    End If
                 Else
                    If position = Len(resultItem) Then
                            result = "..." & resultItem.Substring(position - (columnLength - 3), columnLength - 3)
                    Else
                            result = "..." & resultItem.Substring(position - (columnLength - 6), columnLength - 6) & "..."
                    End If
                 End If
        
            End If
            ' The prefix is searched again in the snippet, because cutting and ellipses moved it.
            ' When it was cut out, the value is -1 and both line trims are skipped.
            Dim positionOfPrefix As Integer = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            Dim regexForEndline As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim fromEndLine As Integer = -1
            ' Finds the first CRLF or LF at or after the prefix. The snippet is cut there, and a
            ' trailing ellipsis is kept if the snippet had one.
            If positionOfPrefix > -1 AndAlso regexForEndline.IsMatch(result, positionOfPrefix) Then
                 fromEndLine =  regexForEndline.Match(result, positionOfPrefix).Index 
                 
            End If
            If fromEndLine > -1 Then
                If result.EndsWith("...") Then
                    result = result.Substring(0, fromEndLine) & "..."
                 Else
                    result = result.Substring(0, fromEndLine)
                 End If
            End If
            ' RightToLeft with a start position scans backward from the prefix, so this finds the
            ' last line break before it.
            Dim regexForStartline As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim fromStartLine As Integer = -1
            If positionOfPrefix > -1 AndAlso regexForStartline.IsMatch(result, positionOfPrefix) Then
                fromStartLine =  regexForStartline.Match(result, positionOfPrefix).Index
            End If
            ' The text up to and including that line break is dropped. The line break's length is
            ' added so a two-character CRLF is removed fully, and a leading ellipsis is put back
            ' if there was one.
            If fromStartLine > -1 Then
                If result.StartsWith("...") Then
                    result = "..." & result.Substring(fromStartLine + regexForStartline.Match(result, positionOfPrefix).Length)
                 Else
                    result = result.Substring(fromStartLine + regexForStartline.Match(result, positionOfPrefix).Length)
                 End If
            End If

                If Not result Is Nothing Then
                        ' ArrayList.Contains compares strings by value, so two items that reduce
                        ' to the same snippet appear only once.
                        If Not resultList.Contains(result) Then
                            resultList.Add(result)
                            retValue = True
                        End If    
                End If

            End If
            Return retValue
        End Function

        ''' <summary>
        ''' Called by SaveData after the record is reloaded and before the UI values are copied in.
        ''' An exception thrown from an override stops the save before anything is written.
        ''' </summary>
        Public Overridable Sub Validate()
            ' The Validate method is used to apply some ad-hoc validation to the values entered.
            ' The most common usage is to ensure that if two dependent inputs -- e.g. password and
            ' reenter password are equal, and if not, to throw a ValidationException with a localized
            ' message to be displayed to the user.

        End Sub
        ''' <summary>
        ''' A record that was never created has nothing to delete. Otherwise the key is rebuilt from
        ''' the XML stored in view state by DataBind, so Delete works on a postback even before
        ''' LoadData runs.
        ''' </summary>
        Public Overridable Sub Delete()

            If Me.IsNewRecord() Then
                Return
            End If

            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            CustomersTable.DeleteRecord(pk)
        End Sub

        ''' <summary>
        ''' All database work for the render runs inside one transaction opened by DbUtils. Data is
        ''' reloaded and rebound only when the page has no error and something asks for it: a page
        ''' refresh, or the DataChanged or ResetData flags set by SaveData.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

            ' Called just before the page is displayed.  Class the DataBind method.

            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' Skipping the reload on ErrorOnPage keeps the text the user typed, instead of
                ' overwriting it with stored values.
                If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then
                    'Load Data from the database
                    Me.LoadData()
                    Me.DataBind()
                End If
      
            Catch ex As Exception
                ' Any failure is shown to the user as a JavaScript alert under the key
                ' BUTTON_CLICK_MESSAGE instead of propagating, so the page still renders.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' The transaction is ended on both success and failure.
                DbUtils.EndTransaction
            End Try
      
        End Sub

        ''' <summary>
        ''' Restores the two values that SaveViewState stored as strings. Missing or blank entries
        ''' leave the field defaults in place, which is True for IsNewRecord.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
            If (isNewRecordText IsNot Nothing) AndAlso (isNewRecordText.Trim <> "") Then
                ' Boolean.Parse accepts the "True" or "False" text that Boolean.ToString produced
                ' in SaveViewState.
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If (myCheckSum IsNot Nothing) AndAlso (myCheckSum.Trim <> "") Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        ''' <summary>
        ''' The values are written into ViewState before the base call, so they are included in the
        ''' state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for button clicks and others.

        ' event handler for TextChanged
        
        Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub CompanyName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub ContactName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub ContactTitle_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub Country_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub CustomerID_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub Fax_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub Phone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub PostalCode_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    
        ' event handler for TextChanged
        
        Protected Overridable Sub Region_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
    

        ' Control Properties

        Private _PreviousUIData As New Hashtable()
        ''' <summary>
        ''' A plain field created per control instance; it is not written to view state, so it
        ''' starts empty on every request.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set
                Me._PreviousUIData = value
            End Set
        End Property
        
        ''' <summary>
        ''' Defaults to True, and on postback it is overwritten from view state. DataBind resets it
        ''' whenever a record is bound.
        ''' </summary>
        Private _IsNewRecord As Boolean = True
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return Me._IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                Me._IsNewRecord = value
            End Set
        End Property
        

        ''' <summary>
        ''' Not persisted, so it is only meaningful within one request: SaveData sets it and
        ''' Control_PreRender reads it.
        ''' </summary>
        Private _DataChanged As Boolean = False
        Public Overridable Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        

        ''' <summary>
        ''' Set together with DataChanged by SaveData; either flag alone is enough to trigger the
        ''' reload in Control_PreRender.
        ''' </summary>
        Private _ResetData As Boolean = False
        Public Overridable Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        

        ''' <summary>
        ''' Stored directly in ViewState under a class-specific key, so it survives postbacks
        ''' without any work in SaveViewState. It holds the XML form of the record key.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseCustomersRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseCustomersRecordControl_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Not persisted; each request fills it through LoadData, and GetRecord falls back to
        ''' RecordUniqueId while it is Nothing.
        ''' </summary>
        Private _DataSource As CustomersRecord

        
        Public Property DataSource() As CustomersRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As CustomersRecord)
                Me._DataSource = value
            End Set
        End Property
         

        ''' <summary>
        ''' Persisted across postbacks through SaveViewState and LoadViewState; this class only
        ''' carries the value.
        ''' </summary>
        Private _checkSum As String
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal Value As String)
                _checkSum = Value
            End Set
        End Property

    #Region "Pagination Control Properties"

		''' <summary>
		''' The pagination fields are plain fields that reset on every request.
		''' </summary>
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

        Private _PageSize As Integer
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        End Property

        Private _TotalRecords As Integer        
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' PageSize must be set before TotalRecords for TotalPages to be worked out. For
                ' example, 25 records with PageSize 10 give Ceiling(2.5) = 3 pages. With PageSize
                ' 0 the division is skipped and TotalPages keeps its old value.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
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

  
        ' Get the Controls inside the Panel.
        
        Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
            Get
                ' No reference is cached, so each access searches the control tree again. The
                ' result is Nothing when no control has this ID, and CType throws when the control
                ' is of another type.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
            Get
                ' Label properties return Literal controls. The empty label setters leave them as
                ' the markup defines them.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property CompanyNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyNameLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property ContactName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property ContactNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactNameLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property ContactTitleLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitleLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property Country() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        ''' <summary>
        ''' This property shares its name with the CustomersTable column, so the code reaches the
        ''' column through CustomersTable.CustomerID.
        ''' </summary>
        Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property CustomerIDLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerIDLabel1"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property Fax() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property FaxLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property Phone() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property Region() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
    
        Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
    

        ' Property for creating default Redirect URL.
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            ' Hands URL expansion to the page, passing this control so placeholders are resolved
            ' against its record.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ' Creates a KeyValue based on current data and selected tabs, filters and search criteria.
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, bEncrypt As Boolean) As String
            ' Any exception from GetRecord is swallowed, and the record is then treated as
            ' missing.
            Dim rec As CustomersRecord = Nothing
            Try
                rec = Me.GetRecord
            Catch
            End Try
            ' A URL with "{" needs record values to fill its placeholders, so a missing record
            ' raises a localized error. A URL with no braces is expanded even when the record is
            ' Nothing.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New System.Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ' Get the current record.
        Public Overridable Function GetRecord() As CustomersRecord
            ' Returns the loaded record first, then tries a lookup by the key kept in view state,
            ' and returns Nothing when neither is available.
            If (Not Me.DataSource Is Nothing) Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return CustomersTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Return Nothing
        End Function

        ' Property to return the container page
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' Shadows the base Page property with the application page type. The cast fails if
                ' the control is hosted on a page of another type.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

    End Class

#End Region
  
End Namespace
