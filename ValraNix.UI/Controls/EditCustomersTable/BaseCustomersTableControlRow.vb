#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.Data.SqlClient

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

Namespace Controls.EditCustomersTable

#Region "BaseCustomersTableControlRow Class"

'
' Base class for the CustomersTableControlRow control on the Edit page.
' Do not modify this class. Instead override any method in CustomersTableControlRow.
'
Public Class BaseCustomersTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Previous Data Members and Properties"

        ''' <summary>
        ''' Keyed by control ID. An entry here wins over the record value in every Set method, so
        ''' posted text survives a rebind. Entries are read with ToString, so a Nothing value
        ''' throws.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As New Hashtable

        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return Me._IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                Me._IsNewRecord = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as True and is only cleared by DataBind on a created record or by view state.
        ''' Delete and the delete button treat a True value as nothing stored.
        ''' </summary>
        Private _IsNewRecord As Boolean = True

        ''' <summary>
        ''' Either this flag or ResetData causes PreRender to reload and rebind the row, provided
        ''' the page has no error.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False

        Public Overridable Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = False

        ''' <summary>
        ''' Kept in ViewState so the row still knows its record on postback, after DataSource, which
        ''' is a plain field, has been lost.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CStr(ViewState("BaseCustomersTableControlRow_Rec"))
            End Get
            Set(ByVal value As String)
                ViewState("BaseCustomersTableControlRow_Rec") = value
            End Set
        End Property
    Public Property DataSource() As CustomersRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As CustomersRecord)
                Me._DataSource = value
            End Set
        End Property
        Private _DataSource As CustomersRecord

        ''' <summary>
        ''' Round-tripped through view state. A blank value on reload leaves the property unchanged.
        ''' </summary>
        Public Overridable Property [CheckSum]() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
        Private _checkSum As String

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

#End Region

#Region "Control Properties"

    ''' <summary>
    ''' Each access searches the control tree again. If no control has this ID, the property returns
    ''' Nothing, and the unguarded handler wiring in Control_Load throws. A control with this ID but
    ''' of another type makes CType throw.
    ''' </summary>
    Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property ContactName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property Country() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property CustomersRecordRowSelection() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    Public ReadOnly Property CustomersRowDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CustomersRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CustomersRowViewButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CustomersRowViewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property Fax() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property Phone() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property Region() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


#End Region

#Region "Events"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Me.Page.LoadFocusScripts(Me)
            
      ' Returning the result of confirm from onclick cancels the postback when the user declines,
      ' so the delete handler never runs.
      Me.CustomersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
            
      ' Handlers are attached again on every request because the controls are rebuilt each time.
      ' Load runs before ASP.NET raises postback and change events, so the clicks and text changes
      ' still reach these handlers.
      AddHandler Me.CustomersRowDeleteButton.Click, AddressOf CustomersRowDeleteButton_Click
      AddHandler Me.CustomersRowViewButton.Click, AddressOf CustomersRowViewButton_Click
          
        ' The following event handler allow user controls on this 
        '   page to notify this container of events.
      AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
      AddHandler Me.City.TextChanged, AddressOf City_TextChanged
      AddHandler Me.CompanyName.TextChanged, AddressOf CompanyName_TextChanged
      AddHandler Me.ContactName.TextChanged, AddressOf ContactName_TextChanged
      AddHandler Me.ContactTitle.TextChanged, AddressOf ContactTitle_TextChanged
      AddHandler Me.Country.TextChanged, AddressOf Country_TextChanged
      AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
      AddHandler Me.Fax.TextChanged, AddressOf Fax_TextChanged
      AddHandler Me.Phone.TextChanged, AddressOf Phone_TextChanged
      AddHandler Me.PostalCode.TextChanged, AddressOf PostalCode_TextChanged
      AddHandler Me.Region.TextChanged, AddressOf Region_TextChanged
      AddHandler Me.CustomerID.TextChanged, AddressOf CustomerID_TextChanged

    End Sub
    
          
    ''' <summary>
    ''' A non-blank RecordUniqueId means an existing row that is read from the database. A null or
    ''' whitespace-only id produces an unsaved record, which DataBind then marks as new.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Read the record from the database, or set up a new one.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
        
        ' Setup a new row
        Me.DataSource = New CustomersRecord()
        
    End Sub
    
    ''' <summary>
    ''' If DataSource is Nothing, the controls keep their current text and IsNewRecord and
    ''' RecordUniqueId are not touched.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values
        '  from the database record.  You can override this method in the 
        '  CustomersTableControlRow to set the values in a different manner.
        
        MyBase.DataBind()
        
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Call the Set methods for each controls on the panel
        Me.SetAddress()
        Me.SetCity()
        Me.SetCompanyName()
        Me.SetContactName()
        Me.SetContactTitle()
        Me.SetCountry()
        Me.SetEmailAddress()
        Me.SetFax()
        Me.SetPhone()
        Me.SetPostalCode()
        Me.SetRegion()
        Me.SetCustomerID()

        ' Recomputed on every bind. Only a record that already exists in the database clears it
        ' and refreshes RecordUniqueId. A new record leaves the stored id as it was.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            ' The key is stored in its XML string form. LoadData and GetRecord pass it back as it
            ' is, and Delete turns it back into a key with KeyValue.XmlToKey.
            Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If
        
    End Sub
    
    
    ''' <summary>
    ''' Priority for each Set method: text saved in PreviousUIData under the control's ID, then the
    ''' record's formatted value if the field is specified, then the column's formatted default. The
    ''' other Set methods follow the same pattern.
    ''' </summary>
    Public Overridable Sub SetAddress()
        ' Set the value in the Address control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.Address.ID) Then
            Me.Address.Text = Me.PreviousUIData(Me.Address.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.AddressSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.Address)

                Me.Address.Text = stradrValue
             Else
                Me.Address.Text = BaseCustomersTable.Address.Format(BaseCustomersTable.Address.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetCity()
        ' Set the value in the City control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.City.ID) Then
            Me.City.Text = Me.PreviousUIData(Me.City.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.CitySpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.City)

                Me.City.Text = stradrValue
             Else
                Me.City.Text = BaseCustomersTable.City.Format(BaseCustomersTable.City.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetCompanyName()
        ' Set the value in the CompanyName control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.CompanyName.ID) Then
            Me.CompanyName.Text = Me.PreviousUIData(Me.CompanyName.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.CompanyNameSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.CompanyName)

                Me.CompanyName.Text = stradrValue
             Else
                Me.CompanyName.Text = BaseCustomersTable.CompanyName.Format(BaseCustomersTable.CompanyName.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetContactName()
        ' Set the value in the ContactName control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.ContactName.ID) Then
            Me.ContactName.Text = Me.PreviousUIData(Me.ContactName.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.ContactNameSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.ContactName)

                Me.ContactName.Text = stradrValue
             Else
                Me.ContactName.Text = BaseCustomersTable.ContactName.Format(BaseCustomersTable.ContactName.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetContactTitle()
        ' Set the value in the ContactTitle control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.ContactTitle.ID) Then
            Me.ContactTitle.Text = Me.PreviousUIData(Me.ContactTitle.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.ContactTitleSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.ContactTitle)

                Me.ContactTitle.Text = stradrValue
             Else
                Me.ContactTitle.Text = BaseCustomersTable.ContactTitle.Format(BaseCustomersTable.ContactTitle.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetCountry()
        ' Set the value in the Country control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.Country.ID) Then
            Me.Country.Text = Me.PreviousUIData(Me.Country.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.CountrySpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.Country)

                Me.Country.Text = stradrValue
             Else
                Me.Country.Text = BaseCustomersTable.Country.Format(BaseCustomersTable.Country.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetEmailAddress()
        ' Set the value in the EmailAddress control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.EmailAddress.ID) Then
            Me.EmailAddress.Text = Me.PreviousUIData(Me.EmailAddress.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.EmailAddressSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.EmailAddress)

                Me.EmailAddress.Text = stradrValue
             Else
                Me.EmailAddress.Text = BaseCustomersTable.EmailAddress.Format(BaseCustomersTable.EmailAddress.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetFax()
        ' Set the value in the Fax control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.Fax.ID) Then
            Me.Fax.Text = Me.PreviousUIData(Me.Fax.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.FaxSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.Fax)

                Me.Fax.Text = stradrValue
             Else
                Me.Fax.Text = BaseCustomersTable.Fax.Format(BaseCustomersTable.Fax.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetPhone()
        ' Set the value in the Phone control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.Phone.ID) Then
            Me.Phone.Text = Me.PreviousUIData(Me.Phone.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.PhoneSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.Phone)

                Me.Phone.Text = stradrValue
             Else
                Me.Phone.Text = BaseCustomersTable.Phone.Format(BaseCustomersTable.Phone.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetPostalCode()
        ' Set the value in the PostalCode control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.PostalCode.ID) Then
            Me.PostalCode.Text = Me.PreviousUIData(Me.PostalCode.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.PostalCodeSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.PostalCode)

                Me.PostalCode.Text = stradrValue
             Else
                Me.PostalCode.Text = BaseCustomersTable.PostalCode.Format(BaseCustomersTable.PostalCode.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetRegion()
        ' Set the value in the Region control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.Region.ID) Then
            Me.Region.Text = Me.PreviousUIData(Me.Region.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.RegionSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.Region)

                Me.Region.Text = stradrValue
             Else
                Me.Region.Text = BaseCustomersTable.Region.Format(BaseCustomersTable.Region.DefaultValue)
        End If
    End Sub
    Public Overridable Sub SetCustomerID()
        ' Set the value in the CustomerID control 
        ' You may want to override this method and provide your own logic.
        If Me.PreviousUIData.ContainsKey(Me.CustomerID.ID) Then
            Me.CustomerID.Text = Me.PreviousUIData(Me.CustomerID.ID).ToString()
            Return
        End If
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.CustomerIDSpecified Then
                      
                Dim stradrValue As String 
            stradrValue = Me.DataSource.Format(BaseCustomersTable.CustomerID)

                Me.CustomerID.Text = stradrValue
             Else
                Me.CustomerID.Text = BaseCustomersTable.CustomerID.Format(BaseCustomersTable.CustomerID.DefaultValue)
        End If
    End Sub
    
    ''' <summary>
    ''' When no record is given, the formula is evaluated against this row's DataSource. A Nothing
    ''' result becomes an empty string, and the format is applied only when one is given.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
        Dim evaluator As New FormulaEvaluator()
        If dataSourceForEvaluate Is Nothing Then
            evaluator.DataSource = Me.DataSource
        Else
            evaluator.DataSource = dataSourceForEvaluate
        End If
        evaluator.CallingControl = Me
        Dim o As Object = evaluator.Evaluate(formula)
        If o Is Nothing Then
          return ""
        End If
        If format IsNot Nothing Then
            Return BaseFormulaUtils.Format(o, format)
        End If
        Return o.ToString()
    End Function

        
        Public Overridable Sub RegisterPostback()
        
        End Sub
        
        ''' <summary>
        ''' The order matters. LoadData replaces DataSource with a fresh read, or a new record when
        ''' there is no id, so any changes made to the previous DataSource object are dropped. The
        ''' UI controls then become the only source of edited values, and fields without a control
        ''' keep their stored values.
        ''' </summary>
        Public Overridable Sub SaveData()
            
            ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
            '	that fields that are not displayed are also properly initialized.
            Me.LoadData()
        
            ' 2. Validate the data.  Override in CustomersTableControlRow to add custom validation.
            Me.Validate()

        
            ' 3. Set the values in the record with data from UI controls.  Override in CustomersTableControlRow to set additional fields.
            Me.GetUIData()

            '4. Save in the database.
            ' 	We should not save the record if the data did not change. This
            '	will save a database hit and avoid triggering any database triggers.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"),  _
                   CustomersTableControl).DataChanged = True
            	CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"),  _
					CustomersTableControl).ResetData = True
            End If
            ' Set unconditionally, so this row reloads and rebinds in PreRender after every save
            ' attempt.
            Me.DataChanged = True
            Me.ResetData = True
        
        End Sub
    
        ''' <summary>
        ''' Every Get method parses into DataSource, so it must be set first. SaveData guarantees
        ''' this by calling LoadData.
        ''' </summary>
        Public Overridable Sub GetUIData()
            
            Me.GetAddress()
            Me.GetCity()
            Me.GetCompanyName()
            Me.GetContactName()
            Me.GetContactTitle()
            Me.GetCountry()
            Me.GetEmailAddress()
            Me.GetFax()
            Me.GetPhone()
            Me.GetPostalCode()
            Me.GetRegion()
            Me.GetCustomerID()
        
        End Sub
    
        
        Public Overridable Sub GetAddress() 
            ' Retrieve the value from the Address control and save it
            ' in the Address field.
            Me.DataSource.Parse(Me.Address.Text, BaseCustomersTable.Address)
        End Sub
         
        Public Overridable Sub GetCity() 
            ' Retrieve the value from the City control and save it
            ' in the City field.
            Me.DataSource.Parse(Me.City.Text, BaseCustomersTable.City)
        End Sub
         
        Public Overridable Sub GetCompanyName() 
            ' Retrieve the value from the CompanyName control and save it
            ' in the CompanyName field.
            Me.DataSource.Parse(Me.CompanyName.Text, BaseCustomersTable.CompanyName)
        End Sub
         
        Public Overridable Sub GetContactName() 
            ' Retrieve the value from the ContactName control and save it
            ' in the ContactName field.
            Me.DataSource.Parse(Me.ContactName.Text, BaseCustomersTable.ContactName)
        End Sub
         
        Public Overridable Sub GetContactTitle() 
            ' Retrieve the value from the ContactTitle control and save it
            ' in the ContactTitle field.
            Me.DataSource.Parse(Me.ContactTitle.Text, BaseCustomersTable.ContactTitle)
        End Sub
         
        Public Overridable Sub GetCountry() 
            ' Retrieve the value from the Country control and save it
            ' in the Country field.
            Me.DataSource.Parse(Me.Country.Text, BaseCustomersTable.Country)
        End Sub
         
        Public Overridable Sub GetEmailAddress() 
            ' Retrieve the value from the EmailAddress control and save it
            ' in the EmailAddress field.
            Me.DataSource.Parse(Me.EmailAddress.Text, BaseCustomersTable.EmailAddress)
        End Sub
         
        Public Overridable Sub GetFax() 
            ' Retrieve the value from the Fax control and save it
            ' in the Fax field.
            Me.DataSource.Parse(Me.Fax.Text, BaseCustomersTable.Fax)
        End Sub
         
        Public Overridable Sub GetPhone() 
            ' Retrieve the value from the Phone control and save it
            ' in the Phone field.
            Me.DataSource.Parse(Me.Phone.Text, BaseCustomersTable.Phone)
        End Sub
         
        Public Overridable Sub GetPostalCode() 
            ' Retrieve the value from the PostalCode control and save it
            ' in the PostalCode field.
            Me.DataSource.Parse(Me.PostalCode.Text, BaseCustomersTable.PostalCode)
        End Sub
         
        Public Overridable Sub GetRegion() 
            ' Retrieve the value from the Region control and save it
            ' in the Region field.
            Me.DataSource.Parse(Me.Region.Text, BaseCustomersTable.Region)
        End Sub
         
        Public Overridable Sub GetCustomerID() 
            ' Retrieve the value from the CustomerID control and save it
            ' in the CustomerID field.
            Me.DataSource.Parse(Me.CustomerID.Text, BaseCustomersTable.CustomerID)
        End Sub
         

    ''' <summary>
    ''' Returns no filter, because the row locates its record by RecordUniqueId.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        Return Nothing
       
    End Function

    ''' <summary>
    ''' Empty hook. SaveData calls it before the UI values are parsed into the record.
    ''' </summary>
    Public Overridable Sub Validate()
        
    End Sub
    
    
    ''' <summary>
    ''' New rows were never stored, so there is nothing to delete. Otherwise the key comes from the
    ''' XML id kept in view state.
    ''' </summary>
    Public Overridable Sub Delete()
        ' Deletes the current record from the database
        If Me.IsNewRecord Then
            Return
        End If
        
        Dim pkVal As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId) 
        
        BaseCustomersTable.DeleteRecord(pkVal)
        
        
        ' Flags the parent table so it reloads its rows.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"),  _
              CustomersTableControl).DataChanged = True
CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"),  _
					CustomersTableControl).ResetData = True
    End Sub

    ''' <summary>
    ''' Reloading is skipped while ErrorOnPage is set, so after a failed button action the controls
    ''' keep the text the user posted instead of being overwritten from the database.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse _
                    DataChanged OrElse ResetData) Then
                
                
                ' Load data from the database
                Me.LoadData()
                
                Me.DataBind()
            End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
    
    ''' <summary>
    ''' Runs on postback before Load and PreRender, so IsNewRecord and CheckSum are back in place
    ''' before Delete or the delete button check them. A missing or blank entry leaves the field at
    ''' its default, so IsNewRecord stays True.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        
        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim <> "" Then
            ' Boolean.Parse accepts what SaveViewState writes, "True" or "False". Any other text
            ' in this entry throws here.
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If
        Dim checkSumText As String = CType(ViewState("CheckSum"), String)
        If checkSumText IsNot Nothing AndAlso checkSumText.Trim <> "" Then
            Me.CheckSum = checkSumText
        End If

        
    End Sub

    ''' <summary>
    ''' The values must be written into ViewState before MyBase.SaveViewState runs. Anything stored
    ''' after that call is not saved and is lost on the next postback.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        

        Return MyBase.SaveViewState()
    End Function
    
    ' Generate the event handling functions for button and links
    
    ' event handler for ImageButton
    
      Public Overridable Sub CustomersRowDeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      
        Try
            DbUtils.StartTransaction
 
          ' No delete is queued when the page reports a refresh. The commit below still runs.
          If Not Me.Page.IsPageRefresh Then

                ' Perform the Delete 
                
                Dim cont As CustomersTableControl = CType(Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl)
                ' The database delete is deferred. The row's id is queued on the parent table
                ' control and the row is only hidden here. If no parent table control is found,
                ' nothing is queued and the row stays visible.
                If Not IsNothing(cont) Then
                    ' A new row was never stored, so it is hidden without queuing an id.
                    If Not Me.IsNewRecord Then
                        cont.AddToDeletedRecordIds(CType(Me, CustomersTableControlRow))
                    End If
                    Me.Visible = False
                End If
            
                
          End If
          
          Me.Page.CommitTransaction(sender)
      
        Catch ex As  Exception
          ' Setting ErrorOnPage makes this row's PreRender skip the reload for the rest of the
          ' request.
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
        
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try        
    End Sub

  
      
  '
    ' event handler for ImageButton
    
      Public Overridable Sub CustomersRowViewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      
        Dim pageStateArgument As String = Nothing
        
        Dim bDone As Boolean = True ' only allow return false to stop the redirect
        ' {PK} is a placeholder. It is replaced with this row's record key by the expression
        ' evaluation below, so a record must be available or the redirect is abandoned.
        Dim redirectUrl As String = "../Customers/ShowCustomers.aspx?Customers={PK}"
        
        Dim formula As String = Nothing
        Dim decryptedValues As String = Nothing
        Dim destinationPage As String = Nothing
         
          Try
            DbUtils.StartTransaction

          ' The control-level pass evaluates the URL against this row's record. The page-level
          ' pass that follows handles anything still left in the URL.
          redirectUrl = ModifyRedirectUrl(redirectUrl, "", False) ' pass current page as the caller
          redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", False)
          Page.CommitTransaction(sender)
         
          Catch ex As  Exception
            ' Any failure in evaluating the URL clears bDone, so no redirect happens and the user
            ' gets an alert instead.
            Page.RollBackTransaction(sender)
            bDone = False
            Page.ErrorOnPage = True
        
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try        

        If bDone Then
          Page.ShouldSaveControlsToSession = True
          ' Response.Redirect(String) ends the response by throwing ThreadAbortException. It sits
          ' after the Try block, so the rollback handler above never sees that exception.
          Page.Response.Redirect(redirectUrl)
        ElseIf Not formula Is Nothing AndAlso Not bDone Then
          Page.ShouldSaveControlsToSession = True
          Page.CloseWindow(True)
        End If
      End Sub
  

#End Region

#Region "Functions that generate strongly-typed access to the Sections, Panels, etc... in the .widget file."
#End Region

#Region "Handlers for data-bound events."

    Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The Address control has been changed.
    End Sub

    Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The City control has been changed.
    End Sub

    Protected Overridable Sub CompanyName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The CompanyName control has been changed.
    End Sub

    Protected Overridable Sub ContactName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The ContactName control has been changed.
    End Sub

    Protected Overridable Sub ContactTitle_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The ContactTitle control has been changed.
    End Sub

    Protected Overridable Sub Country_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The Country control has been changed.
    End Sub

    Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The EmailAddress control has been changed.
    End Sub

    Protected Overridable Sub Fax_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The Fax control has been changed.
    End Sub

    Protected Overridable Sub Phone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The Phone control has been changed.
    End Sub

    Protected Overridable Sub PostalCode_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The PostalCode control has been changed.
    End Sub

    Protected Overridable Sub Region_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The Region control has been changed.
    End Sub

    Protected Overridable Sub CustomerID_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' The CustomerID control has been changed.
    End Sub

      
  

#End Region

    
    ''' <summary>
    ''' Expressions are evaluated by the page, with this row passed as the context for record
    ''' values.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    ''' <summary>
    ''' A failure while fetching the record is ignored at first. It only becomes an error when the
    ''' URL contains a "{" placeholder. A URL without braces is still evaluated with rec = Nothing.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As CustomersRecord = Nothing
            
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
        End If
        
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    ''' <summary>
    ''' The bound record is preferred. Without one, the record is read again by RecordUniqueId. With
    ''' neither, this throws, so callers that may run before binding must handle the exception.
    ''' </summary>
    Public Overridable Function GetRecord() As CustomersRecord
        ' Return the bound record, or read it from the database.
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        
        If Not Me.RecordUniqueId Is Nothing Then
            Return BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix")) ' No record to retrieve.
    End Function 
    
    ' Get the Page
    Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
        Get
            ' Hides the base Page with the application page type. Hosting this control on a page
            ' that does not derive from BaseApplicationPage makes DirectCast throw.
            Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
        End Get
    End Property

End Class

#End Region
    
End Namespace
