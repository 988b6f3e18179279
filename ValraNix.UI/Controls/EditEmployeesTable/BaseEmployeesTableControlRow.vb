#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.EditEmployeesTable

#Region "Section 1: Do not modify this section."

''' <summary>
''' This is one editable row of the Employees table control. It binds a record's fields to the
''' controls, reads them back, and saves or deletes through the parent table control.
''' </summary>
Public Class BaseEmployeesTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property
    ''' <summary>
    ''' Values here are keyed by control ID and override the data source in the Set methods.
    ''' </summary>
    Private _PreviousUIData As New Hashtable

    Public Overridable Property IsNewRecord() As Boolean
        Get
            Return _IsNewRecord
        End Get
        Set(ByVal value As Boolean)
            _IsNewRecord = value
        End Set
    End Property
    ''' <summary>
    ''' This defaults to True until DataBind sees a created record. It is round-tripped through
    ''' ViewState as a string.
    ''' </summary>
    Private _IsNewRecord As Boolean = True

    Public Overridable Property DataChanged() As Boolean
        Get
            Return _DataChanged
        End Get
        Set(ByVal value As Boolean)
            _DataChanged = value
        End Set
    End Property
    Private _DataChanged As Boolean = False

    Public Overridable Property ResetData() As Boolean
        Get
            Return _ResetData
        End Get
        Set(ByVal value As Boolean)
            _ResetData = value
        End Set
    End Property
    Private _ResetData As Boolean = False

    Public Property RecordUniqueId() As String
        Get
            ' This value is kept in ViewState so the row still knows its primary key on postback.
            ' It is the key's XML string, or empty for a new row.
            Return CType(ViewState("BaseEmployeesTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseEmployeesTableControlRow_Rec") = value
        End Set
    End Property

    Public Property DataSource() As EmployeesRecord
        Get
            Return _DataSource
        End Get
        Set(ByVal value As EmployeesRecord)
            _DataSource = value
        End Set
    End Property
    Private _DataSource As EmployeesRecord

    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property
    Private _checkSum As String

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

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Page.LoadFocusScripts(Me)
     
    ' setup the event handler for the delete button
    EmployeesRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
    ' Handlers added in code are not kept across postbacks, so they are attached again on every
    ' Load.
    AddHandler EmployeesRowDeleteButton.Click, AddressOf EmployeesRowDeleteButton_Click

    AddHandler ReportsTo.SelectedIndexChanged, AddressOf ReportsTo_SelectedIndexChanged
   
    AddHandler TitleOfCourtesy.SelectedIndexChanged, AddressOf TitleOfCourtesy_SelectedIndexChanged
    


        ' The TextChanged handlers are empty hooks for subclasses.
        AddHandler Address.TextChanged, AddressOf Address_TextChanged
    AddHandler BirthDate.TextChanged, AddressOf BirthDate_TextChanged
    AddHandler City.TextChanged, AddressOf City_TextChanged
    AddHandler Country.TextChanged, AddressOf Country_TextChanged
    AddHandler EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
    AddHandler Extension.TextChanged, AddressOf Extension_TextChanged
    AddHandler FirstName.TextChanged, AddressOf FirstName_TextChanged
    AddHandler HireDate.TextChanged, AddressOf HireDate_TextChanged
    AddHandler HomePhone.TextChanged, AddressOf HomePhone_TextChanged
    AddHandler LastName.TextChanged, AddressOf LastName_TextChanged
    AddHandler Notes.TextChanged, AddressOf Notes_TextChanged
    AddHandler PostalCode.TextChanged, AddressOf PostalCode_TextChanged
    AddHandler Region.TextChanged, AddressOf Region_TextChanged
    AddHandler Title.TextChanged, AddressOf Title_TextChanged
    
  End Sub
  
  
  
  ''' <summary>
  ''' A missing or whitespace-only RecordUniqueId gives a new empty record, so the same row can
  ''' serve for adding.
  ''' </summary>
  Public Overridable Sub LoadData()
    ' Read the record for this row from the database.
    If Not Me.RecordUniqueId Is Nothing AndAlso Not "".Equals(Me.RecordUniqueId.Trim)
      Me.DataSource = BaseEmployeesTable.GetRecord(Me.RecordUniqueId, True)
      Return
    End If
    
    ' Since no record is created, creates an empty record.
    ' If the DataSource is initialized to new empty records, it will make it easier
    ' to maintain the Add Record Tab
    Me.DataSource = New EmployeesRecord()
  End Sub

  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls on the webpage
    ' to the data from the database record. This is done by calling the
    ' SetXXX method for each user interface control. These methods are
    ' defined in the "Display Methods" section of this class
    
    MyBase.DataBind()

    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      ' When there is no record, the controls keep their previous contents and IsNewRecord keeps
      ' its last value.
      Return
    End If

    ' Call the Set methods for each controls on the panel
    Me.SetAddress()
    Me.SetBirthDate()
    Me.SetCity()
    Me.SetCountry()
    Me.SetEmailAddress()
    Me.SetEmailAddressLabel()
    Me.SetExtension()
    Me.SetExtensionLabel()
    Me.SetFirstName()
    Me.SetHireDate()
    Me.SetHomePhone()
    Me.SetHomePhoneLabel()
    Me.SetLastName()
    Me.SetNotes()
    Me.SetPhotoImage()
    Me.SetPostalCode()
    Me.SetRegion()
    Me.SetReportsTo()
    Me.SetTitle()
    Me.SetTitleOfCourtesy()

    ' IsNewRecord is reset on every bind and cleared only for a created record. A row bound to a
    ' fresh empty record therefore counts as new, and Delete skips it.
    Me.IsNewRecord = True
    ' If Is Created then set the RecordId. The RecordId value is used by the LoadData method.
    
    If Me.DataSource.IsCreated
      Me.IsNewRecord = False
      ' The RecordUniqueId is set the PrimaryKeyValue. The primary key
      ' value is retrieved from the DataSource record using the GetID method.
      Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
    End If
    
  End Sub

#Region "Display Field Methods"
  Public Overridable Sub SetAddress()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(Address.ID) Then
      Address.Text = PreviousUIData(Address.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.AddressSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.Address)
      Address.Text = formattedValue
    Else 
      Address.Text = EmployeesTable.Address.Format(EmployeesTable.Address.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetBirthDate()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(BirthDate.ID) Then
      ' Returning here means the date key handler is attached only when the text comes from the
      ' record or the column default.
      BirthDate.Text = PreviousUIData(BirthDate.ID).ToString()
      Return
    End If
    ' The culture's short date pattern is lowercased and stripped of single quotes because it is
    ' placed inside a single-quoted script string. For example, "M/d/yyyy" becomes "m/d/yyyy".
    BirthDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
    If DataSource IsNot Nothing AndAlso DataSource.BirthDateSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.BirthDate)
      BirthDate.Text = formattedValue
    Else 
      BirthDate.Text = EmployeesTable.BirthDate.Format(EmployeesTable.BirthDate.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetCity()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(City.ID) Then
      City.Text = PreviousUIData(City.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.CitySpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.City)
      City.Text = formattedValue
    Else 
      City.Text = EmployeesTable.City.Format(EmployeesTable.City.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetCountry()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(Country.ID) Then
      Country.Text = PreviousUIData(Country.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.CountrySpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.Country)
      Country.Text = formattedValue
    Else 
      Country.Text = EmployeesTable.Country.Format(EmployeesTable.Country.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetEmailAddress()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(EmailAddress.ID) Then
      EmailAddress.Text = PreviousUIData(EmailAddress.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.EmailAddressSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.EmailAddress)
      EmailAddress.Text = formattedValue
    Else 
      EmailAddress.Text = EmployeesTable.EmailAddress.Format(EmployeesTable.EmailAddress.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetExtension()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(Extension.ID) Then
      Extension.Text = PreviousUIData(Extension.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.ExtensionSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.Extension)
      Extension.Text = formattedValue
    Else 
      Extension.Text = EmployeesTable.Extension.Format(EmployeesTable.Extension.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetFirstName()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(FirstName.ID) Then
      FirstName.Text = PreviousUIData(FirstName.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.FirstNameSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.FirstName)
      FirstName.Text = formattedValue
    Else 
      FirstName.Text = EmployeesTable.FirstName.Format(EmployeesTable.FirstName.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetHireDate()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(HireDate.ID) Then
      HireDate.Text = PreviousUIData(HireDate.ID).ToString()
      Return
    End If
    HireDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
    If DataSource IsNot Nothing AndAlso DataSource.HireDateSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.HireDate)
      HireDate.Text = formattedValue
    Else 
      HireDate.Text = EmployeesTable.HireDate.Format(EmployeesTable.HireDate.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetHomePhone()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(HomePhone.ID) Then
      HomePhone.Text = PreviousUIData(HomePhone.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.HomePhoneSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.HomePhone)
      HomePhone.Text = formattedValue
    Else 
      HomePhone.Text = EmployeesTable.HomePhone.Format(EmployeesTable.HomePhone.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetLastName()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(LastName.ID) Then
      LastName.Text = PreviousUIData(LastName.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.LastNameSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.LastName)
      LastName.Text = formattedValue
    Else 
      LastName.Text = EmployeesTable.LastName.Format(EmployeesTable.LastName.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetNotes()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(Notes.ID) Then
      Notes.Text = PreviousUIData(Notes.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.NotesSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.Notes)
      Notes.Text = formattedValue
    Else 
      Notes.Text = EmployeesTable.Notes.Format(EmployeesTable.Notes.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetPhotoImage()
    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhotoSpecified Then
      ' Attach thumbnail to the larger popup image 
      Me.PhotoImage.Attributes.Add("onclick", "gPersist=true;")


      ' Call the javascript that will display the Detail Rollover popup
      Me.PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
      ' The \"" sequences emit \" so the nested call stays inside the outer double-quoted script
      ' argument. The key is URL-encoded before it is encrypted.
      Me.PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Employees") & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(DataSource.GetID.ToString())) & "\"", \""" & Me.Page.Encrypt("Photo") & "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
      Me.PhotoImage.ImageUrl = Me.DataSource.FormatImageUrl(EmployeesTable.Photo, Me.Page.Encrypt("Employees"), Me.Page.Encrypt("Photo"), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString), 50)
      Me.PhotoImage.Visible = True
    Else
      ' The photo thumbnail is hidden when there is no record or the record has no photo.
      Me.PhotoImage.Visible = False
    End If
  End Sub
  
  Public Overridable Sub SetPostalCode()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(PostalCode.ID) Then
      PostalCode.Text = PreviousUIData(PostalCode.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.PostalCodeSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.PostalCode)
      PostalCode.Text = formattedValue
    Else 
      PostalCode.Text = EmployeesTable.PostalCode.Format(EmployeesTable.PostalCode.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetRegion()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(Region.ID) Then
      Region.Text = PreviousUIData(Region.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.RegionSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.Region)
      Region.Text = formattedValue
    Else 
      Region.Text = EmployeesTable.Region.Format(EmployeesTable.Region.DefaultValue)
    End If
    
  End Sub
  
  ''' <summary>
  ''' Precedence is PreviousUIData, then the record's value. A saved record with no manager shows no
  ''' selection. Only an unsaved record falls back to the column default.
  ''' </summary>
  Public Overridable Sub SetReportsTo()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(ReportsTo.ID) Then
      ' A key present with a Nothing value means no selection rather than the record's value.
      If PreviousUIData(ReportsTo.ID) Is Nothing Then
        PopulateReportsToDropDownList(Nothing, 100)
      Else
        PopulateReportsToDropDownList(PreviousUIData(ReportsTo.ID).ToString(), 100)
      End If
    ElseIf DataSource IsNot Nothing AndAlso DataSource.ReportsToSpecified Then
      PopulateReportsToDropDownList(DataSource.ReportsTo.ToString(), 100)      
    ElseIf DataSource IsNot Nothing AndAlso DataSource.IsCreated Then
      PopulateReportsToDropDownList(Nothing, 100)
    Else
      PopulateReportsToDropDownList(EmployeesTable.ReportsTo.DefaultValue, 100)
    End If
    
  End Sub
  
  Public Overridable Sub SetTitle()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(Title.ID) Then
      Title.Text = PreviousUIData(Title.ID).ToString()
    ElseIf DataSource IsNot Nothing AndAlso DataSource.TitleSpecified Then
      Dim formattedValue As String = DataSource.Format(EmployeesTable.Title)
      Title.Text = formattedValue
    Else 
      Title.Text = EmployeesTable.Title.Format(EmployeesTable.Title.DefaultValue)
    End If
    
  End Sub
  
  Public Overridable Sub SetTitleOfCourtesy()
    ' If PreviousUIData contains the value for this control then set 
    ' the value from PreviousUIData instead of the data source.
    ' The previous values are loaded from database when a row 
    ' is deleted or the DB values are too long and had truncated.
    
    If PreviousUIData.ContainsKey(TitleOfCourtesy.ID) Then
      If PreviousUIData(TitleOfCourtesy.ID) Is Nothing Then
        PopulateTitleOfCourtesyDropDownList(Nothing, 100)
      Else
        PopulateTitleOfCourtesyDropDownList(PreviousUIData(TitleOfCourtesy.ID).ToString(), 100)
      End If
    ElseIf DataSource IsNot Nothing AndAlso DataSource.TitleOfCourtesySpecified Then
      PopulateTitleOfCourtesyDropDownList(DataSource.TitleOfCourtesy, 100)      
    ElseIf DataSource IsNot Nothing AndAlso DataSource.IsCreated Then
      PopulateTitleOfCourtesyDropDownList(Nothing, 100)
    Else
      PopulateTitleOfCourtesyDropDownList(EmployeesTable.TitleOfCourtesy.DefaultValue, 100)
    End If
    
  End Sub
  
    Public Overridable Sub SetEmailAddressLabel()
      ' The formula yields "<br><br>EmailAddress : ". A Label writes its Text without encoding, so
      ' the breaks render as HTML.
      EmailAddressLabel.Text = EvaluateFormula("""<br>"" +  ""<br>"" + ""EmailAddress : """)
    
  End Sub
    
    Public Overridable Sub SetExtensionLabel()
      ExtensionLabel.Text = EvaluateFormula("""<br>"" +  ""<br>"" + ""Extension : """)
    
  End Sub
    
    Public Overridable Sub SetHomePhoneLabel()
      HomePhoneLabel.Text = EvaluateFormula("""HomePhone : """)
    
  End Sub
    
#End Region
  
  
  ''' <summary>
  ''' A Nothing result becomes an empty string. The format is applied only when one is passed.
  ''' Without a record argument, the row's own DataSource is used.
  ''' </summary>
  Public Overridable Function EvaluateFormula(formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
    Dim eval As New FormulaEvaluator()
    
    If dataSourceForEvaluate Is Nothing Then
      eval.DataSource = Me.DataSource
    Else
      eval.DataSource = dataSourceForEvaluate
    End If
      
    eval.CallingControl = Me
      
    Dim resultObj As Object = eval.Evaluate(formula)
    If resultObj Is Nothing Then
      Return ""
    ElseIf format IsNot Nothing Then
      Return ValraNix.Data.BaseFormulaUtils.Format(resultObj, format)
    Else
      Return resultObj.ToString()
    End If
  End Function
    
  
  
  
    ''' <summary>
    ''' This is an empty hook that PreRender calls inside the transaction.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
  
  End Sub
  
  ''' <summary>
  ''' The order matters. The row reloads the stored record first, so fields this row does not edit
  ''' keep their database values when the whole record is saved. Validation runs before the UI
  ''' values are parsed into the record.
  ''' </summary>
  Public Overridable Sub SaveData()
    ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
    ' that fields that are not displayed also properly initialized.
    Me.LoadData()
    
    ' 2. Validate the data.
    Me.Validate()

    ' 3. Read the values from the user interface and save them to the database if any changed.
    Me.GetUIData()
    ' An unchanged record is not written, and the parent table is only told to refresh when
    ' something was saved. The row's own flags below are set either way, so PreRender always
    ' rebinds it.
    If (Me.DataSource.IsAnyValueChanged) Then  
      Me.DataSource.Save()
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = true
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = true
    End If

    
    ' Set DataChanged to True so that the current page would get refreshed with latest data from database
    Me.DataChanged = True
    Me.ResetData = True
  End Sub 
  
  
  Public Overridable Sub GetUIData()
    Me.GetAddress()
    Me.GetBirthDate()
    Me.GetCity()
    Me.GetCountry()
    Me.GetEmailAddress()
    Me.GetExtension()
    Me.GetFirstName()
    Me.GetHireDate()
    Me.GetHomePhone()
    Me.GetLastName()
    Me.GetNotes()
    Me.GetPhoto()
    Me.GetPostalCode()
    Me.GetRegion()
    Me.GetReportsTo()
    Me.GetTitle()
    Me.GetTitleOfCourtesy()
  End Sub
  
  Public Overridable Sub GetAddress()
    Me.DataSource.Parse(Address.Text, EmployeesTable.Address)
  End Sub
      
  Public Overridable Sub GetBirthDate()
    Me.DataSource.Parse(BirthDate.Text, EmployeesTable.BirthDate)
  End Sub
      
  Public Overridable Sub GetCity()
    Me.DataSource.Parse(City.Text, EmployeesTable.City)
  End Sub
      
  Public Overridable Sub GetCountry()
    Me.DataSource.Parse(Country.Text, EmployeesTable.Country)
  End Sub
      
  Public Overridable Sub GetEmailAddress()
    Me.DataSource.Parse(EmailAddress.Text, EmployeesTable.EmailAddress)
  End Sub
      
  
  Public Overridable Sub GetExtension()
    Me.DataSource.Parse(Extension.Text, EmployeesTable.Extension)
  End Sub
      
  Public Overridable Sub GetFirstName()
    Me.DataSource.Parse(FirstName.Text, EmployeesTable.FirstName)
  End Sub
      
  Public Overridable Sub GetHireDate()
    Me.DataSource.Parse(HireDate.Text, EmployeesTable.HireDate)
  End Sub
      
  Public Overridable Sub GetHomePhone()
    Me.DataSource.Parse(HomePhone.Text, EmployeesTable.HomePhone)
  End Sub
      
  Public Overridable Sub GetLastName()
    Me.DataSource.Parse(LastName.Text, EmployeesTable.LastName)
  End Sub
      
  Public Overridable Sub GetNotes()
    Me.DataSource.Parse(Notes.Text, EmployeesTable.Notes)
  End Sub
      
  
  Public Overridable Sub GetPhoto()
    ' A new photo replaces the stored one only when a file with a name and a nonzero length was
    ' posted. An empty upload field keeps the photo that LoadData read.
    If (Me.Photo.PostedFile IsNot Nothing) AndAlso (Me.Photo.PostedFile.FileName.Length > 0) AndAlso (Me.Photo.PostedFile.ContentLength > 0) Then
      Me.DataSource.Parse(MiscUtils.GetFileContent(Me.Photo.PostedFile), EmployeesTable.Photo)
    End If
  End Sub
  
  Public Overridable Sub GetPostalCode()
    Me.DataSource.Parse(PostalCode.Text, EmployeesTable.PostalCode)
  End Sub
      
  Public Overridable Sub GetRegion()
    Me.DataSource.Parse(Region.Text, EmployeesTable.Region)
  End Sub
      
  Public Overridable Sub GetReportsTo()
    Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(ReportsTo), EmployeesTable.ReportsTo)
  End Sub
      
  Public Overridable Sub GetTitle()
    Me.DataSource.Parse(Title.Text, EmployeesTable.Title)
  End Sub
      
  Public Overridable Sub GetTitleOfCourtesy()
    Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(TitleOfCourtesy), EmployeesTable.TitleOfCourtesy)
  End Sub
      
  
  Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
      Return Nothing
    
  End Function
    
    

  
  ''' <summary>
  ''' This is an empty hook. SaveData calls it after reloading the record and before reading the UI
  ''' values.
  ''' </summary>
  Public Overridable Sub Validate()
    ' You can use the Validate() method to perform custom validation of
    ' any of the controls on the page. 

  End Sub
  
  ''' <summary>
  ''' A new record has no stored row, so there is nothing to delete. RecordUniqueId must have been
  ''' set by DataBind.
  ''' </summary>
  Public Overridable Sub Delete()
    If Me.IsNewRecord
      Return
    End If
  
    Dim pkVal As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    Call BaseEmployeesTable.DeleteRecord(pkVal)
    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = true
    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = true
    
  End Sub
  
    ''' <summary>
    ''' The reload is skipped when ErrorOnPage is set, so after a failed action the user's typed
    ''' values stay on screen instead of being overwritten from the database.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    Try
      DBUtils.StartTransaction
      Me.RegisterPostback()
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Reload the data into the control
        Me.LoadData
        Me.DataBind
      End If
    Catch ex As Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DBUtils.EndTransaction
    End Try
  End Sub

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    ' A missing or blank entry leaves IsNewRecord at its default of True and leaves CheckSum
    ' unchanged.
    Dim isNewRecordStr As String = CType(ViewState("IsNewRecord"), String)
    If isNewRecordStr IsNot Nothing AndAlso "".Equals(isNewRecordStr.Trim) = False Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
    End If
    
    Dim _checkSum As String = CType(ViewState("CheckSum"), String)
    If _checkSum IsNot Nothing AndAlso "".Equals(_checkSum.Trim) = False Then
      Me.CheckSum = _checkSum
    End If
    
  End Sub

  Protected Overrides Function SaveViewState() As Object
    ' These entries are written before the base call because base SaveViewState serializes
    ' ViewState. Anything set after it would not reach the page.
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum

    Return MyBase.SaveViewState()
  End Function

#Region "Dropdown Population"

  Public Overridable Function CreateWhereClause_ReportsToDropDownList() As BaseClasses.Data.WhereClause
      Dim wc as BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
      Return wc
  End Function
  
  
  Public Overridable Function CreateWhereClause_TitleOfCourtesyDropDownList() As BaseClasses.Data.WhereClause
      Dim wc as BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
      Return wc
  End Function
  
  
  ''
  ''Code for the Populate methods of the Dropdown widget. These methods 
  ''populate the dropdown control with either Static Values or values from a Database table
  ''
  
    
  Protected Overridable Sub PopulateReportsToDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
  
    ' Setup the WHERE clause and ORDER BY clause
    ReportsTo.Items.Clear
    ' The placeholder is always the first entry and carries the sentinel value
    ' "--PLEASE_SELECT--".
    ReportsTo.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
    
    Dim whereClause As WhereClause = Me.CreateWhereClause_ReportsToDropDownList()
    Dim orderBy As OrderBy = New OrderBy(false, true)
    
    orderBy.Add(EmployeesTable.LastName, OrderByItem.OrderDir.Asc)
    
    ' Select the EmployeeID values and their display text from the Employees table
    Dim items() As EmployeesRecord = Nothing
    ' Records are fetched in pages of maxItems, starting at page 0. Paging continues only while a
    ' page comes back full and fewer than maxItems entries have been added. For example, with
    ' maxItems 100, suppose page 0 returns 100 records but 3 have no EmployeeID or repeat an
    ' existing entry. Then itemCount is 97, so page 1 is fetched to fill up to 3 more. Paging
    ' stops once a page returns fewer than 100 records.
    If whereClause.RunQuery Then
      Dim itemCount As Integer = 0
      Dim maxLoopRuns As Integer = 0
      
      Do
        items = EmployeesTable.GetRecords(whereClause, orderBy, maxLoopRuns, maxItems)
        maxLoopRuns += 1
        
        ' Loop through all the items in the dropdown from the Database
        For Each itemValue As EmployeesRecord In items
          
          Dim value As String = Nothing
          Dim text As String = Nothing
          If (itemValue.EmployeeIDSpecified) 
            ' Create the item and add to the list
            
            value = itemValue.EmployeeID.ToString()
            text = itemValue.Format(EmployeesTable.LastName)
            
            ' An employee with a blank last name is listed by ID.
            If (text Is Nothing OrElse text.Trim = "")
              text = value
            end if
            
            Dim item As ListItem = New ListItem(text, value)
            ' ListItem equality compares both text and value, so only an exact text-and-value
            ' repeat is skipped. The maxItems cap counts the added entries, not the placeholder.
            If itemCount < maxItems AndAlso Not ReportsTo.Items.Contains(item)
              ReportsTo.Items.Add(item)
              itemCount += 1
            End If
          End If
        Next
      Loop While items.Length = maxItems AndAlso itemCount < maxItems
    End If
    
    ' A blank selectedValue leaves the placeholder selected.
    If selectedValue IsNot Nothing AndAlso "".Equals(selectedValue.Trim) = false Then
      ' Set the selected value to the selectedValue.
      Dim foundItem As Boolean = BaseClasses.Utils.MiscUtils.SetSelectedValue(ReportsTo, selectedValue)
      
      If foundItem = false Then
        ' Set the selected value to the selectedValue.
        foundItem = BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(ReportsTo, selectedValue)
      End If
      
      ' If the wanted value is not among the loaded entries, it is looked up by EmployeeID and
      ' appended as an extra selected entry. The list can then hold maxItems + 2 items: the
      ' placeholder, 100 loaded entries and this one, giving 102.
      If foundItem = false Then
                 
        Dim criterion As ColumnValueFilter = New ColumnValueFilter(EmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False)
        Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
        filter.AddFilter(criterion)
        Dim whereClause2 As New WhereClause
        whereClause2.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
        Try
        
          Dim wantedItems() As EmployeesRecord = EmployeesTable.GetRecords(whereClause2, New OrderBy(false, false), 0, 1)
        
          ' Add the selected value if it exists in the database
          If (wantedItems IsNot Nothing) AndAlso (wantedItems.Length = 1) Then
          
            ' Create the item
            Dim text As String = EmployeesTable.ReportsTo.Format(selectedValue)
            If (text Is Nothing OrElse text.Trim = "")
              text = selectedValue
            end if
              
            Dim item As ListItem = New ListItem(text, selectedValue)
            item.Selected = True
            
            ' Add the item
            ReportsTo.Items.Add(item)
          End If
        Catch
          ' Ignore potential data exceptions that may occur with invalid value that the user
          ' may have typed in via the URL
        End Try
      End If
    End If
  End Sub
    
  Protected Overridable Sub PopulateTitleOfCourtesyDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
  
    TitleOfCourtesy.Items.Clear
    TitleOfCourtesy.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
  
    ' Titles come from a fixed list of five permitted values, not from a table.
    BaseClasses.Utils.MiscUtils.PopulatePermittedValues(TitleOfCourtesy, "'Dr.','Mr.','Miss','Mrs.','Ms.'")
    If selectedValue IsNot Nothing AndAlso "".Equals(selectedValue.Trim) = false Then
      ' Set the selected value to the selectedValue.
      Dim foundItem As Boolean = BaseClasses.Utils.MiscUtils.SetSelectedValue(TitleOfCourtesy, selectedValue)
      
      If foundItem = false Then
        ' Set the selected value to the selectedValue.
        foundItem = BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(TitleOfCourtesy, selectedValue)
      End If
      
      ' Unlike ReportsTo, an unmatched value is appended without checking the database. A stored
      ' title outside the fixed five therefore still shows as selected.
      If foundItem = false Then
                 
        ' Create the item and add to the list
        Dim text As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
        If (text Is Nothing OrElse text.Trim = "")
          text = selectedValue
        end if
 
        Dim item As ListItem = New ListItem(text, selectedValue)
        item.Selected = True
        
        ' Add the item
        TitleOfCourtesy.Items.Add(item)
      End If
    End If
  End Sub
    
#End Region

  ' event handler for DeleteButton.Click event

  
  
  Public Overridable Sub EmployeesRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
    Try
      DBUtils.StartTransaction
      ' A browser refresh that replays the delete postback does not register the row again. The
      ' transaction is still committed.
      If Not Me.Page.IsPageRefresh Then
      
        ' Get the parent table control. The parent table control goes up in the hierarchy 
        ' tree to find the first Table Control, and when found, register the current
        ' row to be deleted when the data is saved.
        Dim tableControl As EmployeesTableControl = Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl")
        If Not IsNothing(tableControl) Then          
          ' Register this row to be deleted when the table control data is saved.
          ' Deletes this row if it is an existing database record, or removes 
          ' this row from the display if it is a new blank record row
          If Not Me.IsNewRecord
            ' An existing record is only queued on the parent table, which deletes it when the
            ' table's data is saved. A new blank row is just hidden.
            tableControl.AddToDeletedRecordIds(Me)
          End If
          ' Finally, remove the row contents from the display
          Me.Visible = False
        End If
      End If
      Me.Page.CommitTransaction(sender)
    Catch ex As Exception
      ' ErrorOnPage stops PreRender from reloading this row, so the failed state stays visible.
      Me.Page.RollBackTransaction(sender)
      Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DBUtils.EndTransaction
    End Try
  End Sub
  
  ' Set the desired data for the selected drop down.
  
  
  Protected Overridable Sub ReportsTo_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    ' If the selection changes, set the selected value as the Selected Item
    
    If ReportsTo.Items.Count > 1 Then
      Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(ReportsTo)
      
      If selectedValue IsNot Nothing AndAlso "".Equals(selectedValue.Trim) = false Then
        ' Set the selected value to the selectedValue.
        Dim foundItem As Boolean = BaseClasses.Utils.MiscUtils.SetSelectedValue(ReportsTo, selectedValue)
        If foundItem = false Then
          ' Set the selected value to the selectedValue.
          foundItem = BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(ReportsTo, selectedValue)
        End If
        If foundItem = False Then
               
          Dim criterion As ColumnValueFilter = New ColumnValueFilter(EmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False)
          Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
          filter.AddFilter(criterion)
          Dim whereClause As New WhereClause
          whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
          Try
          
            Dim wantedItems() As EmployeesRecord = EmployeesTable.GetRecords(whereClause, New OrderBy(false, false), 0, 1)
          
            ' Add the selected value if it exists in the database
            If (wantedItems IsNot Nothing) AndAlso (wantedItems.Length = 1) Then
              Dim text As String = EmployeesTable.ReportsTo.Format(selectedValue)
              If (text Is Nothing OrElse text.Trim = "")
                text = selectedValue
              end if
              
              Dim item As ListItem = New ListItem(text, selectedValue)
              item.Selected = True
              
              ReportsTo.Items.Add(item)
            End If
          Catch
          ' Ignore potential data exceptions that may occur with invalid value that the user
          ' may have typed in via the URL
          End Try
        End If
      End If
    End If
  End Sub
      
  ' Set the desired data for the selected drop down.
  
  
  Protected Overridable Sub TitleOfCourtesy_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    ' If the selection changes, set the selected value as the Selected Item
    
    If TitleOfCourtesy.Items.Count > 1 Then
      Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(TitleOfCourtesy)
      
      If selectedValue IsNot Nothing AndAlso "".Equals(selectedValue.Trim) = false Then
        ' Set the selected value to the selectedValue.
        Dim foundItem As Boolean = BaseClasses.Utils.MiscUtils.SetSelectedValue(TitleOfCourtesy, selectedValue)
        If foundItem = false Then
          ' Set the selected value to the selectedValue.
          foundItem = BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(TitleOfCourtesy, selectedValue)
        End If
        If foundItem = False Then
                 
          Dim text As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
          If (text Is Nothing OrElse text.Trim = "")
            text = selectedValue
          end if
          
          Dim item As ListItem = New ListItem(text, selectedValue)
        item.Selected = True
        
        TitleOfCourtesy.Items.Add(item)
      End If
    End If
  End If
  End Sub
      

        Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub BirthDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub Country_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub Extension_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub FirstName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub HireDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub HomePhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub LastName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub Notes_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub PostalCode_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub Region_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   
  Protected Overridable Sub Title_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
  End Sub
   

#Region "Helper Properties"
  
  Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
    Get
      ' Each helper property searches the control tree by ID on every access. It yields Nothing
      ' when no control has that ID, and CType fails if the control is of another type.
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property BirthDate() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "BirthDate"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property Country() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Label
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Label)
    End Get
  End Property
  
  Public ReadOnly Property EmployeesRecordRowSelection() As System.Web.UI.WebControls.CheckBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
    End Get
  End Property
  
  Public ReadOnly Property EmployeesRowDeleteButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property
  
  Public ReadOnly Property Extension() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Extension"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property ExtensionLabel() As System.Web.UI.WebControls.Label
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ExtensionLabel"), System.Web.UI.WebControls.Label)
    End Get
  End Property
  
  Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property HireDate() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "HireDate"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Label
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Label)
    End Get
  End Property
  
  Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property Notes() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Notes"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
    End Get
  End Property
  
  Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage"), System.Web.UI.WebControls.Image)
    End Get
  End Property
  
  Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property Region() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property ReportsTo() As System.Web.UI.WebControls.DropDownList
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ReportsTo"), System.Web.UI.WebControls.DropDownList)
    End Get
  End Property
  
  Public ReadOnly Property Title() As System.Web.UI.WebControls.TextBox
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.TextBox)
    End Get
  End Property
  
  Public ReadOnly Property TitleOfCourtesy() As System.Web.UI.WebControls.DropDownList
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy"), System.Web.UI.WebControls.DropDownList)
    End Get
  End Property
  
#End Region

  


#Region "Custom Properties"

#End Region

  ''' <summary>
  ''' Expressions in the URL are evaluated with this row as context.
  ''' </summary>
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function
  
  Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    Dim _currentRecord As EmployeesRecord = Nothing
    ' First try to get the data record for this row in the table control.
    ' The record already loaded for this row is used if available,
    ' otherwise the record is retrieved from the database.
    Try
      _currentRecord =  Me.GetRecord()
    Catch
      ' Ignore potential data exceptions that may occur with invalid value that the user
      ' may have typed in via the URL
    End Try

    ' A missing record is an error only when the URL holds "{" expressions that need row values.
    ' Otherwise evaluation continues with Nothing.
    If _currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0
      ' Could not retrieve the record object. 
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
    End If
    Return EvaluateExpressions(url, arg, _currentRecord, bEncrypt)
  End Function
  
  Public Overridable Function GetRecord() As EmployeesRecord
    If Me.DataSource IsNot Nothing Then
      Return Me.DataSource
    End If

    ' Unlike LoadData, a blank but non-Nothing RecordUniqueId still goes to the database here.
    If Not Me.RecordUniqueId Is Nothing
      Return EmployeesTable.GetRecord(Me.RecordUniqueId, True)
    End If
    
    ' Throw the Exception
    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
  End Function

  ''' <summary>
  ''' This cast throws when the row is hosted on a page that does not derive from
  ''' BaseApplicationPage.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
    Get
      Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
    End Get
  End Property

End Class
  
End Namespace
