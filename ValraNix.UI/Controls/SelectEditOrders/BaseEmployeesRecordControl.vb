#Region "Imports statements"

Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic
Imports TableDataGrid = BaseClasses.Web.UI.WebControls.BaseDataGrid

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.MiscUtils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI

Imports System
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data


#End Region


Namespace Controls.SelectEditOrders

#Region "Section 1: Do not modify this section."

''' <summary>
''' This class provides the base class for the EmployeesRecordControl control which extends from BaseApplicationRecordControl.
''' It is important to derive from this class in EmployeesRecordControl class (which is part of the 
''' EmployeesRecordControl.vb).
''' </summary>
Public Class BaseEmployeesRecordControl
   Inherits ValraNix.UI.BaseApplicationRecordControl


#Region "LoadData Methods"    

   Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
   End Sub

   Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Keep the rich text editor's linked field up to date on submit.
      Page.ClientScript.RegisterOnSubmitStatement(Notes.GetType(), "Notes", "FCKUpdateLinkedField('" & Notes.ClientID & "');")

      ' Handlers added with AddHandler are not kept between requests, so they are attached again
      ' on every Load.
      AddHandler Me.TitleOfCourtesy.SelectedIndexChanged, AddressOf TitleOfCourtesy_SelectedIndexChanged
      AddHandler Me.Address1.TextChanged, AddressOf Address1_TextChanged
      AddHandler Me.BirthDate.TextChanged, AddressOf BirthDate_TextChanged
      AddHandler Me.City1.TextChanged, AddressOf City1_TextChanged
      AddHandler Me.Country1.TextChanged, AddressOf Country1_TextChanged
      AddHandler Me.EmailAddress1.TextChanged, AddressOf EmailAddress1_TextChanged
      AddHandler Me.Extension.TextChanged, AddressOf Extension_TextChanged
      AddHandler Me.FirstName.TextChanged, AddressOf FirstName_TextChanged
      AddHandler Me.HireDate.TextChanged, AddressOf HireDate_TextChanged
      AddHandler Me.HomePhone.TextChanged, AddressOf HomePhone_TextChanged
      AddHandler Me.LastName.TextChanged, AddressOf LastName_TextChanged
      AddHandler Me.PostalCode1.TextChanged, AddressOf PostalCode1_TextChanged
      AddHandler Me.Region1.TextChanged, AddressOf Region1_TextChanged
      AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged
   End Sub

   ''' <summary>
   ''' This method is called on the first entry into the page and every time during the post backs.
   ''' This method performs all the tasks which should be done every time the page is accessed.
   ''' This method is called before the event handler. This method is primarily used for 
   ''' populating child controls.    
   ''' This is the method which should be called if you need to perform any task that needs to be done once every post back
   ''' even before the event handlers for the page or the controls on it are called.
   ''' </summary>
   Public Overridable Sub LoadData()
      
      ' The WhereClause for this control is initialized in CreateWhereClause()
      ' from the Parent Record Control.
      Dim wc As WhereClause = CreateWhereClause()
      ' Every load first shows the panel and then hides it again when no employee applies, so
      ' visibility always matches the current parent order.
      Dim pnl As System.Web.UI.WebControls.Panel 
      pnl = CType(FindControlRecursively(Me, "EmployeesRecordControlPanel"), System.Web.UI.WebControls.Panel)
      If pnl IsNot Nothing Then 
         pnl.Visible = True
      End If 
      
      If wc Is Nothing OrElse NOT wc.RunQuery Then
         ' An empty, uncreated record is bound so that DataBind still has a source. Because
         ' IsCreated is false, IsNewRecord stays True.
         DataSource = new EmployeesRecord()
         If pnl IsNot Nothing Then 
            pnl.Visible = False
         End If 
         
         Return
      End If
      
      ' At most two rows are requested, and only the key of the first is used. The data source
      ' comes from a separate fetch by that key.
      Dim recs() As EmployeesRecord = BaseEmployeesTable.GetRecords(wc, Nothing, 0, 2)
      
      If recs.Length = 0 Then
         wc.RunQuery = false
         If pnl IsNot Nothing Then 
            pnl.Visible = False
            
         End If 
         
         Return
      End If
      
      ' Initialize the datasource with the retrieved record.
      DataSource = BaseEmployeesTable.GetRecord(recs(0).GetID().ToXmlString(), True)
   
   End Sub
   

   ''' <summary>
   ''' Use this method if you need to perform any task that should be done
   ''' every time a page is accessed just before its HTML markup is generated.
   ''' This is called just before the HTML is generated for the page and after loading view state
   ''' for the page and all its child controls.   
   ''' The DataBind() method of the individual controls are called right after
   ''' this method is called.
   ''' </summary>
   Public Overrides Sub DataBind()
      ' The base binding runs first, and then each field is filled from the record or from its
      ' column default.
      MyBase.DataBind()
      
      If DataSource Is Nothing Then
         Return
      End If

      SetAddress1()
      SetAddressLabel1()

      SetBirthDate()
      SetBirthDateLabel()

      SetCity1()
      SetCityLabel1()

      SetCountry1()
      SetCountryLabel1()

      SetEmailAddress1()
      SetEmailAddressLabel1()

      SetExtension()
      SetExtensionLabel()

      SetFirstName()
      SetFirstNameLabel()

      SetHireDate()
      SetHireDateLabel()

      SetHomePhone()
      SetHomePhoneLabel()

      SetLastName()
      SetLastNameLabel()

      SetNotes()
      SetNotesLabel()

      SetPhotoImage()
      SetPhotoLabel()

      SetPostalCode1()
      SetPostalCodeLabel1()

      SetRegion1()
      SetRegionLabel1()

      SetTitle()
      SetTitleLabel()

      SetTitleOfCourtesy()
      SetTitleOfCourtesyLabel()
      
      ' IsNewRecord is recomputed on every bind. RecordUniqueId is only written for a stored
      ' record, and Delete and GetRecord depend on it.
      IsNewRecord = True
      If DataSource.IsCreated Then
         IsNewRecord = False
         
         RecordUniqueId = DataSource.GetID.ToXmlString()
      End If
      
   End Sub    
   
   Public Overridable Sub SetAddress1()
      If DataSource IsNot Nothing AndAlso DataSource.AddressSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.Address)
         Address1.Text = formattedValue
      Else
         Address1.Text = EmployeesTable.Address.Format(EmployeesTable.Address.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetBirthDate()
   
      ' Add calendar popup.
      Me.BirthDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
      
      If DataSource IsNot Nothing AndAlso DataSource.BirthDateSpecified Then 
      
         Dim formattedValue As String = DataSource.Format(EmployeesTable.BirthDate)
         Me.BirthDate.Text = formattedValue
      Else
         Me.BirthDate.Text = EmployeesTable.BirthDate.Format(EmployeesTable.BirthDate.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetCity1()
      If DataSource IsNot Nothing AndAlso DataSource.CitySpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.City)
         City1.Text = formattedValue
      Else
         City1.Text = EmployeesTable.City.Format(EmployeesTable.City.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetCountry1()
      If DataSource IsNot Nothing AndAlso DataSource.CountrySpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.Country)
         Country1.Text = formattedValue
      Else
         Country1.Text = EmployeesTable.Country.Format(EmployeesTable.Country.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetEmailAddress1()
      If DataSource IsNot Nothing AndAlso DataSource.EmailAddressSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.EmailAddress)
         EmailAddress1.Text = formattedValue
      Else
         EmailAddress1.Text = EmployeesTable.EmailAddress.Format(EmployeesTable.EmailAddress.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetExtension()
      If DataSource IsNot Nothing AndAlso DataSource.ExtensionSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.Extension)
         Extension.Text = formattedValue
      Else
         Extension.Text = EmployeesTable.Extension.Format(EmployeesTable.Extension.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetFirstName()
      If DataSource IsNot Nothing AndAlso DataSource.FirstNameSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.FirstName)
         FirstName.Text = formattedValue
      Else
         FirstName.Text = EmployeesTable.FirstName.Format(EmployeesTable.FirstName.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetHireDate()
   
      ' Add calendar popup.
      Me.HireDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
      
      If DataSource IsNot Nothing AndAlso DataSource.HireDateSpecified Then 
      
         Dim formattedValue As String = DataSource.Format(EmployeesTable.HireDate)
         Me.HireDate.Text = formattedValue
      Else
         Me.HireDate.Text = EmployeesTable.HireDate.Format(EmployeesTable.HireDate.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetHomePhone()
      If DataSource IsNot Nothing AndAlso DataSource.HomePhoneSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.HomePhone)
         HomePhone.Text = formattedValue
      Else
         HomePhone.Text = EmployeesTable.HomePhone.Format(EmployeesTable.HomePhone.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetLastName()
      If DataSource IsNot Nothing AndAlso DataSource.LastNameSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.LastName)
         LastName.Text = formattedValue
      Else
         LastName.Text = EmployeesTable.LastName.Format(EmployeesTable.LastName.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetNotes()
      If DataSource IsNot Nothing AndAlso DataSource.NotesSpecified Then
      
         Dim formattedValue As String = DataSource.Format(EmployeesTable.Notes)

         Notes.Value = formattedValue
         ' The editor language follows the current UI culture in both branches.
         Notes.DefaultLanguage = Threading.Thread.CurrentThread.CurrentUICulture.Name
      Else
         Notes.DefaultLanguage = Threading.Thread.CurrentThread.CurrentUICulture.Name
         Notes.Value = EmployeesTable.Notes.Format(EmployeesTable.Notes.DefaultValue)
      End If
   End Sub
    
    
   Public Overridable Sub SetPhotoImage()
      If DataSource IsNot Nothing AndAlso DataSource.PhotoSpecified Then
         ' To Keep the image visible even if user clicks on the side column to sort it, set the gPersist global variable of Popup.js to true.
         PhotoImage.Attributes.Add("onclick", "gPersist=true;")
         PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
         
         ' set the large image to be shown when user hovers over the image icon.
         PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Employees") & "\"", \""" & Page.Encrypt(System.Web.HttpUtility.UrlEncode(DataSource.GetID.ToString())) & "\"", \""" & Page.Encrypt("Photo") & "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
         ' The table, column and key are encrypted before being placed in the image URL and in the
         ' hover script. The key is also URL-encoded before it is encrypted.
         PhotoImage.ImageUrl = DataSource.FormatImageUrl(EmployeesTable.Photo, Page.Encrypt("Employees"), Page.Encrypt("Photo"), Page.Encrypt(DataSource.GetID.ToXmlString()), 50d)
         PhotoImage.Visible = True
      Else
         ' Without a stored photo, the image control is hidden rather than shown empty.
         PhotoImage.Visible = False
      End If
   End Sub
    
   Public Overridable Sub SetPostalCode1()
      If DataSource IsNot Nothing AndAlso DataSource.PostalCodeSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.PostalCode)
         PostalCode1.Text = formattedValue
      Else
         PostalCode1.Text = EmployeesTable.PostalCode.Format(EmployeesTable.PostalCode.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetRegion1()
      If DataSource IsNot Nothing AndAlso DataSource.RegionSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.Region)
         Region1.Text = formattedValue
      Else
         Region1.Text = EmployeesTable.Region.Format(EmployeesTable.Region.DefaultValue)
      End If
   End Sub
    
   Public Overridable Sub SetTitle()
      If DataSource IsNot Nothing AndAlso DataSource.TitleSpecified Then
         Dim formattedValue As String = DataSource.Format(EmployeesTable.Title)
         Title.Text = formattedValue
      Else
         Title.Text = EmployeesTable.Title.Format(EmployeesTable.Title.DefaultValue)
      End If
   End Sub
    
   ''' <summary>
   ''' There are three cases: a stored value is selected; a stored record with no value gets no
   ''' selection, not the table default; a new record gets the column default.
   ''' </summary>
   Public Overridable Sub SetTitleOfCourtesy()
      If DataSource IsNot Nothing AndAlso DataSource.TitleOfCourtesySpecified Then
         PopulateTitleOfCourtesyDropDownList(DataSource.TitleOfCourtesy, 100)
      ElseIf DataSource IsNot Nothing AndAlso DataSource.IsCreated Then
         PopulateTitleOfCourtesyDropDownList(Nothing, 100)
      Else
         PopulateTitleOfCourtesyDropDownList(EmployeesTable.TitleOfCourtesy.DefaultValue, 100)
      End If
   End Sub
    
    
   Public Overridable Sub SetAddressLabel1()
   End Sub
    
   Public Overridable Sub SetBirthDateLabel()
   End Sub
    
   Public Overridable Sub SetCityLabel1()
   End Sub
    
   Public Overridable Sub SetCountryLabel1()
   End Sub
    
   Public Overridable Sub SetEmailAddressLabel1()
   End Sub
    
   Public Overridable Sub SetExtensionLabel()
   End Sub
    
   Public Overridable Sub SetFirstNameLabel()
   End Sub
    
   Public Overridable Sub SetHireDateLabel()
   End Sub
    
   Public Overridable Sub SetHomePhoneLabel()
   End Sub
    
   Public Overridable Sub SetLastNameLabel()
   End Sub
    
   Public Overridable Sub SetNotesLabel()
   End Sub
    
   Public Overridable Sub SetPhotoLabel()
   End Sub
    
   Public Overridable Sub SetPostalCodeLabel1()
   End Sub
    
   Public Overridable Sub SetRegionLabel1()
   End Sub
    
   Public Overridable Sub SetTitleLabel()
   End Sub
    
   Public Overridable Sub SetTitleOfCourtesyLabel()
   End Sub
    
   ''' <summary>
   ''' This function resets the value of all the controls on the record control.
   ''' If there are custom controls in the record control that need to be reset, override this
   '''  function in the Record Control class to provide the custom functionality.
   ''' </summary> 
   Public Overridable Sub ResetControl()
   End Sub    
   
   ''' <summary>
   ''' If the record control has a datasource assigned externally then this method should be called by the
   ''' container control to load the values for the formulas.
   ''' </summary>
   ''' <param name="formula">The formula to be evaluated</param>
   ''' <param name="dataSourceForEvaluate">The explicit datasource for formula evaluation.  If not specified explicitly then the datasource assigned to the RecordControl is used.</param>
   ''' <param name="format">Optionally specify the format to apply on the formula result.</param>
   Public Overridable Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate As BaseRecord = Nothing, Optional format As String = Nothing) As String
      
      Dim evaluator As FormulaEvaluator = New FormulaEvaluator()      
      If dataSourceForEvaluate Is Nothing Then
         evaluator.DataSource = Me.DataSource
      Else
         evaluator.DataSource = dataSourceForEvaluate
      End If
      
      evaluator.CallingControl = Me
      
      ' A null result becomes an empty string. The format is applied only when one is given.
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
   ''' This method provides the record control implementer an opportunity to register script
   ''' for the client side events raised on this web page. As such, this method is called by the web
   ''' page after it is done with registering script for the client side events raised by it and its
   ''' other child controls.
   ''' </summary>
   Public Overridable Sub RegisterPostback()
   End Sub
   
#End Region

#Region "SaveData Methods"

   
   ''' <summary>
   ''' Only use this if this record control is used with a master detail data control.
   ''' The record is saved only if a parent record is available.
   ''' </summary>
   Public Overridable Sub SaveData()
      
      ' The record is loaded again from the parent's EmployeeID before the UI values are laid over
      ' it, so the save applies to the current stored row and not to a stale copy.
      LoadData()
      Dim pnl As System.Web.UI.WebControls.Panel 
      pnl = CType(FindControlRecursively(Me, "EmployeesRecordControlPanel"), System.Web.UI.WebControls.Panel)
      ' LoadData hides the panel when there is no query or no matching employee. A hidden panel
      ' here therefore means there is nothing to save.
      If Not IsNothing(pnl) AndAlso pnl.Visible = False Then 
         Return
      End If 
      
      If IsNothing(DataSource) Then
         Return
      End If
      
      ' Get the parent record control so as to try to load the Datasource if it
      ' has not been loaded. This record control may be on a tab which has not yet
      ' been visited by the user. Just in case the tab in the master record control
      ' has not been visited by the user.     
      
      Dim parentRecordControl As OrdersRecordControl = CType(Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)
      ' The parent may not have loaded yet if its tab was never opened. Loading it here lets the
      ' existence check below rely on its DataSource.
      If Not IsNothing(parentRecordControl) AndAlso IsNothing(parentRecordControl.DataSource) Then
         parentRecordControl.LoadData()
      End If
      
      ' If the datasource is still null, do not proceed and throw an exception.
            
      If IsNothing(parentRecordControl) OrElse IsNothing(parentRecordControl.DataSource) Then 
         ' Saving without a parent order is an error, not a silent no-op.
         Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix")) 
      End If
      
      ' Validation runs before the UI values are copied into the record.
      Validate()
      
      GetUIData()
      ' The write happens only when some field differs from the loaded values. The flags below are
      ' set either way, so PreRender reloads and rebinds.
      If DataSource.IsAnyValueChanged Then
         DataSource.Save
      End If
      
      DataChanged = True 
      ResetData = True
      
   End Sub
   
   
   ''' <summary>
   ''' Retrieves the data from the UI.
   ''' </summary>
   Public Overridable Sub GetUIData()
      GetAddress1()
      GetBirthDate()
      GetCity1()
      GetCountry1()
      GetEmailAddress1()
      GetExtension()
      GetFirstName()
      GetHireDate()
      GetHomePhone()
      GetLastName()
      GetNotes()
      GetPhoto()
      GetPostalCode1()
      GetRegion1()
      GetTitle()
      GetTitleOfCourtesy()
   End Sub
   
   Public Overridable Sub GetAddress1()
      
      DataSource.Parse(Address1.Text, EmployeesTable.Address)
   End Sub
   
   Public Overridable Sub GetBirthDate()
   
      DataSource.Parse(BirthDate.Text, EmployeesTable.BirthDate)
   End Sub
   
   Public Overridable Sub GetCity1()
      
      DataSource.Parse(City1.Text, EmployeesTable.City)
   End Sub
   
   Public Overridable Sub GetCountry1()
      
      DataSource.Parse(Country1.Text, EmployeesTable.Country)
   End Sub
   
   Public Overridable Sub GetEmailAddress1()
      
      DataSource.Parse(EmailAddress1.Text, EmployeesTable.EmailAddress)
   End Sub
   
   Public Overridable Sub GetExtension()
      
      DataSource.Parse(Extension.Text, EmployeesTable.Extension)
   End Sub
   
   Public Overridable Sub GetFirstName()
      
      DataSource.Parse(FirstName.Text, EmployeesTable.FirstName)
   End Sub
   
   Public Overridable Sub GetHireDate()
   
      DataSource.Parse(HireDate.Text, EmployeesTable.HireDate)
   End Sub
   
   Public Overridable Sub GetHomePhone()
      
      DataSource.Parse(HomePhone.Text, EmployeesTable.HomePhone)
   End Sub
   
   Public Overridable Sub GetLastName()
      
      DataSource.Parse(LastName.Text, EmployeesTable.LastName)
   End Sub
   
   Public Overridable Sub GetNotes()
   
      DataSource.Parse(Notes.Value, EmployeesTable.Notes)
   End Sub
   
   Public Overridable Sub GetPhoto()
          
      ' A photo is parsed only when a file with a name and a non-zero length was posted. Otherwise
      ' the stored photo stays untouched.
      If Not Photo.PostedFile Is Nothing AndAlso Photo.PostedFile.FileName.Length > 0 AndAlso Photo.PostedFile.ContentLength > 0 Then
         DataSource.Parse(GetFileContent(Photo.PostedFile), EmployeesTable.Photo)
      End If   
      
   End Sub
   
   Public Overridable Sub GetPostalCode1()
      
      DataSource.Parse(PostalCode1.Text, EmployeesTable.PostalCode)
   End Sub
   
   Public Overridable Sub GetRegion1()
      
      DataSource.Parse(Region1.Text, EmployeesTable.Region)
   End Sub
   
   Public Overridable Sub GetTitle()
      
      DataSource.Parse(Title.Text, EmployeesTable.Title)
   End Sub
   
   Public Overridable Sub GetTitleOfCourtesy()      
      ' The title is taken from the dropdown's posted selection, not from the Text of a control.
      DataSource.Parse(GetValueSelectedPageRequest(TitleOfCourtesy), EmployeesTable.TitleOfCourtesy)
   End Sub
   
#End Region

#Region "Other Functions"
   
   Public Overridable Function CreateWhereClause() As WhereClause   
      
      ' The filter on the shared table instance is cleared, so a filter set earlier does not
      ' narrow this lookup.
      EmployeesTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      ' CreateWhereClause() composes the WHERE clause from the
      ' contextual clause coming from the parent record control.
   
      Dim recKey As KeyValue = New KeyValue()
      Dim parentRecordControl As OrdersRecordControl = CType(FindControlRecursively(Page, "OrdersRecordControl"), OrdersRecordControl)
      ' The parent control, its record and its EmployeeID must all exist. Otherwise RunQuery is
      ' turned off, and LoadData binds an empty record and hides the panel.
      If Not IsNothing(parentRecordControl) AndAlso Not IsNothing(parentRecordControl.GetRecord()) AndAlso Not IsNothing(parentRecordControl.GetRecord().EmployeeID) Then
      
         wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, parentRecordControl.GetRecord().EmployeeID.ToString())
         
         recKey.AddElement(EmployeesTable.EmployeeID.InternalName, parentRecordControl.GetRecord().EmployeeID.ToString())
      Else
      
         ' If there is no parent record class set RunQuery = False so as to 
         ' cause this control not to load any records.
         wc.RunQuery = False
         Return wc
      
      End If
      
      ' The key is kept in session so the search-page overload can rebuild the same filter. One
      ' value is stored per session, so the latest load sets it.
      HttpContext.Current.Session("EmployeesRecordControlWhereClause") = recKey.ToXmlString()
      Return wc
   
   End Function
   
   ''' <summary>
   ''' To be used if the control is placed on a SearchPage.
   ''' Puts together the where clause for this record control
   ''' from the record key stored in the session.
   ''' </summary>
   ''' <param name="searchText">
   ''' Value passed in for the search text criteria.
   ''' </param>
   ''' <param name="fromSearchControl">
   ''' Distinguishes if the call is coming from within the search
   ''' control or from a record control on an edit page (false).
   ''' </param>
   Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
   
      EmployeesTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
      
      Dim recKey As String = DirectCast(HttpContext.Current.Session("EmployeesRecordControlWhereClause"), String)
      ' If the session holds no valid XML key, or the key has no EmployeeID, the clause is
      ' returned with no condition.
      If (Not recKey Is Nothing) AndAlso KeyValue.IsXmlKey(recKey) Then
         Dim key As KeyValue = KeyValue.XmlToKey(recKey)
         If Not IsNothing(key) AndAlso key.ContainsColumn(EmployeesTable.EmployeeID) Then
            wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValue(EmployeesTable.EmployeeID).ToString())
         End If
      End If
      
      Return wc
   End Function
   
   Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As System.Collections.ArrayList) As Boolean
   
      ' The match is found by comparing culture-uppercased text. -1 means the prefix was not found
      ' at all.
      Dim txtfoundIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim strText As String = ""
      Dim addItemToList As Boolean = False
      Dim wordSearchStartString As Boolean = False
      
      ' Since Searching on WordsStartingWithSearchString, we will have to change the txtfoundIndex
      ' and set it to the location where the matched string starts at the beginning of a word.
      If InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")   And txtfoundIndex <> 0 Then
         Dim re As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
         If re.IsMatch(resultItem) Then
            txtfoundIndex = re.Match(resultItem).Index
            wordSearchStartString = True  ' tag to indicate we did a search for words starting with search string.
         End If
         If resultItem.Chars(txtfoundIndex) <> " " Then  
            Dim re1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If re1.IsMatch(resultItem) Then
               txtfoundIndex = re1.Match(resultItem).Index
               wordSearchStartString = True
            End If
         End If
      End If
      
      ' If condition is true then display to the user the characters starting at the beginning of the matched string till the length of desired characters.
      ' OR if condition is true then display to the user the characters starting at the beginning of the matched string 
      ' display to the user the characters in such a way that the matched string is at the beginning of the column display.This is the default setting
      If (txtfoundIndex = 0 Or wordSearchStartString = True) Or (InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then 
         If InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
            Dim variableWhiteSpaceRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
               If variableWhiteSpaceRegex.IsMatch(resultItem) Then
                  txtfoundIndex = variableWhiteSpaceRegex.Match(resultItem).Index
                  wordSearchStartString = True
               End If
            End If
            
            If Len(resultItem) - txtfoundIndex <= columnLength Then
               If txtfoundIndex = 0 Then
                  strText = resultItem
               Else
                  strText = "..." & resultItem.Substring(txtfoundIndex, Len(resultItem) - txtfoundIndex) 
               End If
            Else
               If txtfoundIndex = 0 Then
                  ' The output always fits columnLength, with three characters for each ellipsis.
                  ' With columnLength 20, a match at 0 shows 17 characters plus "...".
                  strText = resultItem.Substring(txtfoundIndex, columnLength - 3) & "..." 
               Else
                  ' A 50-character item with a match at 10 and columnLength 20 shows "..." plus
                  ' the 14 characters from index 10, then "...", for 20 characters in all.
                  strText = "..." & resultItem.Substring(txtfoundIndex, columnLength - 6) & "..."
               End If
            End If
         ElseIf InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
            ' If condition is true then set the matched string as the as the center of the displayed characters.
            'half of the columnLength prior to the beginning of the matched string will be displayed.
            Dim charactersDisplayedBeforeMatchedString As Integer = CInt(columnLength / 2)
            If Len(resultItem) <= columnLength Then   ' If the column result is shorter than column length then display the entire result to the user.
               strText = resultItem
            Else
               If txtfoundIndex + Len(prefixText) = columnLength Then
                     strText = resultItem.Substring(0, columnLength) & "..."
               ElseIf Len(resultItem) - txtfoundIndex < charactersDisplayedBeforeMatchedString Then
                  strText = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
               Else
                  If txtfoundIndex <=  charactersDisplayedBeforeMatchedString  Then  
                     strText = resultItem.Substring(0, columnLength) & "..."
                  Else
                     ' With columnLength 20 and a match at index 30 of a 60-character item,
                     ' characters 20 to 39 are shown between two ellipses, so the match starts 10
                     ' characters into the window.
                     strText =  "..." & resultItem.Substring(txtfoundIndex - charactersDisplayedBeforeMatchedString, columnLength) & "..."   
                  End If
               End If
            End If
         ElseIf (InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
            ' In this mode the cut point moves from the start of the match to the first whitespace
            ' after it, or to the end of the text. "Nancy Davolio" with prefix "Nan" cuts at index
            ' 5 and shows "Nancy...".
            Dim firstWhiteSpace As Regex = New Regex("\s", RegexOptions.IgnoreCase)  ' If condition is true then display the characters before the matched string.
            If firstWhiteSpace.IsMatch(resultItem, txtfoundIndex + 1) Then 
               txtfoundIndex = firstWhiteSpace.Match(resultItem, txtfoundIndex + 1).Index 
            Else
               txtfoundIndex = resultItem.Length
            End If
            If txtfoundIndex > Len(resultItem) Then 
               txtfoundIndex = Len(resultItem)
            End If
            If txtfoundIndex <= columnLength Then
               If txtfoundIndex = Len(resultItem) Then
                  strText = resultItem.Substring(0, txtfoundIndex)
               Else
                  strText = resultItem.Substring(0, txtfoundIndex) & "..."
               End If
            Else
               If txtfoundIndex = Len(resultItem) then
                  ' When the cut point is past columnLength, the window ends at the cut point and
                  ' keeps only the last columnLength-3 or columnLength-6 characters before it.
                  strText = "..." & resultItem.Substring(txtfoundIndex - (columnLength-3), columnLength-3) 
               Else
                  strText = "..." & resultItem.Substring(txtfoundIndex - (columnLength-6), columnLength-6) & "..." 
               End If
            End If
         End If 
         
         ' The match is found again in the trimmed text, because the ellipses and substring
         ' offsets no longer line up with positions in resultItem.
         Dim foundIndex As Integer = strText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
         
         ' We need to remove newlines coming anywhere after the found prefixText.Hence we pass foundIndex as the offset
         'so that the regex wont search for the first newline before the search string if any which could be outside the 
         'column length 
         
         Dim firstNewLine As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)    
         
         ' firstNewLineIndex variable stores the character index of the result of where the first newline found.
         Dim firstNewLineIndex As Integer= -1
         ' The search starts at the match, so only a line break after the prefix shortens the
         ' text. A break before the match is left for the backward search below.
         If foundIndex > -1 AndAlso firstNewLine.IsMatch(strText, foundIndex) Then
            firstNewLineIndex = firstNewLine.Match(strText, foundIndex).Index
         End If
         
         ' If the firstNewLineIndex is greater than '-1' then a newline was found. Hence remove everything after the first newline.
         If firstNewLineIndex > -1 Then    
            If strText.EndsWith("...") Then
               ' A trailing ellipsis is put back after the cut, so the text still shows that it
               ' was shortened.
               strText = strText.Substring(0, firstNewLineIndex) & "..."    
            Else
               strText = strText.Substring(0, firstNewLineIndex) 
            End If       
         End If
         
         ' RightToLeft with a start of foundIndex searches backward from the match, so this finds
         ' the last line break before the prefix.
         Dim lastNewLine As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
         Dim lastNewLineIndex As Integer= -1
         If foundIndex > -1 AndAlso lastNewLine.IsMatch(strText, foundIndex) Then
            lastNewLineIndex = lastNewLine.Match(strText, foundIndex).Index
         End If
         
         ' If the lastNewLineIndex is greater than '-1' then a newline was found.
         If lastNewLineIndex > -1 Then
            If strText.StartsWith("...") Then
               ' The match length is added so that a two-character CRLF is dropped along with the
               ' text before it. A leading ellipsis is kept.
               strText =  "..." & strText.Substring(lastNewLineIndex + lastNewLine.Match(strText, foundIndex).Length) 
            Else
               strText = strText.Substring(lastNewLineIndex + lastNewLine.Match(strText, foundIndex).Length)
            End If
         End If
         
         ' Identical display strings are added once. The function returns True only when this call
         ' added an item.
         If Not strText Is Nothing AndAlso Not resultList.Contains(strText) Then
            resultList.Add(strText)
            addItemToList = True
         End If
      End If
      
      Return addItemToList
      
   End Function
   
   ''' <summary>
   ''' Define any custom validation rules. Causes the Page's IsValid
   ''' flag to be set to false if invalid.
   ''' </summary>
   Public Overridable Sub Validate()
      ' To validate a data field, uncomment the validator tag on this control and add
      ' your validation code here. Set the ErrorMessage property of the validator.
   End Sub
   
   ''' <summary>
   ''' Deletes current record from the database 
   ''' </summary>
   Public Overridable Sub Delete()
      
      ' A record that was never stored has no key to delete.
      If IsNewRecord Then
         Return
      End If
      
      ' The key comes from the XML string saved in ViewState when the record was bound.
      Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
      
      BaseEmployeesTable.DeleteRecord(pkValue)
      
   End Sub
   
   Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      ' PreRender event is raised just before page is being displayed.
      Try
         ' Every PreRender runs inside a transaction. EndTransaction is in Finally, so it also
         ' runs when loading or binding throws.
         DbUtils.StartTransaction()
         RegisterPostback()
         ' Data is reloaded only when there is no error on the page. After a failed save, the
         ' user's input stays in the controls instead of being overwritten.
         If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse DataChanged OrElse ResetData) Then
            ' Re-load the data and update the web page if necessary.
            ' This is typically done during a postback (filter, search button, sort, pagination button).
            ' In each of the other click handlers, simply set DataChanged to True to reload the data.
            LoadData()
            DataBind()
         End If
      Catch ex As Exception
         ' Errors here are shown to the user as a script alert and are not rethrown.
         RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
         DbUtils.EndTransaction()
      End Try
   End Sub
   
   ''' <summary>
   ''' IsNewRecord and CheckSum are carried across postbacks in ViewState. Missing or blank values
   ''' keep the defaults, so IsNewRecord stays True.
   ''' </summary>
   Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)
      Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
      If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim() <> "" Then
         IsNewRecord = Boolean.Parse(isNewRecordValue)
      End If
      
      Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
      If Not checkSumValue Is Nothing AndAlso checkSumValue.Trim() <> "" Then
         CheckSum = checkSumValue
      End If
   End Sub
   
   Protected Overrides Function SaveViewState() As Object
      ' These are written before the base call so they are part of the state it saves.
      ViewState("IsNewRecord") = IsNewRecord.ToString()
      ViewState("CheckSum") = CheckSum
      Return MyBase.SaveViewState()
   End Function
   
#End Region

#Region "Helper Properties"
    
   
   Public Overridable Property PreviousUIData As Hashtable
      Get
         Return _PreviousUIData
      End Get
      Set(Value As Hashtable)
         _PreviousUIData = Value
      End Set
   End Property
   Private _PreviousUIData As Hashtable = New Hashtable()   
   
   Public Overridable Property IsNewRecord As Boolean
      Get
         Return _IsNewRecord
      End Get
      Set(Value As Boolean)
         _IsNewRecord = Value
      End Set
   End Property
   Private _IsNewRecord As Boolean = True
   
         
   Public Overridable Property DataChanged As Boolean
      Get
         Return _DataChanged
      End Get
      Set(Value As Boolean)
         _DataChanged = Value
      End Set
   End Property
   Private _DataChanged As Boolean = False
         
   Public Overridable Property ResetData As Boolean
      Get
         Return _ResetData
      End Get
      Set(Value As Boolean)
         _ResetData = Value
      End Set
   End Property
   Private _ResetData As Boolean = False
   
   Public Property RecordUniqueId() As String
      Get
         return CType(viewstate("BaseEmployeesRecordControl_Rec"), String)
      End Get
      Set(Value As String)
         viewstate("BaseEmployeesRecordControl_Rec") = value
      End Set
   End Property
    
   Public Property DataSource() As EmployeesRecord
      Get
         Return _DataSource 
      End Get
   
      Set(Value As EmployeesRecord)
         _DataSource = Value 
      End Set
   End Property    
   Private _DataSource As EmployeesRecord
   
   Public Overridable Property CheckSum() As String
      Get
         Return _checkSum
      End Get
      Set(Value As String)
         _checkSum = Value
      End Set
   End Property
   Private _checkSum As String
   
   Public Property TotalPages As Int32
      Get
         Return _TotalPages
      End Get
      Set(Value As Int32)
         _TotalPages = Value
      End Set
   End Property
   Private _TotalPages As Int32
         
   Public Property PageIndex As Integer
      Get
         Return _PageIndex        
      End Get
      Set(Value As Integer)
         _PageIndex = value
      End Set
   End Property
   Private _PageIndex As Integer
   
   Public Property PageSize As Integer
      Get
         Return _PageSize
      End Get
      Set(Value As Integer)
         _PageSize = value
      End Set
   End Property
   Private _PageSize As Integer
         
   Public Property TotalRecords As Integer
      Get
         Return _TotalRecords
      End Get
      Set(Value As Integer)
         If PageSize > 0 Then
            ' The "/" operator divides as floating point and the result is rounded up, so 45
            ' records with a PageSize of 20 give 3 pages. When PageSize is zero, TotalPages is
            ' left unchanged.
            TotalPages = CType(Math.Ceiling(value / PageSize), Integer)
         End If
         _TotalRecords = value
      End Set
   End Property
   Private _TotalRecords As Integer     
   
   Public Property DisplayLastPage As Boolean
      Get
         Return _DisplayLastPage
      End Get
      Set(Value As Boolean)
         _DisplayLastPage = value
      End Set
   End Property
   Private _DisplayLastPage As Boolean
   
   ' Get BaseApplicationPage.
   Public ReadOnly Property Page as BaseApplicationPage
      Get
         ' The base Page is cast to BaseApplicationPage. Hosting this control on any other page
         ' type makes the cast fail.
         Return CType(MyBase.Page(),BaseApplicationPage)
      End Get
   End Property
   
   Public ReadOnly Property Address1() As System.Web.UI.WebControls.TextBox
      Get
         ' Each access searches the control tree again. Nothing is cached, so repeated use in one
         ' method repeats the search.
         Return CType(FindControlRecursively(Me, "Address1"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property AddressLabel1() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "AddressLabel1"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property BirthDate() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "BirthDate"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property BirthDateLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "BirthDateLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property City1() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "City1"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property CityLabel1() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "CityLabel1"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property Country1() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "Country1"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property CountryLabel1() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "CountryLabel1"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property EmailAddress1() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "EmailAddress1"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property EmailAddressLabel1() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "EmailAddressLabel1"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property Extension() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "Extension"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property ExtensionLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "ExtensionLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property HireDate() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "HireDate"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property HireDateLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "HireDateLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property Notes() As FredCK.FCKeditorV2.FCKeditor
      Get
         Return CType(FindControlRecursively(Me, "Notes"), FredCK.FCKeditorV2.FCKeditor)
      End Get
   End Property
        
   Public ReadOnly Property NotesLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "NotesLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
      Get
         Return CType(FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
      End Get
   End Property
        
   Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
      Get
         Return CType(FindControlRecursively(Me, "PhotoImage"), System.Web.UI.WebControls.Image)
      End Get
   End Property
        
   Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property PostalCode1() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "PostalCode1"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property PostalCodeLabel1() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "PostalCodeLabel1"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property Region1() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "Region1"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property RegionLabel1() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "RegionLabel1"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property Title() As System.Web.UI.WebControls.TextBox
      Get
         Return CType(FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.TextBox)
      End Get
   End Property
        
   Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
   Public ReadOnly Property TitleOfCourtesy() As System.Web.UI.WebControls.DropDownList
      Get
         Return CType(FindControlRecursively(Me, "TitleOfCourtesy"), System.Web.UI.WebControls.DropDownList)
      End Get
   End Property
        
   Public ReadOnly Property TitleOfCourtesyLabel() As System.Web.UI.WebControls.Literal
      Get
         Return CType(FindControlRecursively(Me, "TitleOfCourtesyLabel"), System.Web.UI.WebControls.Literal)
      End Get
   End Property
        
#End Region

#Region "Helper Functions"
   
   Overrides Public Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
   End Function    
   
   Overrides Public Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As EmployeesRecord = Nothing      
      Try
         ' Errors while fetching the record are swallowed here. A missing record is fatal only
         ' when the URL contains "{" expressions that need record data.
         rec = GetRecord()
      Catch ex As Exception
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
         ' Localization.
         Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
   End Function
   
   ''' <returns>The currently loaded Record else Nothing</returns>
   Public Overridable Function GetRecord() As EmployeesRecord
      ' If DataSource is not set, the record is read again using the key kept in ViewState. The
      ' result is not assigned to DataSource.
      If Not DataSource Is Nothing Then 
         Return Datasource 
      End If 
      If Not RecordUniqueId Is Nothing Then
         Return BaseEmployeesTable.GetRecord(RecordUniqueId, True)
      End If
      Return Nothing
   End Function   
   
#End Region

#Region "Events Code"

        
   
   Public Overridable Function CreateWhereClause_TitleOfCourtesyDropDownList() As WhereClause
      Dim wc As WhereClause = new WhereClause()
      Return wc
   End Function
   
   Protected Overridable Sub PopulateTitleOfCourtesyDropDownList(selectedValue As String, maxItems As Integer)
   
      TitleOfCourtesy.Items.Clear()
      ' The placeholder is always the first item. This is why the change handler needs more than
      ' one item before it does anything.
      TitleOfCourtesy.Items.Add(new ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

      ' Load the items from pick list.
      PopulatePermittedValues(TitleOfCourtesy, "'Dr.','Mr.','Miss','Mrs.','Ms.'")
      
      ' Assign the value from UIData.
      If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" Then 
      
         ' Set Selected = True for the selected value 
         ' If value does not exist and a specific value is desired, add a new item 
         ' with the specific value and set it as selected.
         If (Not SetSelectedValue(TitleOfCourtesy, selectedValue)) AndAlso (Not SetSelectedDisplayText(TitleOfCourtesy, selectedValue)) Then
            Dim formattedValue As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
            ' If a formatting string is not specified format colummn will return 
            ' the empty string for string data types. If this is the case use 
            ' the actual value from the database.
            If formattedValue Is Nothing OrElse formattedValue.Trim() = "" Then
               formattedValue = selectedValue
            End If
               
            Dim newItem As ListItem = New ListItem(formattedValue, selectedValue)
            newItem.Selected = True
            TitleOfCourtesy.Items.Add(newItem)
         End If
      End If
    
   End Sub    
   
   Protected Overridable Sub TitleOfCourtesy_SelectedIndexChanged(sender As Object, args As EventArgs)
      ' With only the placeholder present there is nothing to select. An empty posted value also
      ' leaves the list as it is.
      If TitleOfCourtesy.Items.Count > 1 Then
         Dim selectedValue As String = GetValueSelectedPageRequest(TitleOfCourtesy)
     
         ' Set Selected = True for the selected value 
         ' If value does not exist and a specific value is desired, add to the 
         ' list the item based on selectedValue.
         If selectedValue Is Nothing OrElse selectedValue.Trim() = "" Then
         Return
         End If
         If Not SetSelectedValue(Me.TitleOfCourtesy, selectedValue) AndAlso Not SetSelectedDisplayText(Me.TitleOfCourtesy, selectedValue) Then
            Dim formattedValue As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
            ' If a formatting string is not specified format colummn will return 
            ' the empty string for string data types. If this is the case use 
            ' the actual value from the database.
            If formattedValue Is Nothing OrElse formattedValue.Trim() = "" Then
               formattedValue = selectedValue
            End If
               
            Dim newItem As ListItem = New ListItem(formattedValue, selectedValue)
            newItem.Selected = True
            TitleOfCourtesy.Items.Add(newItem)
         End If
      End If
   End Sub

   Protected Overridable Sub Address1_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub BirthDate_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub City1_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub Country1_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub EmailAddress1_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub Extension_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub FirstName_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub HireDate_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub HomePhone_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub LastName_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub Notes_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub PostalCode1_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub Region1_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
   Protected Overridable Sub Title_TextChanged(sender As Object, args As EventArgs)
   End Sub
        
#End Region

End Class
    
#End Region
    
End Namespace
