Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls

#Region "Row Class"
Namespace Controls.SearchEditEmployees

  Public Class BaseEmployeesTableControlRow
        Inherits BaseApplicationRecordControl

#Region "Constructor"

        Public Sub New()
    End Sub

#End Region 

#Region "Auto Generated Properties and Methods -- Do Not Edit"

#Region "Properties"

    Private _PreviousUIData As New Hashtable
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property

    Private _IsNewRecord As Boolean = True
    Public Overridable Property IsNewRecord() As Boolean
        Get
            Return Me._IsNewRecord
        End Get
        Set(ByVal value As Boolean)
            Me._IsNewRecord = value
        End Set
    End Property

    Private _DataChanged As Boolean = False
    Public Overridable Property DataChanged() As Boolean
        Get
            Return Me._DataChanged
        End Get
        Set(ByVal value As Boolean)
            Me._DataChanged = value
        End Set
    End Property

    Private _ResetData As Boolean = False
    Public Overridable Property ResetData() As Boolean
        Get
            Return Me._ResetData
        End Get
        Set(ByVal value As Boolean)
            Me._ResetData = value
        End Set
    End Property


    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseEmployeesTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseEmployeesTableControlRow_Rec") = value
        End Set
    End Property


    Private _DataSource As Global.ValraNix.Business.EmployeesRecord
    Public Property DataSource() As Global.ValraNix.Business.EmployeesRecord
        Get
            Return Me._DataSource
        End Get
        Set(ByVal value As Global.ValraNix.Business.EmployeesRecord)
            Me._DataSource = value
        End Set
    End Property

    Private _checkSum As String
    Public Overridable Property CheckSum() As String
        Get
          Return _checkSum
        End Get
        Set(ByVal value As String)
          _checkSum = value
        End Set
    End Property

    Private _TotalPages As Integer 
    Public Property TotalPages() As Integer
      Get 
        Return _TotalPages
      End Get
      Set(ByVal value As Integer)
          _TotalPages = value
      End Set
    End Property

    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
      Get 
        Return _PageIndex
      End Get
      Set(ByVal value As Integer)
          _PageIndex = value
      End Set
    End Property
   
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
      Get 
        Return _DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
          _DisplayLastPage = value
      End Set
    End Property


#End Region
  
#Region "Control Properties"


  
    Public ReadOnly Property Address1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property BirthDate1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDate1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property City1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property Country1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property EmailAddress1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property EmployeesRecordRowSelection1() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordRowSelection1"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property


  
    Public ReadOnly Property EmployeesRowDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property


  
    Public ReadOnly Property Extension1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Extension1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property FirstName1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property HireDate1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDate1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property HomePhone1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property LastName1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property Notes1() As FredCK.FCKeditorV2.FCKeditor
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Notes1"), FredCK.FCKeditorV2.FCKeditor)
        End Get
    End Property


  
    Public ReadOnly Property Password1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Password1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property Photo1() As System.Web.UI.WebControls.FileUpload
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo1"), System.Web.UI.WebControls.FileUpload)
        End Get
    End Property


  
    Public ReadOnly Property PhotoImage1() As System.Web.UI.WebControls.Image
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage1"), System.Web.UI.WebControls.Image)
        End Get
    End Property


  
    Public ReadOnly Property PostalCode1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property Region1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property Title1() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property


  
    Public ReadOnly Property TitleOfCourtesy1() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy1"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

#End Region

#Region "Events"

    Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
        
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        Me.Page.LoadFocusScripts(Me)
        Me.EmployeesRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
        CType(Me.Page, System.Web.UI.Page).ClientScript.RegisterOnSubmitStatement(Me.Notes1.GetType, "Notes1", "FCKUpdateLinkedField('" & Me.Notes1.ClientID & "');")

        ' Register the event handlers.
        AddHandler Me.EmployeesRowDeleteButton.Click, AddressOf EmployeesRowDeleteButton_Click
        AddHandler Me.TitleOfCourtesy1.SelectedIndexChanged, AddressOf TitleOfCourtesy1_SelectedIndexChanged
        AddHandler Me.Address1.TextChanged, AddressOf Address1_TextChanged
        AddHandler Me.BirthDate1.TextChanged, AddressOf BirthDate1_TextChanged
        AddHandler Me.City1.TextChanged, AddressOf City1_TextChanged
        AddHandler Me.Country1.TextChanged, AddressOf Country1_TextChanged
        AddHandler Me.EmailAddress1.TextChanged, AddressOf EmailAddress1_TextChanged
        AddHandler Me.Extension1.TextChanged, AddressOf Extension1_TextChanged
        AddHandler Me.FirstName1.TextChanged, AddressOf FirstName1_TextChanged
        AddHandler Me.HireDate1.TextChanged, AddressOf HireDate1_TextChanged
        AddHandler Me.HomePhone1.TextChanged, AddressOf HomePhone1_TextChanged
        AddHandler Me.LastName1.TextChanged, AddressOf LastName1_TextChanged
        AddHandler Me.Password1.TextChanged, AddressOf Password1_TextChanged
        AddHandler Me.PostalCode1.TextChanged, AddressOf PostalCode1_TextChanged
        AddHandler Me.Region1.TextChanged, AddressOf Region1_TextChanged
        AddHandler Me.Title1.TextChanged, AddressOf Title1_TextChanged
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                
                Me.LoadData
                Me.DataBind
            End If
            
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
        
        
        
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString
        
        
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState
    End Function

#End Region

#Region "Helper Functions"

    Public Overrides Sub DataBind()
        ' The DataBind method binds the User Interface Controls in the webpage with the values
        ' from the current record in the database.  It is one of the three most important methods
        ' in the Presentation Layer (the other two are <ControlName>_Init and LoadData)
        ' It populates all of the controls when a record is displayed.

        ' It uses the DataSource property, which is an instance of the Record class,
        ' to set values into the controls. For example, the following code sets the Employee First Name 
        ' into the FirstName TextBox:
        '		Me.FirstName.Text = Me.DataSource.FirstName
        ' In a similar way, this method populates all of the other user interface controls
        ' with data from the DataSource Record object.

        ' In most cases, it is not necessary to modify this Function, however,
        ' it can be modified if desired. The DataBind method is called by the LoadData method
        ' below.

        ' When you modify the database schema, you can simply delete this function, and 
        ' let CodeGen regenerate a new version of the function which contains all the 
        ' necessary code to populate the User Interface controls.

        ' When early binding is turned on, the generated DataBind method calls
        ' a SetControl function for each control, which does the actual set.  For example,
        ' DataBind will call a function named "SetFirstName1" to set the FirstName TextBox.
        ' If you do not want a TextBox, or any other control. to be populated in the
        ' default DataBind method, simply remove the call to the SetControl function in this function,
        ' and do not generate the Set<ControlName> method by using the Halt Generation [HG]
        ' command.


        MyBase.DataBind()

        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Call the Set methods for each controls on the panel
        Me.SetAddress1()
        Me.SetBirthDate1()
        Me.SetCity1()
        Me.SetCountry1()
        Me.SetEmailAddress1()
        Me.SetExtension1()
        Me.SetFirstName1()
        Me.SetHireDate1()
        Me.SetHomePhone1()
        Me.SetLastName1()
        Me.SetNotes1()
        Me.SetPassword1()
        Me.SetPhotoImage1()
        Me.SetPostalCode1()
        Me.SetRegion1()
        Me.SetTitle1()
        Me.SetTitleOfCourtesy1()
        

        Me.IsNewRecord = True
        If Not Me.DataSource.IsCreated Then
            
            
        Else
            Me.IsNewRecord = False
            
            Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If
        
        Dim isAnyPrimaryKeyNull As Boolean = False
        
        
    End Sub


  Public Overridable Sub SetAddress1()

    If Me.PreviousUIData.ContainsKey(Me.Address1.ID) Then
      Me.Address1.Text = Me.PreviousUIData(Me.Address1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.AddressSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Address)
      Me.Address1.Text = formattedValue
    Else
      Me.Address1.Text = ValraNix.Business.BaseEmployeesTable.Address.Format(ValraNix.Business.BaseEmployeesTable.Address.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetBirthDate1()

    If Me.PreviousUIData.ContainsKey(Me.BirthDate1.ID) Then
      Me.BirthDate1.Text = Me.PreviousUIData(Me.BirthDate1.ID).ToString()
      Return
    End If

    Me.BirthDate1.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.BirthDateSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.BirthDate)
      Me.BirthDate1.Text = formattedValue
    Else
      Me.BirthDate1.Text = ValraNix.Business.BaseEmployeesTable.BirthDate.Format(ValraNix.Business.BaseEmployeesTable.BirthDate.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetCity1()

    If Me.PreviousUIData.ContainsKey(Me.City1.ID) Then
      Me.City1.Text = Me.PreviousUIData(Me.City1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CitySpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.City)
      Me.City1.Text = formattedValue
    Else
      Me.City1.Text = ValraNix.Business.BaseEmployeesTable.City.Format(ValraNix.Business.BaseEmployeesTable.City.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetCountry1()

    If Me.PreviousUIData.ContainsKey(Me.Country1.ID) Then
      Me.Country1.Text = Me.PreviousUIData(Me.Country1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CountrySpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Country)
      Me.Country1.Text = formattedValue
    Else
      Me.Country1.Text = ValraNix.Business.BaseEmployeesTable.Country.Format(ValraNix.Business.BaseEmployeesTable.Country.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetEmailAddress1()

    If Me.PreviousUIData.ContainsKey(Me.EmailAddress1.ID) Then
      Me.EmailAddress1.Text = Me.PreviousUIData(Me.EmailAddress1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.EmailAddress)
      Me.EmailAddress1.Text = formattedValue
    Else
      Me.EmailAddress1.Text = ValraNix.Business.BaseEmployeesTable.EmailAddress.Format(ValraNix.Business.BaseEmployeesTable.EmailAddress.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetExtension1()

    If Me.PreviousUIData.ContainsKey(Me.Extension1.ID) Then
      Me.Extension1.Text = Me.PreviousUIData(Me.Extension1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ExtensionSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Extension)
      Me.Extension1.Text = formattedValue
    Else
      Me.Extension1.Text = ValraNix.Business.BaseEmployeesTable.Extension.Format(ValraNix.Business.BaseEmployeesTable.Extension.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetFirstName1()

    If Me.PreviousUIData.ContainsKey(Me.FirstName1.ID) Then
      Me.FirstName1.Text = Me.PreviousUIData(Me.FirstName1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FirstNameSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.FirstName)
      Me.FirstName1.Text = formattedValue
    Else
      Me.FirstName1.Text = ValraNix.Business.BaseEmployeesTable.FirstName.Format(ValraNix.Business.BaseEmployeesTable.FirstName.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetHireDate1()

    If Me.PreviousUIData.ContainsKey(Me.HireDate1.ID) Then
      Me.HireDate1.Text = Me.PreviousUIData(Me.HireDate1.ID).ToString()
      Return
    End If

    Me.HireDate1.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.HireDateSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.HireDate)
      Me.HireDate1.Text = formattedValue
    Else
      Me.HireDate1.Text = ValraNix.Business.BaseEmployeesTable.HireDate.Format(ValraNix.Business.BaseEmployeesTable.HireDate.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetHomePhone1()

    If Me.PreviousUIData.ContainsKey(Me.HomePhone1.ID) Then
      Me.HomePhone1.Text = Me.PreviousUIData(Me.HomePhone1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.HomePhone)
      Me.HomePhone1.Text = formattedValue
    Else
      Me.HomePhone1.Text = ValraNix.Business.BaseEmployeesTable.HomePhone.Format(ValraNix.Business.BaseEmployeesTable.HomePhone.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetLastName1()

    If Me.PreviousUIData.ContainsKey(Me.LastName1.ID) Then
      Me.LastName1.Text = Me.PreviousUIData(Me.LastName1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.LastNameSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.LastName)
      Me.LastName1.Text = formattedValue
    Else
      Me.LastName1.Text = ValraNix.Business.BaseEmployeesTable.LastName.Format(ValraNix.Business.BaseEmployeesTable.LastName.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetNotes1()

    If Me.PreviousUIData.ContainsKey(Me.Notes1.ID) Then
      Me.Notes1.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
      Me.Notes1.Value = Me.PreviousUIData(Me.Notes1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.NotesSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Notes)
      Me.Notes1.Value = formattedValue
      Me.Notes1.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
    Else
      Me.Notes1.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
      Me.Notes1.Value = ValraNix.Business.BaseEmployeesTable.Notes.Format(ValraNix.Business.BaseEmployeesTable.Notes.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetPassword1()

    If Me.PreviousUIData.ContainsKey(Me.Password1.ID) Then
      Me.Password1.Text = Me.PreviousUIData(Me.Password1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PasswordSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Password)
      Me.Password1.Text = formattedValue
    Else
      Me.Password1.Text = ValraNix.Business.BaseEmployeesTable.Password.Format(ValraNix.Business.BaseEmployeesTable.Password.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetPhotoImage1()

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhotoSpecified Then
      Me.PhotoImage1.Attributes.Add("onclick", "gPersist=true;")
      Me.PhotoImage1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
      Me.PhotoImage1.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Employees") & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString())) & "\"", \""" & Me.Page.Encrypt("Photo") & "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
      Me.PhotoImage1.ImageUrl = Me.DataSource.FormatImageUrl(ValraNix.Business.BaseEmployeesTable.Photo, Me.Page.Encrypt("Employees"), Me.Page.Encrypt("Photo"), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString()), 50)
      Me.PhotoImage1.Visible = True
    Else
      Me.PhotoImage1.Visible = False
    End If

  End Sub


  Public Overridable Sub SetPostalCode1()

    If Me.PreviousUIData.ContainsKey(Me.PostalCode1.ID) Then
      Me.PostalCode1.Text = Me.PreviousUIData(Me.PostalCode1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PostalCodeSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.PostalCode)
      Me.PostalCode1.Text = formattedValue
    Else
      Me.PostalCode1.Text = ValraNix.Business.BaseEmployeesTable.PostalCode.Format(ValraNix.Business.BaseEmployeesTable.PostalCode.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetRegion1()

    If Me.PreviousUIData.ContainsKey(Me.Region1.ID) Then
      Me.Region1.Text = Me.PreviousUIData(Me.Region1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RegionSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Region)
      Me.Region1.Text = formattedValue
    Else
      Me.Region1.Text = ValraNix.Business.BaseEmployeesTable.Region.Format(ValraNix.Business.BaseEmployeesTable.Region.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetTitle1()

    If Me.PreviousUIData.ContainsKey(Me.Title1.ID) Then
      Me.Title1.Text = Me.PreviousUIData(Me.Title1.ID).ToString()
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.TitleSpecified Then
      Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Title)
      Me.Title1.Text = formattedValue
    Else
      Me.Title1.Text = ValraNix.Business.BaseEmployeesTable.Title.Format(ValraNix.Business.BaseEmployeesTable.Title.DefaultValue)
    End If

  End Sub


  Public Overridable Sub SetTitleOfCourtesy1()

    If Me.PreviousUIData.ContainsKey(Me.TitleOfCourtesy1.ID) Then
      If Me.PreviousUIData(Me.TitleOfCourtesy1.ID) Is Nothing Then
        Me.PopulateTitleOfCourtesy1DropDownList(Nothing, 100)
        Return
      End If
      Me.PopulateTitleOfCourtesy1DropDownList(Me.PreviousUIData(Me.TitleOfCourtesy1.ID).ToString(), 100)
      Return
    End If

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.TitleOfCourtesySpecified Then
      Me.PopulateTitleOfCourtesy1DropDownList(Me.DataSource.TitleOfCourtesy, 100)
    ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
      Me.PopulateTitleOfCourtesy1DropDownList(Nothing, 100)
    Else
      Me.PopulateTitleOfCourtesy1DropDownList(ValraNix.Business.BaseEmployeesTable.TitleOfCourtesy.DefaultValue, 100)
    End If

  End Sub


    Public Overridable Sub LoadData()
        ' The LoadData method is called when the  Control is first initialized
        ' (contrast with the DataBind method, which is called every time the page is displayed)
        ' The LoadData method retrieves the data from the database (unless the data are already in
        ' the session cache), and bind the data fields to the user interface controls via the DataBind method.


        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' Load Data from the Database
            Me.DataSource = ValraNix.Business.BaseEmployeesTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        Me.DataSource = New ValraNix.Business.EmployeesRecord()

    End Sub


    ''' <summary>
    ''' This version of EvaluateFormula allows you to specify a
    ''' data source object whose fields are to be bound to variables
    ''' (enclosed by brackets) in the formula.
    ''' Refer to the Employees Record object 
    ''' and its table object (EmployeesTable)
    ''' for lists of the fields in the record.
    ''' </summary>
    ''' <param name="dataSourceForEvaluate">The EmployeesRecord whose values will
    ''' replace the variables inside brackets in the formula </param>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

      Dim evaluator As New FormulaEvaluator()

      If dataSourceForEvaluate Is Nothing Then
        evaluator.DataSource = DataSource
      Else
        evaluator.DataSource = dataSourceForEvaluate
      End If

      ' Set the parent control which might be used by the formula to refer to fields outside
      ' of the current record.
      evaluator.CallingControl = Me

      ' Evaluate the expression
      Dim result As Object = evaluator.Evaluate(formula)

      If result Is Nothing Then
        Return ""
      End If

      ' If no format was specified, then return as a string.
      If format Is Nothing Then
        Return result.ToString()
      End If

      ' If the format is a VB Conversion function (ToDouble, ToDate, ToBoolean, etc.)
      ' then use it to convert the result of the evaluation.

      Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
        End Function

        Public Overridable Sub RegisterPostback()
            ' Invoke the registration during the Init phase of the Page's lifecycle.
            ' This method ensures that first entry of data is captured.

            ' Each CheckBox, RadioButton, and ComboBox automatically registers itself during page load.
            ' TextBoxes do not.  This method registers each TextBox so that values entered prior to the
            ' first postback are captured.
            ' You can add code to this method if you add a control to this panel via the 
            ' Table Panel Layout system, so that the values entered prior to the first postback 
            ' are captured.

        End Sub

    Public Overridable Sub SaveData()
        ' The SaveData method is called by the PageName_SaveData method defined
        ' in the ThisPage.vb file to save the data in this table/control set
        ' to the database.  It can also be called by the Custom Code region if desired.


        ' Load the data from the database
        ' This is critical for capturing changes made by other users
        ' since the page was originally visited.
        ' Otherwise the save will overwrite the changes made by the other user            
        Me.LoadData()

        ' Generate References to controls
        Dim parentControl As ValraNix.UI.Controls.SearchEditEmployees.EmployeesRecordControl = CType(Me.Page.FindControlRecursively("EmployeesRecordControl"), ValraNix.UI.Controls.SearchEditEmployees.EmployeesRecordControl)

        ' If the page containing this control has just been posted back from itself,
        ' then to improve performance it doesn't reload the data in the LoadData method.  Instead,
        ' the record is loaded only when it is needed by the SaveData method, which is what is
        ' done below.
        If Not IsNothing(parentControl) AndAlso IsNothing(parentControl.DataSource) Then
            parentControl.LoadData()
        End If

        ' Make sure that the DataSource is initialized.
        If IsNothing(parentControl) OrElse IsNothing(parentControl.DataSource) Then
            Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
        End If

        ' Save the master/detail field(s)
        
        Me.DataSource.ReportsTo = parentControl.DataSource.EmployeeID


        ' Invoke field validation, this will raise an exception if there is an error
        Me.Validate()

        ' Gather data from user interface controls on this panel, 
        ' and put into the DataSource record object.
        Me.GetUIData()

        If Me.DataSource.IsAnyValueChanged Then

          ' Save the changes to the database
          Me.DataSource.Save()

          ' Set a flag to indicate that the record was saved.
          DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
          DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
        End If

      Me.DataChanged = True
      Me.ResetData = True
    End Sub

    Public Overridable Sub GetUIData()


        Me.GetAddress1()
        Me.GetBirthDate1()
        Me.GetCity1()
        Me.GetCountry1()
        Me.GetEmailAddress1()
        Me.GetExtension1()
        Me.GetFirstName1()
        Me.GetHireDate1()
        Me.GetHomePhone1()
        Me.GetLastName1()
        Me.GetNotes1()
        Me.GetPassword1()
        Me.GetPhoto1()
        Me.GetPostalCode1()
        Me.GetRegion1()
        Me.GetTitle1()
        Me.GetTitleOfCourtesy1()
        
    End Sub


  Public Overridable Sub GetAddress1() 


    Me.DataSource.Parse(Me.Address1.Text, ValraNix.Business.BaseEmployeesTable.Address)

  End Sub


  Public Overridable Sub GetBirthDate1() 


    Me.DataSource.Parse(Me.BirthDate1.Text, ValraNix.Business.BaseEmployeesTable.BirthDate)

  End Sub


  Public Overridable Sub GetCity1() 


    Me.DataSource.Parse(Me.City1.Text, ValraNix.Business.BaseEmployeesTable.City)

  End Sub


  Public Overridable Sub GetCountry1() 


    Me.DataSource.Parse(Me.Country1.Text, ValraNix.Business.BaseEmployeesTable.Country)

  End Sub


  Public Overridable Sub GetEmailAddress1() 


    Me.DataSource.Parse(Me.EmailAddress1.Text, ValraNix.Business.BaseEmployeesTable.EmailAddress)

  End Sub


  Public Overridable Sub GetExtension1() 


    Me.DataSource.Parse(Me.Extension1.Text, ValraNix.Business.BaseEmployeesTable.Extension)

  End Sub


  Public Overridable Sub GetFirstName1() 


    Me.DataSource.Parse(Me.FirstName1.Text, ValraNix.Business.BaseEmployeesTable.FirstName)

  End Sub


  Public Overridable Sub GetHireDate1() 


    Me.DataSource.Parse(Me.HireDate1.Text, ValraNix.Business.BaseEmployeesTable.HireDate)

  End Sub


  Public Overridable Sub GetHomePhone1() 


    Me.DataSource.Parse(Me.HomePhone1.Text, ValraNix.Business.BaseEmployeesTable.HomePhone)

  End Sub


  Public Overridable Sub GetLastName1() 


    Me.DataSource.Parse(Me.LastName1.Text, ValraNix.Business.BaseEmployeesTable.LastName)

  End Sub


  Public Overridable Sub GetNotes1() 


    Me.DataSource.Parse(Me.Notes1.Value, ValraNix.Business.BaseEmployeesTable.Notes)

  End Sub


  Public Overridable Sub GetPassword1() 

    If Me.Password1.TextMode <> TextBoxMode.Password OrElse Me.Password1.Text.Trim() <> "" Then
      Dim initalValue As String = Me.DataSource.Format(ValraNix.Business.BaseEmployeesTable.Password)
      If Me.Password1.Text.Trim() <> initalValue Then
        Me.DataSource.Parse(Me.Password1.Text, ValraNix.Business.BaseEmployeesTable.Password)
      End If
    End If

  End Sub


  Public Overridable Sub GetPhoto1() 


    If Not Me.Photo1.PostedFile Is Nothing AndAlso Me.Photo1.PostedFile.FileName.Length > 0 AndAlso Me.Photo1.PostedFile.ContentLength > 0 Then
      Me.DataSource.Parse(Utils.MiscUtils.GetFileContent(Me.Photo1.PostedFile), ValraNix.Business.BaseEmployeesTable.Photo)
    End If

  End Sub


  Public Overridable Sub GetPostalCode1() 


    Me.DataSource.Parse(Me.PostalCode1.Text, ValraNix.Business.BaseEmployeesTable.PostalCode)

  End Sub


  Public Overridable Sub GetRegion1() 


    Me.DataSource.Parse(Me.Region1.Text, ValraNix.Business.BaseEmployeesTable.Region)

  End Sub


  Public Overridable Sub GetTitle1() 


    Me.DataSource.Parse(Me.Title1.Text, ValraNix.Business.BaseEmployeesTable.Title)

  End Sub


  Public Overridable Sub GetTitleOfCourtesy1() 


    Me.DataSource.Parse(Utils.MiscUtils.GetValueSelectedPageRequest(Me.TitleOfCourtesy1), ValraNix.Business.BaseEmployeesTable.TitleOfCourtesy)

  End Sub


    Public Overridable Function CreateWhereClause() As WhereClause
        
        Return Nothing
        
    End Function


    Public Overridable Sub Validate()
        ' The Validate method is invoked via a callback from the Control's SaveData method.
        ' For most efficiency, the data validation code below should check the
        ' IsValid property of the individual field which changed.  
        ' That is, check Me.MyField.IsValid, not Me.IsValid (which would require
        ' validation of all fields on the panel.

        ' Throw an exception in this method if the data is invalid.
        ' It doesn't make sense to add code here to display an error message, since
        ' that is for the User Interface.  The SaveData would throw an exception
        ' after calling Validate, and the display of the error message would occur in the
        ' Catch method of the ButtonClick event handler.

        ' If you need to perform validation on a field value
        ' while generation is halted, then copy the code-behind
        ' logic in this function.

    End Sub


    Public Overridable Sub Delete()


        If Me.IsNewRecord Then
            Return
        End If

    Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

    ValraNix.Business.BaseEmployeesTable.DeleteRecord(pkValue)


    
    
    
    ' Set a flag to indicate that the data has changed.
    DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
    DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
    End Sub

 
    
    Public Overridable Function CreateWhereClause_TitleOfCourtesy1DropDownList() As WhereClause
        ' Web page developers can modify the criteria of the WhereClause object
        ' to restrict the items in the DropDownList.
        
        Dim wc As WhereClause = new WhereClause()
            
        ' Add additional where clauses as needed.  See the documentation on the
        ' WhereClause class for more details.
        Return wc
    End Function
    
    Protected Overridable Sub PopulateTitleOfCourtesy1DropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

    Me.TitleOfCourtesy1.Items.Clear()
    
    Me.TitleOfCourtesy1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
    
    Utils.MiscUtils.PopulatePermittedValues(Me.TitleOfCourtesy1, "'Dr.','Mr.','Miss','Mrs.','Ms.'")
    If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
        If Not Utils.MiscUtils.SetSelectedValue(Me.TitleOfCourtesy1, selectedValue) AndAlso Not (Utils.MiscUtils.SetSelectedDisplayText(Me.TitleOfCourtesy1, selectedValue)) Then

          Dim displayText As String = ValraNix.Business.BaseEmployeesTable.TitleOfCourtesy.Format(selectedValue)
          If displayText Is Nothing OrElse displayText.Trim = "" Then
            ' if display text is empty, then use the value in the display as well
            displayText = selectedValue
          End If

          Dim li As New ListItem(displayText, selectedValue)
          li.Selected = True
          Me.TitleOfCourtesy1.Items.Add(li)
        End If
    End If
    End Sub

  
  Public Overridable Sub EmployeesRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' The MyButton_Click handles the Click event for the MyButton button.
    Try
      DbUtils.StartTransaction
      If Not Me.Page.IsPageRefresh Then

          ' Call Delete method
          
          Dim parentTable As EmployeesTableControl = DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl)

          If Not IsNothing(parentTable) Then
             If (Not Me.IsNewRecord) Then
                parentTable.AddToDeletedRecordIds(DirectCast(Me, EmployeesTableControlRow))
             End If
             Me.Visible = false
          End If
      End If
      Me.Page.CommitTransaction(sender)

    Catch ex As Exception
      Me.Page.RollBackTransaction(sender)
      Me.Page.ErrorOnPage = True

      ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
  End Sub


  Protected Overridable Sub TitleOfCourtesy1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    ' The acceptable values for TitleOfCourtesy1 are specified via the CodeGen
    ' "Permitted Values" option on the field.  To modify the values, simply
    ' change the values in the CodeGen Modeler, and regenerate the page.
    ' If the item selected manually by the user was added to the list
    ' of values, it must be reselected after the list was repopulated.
    If (Me.TitleOfCourtesy1.Items.Count <= 1) Then
        Return
    End If
    Dim selectedValue As String = Utils.MiscUtils.GetValueSelectedPageRequest(Me.TitleOfCourtesy1)
    If selectedValue Is Nothing OrElse selectedValue.Trim = "" Then
        Return
    End If
    If (Utils.MiscUtils.SetSelectedValue(Me.TitleOfCourtesy1, selectedValue)) Then
        Return
    End If
    If (Utils.MiscUtils.SetSelectedDisplayText(Me.TitleOfCourtesy1, selectedValue)) Then
        Return
    End If

  Dim displayText As String = ValraNix.Business.BaseEmployeesTable.TitleOfCourtesy.Format(selectedValue)
  If displayText Is Nothing OrElse displayText.Trim = "" Then
    displayText = selectedValue
  End If

  Dim li As New ListItem(displayText, selectedValue)
  li.Selected = True
  Me.TitleOfCourtesy1.Items.Add(li)


  End Sub

  ' You do not need to modify the following functions, the data in the
  ' controls will be automatically cleaned.  Modify the control input
  ' only if there is no other way to convert it to the proper format.

  Protected Overridable Sub Address1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub BirthDate1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub City1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub Country1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub EmailAddress1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub Extension1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub FirstName1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub HireDate1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub HomePhone1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub LastName1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub Notes1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub Password1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub PostalCode1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub Region1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

  Protected Overridable Sub Title1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub

#End Region

#End Region

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As ValraNix.Business.EmployeesRecord = Nothing

        Try
            rec = Me.GetRecord()
        Catch
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overridable Function GetRecord() As ValraNix.Business.EmployeesRecord

        ' Return any loaded data, regardless of primary key
        
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        

        ' Return record using record Id from Query String string
        If Not Me.RecordUniqueId Is Nothing Then
            Return ValraNix.Business.BaseEmployeesTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Return Nothing
    End Function


    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

End Class
End Namespace
#End Region
