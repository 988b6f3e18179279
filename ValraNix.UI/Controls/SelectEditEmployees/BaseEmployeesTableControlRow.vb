#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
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
''' Binds one Employees record to an editable table row and writes the row's inputs back to that
''' record. LoadData picks the record by RecordUniqueId or creates a blank one, and DataBind fills
''' each input through its Set method. SaveData reloads the record, links it to the parent
''' EmployeesRecordControl through ReportsTo, copies the inputs back through the Get methods, and
''' saves only when a value changed. Control_PreRender reloads and rebinds inside a transaction when
''' the page is refreshed or DataChanged or ResetData is set, so the save and delete paths set those
''' flags rather than rebinding themselves. RecordUniqueId lives in view state, and IsNewRecord and
''' CheckSum are written there too, so the row keeps its identity across postbacks.
''' </summary>
Public Class BaseEmployeesTableControlRow
        Inherits BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

    ' To customize, override this method in EmployeesTableControlRow.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
    End Sub

    ' To customize, override this method in EmployeesTableControlRow.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        Me.Page.LoadFocusScripts(Me)
        
        ' The click returns the result of confirm(), and returning false in the browser cancels
        ' the postback. EmployeesRowDeleteButton_Click therefore runs only after the user accepts
        ' the localized prompt.
        Me.EmployeesRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
        
        ' Registered through ClientScript, so the call runs in the browser just before the form
        ' submits, with this row's Notes1 client id as its argument.
        Me.Page.ClientScript.RegisterOnSubmitStatement(Me.Notes1.GetType(), "Notes1", "FCKUpdateLinkedField('" & Me.Notes1.ClientID & "');")
        
        ' Handlers are attached in Load on every request because AddHandler wiring is not kept
        ' between postbacks. The TextChanged targets below are empty overridable hooks.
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

    ' To customize, override this method in EmployeesTableControlRow.
    Public Overridable Sub LoadData()
        ' A Nothing, empty or whitespace-only id counts as no record, so the row binds to a new,
        ' unsaved EmployeesRecord.
        If Not Me.RecordUniqueId Is Nothing AndAlso Not Me.RecordUniqueId.Trim = "" Then
            ' The record is read from the table again on each call and replaces any earlier
            ' DataSource. Values already copied into the old instance are dropped.
            Me.DataSource = BaseEmployeesTable.GetRecord(Me.RecordUniqueId, True)
        Else
            Me.DataSource = New EmployeesRecord()
        End If
        
    End Sub
#End Region

#Region "Section 3: Do not modify this section."

    ' To customize, override this method in EmployeesTableControlRow.	
    Public Overrides Sub DataBind()
        '	The DataBind method binds the data in an EmployeesRecord to the UI in the EmployeesTableControlRow.
          
        MyBase.DataBind()
        ' With no record there is nothing to bind, and IsNewRecord and RecordUniqueId keep
        ' whatever values they already had.
        If Me.DataSource Is Nothing Then
            Return
        End If

        'Make sure that the DataSource is initialized.
        

        Me.SetAddress1()
        ' Each Set method fills only its own control, so this order does not affect the results.
        ' Each one prefers a PreviousUIData entry, then the record's value, then the column
        ' default.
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
            
                                                
        ' The row is treated as new until the record reports that it exists. A record that is not
        ' yet created leaves RecordUniqueId untouched.
        Me.IsNewRecord = True
        
        If Me.DataSource.IsCreated Then
        
        
            Me.IsNewRecord = False
                                      
            
            ' The key is stored as an XML string. LoadData, GetRecord and Delete turn it back into
            ' a record or a KeyValue on later requests.
            Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
	    End If

  End Sub
    
#End Region

  
#Region "Shortcuts to related controls and containers that can be modified"
   
    
    ''' <summary>
    ''' Precedence is as follows. An entry in PreviousUIData under the control's ID wins over the
    ''' record. Next comes the record's Address when AddressSpecified is true. Otherwise the
    ''' column's DefaultValue is used, formatted by the column. The other plain text Set methods
    ''' follow this same pattern with their own column.
    ''' </summary>
    Public Overridable Sub SetAddress1()
		
                
        If PreviousUIData.ContainsKey(Address1.ID)
            Address1.Text = PreviousUIData(Address1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
				Address1.Text = Me.DataSource.Format(EmployeesTable.Address)
        Else
				
                Address1.Text = EmployeesTable.Address.Format(EmployeesTable.Address.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetBirthDate1()
		
                
        ' When the value comes from PreviousUIData, this branch returns early and no onkeyup date
        ' script is attached to the box on that request.
        If PreviousUIData.ContainsKey(BirthDate1.ID)
            BirthDate1.Text = PreviousUIData(BirthDate1.ID).ToString()
        Else
				
				' The current culture's short date pattern is passed with single quotes removed
				' and then lower-cased. For example, M/d/yyyy becomes m/d/yyyy, and a pattern
				' containing 'x' loses its quotes so it cannot end the quoted script string.
				BirthDate1.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" + _
                 System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower + "')")
				
        
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.BirthDateSpecified Then
				BirthDate1.Text = Me.DataSource.Format(EmployeesTable.BirthDate)
        Else
				
                BirthDate1.Text = EmployeesTable.BirthDate.Format(EmployeesTable.BirthDate.DefaultValue)
        
        End If
        End If
                


    End Sub

    
    ''' <summary>
    ''' Same three-way precedence as SetAddress1, reading CitySpecified and the City column.
    ''' </summary>
    Public Overridable Sub SetCity1()
		
                
        If PreviousUIData.ContainsKey(City1.ID)
            City1.Text = PreviousUIData(City1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
				City1.Text = Me.DataSource.Format(EmployeesTable.City)
        Else
				
                City1.Text = EmployeesTable.City.Format(EmployeesTable.City.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetCountry1()
		
                
        If PreviousUIData.ContainsKey(Country1.ID)
            Country1.Text = PreviousUIData(Country1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CountrySpecified Then
				Country1.Text = Me.DataSource.Format(EmployeesTable.Country)
        Else
				
                Country1.Text = EmployeesTable.Country.Format(EmployeesTable.Country.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetEmailAddress1()
		
                
        If PreviousUIData.ContainsKey(EmailAddress1.ID)
            EmailAddress1.Text = PreviousUIData(EmailAddress1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
				EmailAddress1.Text = Me.DataSource.Format(EmployeesTable.EmailAddress)
        Else
				
                EmailAddress1.Text = EmployeesTable.EmailAddress.Format(EmployeesTable.EmailAddress.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetExtension1()
		
                
        If PreviousUIData.ContainsKey(Extension1.ID)
            Extension1.Text = PreviousUIData(Extension1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ExtensionSpecified Then
				Extension1.Text = Me.DataSource.Format(EmployeesTable.Extension)
        Else
				
                Extension1.Text = EmployeesTable.Extension.Format(EmployeesTable.Extension.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetFirstName1()
		
                
        If PreviousUIData.ContainsKey(FirstName1.ID)
            FirstName1.Text = PreviousUIData(FirstName1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstNameSpecified Then
				FirstName1.Text = Me.DataSource.Format(EmployeesTable.FirstName)
        Else
				
                FirstName1.Text = EmployeesTable.FirstName.Format(EmployeesTable.FirstName.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetHireDate1()
		
                
        If PreviousUIData.ContainsKey(HireDate1.ID)
            HireDate1.Text = PreviousUIData(HireDate1.ID).ToString()
        Else
				
				' Mirrors SetBirthDate1. The same keyup date script is attached only when no
				' PreviousUIData entry exists.
				HireDate1.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" + _
                 System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower + "')")
				
        
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HireDateSpecified Then
				HireDate1.Text = Me.DataSource.Format(EmployeesTable.HireDate)
        Else
				
                HireDate1.Text = EmployeesTable.HireDate.Format(EmployeesTable.HireDate.DefaultValue)
        
        End If
        End If
                


    End Sub

    
    Public Overridable Sub SetHomePhone1()
		
                
        If PreviousUIData.ContainsKey(HomePhone1.ID)
            HomePhone1.Text = PreviousUIData(HomePhone1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
				HomePhone1.Text = Me.DataSource.Format(EmployeesTable.HomePhone)
        Else
				
                HomePhone1.Text = EmployeesTable.HomePhone.Format(EmployeesTable.HomePhone.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetLastName1()
		
                
        If PreviousUIData.ContainsKey(LastName1.ID)
            LastName1.Text = PreviousUIData(LastName1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastNameSpecified Then
				LastName1.Text = Me.DataSource.Format(EmployeesTable.LastName)
        Else
				
                LastName1.Text = EmployeesTable.LastName.Format(EmployeesTable.LastName.DefaultValue)
        
        End If
                


    End Sub

    
    ''' <summary>
    ''' The editor control is written through Value rather than Text. DefaultLanguage is set in
    ''' every branch to the current thread's UI culture name, for example "en-US".
    ''' </summary>
    Public Overridable Sub SetNotes1()
		
                
        If PreviousUIData.ContainsKey(Notes1.ID)
                Notes1.DefaultLanguage =  System.Threading.Thread.CurrentThread.CurrentUICulture.Name
            Notes1.Value = PreviousUIData(Notes1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.NotesSpecified Then
				Notes1.Value = Me.DataSource.Format(EmployeesTable.Notes)
                Notes1.DefaultLanguage =  System.Threading.Thread.CurrentThread.CurrentUICulture.Name
        Else
                 Notes1.DefaultLanguage =  System.Threading.Thread.CurrentThread.CurrentUICulture.Name
            Notes1.Value = EmployeesTable.Notes.Format(EmployeesTable.Notes.DefaultValue)
        End If
                


    End Sub

    
    ''' <summary>
    ''' The stored password is formatted into Password1.Text. If the box uses Password text mode,
    ''' ASP.NET does not render Text back to the browser, and GetPassword1 treats a blank entry in
    ''' that mode as no change.
    ''' </summary>
    Public Overridable Sub SetPassword1()
		
                
        If PreviousUIData.ContainsKey(Password1.ID)
            Password1.Text = PreviousUIData(Password1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PasswordSpecified Then
				Password1.Text = Me.DataSource.Format(EmployeesTable.Password)
        Else
				
                Password1.Text = EmployeesTable.Password.Format(EmployeesTable.Password.DefaultValue)
        
        End If
                


    End Sub
    
    ''' <summary>
    ''' The thumbnail is shown only when the record has a Photo; PreviousUIData is not consulted
    ''' here. The table, column and id values are passed through Page.Encrypt before going into the
    ''' image URL and the hover script. The hover script uses GetID.ToString() URL-encoded, while
    ''' the image URL uses GetID.ToXmlString().
    ''' </summary>
    Public Overridable Sub SetPhotoImage1()
		
            
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
			    PhotoImage1.Attributes.Add("onclick", "gPersist=true;")
                PhotoImage1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                PhotoImage1.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Employees") & "\"", \""" & Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString())) & "\"", \""" & Page.Encrypt("Photo") & "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
			PhotoImage1.ImageUrl = Me.DataSource.FormatImageUrl(EmployeesTable.Photo, Page.Encrypt("Employees"), Page.Encrypt("Photo"), Page.Encrypt(Me.DataSource.GetID.ToXmlString()),50)
			PhotoImage1.Visible = True
        Else
			PhotoImage1.Visible = False			   
        End If
                


    End Sub

    
    Public Overridable Sub SetPostalCode1()
		
                
        If PreviousUIData.ContainsKey(PostalCode1.ID)
            PostalCode1.Text = PreviousUIData(PostalCode1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PostalCodeSpecified Then
				PostalCode1.Text = Me.DataSource.Format(EmployeesTable.PostalCode)
        Else
				
                PostalCode1.Text = EmployeesTable.PostalCode.Format(EmployeesTable.PostalCode.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetRegion1()
		
                
        If PreviousUIData.ContainsKey(Region1.ID)
            Region1.Text = PreviousUIData(Region1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RegionSpecified Then
				Region1.Text = Me.DataSource.Format(EmployeesTable.Region)
        Else
				
                Region1.Text = EmployeesTable.Region.Format(EmployeesTable.Region.DefaultValue)
        
        End If
                


    End Sub

    
    Public Overridable Sub SetTitle1()
		
                
        If PreviousUIData.ContainsKey(Title1.ID)
            Title1.Text = PreviousUIData(Title1.ID).ToString()
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.TitleSpecified Then
				Title1.Text = Me.DataSource.Format(EmployeesTable.Title)
        Else
				
                Title1.Text = EmployeesTable.Title.Format(EmployeesTable.Title.DefaultValue)
        
        End If
                


    End Sub

    
    ''' <summary>
    ''' There are four cases. A PreviousUIData entry wins, even one holding Nothing, which leaves
    ''' the list unselected. Next comes the record's specified value. A created record with no value
    ''' also gets no selection, and only an uncreated record gets the column default. Every branch
    ''' rebuilds the list and passes 100 as maxItems.
    ''' </summary>
    Public Overridable Sub SetTitleOfCourtesy1()
		
                
        If PreviousUIData.ContainsKey(TitleOfCourtesy1.ID)
            If PreviousUIData(TitleOfCourtesy1.ID) Is Nothing Then
                PopulateTitleOfCourtesy1DropDownList(Nothing, 100)
            Else
                PopulateTitleOfCourtesy1DropDownList(PreviousUIData(TitleOfCourtesy1.ID).ToString(), 100)
            End If
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.TitleOfCourtesySpecified Then
            PopulateTitleOfCourtesy1DropDownList(Me.DataSource.TitleOfCourtesy, 100)
        Else If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
            PopulateTitleOfCourtesy1DropDownList(Nothing, 100)
        Else
            PopulateTitleOfCourtesy1DropDownList(EmployeesTable.TitleOfCourtesy.DefaultValue, 100)
        End If
                


    End Sub

                    
    ''' <summary>
    ''' The formula is evaluated against the record that is passed in or, when none is, against this
    ''' row's DataSource, with this row as the calling control. A Nothing result becomes an empty
    ''' string. With a format, the result goes through BaseFormulaUtils.Format; otherwise ToString
    ''' is used.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format as String = Nothing) As String
		dim evaluator as FormulaEvaluator = new FormulaEvaluator()

        If (dataSourceForEvaluate Is Nothing) Then
            evaluator.DataSource = Me.DataSource
        Else
            evaluator.DataSource = dataSourceForEvaluate
        End If

		evaluator.CallingControl() = Me
		
        Dim result as Object = evaluator.Evaluate(formula)
        If result Is Nothing Then
            return ""
        End If

        If Not format Is Nothing Then
            return ValraNix.Data.BaseFormulaUtils.Format(result, format)
        Else
            return result.ToString()
        End If
    End Function

    ''' <summary>
    ''' An empty overridable hook that Control_PreRender calls on every request before it decides
    ''' whether to rebind.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
      
          
    End Sub
    
   
    Public Overridable Sub SaveData()

        ' The SaveData method loads the data from the DataSource, calls the GetUIData method to
        ' loads the UI data into the DataSource, validates the DataSource (by calling the  
        ' Validate method) and then saves the data from the DataSource to the database.
 		
		' 1. Load the existing record from the database. Since we save the entire record, this ensures 
		' that fields that are not displayed also properly initialized.
		Me.LoadData()
        ' The parent record control is found by searching the whole page for the ID
        ' EmployeesRecordControl, not by walking up from this row. If its record is not loaded
        ' yet, it is loaded here so its key can be read.
        Dim parentCtl As EmployeesRecordControl = CType( _
            Me.Page.FindControlRecursively("EmployeesRecordControl"),  _
              EmployeesRecordControl)
        If Not IsNothing(parentCtl) AndAlso IsNothing(parentCtl.DataSource) Then
            parentCtl.LoadData()
        End If
        If (IsNothing(parentCtl) OrElse IsNothing(parentCtl.DataSource)) Then
            ' If this is an isolated edit, throw an error
            Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
        End If
        ' Copying the parent's EmployeeID into ReportsTo ties every record saved from this row to
        ' the parent record shown on the page. Any value posted for ReportsTo is irrelevant
        ' because no control here writes that field.
        Me.DataSource.ReportsTo = parentCtl.DataSource.EmployeeID

        
		' 2. Validate the data.  The Validate method is in charge of validating the UI data, so
		' it ensure that any fields where the user provides data are valid.
		Me.Validate
     
		' 3. Set the values in the record with data from UI controls.  The GetUIData method
		' calls the Get method for each of the user interface controls.
		Me.GetUIData()
        
		' 4. Save in the database.
       	' We should not save the record if the data did not change.  This
       	' will save a database hit and avoid triggering any database triggers.
		If Me.DataSource.IsAnyValueChanged Then 
			' Save record to database but do not commit.
			' Auto generated ids are available after saving for use by child (dependent) records.
			Me.DataSource.Save
			' The enclosing EmployeesTableControl is found by walking up the control tree and
			' flagged. In this row, the same pair of flags makes Control_PreRender call LoadData
			' and DataBind.
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
		End If
      	' The row's own flags are set even when nothing changed and no save happened, so
      	' Control_PreRender rereads and rebinds the row either way.
      	Me.DataChanged = True
        Me.ResetData = True
    End Sub
    
    ''' <summary>
    ''' Copies every input into DataSource with one Get call per column, including Photo1, which is
    ''' read from a file upload. Each Get assumes DataSource is set; SaveData ensures this, because
    ''' LoadData always assigns a record.
    ''' </summary>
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
    
    
    ' Get the data from the Address1 control, do the necessary validation and then save it in
    ' in the Address field in the Employees table.
    Public Overridable Sub GetAddress1()

			
               
        Me.DataSource.Parse(Address1.Text, EmployeesTable.Address)
    End Sub
    
    ' Get the data from the BirthDate1 control, do the necessary validation and then save it in
    ' in the BirthDate field in the Employees table.
    Public Overridable Sub GetBirthDate1()

			
               
        Me.DataSource.Parse(BirthDate1.Text, EmployeesTable.BirthDate)
    End Sub
    
    ' Get the data from the City1 control, do the necessary validation and then save it in
    ' in the City field in the Employees table.
    Public Overridable Sub GetCity1()

			
               
        Me.DataSource.Parse(City1.Text, EmployeesTable.City)
    End Sub
    
    ' Get the data from the Country1 control, do the necessary validation and then save it in
    ' in the Country field in the Employees table.
    Public Overridable Sub GetCountry1()

			
               
        Me.DataSource.Parse(Country1.Text, EmployeesTable.Country)
    End Sub
    
    ' Get the data from the EmailAddress1 control, do the necessary validation and then save it in
    ' in the EmailAddress field in the Employees table.
    Public Overridable Sub GetEmailAddress1()

			
               
        Me.DataSource.Parse(EmailAddress1.Text, EmployeesTable.EmailAddress)
    End Sub
    
    ' Get the data from the Extension1 control, do the necessary validation and then save it in
    ' in the Extension field in the Employees table.
    Public Overridable Sub GetExtension1()

			
               
        Me.DataSource.Parse(Extension1.Text, EmployeesTable.Extension)
    End Sub
    
    ' Get the data from the FirstName1 control, do the necessary validation and then save it in
    ' in the FirstName field in the Employees table.
    Public Overridable Sub GetFirstName1()

			
               
        Me.DataSource.Parse(FirstName1.Text, EmployeesTable.FirstName)
    End Sub
    
    ' Get the data from the HireDate1 control, do the necessary validation and then save it in
    ' in the HireDate field in the Employees table.
    Public Overridable Sub GetHireDate1()

			
               
        Me.DataSource.Parse(HireDate1.Text, EmployeesTable.HireDate)
    End Sub
    
    ' Get the data from the HomePhone1 control, do the necessary validation and then save it in
    ' in the HomePhone field in the Employees table.
    Public Overridable Sub GetHomePhone1()

			
               
        Me.DataSource.Parse(HomePhone1.Text, EmployeesTable.HomePhone)
    End Sub
    
    ' Get the data from the LastName1 control, do the necessary validation and then save it in
    ' in the LastName field in the Employees table.
    Public Overridable Sub GetLastName1()

			
               
        Me.DataSource.Parse(LastName1.Text, EmployeesTable.LastName)
    End Sub
    
    ' Get the data from the Notes1 control, do the necessary validation and then save it in
    ' in the Notes field in the Employees table.
    Public Overridable Sub GetNotes1()

			
               
        Me.DataSource.Parse(Notes1.Value, EmployeesTable.Notes)
    End Sub
    
    ' Get the data from the Password1 control, do the necessary validation and then save it in
    ' in the Password field in the Employees table.
    Public Overridable Sub GetPassword1()

			
			' A blank entry in password mode leaves the stored password untouched. Otherwise the
			' trimmed entry is compared with the formatted stored value, and Parse runs only when
			' they differ, receiving the untrimmed text. For example, a box still holding the
			' stored text writes nothing, so this field does not make IsAnyValueChanged true.
			If Password1.TextMode = TextBoxMode.Password AndAlso Me.Password1.Text.Trim() = "" Then
				' Do nothing
			Else
    			Dim currentPasswordVal as String =  Me.DataSource.Format(EmployeesTable.Password)
    			If Not Me.Password1.Text.Trim() = currentPasswordVal Then
    				Me.DataSource.Parse(Password1.Text, EmployeesTable.Password)
    			End If
    		End If

    End Sub
    
    ' Get the data from the Photo1 control, do the necessary validation and then save it in
    ' in the Photo field in the Employees table.
    Public Overridable Sub GetPhoto1()

			
		' The photo is replaced only when a file was posted with a non-empty name and a content
		' length above zero. An empty upload leaves the record's Photo as it was.
		If Not Me.Photo1.PostedFile Is Nothing AndAlso Me.Photo1.PostedFile.FileName.Length > 0
			If Me.Photo1.PostedFile.ContentLength > 0
				Me.DataSource.Parse( BaseClasses.Utils.MiscUtils.GetFileContent(Me.Photo1.PostedFile), EmployeesTable.Photo)
			End If
		End If


    End Sub
    
    ' Get the data from the PostalCode1 control, do the necessary validation and then save it in
    ' in the PostalCode field in the Employees table.
    Public Overridable Sub GetPostalCode1()

			
               
        Me.DataSource.Parse(PostalCode1.Text, EmployeesTable.PostalCode)
    End Sub
    
    ' Get the data from the Region1 control, do the necessary validation and then save it in
    ' in the Region field in the Employees table.
    Public Overridable Sub GetRegion1()

			
               
        Me.DataSource.Parse(Region1.Text, EmployeesTable.Region)
    End Sub
    
    ' Get the data from the Title1 control, do the necessary validation and then save it in
    ' in the Title field in the Employees table.
    Public Overridable Sub GetTitle1()

			
               
        Me.DataSource.Parse(Title1.Text, EmployeesTable.Title)
    End Sub
    
    ' Get the data from the TitleOfCourtesy1 control, do the necessary validation and then save it in
    ' in the TitleOfCourtesy field in the Employees table.
    Public Overridable Sub GetTitleOfCourtesy1()

			
        ' The selection is read from the page request through GetValueSelectedPageRequest rather
        ' than from TitleOfCourtesy1.SelectedValue.
        Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(TitleOfCourtesy1) _
            , EmployeesTable.TitleOfCourtesy)
    End Sub
    

    ''' <summary>
    ''' Returns Nothing, so a row adds no filter; its record is located through RecordUniqueId
    ''' instead.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
    
      
 
        return Nothing
	
	End Function
	
    
    Public Overridable Sub Validate()
    
        'Add custom validation here by overriding this method in EmployeesTableControlRow.
    
    End Sub
    
    
        
    ''' <summary>
    ''' A row that was never saved has no key, so nothing is deleted. Otherwise the XML key in
    ''' RecordUniqueId is turned back into a KeyValue and the record is deleted from the table at
    ''' once, and then the parent table control is flagged to reload.
    ''' </summary>
    Public Overridable Sub Delete()
    
        If Me.IsNewRecord Then
            Return
        End If
      
		

   		Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        EmployeesTable.DeleteRecord(pkValue)

		CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
		CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
	End Sub
    
    
    ''' <summary>
    ''' The work runs inside a transaction that the Finally block always ends. When the page has an
    ''' error, rebinding is skipped, so the controls keep what was posted. Otherwise a page refresh
    ''' or either flag reloads and rebinds. Any exception is shown as a client alert instead of
    ''' propagating.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
                       
        Try
             DbUtils.StartTransaction
            Me.RegisterPostback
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
    
    
    ''' <summary>
    ''' Restores the two values that SaveViewState stored as strings. A missing or blank entry
    ''' leaves the initial values, IsNewRecord True and CheckSum Nothing. Boolean.Parse accepts the
    ''' "True" and "False" text that ToString produced.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

    	Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
			If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
				Me.IsNewRecord = Boolean.Parse(isNewRecord)
		End If
      
		Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
			If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
				Me.CheckSum = myCheckSum
      End If

        
    End Sub
    
    ''' <summary>
    ''' The values are written into ViewState before the base call, so they are part of the state
    ''' object that the base call returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
   		ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        
		ViewState("CheckSum") = Me.CheckSum
     
    
        Return MyBase.SaveViewState()
    End Function    
   
  
    ' Generate the where clause to be used to populate list of items for the ListRecordsControl
    ' attached to TitleOfCourtesy1DropDownList
    Public Overridable Function CreateWhereClause_TitleOfCourtesy1DropDownList() As WhereClause

        ' The empty clause adds no condition. The list itself is filled from fixed permitted
        ' values in PopulateTitleOfCourtesy1DropDownList.
        Dim wc As WhereClause = New WhereClause()
        
        
        Return wc
    End Function

    ''' <summary>
    ''' Rebuilds the list from scratch: first a localized please-select item valued
    ''' "--PLEASE_SELECT--", then the permitted values. A non-blank selectedValue is matched by
    ''' value first and then by display text. If neither matches, it is appended as a selected item,
    ''' shown through the column's Format or as itself when that is blank. For example, "Prof." is
    ''' not among the five permitted values, so it is added as a sixth, selected choice.
    ''' </summary>
    Protected Overridable Sub PopulateTitleOfCourtesy1DropDownList(ByVal selectedValue As String, ByVal maxItems as Integer)

		
            TitleOfCourtesy1.Items.Clear()
            TitleOfCourtesy1.Items.Add(new ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            ' The permitted values are given as one string of single-quoted, comma-separated
            ' entries.
            BaseClasses.Utils.MiscUtils.PopulatePermittedValues(TitleOfCourtesy1, "'Dr.','Mr.','Miss','Mrs.','Ms.'")

            If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
            	If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(TitleOfCourtesy1, selectedValue) AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(TitleOfCourtesy1, selectedValue) Then
            		Dim selectedDisplay As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
                	If selectedDisplay Is Nothing OrElse selectedDisplay.Trim = "" Then
                		selectedDisplay = selectedValue
            		End If
            		Dim selectedListItem As ListItem = new ListItem(selectedDisplay, selectedValue)
                	selectedListItem.Selected = True
                	TitleOfCourtesy1.Items.Add(selectedListItem)
            	End If
            End If
        
    End Sub
    
    ''' <summary>
    ''' The record is not deleted here. A saved row is added to the parent table's deleted-record
    ''' list and hidden, while a new row is only hidden. Nothing happens on a page refresh or when
    ''' no parent table is found. On error, the transaction is rolled back, ErrorOnPage is set so
    ''' PreRender skips rebinding, and the message is shown as an alert.
    ''' </summary>
    Public Overridable Sub EmployeesRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
            DbUtils.StartTransaction
            If Not Page.IsPageRefresh Then
            
                Dim parentCtl as EmployeesTableControl = CType( _
                    BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"),  _
                      EmployeesTableControl)
                If Not IsNothing(parentCtl) Then
                    If Not Me.IsNewRecord Then
                        parentCtl.AddToDeletedRecordIds(CType(CObj(Me), EmployeesTableControlRow))
                    End If
                    Me.Visible = False
                End If
            End If
            Page.CommitTransaction(sender)
  
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True
    
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
    
    ''' <summary>
    ''' Acts only when the list holds more than the placeholder. A posted value that matches neither
    ''' a value nor a display text is appended as a selected item, using the same rule as
    ''' PopulateTitleOfCourtesy1DropDownList, so a value outside the list survives the postback.
    ''' </summary>
    Protected Overridable Sub TitleOfCourtesy1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        
            If (TitleOfCourtesy1.Items.Count > 1)
            Dim selectedValue As String = BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(TitleOfCourtesy1)
    		If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedValue(TitleOfCourtesy1, selectedValue) AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(TitleOfCourtesy1, selectedValue) Then
                    Dim selectedDisplay As String = EmployeesTable.TitleOfCourtesy.Format(selectedValue)
                	If selectedDisplay Is Nothing OrElse selectedDisplay.Trim = "" Then
                		selectedDisplay = selectedValue
            		End If
                Dim selectedListItem As ListItem = new ListItem(selectedDisplay, selectedValue)
                	selectedListItem.Selected = True
                	TitleOfCourtesy1.Items.Add(selectedListItem)
                End If
            End If
        
    End Sub
    
    ''' <summary>
    ''' These TextChanged handlers are empty overridable hooks wired in Control_Load, so the base
    ''' row does nothing when text changes.
    ''' </summary>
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
    

    
    #Region "Helper Properties"
    
    ''' <summary>
    ''' Keyed by control ID. Every Set method except SetPhotoImage1 checks this table before the
    ''' record, and an entry found here replaces the record's value. It starts empty, so by default
    ''' every control is filled from the record or the column default.
    ''' </summary>
    Public Overridable Property PreviousUIData As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set
            Me._PreviousUIData = value
        End Set
    End Property
    Private _PreviousUIData As Hashtable = New Hashtable()

    Public Overridable Property IsNewRecord As Boolean 
        Get
            Return Me._IsNewRecord
        End Get
        Set 
            Me._IsNewRecord = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as True and stays True until DataBind sees a created record or LoadViewState restores
    ''' False.
    ''' </summary>
    Private _IsNewRecord As  Boolean  = True

    Public Overridable Property DataChanged As Boolean 
        Get
            Return Me._DataChanged
        End Get
        Set 
            Me._DataChanged = value
        End Set
    End Property
    ''' <summary>
    ''' Not kept in view state, so the flag begins each request as False. SaveData sets it, and
    ''' Control_PreRender reads it to decide whether to rebind.
    ''' </summary>
    Private _DataChanged As  Boolean  = False

    Public Overridable Property ResetData As Boolean 
        Get
            Return Me._ResetData
        End Get
        Set 
            Me._ResetData = value
        End Set
    End Property
    ''' <summary>
    ''' Works like DataChanged: per request only, set by SaveData, and read in Control_PreRender.
    ''' </summary>
    Private _ResetData As  Boolean  = False

    ''' <summary>
    ''' Stored directly in view state rather than in a field, so it survives postbacks without help
    ''' from LoadViewState. It is Nothing until DataBind binds a created record or a caller sets it.
    ''' </summary>
    Public Property RecordUniqueId As String
        Get
            Return CType(Me.ViewState("BaseEmployeesTableControlRow_Rec"), String)
        End Get
        Set
            Me.ViewState("BaseEmployeesTableControlRow_Rec") = Value
        End Set
    End Property

    ''' <summary>
    ''' Not persisted. It is Nothing at the start of every request until LoadData or a caller
    ''' assigns a record.
    ''' </summary>
    Public Property DataSource As EmployeesRecord
        Get
            Return Me._DataSource
        End Get
        Set
            Me._DataSource = value
        End Set
    End Property
    Private _DataSource As EmployeesRecord = Nothing

   ''' <summary>
   ''' Held in a field during the request and carried across postbacks by SaveViewState and
   ''' LoadViewState under the key "CheckSum".
   ''' </summary>
   Public Overridable Property CheckSum As String
       Get
           Return Me._checkSum
       End Get
       Set
           Me._checkSum = value
       End Set
   End Property
   Private _checkSum As String

    ''' <summary>
    ''' These paging values live in fields only and are not written to view state. Their defaults
    ''' are 1 for TotalPages, 0 for PageIndex and False for DisplayLastPage.
    ''' </summary>
    Public Property TotalPages As Integer
      Get
         Return Me._TotalPages
      End Get
      Set
         Me._TotalPages = value
      End Set
   End Property
   Private _TotalPages As Integer = 1

    Public Overloads Property PageIndex As Integer
      Get
         Return Me._PageIndex
      End Get
      Set
         Me._PageIndex = value
      End Set
   End Property
   Private _PageIndex As Integer = 0

    Public Overloads Property DisplayLastPage As Boolean
      Get
         Return Me._DisplayLastPage
      End Get
      Set
         Me._DisplayLastPage = value
      End Set
   End Property
   Private _DisplayLastPage As boolean = False

    ''' <summary>
    ''' Each control property searches this row's control tree by ID on every access instead of
    ''' caching the result. CType throws if the control found under that ID is of another type.
    ''' </summary>
    Public ReadOnly Property Address1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property BirthDate1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDate1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property City1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property Country1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property EmailAddress1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property EmployeesRecordRowSelection1() As CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordRowSelection1"), CheckBox)
        End Get
    End Property
        
    Public ReadOnly Property EmployeesRowDeleteButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRowDeleteButton"), ImageButton)
        End Get
    End Property
        
    Public ReadOnly Property Extension1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Extension1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property FirstName1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property HireDate1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDate1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property HomePhone1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property LastName1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName1"), TextBox)
        End Get
    End Property
        
    ''' <summary>
    ''' Typed as the editor control rather than a TextBox, which is why SetNotes1 and GetNotes1 use
    ''' Value.
    ''' </summary>
    Public ReadOnly Property Notes1() As FredCK.FCKeditorV2.FCKeditor
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Notes1"), FredCK.FCKeditorV2.FCKeditor)
        End Get
    End Property
        
    Public ReadOnly Property Password1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Password1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property Photo1() As FileUpload
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo1"), FileUpload)
        End Get
    End Property
        
    Public ReadOnly Property PhotoImage1() As System.Web.UI.WebControls.Image
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage1"), System.Web.UI.WebControls.Image)
        End Get
    End Property
        
    Public ReadOnly Property PostalCode1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property Region1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property Title1() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1"), TextBox)
        End Get
    End Property
        
    Public ReadOnly Property TitleOfCourtesy1() As DropDownList
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy1"), DropDownList)
        End Get
    End Property

#End Region
  
    
#Region "Helper Functions"
    
    ''' <summary>
    ''' Delegates to the page and passes this row, so expressions in the URL are evaluated against
    ''' this row's data.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        
		Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    ''' <summary>
    ''' Any exception from GetRecord is discarded. A missing record matters only when the url
    ''' contains "{", and then a localized error is thrown. For example, a url with no "{" is passed
    ''' on with rec Nothing, while any url containing "{" throws when no record is available.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        
          
        Dim rec As EmployeesRecord = Nothing
        Try
            rec = Me.GetRecord
        Catch ignore As Exception
        End Try
		If rec Is Nothing AndAlso url.IndexOf("{") >= 0
            ' Localization.
			Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
        End If
        ' Calls the four-argument overload with the record inserted.
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
       
    ''' <summary>
    ''' The in-memory DataSource is preferred. Otherwise the record is read by RecordUniqueId
    ''' without being stored in DataSource, and Nothing is returned when neither exists. Unlike
    ''' LoadData, this method does not screen out an empty or whitespace-only id.
    ''' </summary>
    Public Overridable Function GetRecord() As EmployeesRecord
        
        If Not Me.DataSource Is Nothing Then
              
            Return Me.DataSource
        End If
         
        If Not Me.RecordUniqueId Is Nothing Then
            Return BaseEmployeesTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        Return Nothing
    End Function

#End Region

#Region "Properties"
		
		''' <summary>
		''' Shadows the base Page with a cast to BaseApplicationPage, so calls such as
		''' GetResourceValue, Encrypt and the transaction methods reach the application page. CType
		''' throws if the hosting page is of another type.
		''' </summary>
		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get 
				Return CType(MyBase.Page, BaseApplicationPage)
			End Get
		End Property
        
#End Region

  
End Class

#End Region

  
End Namespace
