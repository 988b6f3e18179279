' Displays one employee record, read-only, inside a row of an orders table. CreateWhereClause
' builds a filter from the EmployeeID of the parent OrdersTableControlRow, LoadData reads the
' matching employee into DataSource, and DataBind pushes each field into Literal and Image
' controls through the Set methods. On PreRender, inside a database transaction, the data is
' reloaded and rebound when the page was refreshed or when DataChanged or ResetData was set; any
' exception is shown as a script alert. SaveData reuses LoadData, needs a parent order record, and
' saves only when the record reports a changed value. IsNewRecord, CheckSum and the record key
' round-trip through view state, and the employee filter key is also kept in session for the
' type-ahead where clause.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Utils
Imports System.Collections.Generic
Imports ValraNix.Business
Imports ValraNix.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Data.SqlExpressions
Imports BaseClasses.Data
Imports BaseClasses
Imports System.Web.Security
Imports System.Text.RegularExpressions
Imports BaseClasses.Web.UI.WebControls
Imports ValraNix.Data.Formula
Imports ValraNix.UI.Controls.ShowOrdersRecordInSeparateColumn


#End Region

  
Namespace Controls.ShowOrdersRecordInSeparateColumn

''' <summary>
''' Every behavior is an Overridable member, so a subclass can replace one step (load, bind, a
''' single field, validate, save) and keep the rest of this class.
''' </summary>
Public Class BaseEmployeesRecordControl
        Inherits BaseApplicationRecordControl


#Region "Section 1: Do not modify this section."

        ''' <summary>
        ''' Wired to Init but empty. An override here runs before this class loads any record.
        ''' </summary>
        Protected Overridable Sub Control_Init(sender As Object, e As EventArgs) Handles MyBase.Init
                
        End Sub

        ''' <summary>
        ''' Wired to Load but empty. The reload in this class happens later, in Control_PreRender.
        ''' </summary>
        Protected Overridable Sub Control_Load(sender As Object, e As EventArgs) Handles MyBase.Load
                
        
        End Sub

        ''' <summary>
        ''' The result depends on CreateWhereClause. With no query (no parent order or no
        ''' EmployeeID), DataSource becomes a blank EmployeesRecord and the panel is hidden. If the
        ''' query finds nothing, the where clause is switched off and the panel hidden, but
        ''' DataSource is not replaced. Otherwise the first match is read again by its key.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database
            Dim wc As WhereClause = CreateWhereClause()

            ' The panel is found by ID anywhere below this control. If it is absent, every
            ' visibility change is skipped instead of failing.
            Dim panelControl As Panel = CType(Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordControlPanel"), Panel)
            If Not panelControl Is Nothing Then
                ' Shown first so that a panel hidden on an earlier load reappears when a match is
                ' found. Each early return below hides it again.
                panelControl.Visible = True
            End If

            ' Without a where clause, show a new, empty record.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' A blank record still gives DataBind something to format, so each text field
                ' shows its column default. IsCreated stays False, which keeps IsNewRecord True.
                Me.DataSource = New ValraNix.Business.EmployeesRecord()

                If Not panelControl Is Nothing Then
                    panelControl.Visible = False
                End If

                Return
            End If

            ' Retrieve the record from the database.
            Dim recList() As ValraNix.Business.EmployeesRecord = ValraNix.Business.EmployeesTable.GetRecords(wc, Nothing, 0, 2)
            ' On this path DataSource keeps whatever an earlier load put there. SaveData depends
            ' on the hidden panel to skip saving.
            If recList.Length = 0 Then
                ' No record matches the where clause.
                wc.RunQuery = False

                If Not panelControl Is Nothing Then
                    panelControl.Visible = False
                End If

                Return
            End If

            ' The first hit is fetched again through GetRecord using the XML form of its key. Only
            ' recList(0) is used, even when more rows came back.
            Me.DataSource = ValraNix.Business.EmployeesTable.GetRecord(recList(0).GetID.ToXmlString(), True)
        End Sub


        ''' <summary>
        ''' Fills every display control from DataSource, then sets IsNewRecord and RecordUniqueId
        ''' from whether the record already exists. Call LoadData first. With no DataSource, nothing
        ''' after the base call runs, and both values keep what they held before.
        ''' </summary>
        Public Overrides Sub DataBind()
        
          MyBase.DataBind()

          ' Make sure that the DataSource is initialized.
          If Me.DataSource Is Nothing Then
              ' The base DataBind has already run at this point, so child controls are bound even
              ' when this control returns early.
              Return
          End If


          ' Call the Set methods for each controls on the panel
          SetAddress1()
          SetBirthDate()
          SetCity1()
          SetCountry1()
          SetExtension()
          SetFirstName()
          SetHireDate()
          SetHomePhone()
          SetLastName()
          SetNotes()
          ' Photo is the only field that switches visibility instead of writing text.
          SetPhoto()
          SetPostalCode1()
          SetRegion1()
          SetTitle()
          SetTitleOfCourtesy()

          ' Starts as new and is cleared only for a record that IsCreated. The blank record from
          ' LoadData therefore stays new, and Delete then does nothing.
          Me.IsNewRecord = True
          
          If Me.DataSource.IsCreated Then
            
            Me.IsNewRecord = False
          
            ' This key is kept in view state. Delete and GetRecord rely on it on later postbacks,
            ' when DataSource is Nothing again.
            Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
          End If
          
        End Sub

				   
	  ' SetAddress1 Method 
	  public overridable sub SetAddress1()
    ' Every text Set method follows this pattern. A specified value is formatted by the record and
    ' HTML-encoded before going into the Literal. Otherwise the column's DefaultValue is formatted
    ' and written without encoding. A blank result then becomes a non-breaking space, so the cell
    ' never renders empty.
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.AddressSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.Address)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.Address1.Text = formattedValue
      Else
      
          ' The default-value branch skips HtmlEncode, so the column's formatted default is
          ' written to the Literal exactly as returned.
          Me.Address1.Text = ValraNix.Business.EmployeesTable.Address.Format(ValraNix.Business.EmployeesTable.Address.DefaultValue)
    

      End If
      ' Trim makes whitespace-only text count as blank too; for example, "   " becomes "&nbsp;".
      If (Me.Address1.Text Is Nothing OrElse Me.Address1.Text.Trim = "") Then
         Me.Address1.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetBirthDate Method 
	  public overridable sub SetBirthDate()
    ' Same pattern as SetAddress1. No format string is passed here, so the date text comes
    ' entirely from the formatting the BirthDate column applies in the record's Format.
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.BirthDateSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.BirthDate)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.BirthDate.Text = formattedValue
      Else
      
          Me.BirthDate.Text = ValraNix.Business.EmployeesTable.BirthDate.Format(ValraNix.Business.EmployeesTable.BirthDate.DefaultValue)
    

      End If
      If (Me.BirthDate.Text Is Nothing OrElse Me.BirthDate.Text.Trim = "") Then
         Me.BirthDate.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetCity1 Method 
	  public overridable sub SetCity1()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.CitySpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.City)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.City1.Text = formattedValue
      Else
      
          Me.City1.Text = ValraNix.Business.EmployeesTable.City.Format(ValraNix.Business.EmployeesTable.City.DefaultValue)
    

      End If
      If (Me.City1.Text Is Nothing OrElse Me.City1.Text.Trim = "") Then
         Me.City1.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetCountry1 Method 
	  public overridable sub SetCountry1()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.CountrySpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.Country)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.Country1.Text = formattedValue
      Else
      
          Me.Country1.Text = ValraNix.Business.EmployeesTable.Country.Format(ValraNix.Business.EmployeesTable.Country.DefaultValue)
    

      End If
      If (Me.Country1.Text Is Nothing OrElse Me.Country1.Text.Trim = "") Then
         Me.Country1.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetExtension Method 
	  public overridable sub SetExtension()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.ExtensionSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.Extension)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.Extension.Text = formattedValue
      Else
      
          Me.Extension.Text = ValraNix.Business.EmployeesTable.Extension.Format(ValraNix.Business.EmployeesTable.Extension.DefaultValue)
    

      End If
      If (Me.Extension.Text Is Nothing OrElse Me.Extension.Text.Trim = "") Then
         Me.Extension.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetFirstName Method 
	  public overridable sub SetFirstName()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.FirstNameSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.FirstName)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.FirstName.Text = formattedValue
      Else
      
          Me.FirstName.Text = ValraNix.Business.EmployeesTable.FirstName.Format(ValraNix.Business.EmployeesTable.FirstName.DefaultValue)
    

      End If
      If (Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim = "") Then
         Me.FirstName.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetHireDate Method 
	  public overridable sub SetHireDate()
    ' Like SetBirthDate, the displayed date text comes from the HireDate column's own formatting.
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.HireDateSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.HireDate)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.HireDate.Text = formattedValue
      Else
      
          Me.HireDate.Text = ValraNix.Business.EmployeesTable.HireDate.Format(ValraNix.Business.EmployeesTable.HireDate.DefaultValue)
    

      End If
      If (Me.HireDate.Text Is Nothing OrElse Me.HireDate.Text.Trim = "") Then
         Me.HireDate.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetHomePhone Method 
	  public overridable sub SetHomePhone()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.HomePhoneSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.HomePhone)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.HomePhone.Text = formattedValue
      Else
      
          Me.HomePhone.Text = ValraNix.Business.EmployeesTable.HomePhone.Format(ValraNix.Business.EmployeesTable.HomePhone.DefaultValue)
    

      End If
      If (Me.HomePhone.Text Is Nothing OrElse Me.HomePhone.Text.Trim = "") Then
         Me.HomePhone.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetLastName Method 
	  public overridable sub SetLastName()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.LastNameSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.LastName)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.LastName.Text = formattedValue
      Else
      
          Me.LastName.Text = ValraNix.Business.EmployeesTable.LastName.Format(ValraNix.Business.EmployeesTable.LastName.DefaultValue)
    

      End If
      If (Me.LastName.Text Is Nothing OrElse Me.LastName.Text.Trim = "") Then
         Me.LastName.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetNotes Method 
	  public overridable sub SetNotes()
    ' The only text field that can emit markup built here instead of a fully encoded value. Long
    ' notes become a hover link and short ones are wrapped in a table.
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.NotesSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.Notes)
          
          ' A Nothing result from Format skips all shortening, so Nothing reaches Notes.Text and
          ' the blank check below turns it into "&nbsp;".
          If Not formattedValue Is Nothing
              ' len is the count of characters to show, capped at 100. maxLength is the length at
              ' which the popup link is used.
              Dim len As Integer
              Dim maxLength As Integer = 100
              len = formattedValue.Length
              If len > 100 Then
                len = 100
              End If
              ' Because len is capped at 100, any note of 100 or more characters has len = 100
              ' here and takes the "..." branch below. For example, a note of exactly 100
              ' characters shows all 100 followed by "...".
              If formattedValue.Length >= maxLength Then
                ' Over 100 characters, the note is cut to its first 100 characters, encoded for display,
                ' and shown as a link ending in "...". Hovering for 500 ms loads the full Notes
                ' field through PageMethods.GetRecordFieldValue. A note of exactly 100 characters
                ' also gets the link and popup, without "...", wrapped in a one-cell table.
                ' Example: a 250-character note shows 100 characters plus "...".
                formattedValue = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.EmployeesTable, ValraNix.Business") & "\"",\""" & HttpUtility.UrlEncode(DataSource.GetID.ToString()).Replace("\", "\\\\") & "\"", \""" & Page.Encrypt("Notes") & "\"", \""Notes\"", \""Notes\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, len))
                ' In the link just built, the table and field names pass through Page.Encrypt. The
                ' record ID is URL-encoded, and each backslash in it is replaced by four so it
                ' survives the nested JavaScript strings of the onmouseover attribute. 200, 300
                ' and the 500 ms delay go to the page's script functions as written.
                If len = 100
                  formattedValue = formattedValue & "..." & "</a>"
                Else
                  formattedValue = formattedValue & "</a>"
                  formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & formattedValue & "</td></tr></table>"
                End If
              Else
                ' Notes shorter than 100 characters get no popup link.
                If len = 100
                  formattedValue = NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, len))
                  formattedValue = formattedValue & "..."
                Else
                  ' The whole note is encoded with NetUtils.EncodeStringForHtmlDisplay and placed
                  ' in a borderless one-cell table. For example, a 40-character note renders as
                  ' that single cell.
                  formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & NetUtils.EncodeStringForHtmlDisplay(formattedValue) & "</td></tr></table>"
                End If
              End If
          End If
          ' Unlike the other fields, the value as a whole is not HtmlEncoded here; only the note
          ' text inside the generated markup was encoded.
          Me.Notes.Text = formattedValue
      Else
      
          Me.Notes.Text = ValraNix.Business.EmployeesTable.Notes.Format(ValraNix.Business.EmployeesTable.Notes.DefaultValue)
    

      End If
      If (Me.Notes.Text Is Nothing OrElse Me.Notes.Text.Trim = "") Then
         Me.Notes.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetPhoto Method 
	  public overridable sub SetPhoto()
    ' A specified photo becomes an image whose URL the record builds from the encrypted table
    ' name, field name and record key. Hovering for 500 ms requests the full image through
    ' PageMethods.GetImage.
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.PhotoSpecified
          ' onclick sets gPersist and onmouseout closes the rollover popup. Both are client
          ' functions that the page must provide.
          Me.Photo.Attributes.Add("onclick", "gPersist=true;")
          Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
          ' Here the record ID is URL-encoded and then encrypted. The image URL below instead
          ' encrypts the XML form of the key, so the two key strings are built differently.
          Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Employees") & "\"", \""" & Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString())) & "\"", \""" & Page.Encrypt("Photo") & "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);""," & "500);")
          Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(ValraNix.Business.EmployeesTable.Photo, Page.Encrypt("Employees"), Page.Encrypt("Photo"), Page.Encrypt(DataSource.GetID.ToXmlString()), CDbl(50))
          Me.Photo.Visible = True
      Else
      
        ' When no photo is specified, the image control is hidden rather than shown empty.
        Me.Photo.Visible = False
      End If
	  End Sub
    
	  ' SetPostalCode1 Method 
	  public overridable sub SetPostalCode1()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.PostalCodeSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.PostalCode)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.PostalCode1.Text = formattedValue
      Else
      
          Me.PostalCode1.Text = ValraNix.Business.EmployeesTable.PostalCode.Format(ValraNix.Business.EmployeesTable.PostalCode.DefaultValue)
    

      End If
      If (Me.PostalCode1.Text Is Nothing OrElse Me.PostalCode1.Text.Trim = "") Then
         Me.PostalCode1.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetRegion1 Method 
	  public overridable sub SetRegion1()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.RegionSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.Region)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.Region1.Text = formattedValue
      Else
      
          Me.Region1.Text = ValraNix.Business.EmployeesTable.Region.Format(ValraNix.Business.EmployeesTable.Region.DefaultValue)
    

      End If
      If (Me.Region1.Text Is Nothing OrElse Me.Region1.Text.Trim = "") Then
         Me.Region1.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetTitle Method 
	  public overridable sub SetTitle()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.TitleSpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.Title)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.Title.Text = formattedValue
      Else
      
          Me.Title.Text = ValraNix.Business.EmployeesTable.Title.Format(ValraNix.Business.EmployeesTable.Title.DefaultValue)
    

      End If
      If (Me.Title.Text Is Nothing OrElse Me.Title.Text.Trim = "") Then
         Me.Title.Text = "&nbsp;"
      End If
	  End Sub
    
	  ' SetTitleOfCourtesy Method 
	  public overridable sub SetTitleOfCourtesy()
    If Not Me.DataSource is Nothing AndAlso _
      Me.DataSource.TitleOfCourtesySpecified 
          Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.EmployeesTable.TitleOfCourtesy)
          
          formattedValue = HttpUtility.HtmlEncode(formattedValue)
          Me.TitleOfCourtesy.Text = formattedValue
      Else
      
          Me.TitleOfCourtesy.Text = ValraNix.Business.EmployeesTable.TitleOfCourtesy.Format(ValraNix.Business.EmployeesTable.TitleOfCourtesy.DefaultValue)
    

      End If
      If (Me.TitleOfCourtesy.Text Is Nothing OrElse Me.TitleOfCourtesy.Text.Trim = "") Then
         Me.TitleOfCourtesy.Text = "&nbsp;"
      End If
	  End Sub
    


        ''' <summary>
        ''' Empty hook for a subclass; nothing in this class calls it.
        ''' </summary>
        Public Overridable Sub ResetControl()
          
        End Sub

        ''' <summary>
        ''' Evaluates a formula against the given record, or against DataSource when none is passed,
        ''' with this control set as the calling control. A Nothing result returns an empty string.
        ''' With a format string, the value goes through BaseFormulaUtils.Format; otherwise ToString
        ''' is returned.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional format As String = Nothing) As String
          Dim evaluator As New FormulaEvaluator()
          If (dataSourceForEvaluate Is Nothing)
            evaluator.DataSource = Me.DataSource
          Else
            evaluator.DataSource = dataSourceForEvaluate
          End If
          evaluator.CallingControl = Me
          Dim ret as Object = evaluator.Evaluate(formula)
          If (ret Is Nothing) Then
            Return ""
          End If
          If (format IsNot Nothing) Then
              return BaseFormulaUtils.Format(ret, format)
          Else
            return ret.ToString()
          End If
        End Function
     

        ' To customize, override this method in EmployeesRecordControl.
        Public Overridable Sub RegisterPostback()
        
        End Sub

        ''' <summary>
        ''' Order matters here. LoadData runs first. A hidden panel (no employee key or no match) or
        ''' a missing DataSource ends the save silently. The parent order row must then have a
        ''' record, which is loaded on demand, or the save throws. After that come Validate, then
        ''' GetUIData, then Save, but Save only runs if some value changed. DataChanged and
        ''' ResetData are set either way.
        ''' </summary>
        public overridable Sub SaveData()

            ' When a match is found, DataSource is replaced by a freshly read record, so changes
            ' made to the previous DataSource object are not carried into this save.
            Me.LoadData()

            Dim panelControl As Panel = CType(Utils.MiscUtils.FindControlRecursively(Me, "EmployeesRecordControlPanel"), Panel)
            If Not IsNothing(panelControl) AndAlso Not panelControl.Visible Then
                Return 
            End If

            If (IsNothing(Me.DataSource)) Then
              Return
            End If

            
            ' Found by walking up the control tree to the nearest OrdersTableControlRow.
            Dim parentRow As OrdersTableControlRow = CType(Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"), OrdersTableControlRow)
            If Not IsNothing(parentRow) AndAlso IsNothing(parentRow.DataSource) Then
              parentRow.LoadData()
            End If
            ' With no parent row, or a parent whose record cannot be loaded, the save stops with
            ' an exception whose text is the "Err:NoParentRecId" resource.
            If IsNothing(parentRow) OrElse IsNothing(parentRow.DataSource) Then
              Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If
            
            ' Empty in this class. An override that throws stops the save before any value is read
            ' or written.
            Me.Validate()

            ' The Get methods are empty here. Without overrides, DataSource holds only what
            ' LoadData read, and IsAnyValueChanged alone decides whether anything is written.
            Me.GetUIData()

            
            If Me.DataSource.IsAnyValueChanged Then
                
                Me.DataSource.Save()
            End If
            
            
            ' Both flags make the next Control_PreRender reload and rebind, even when nothing was
            ' saved.
            Me.DataChanged = True
            Me.ResetData = True

        End Sub

        ''' <summary>
        ''' Calls one Get method per field, in the same order as DataBind. Photo has no Get method.
        ''' </summary>
        Public overridable Sub GetUIData()
          
          Me.GetAddress1()
          Me.GetBirthDate()
          Me.GetCity1()
          Me.GetCountry1()
          Me.GetExtension()
          Me.GetFirstName()
          Me.GetHireDate()
          Me.GetHomePhone()
          Me.GetLastName()
          Me.GetNotes()
          
          Me.GetPostalCode1()
          Me.GetRegion1()
          Me.GetTitle()
          Me.GetTitleOfCourtesy()

        End Sub

		
		''' <summary>
		''' Empty hook. An override would copy the control's value into DataSource before SaveData
		''' checks IsAnyValueChanged.
		''' </summary>
		Public Overridable Sub GetAddress1()
            	
		End Sub        
		
		Public Overridable Sub GetBirthDate()
            	
		End Sub        
		
		Public Overridable Sub GetCity1()
            	
		End Sub        
		
		Public Overridable Sub GetCountry1()
            	
		End Sub        
		
		Public Overridable Sub GetExtension()
            	
		End Sub        
		
		Public Overridable Sub GetFirstName()
            	
		End Sub        
		
		Public Overridable Sub GetHireDate()
            	
		End Sub        
		
		Public Overridable Sub GetHomePhone()
            	
		End Sub        
		
		Public Overridable Sub GetLastName()
            	
		End Sub        
		
		Public Overridable Sub GetNotes()
            	
		End Sub        
		
		
		Public Overridable Sub GetPostalCode1()
            	
		End Sub        
		
		Public Overridable Sub GetRegion1()
            	
		End Sub        
		
		Public Overridable Sub GetTitle()
            	
		End Sub        
		
		Public Overridable Sub GetTitleOfCourtesy()
            	
		End Sub        
		

	   ' Create the search criteria for the filters, the Search Panel and for the Initial Filter
        	Public Overridable Overloads Function CreateWhereClause() As WhereClause
          ' Set the connection inner filter.
          EmployeesTable.Instance.InnerFilter = Nothing
          
          ' Create a where clause for the base table, EmployeesTable.
          ' This section of the code can be modified to customize the where clause 
          ' based on criteria other than the UI Search Panels and filters.
          Dim wc As WhereClause = new WhereClause()
          ' filterKey stores the same condition as a key, so the AutoType overload can rebuild the
          ' filter from session.
          Dim filterKey As New BaseClasses.Data.KeyValue() 
          
          ' Get the parent Panel's Factory.
          Dim parentFactory as OrdersTableControlRow = CType(Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"), OrdersTableControlRow)
          ' The filter is EmployeeID equal to the parent order's EmployeeID as text. For example,
          ' an order with EmployeeID 5 gives EmployeeID = "5". The parent row, its record and that
          ' EmployeeID must all be present.
          If Not IsNothing(parentFactory) AndAlso Not IsNothing(parentFactory.GetRecord) AndAlso Not IsNothing(CType(parentFactory.GetRecord, OrdersRecord).EmployeeID) Then 
              wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, CType(parentFactory.GetRecord, OrdersRecord).EmployeeID.ToString) 
              filterKey.AddElement(EmployeesTable.EmployeeID.InternalName, CType(parentFactory.GetRecord, OrdersRecord).EmployeeID.ToString)
          Else
            ' RunQuery False makes LoadData show a blank record and hide the panel. Session is not
            ' written on this path, so the key stored earlier stays in place.
            wc.RunQuery = False
            Return wc 
          End If
          ' One fixed session key serves every instance of this control in the session. With
          ' several order rows, the key from the last row to build its clause is the one kept.
          HttpContext.Current.Session("EmployeesRecordControlWhereClause") = filterKey.ToXmlString()
          Return wc
        End Function

		'  Create the search criteria for the AutoType feature
		Public Overridable overloads Function CreateWhereClause(searchText as String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
		' Set the connection inner filter.
          EmployeesTable.Instance.InnerFilter = Nothing
          
          ' Create a where clause for the base table, EmployeesTable.
          ' This section of the code can be modified to customize the where clause 
          ' based on criteria other than the UI Search Panels and filters.
          Dim wc As WhereClause = new WhereClause()
          Dim filterKey As BaseClasses.Data.KeyValue 
          Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
          ' Rebuilds the EmployeeID condition from the XML key that the parameterless overload
          ' left in session.
          Dim xmlKey As String = DirectCast(HttpContext.Current.Session("EmployeesRecordControlWhereClause"), String)
          ' If no key is stored, or the key is not XML or lacks EmployeeID, no condition is added
          ' and the clause is returned empty.
          If xmlKey IsNot Nothing Then
            If BaseClasses.Data.KeyValue.IsXmlKey(xmlKey) Then
              filterKey = BaseClasses.Data.KeyValue.XmlToKey(xmlKey)
                If Not IsNothing(filterKey) AndAlso filterKey.ContainsColumn(EmployeesTable.EmployeeID)
                    wc.iAND(EmployeesTable.EmployeeID, BaseFilter.ComparisonOperator.EqualsTo, filterKey.GetColumnValue(EmployeesTable.EmployeeID).ToString)
                
                End If
            End If
          End If
          
          Return wc
		End Function
        
        ''' <summary>
        ''' Checks resultItem against prefixText under the autoTypeAheadSearch mode. It then builds
        ''' a display snippet of about columnLength characters, placed according to
        ''' AutoTypeAheadDisplayFoundText, trims it at line breaks around the match, and adds it to
        ''' resultList unless it is already there. Returns True only when a new entry was added.
        ''' Mode strings are compared in lower case.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
            ' Upper-casing both strings with the current culture gives a case-insensitive first
            ' occurrence: -1 means no match and 0 means a match at the start.
            Dim matchPosition As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim finalResult As String = ""
            Dim showWhenNearMatch As Boolean = False
            Dim itemAddedToList As Boolean = False
            
            'Check to see if match is in this string
            If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not matchPosition = 0 Then
                'If not, try to match with a space and the search string if choosing words starting with search string...
                Dim newRegEx As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' AutoTypeAheadWordSeparators is placed into the pattern unescaped, so it acts as
                ' a regex fragment that must come right before the escaped prefix.
                If newRegEx.IsMatch(resultItem) Then
                    matchPosition = newRegEx.Match(resultItem).Index
                    showWhenNearMatch = True
                End If
                
                'Check to see if the string begins with a word instead of spaces...
                If Not resultItem.Chars(matchPosition).ToString = " " Then
                    ' This second pattern allows any run of non-space characters before the
                    ' separator, so the match index moves back to the start of that word.
                    Dim beginningOfStringRegex As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If beginningOfStringRegex.IsMatch(resultItem) Then
                        matchPosition = beginningOfStringRegex.Match(resultItem).Index
                        showWhenNearMatch = True
                    End If
                End If
            End If
            
            'Only show when we are matching on the first part of the item, or when we are searching words that begin with the search string, and that search string is at the beginning of a word that is not at the beginning of the string
            If matchPosition = 0 Or showWhenNearMatch Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                Dim formattedPrefixText As String = prefixText
                Dim beginningOfStringToMatchRegEx As System.Text.RegularExpressions.Regex
                ' atbeginningofmatchedstring: the snippet begins at the word that holds the match.
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    'Keeps the match at the beginning of the returned string
                    beginningOfStringToMatchRegEx = New Regex("\S*" & Regex.Escape(formattedPrefixText), RegexOptions.IgnoreCase)
                    
                    ' In anywhereinstring mode the start moves back to the beginning of the word
                    ' containing the prefix. For example, prefix "son" in "Anderson Lee" moves the
                    ' start from 5 to 0.
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If beginningOfStringToMatchRegEx.IsMatch(resultItem) Then
                            matchPosition = beginningOfStringToMatchRegEx.Match(resultItem).Index
                            showWhenNearMatch = True
                        End If
                    End If
                    
                    'Is there enough room to show string from middle to end instead of string to end?
                    If Len(resultItem) - matchPosition <= columnLength Then 'if yes, show the whole remainder
                        ' Example with columnLength 20: a 30-character item matched at 15 leaves
                        ' 15 characters. They fit, so the result is "..." followed by those 15.
                        If matchPosition = 0 Then
                            finalResult = resultItem 'show whole string
                        Else
                            finalResult = "..." & resultItem.Substring(matchPosition, (Len(resultItem) - matchPosition))
                        End If
                    Else 'if no, cut the string off
                        ' Too long: three characters are reserved for each ellipsis. For example,
                        ' columnLength 20 at position 0 gives 17 characters plus "...".
                        If matchPosition = 0 Then
                            finalResult = resultItem.Substring(matchPosition, (columnLength - 3)) & "..."
                        Else
                            ' With ellipses at both ends, six characters are reserved, so 14
                            ' characters from matchPosition are shown when columnLength is 20.
                            finalResult = "..." & resultItem.Substring(matchPosition, (columnLength - 6)) & "..."
                        End If
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    'Keeps the match in the middle of the column
                    Dim half_columnLength As Integer = CInt(columnLength / 2)
                    ' inmiddleofmatchedstring. The half was computed with CInt, which rounds
                    ' halves to even, so columnLength 21 gives a half of 10.
                    If Not Len(resultItem) > columnLength Then
                        finalResult = resultItem 'whole string will fit
                    ElseIf matchPosition + Len(formattedPrefixText) = columnLength Then
                        ' The match ends exactly at the column edge, so the first columnLength
                        ' characters end with it.
                        finalResult = resultItem.Substring(0, columnLength) & "..."
                    Else
                        ' If enough text follows the match, the snippet starts at 0 when the match
                        ' lies in the first half-column, and otherwise centres a columnLength
                        ' window on the match start. For example, with columnLength 20 and a match
                        ' at 30 in a 60-character item, characters 20 to 39 are shown between
                        ' ellipses.
                        If Not (Len(resultItem) - matchPosition) < half_columnLength Then
                            If matchPosition <= half_columnLength Then
                                finalResult = resultItem.Substring(0, columnLength) & "..."
                            Else
                                finalResult = "..." & resultItem.Substring((matchPosition - half_columnLength), columnLength) & "..."
                            End If
                        Else
                            ' When the match is near the end, the last columnLength characters are
                            ' shown after "...".
                            finalResult = "..." & resultItem.Substring(len(resultItem) - columnLength, columnLength)
                        End If
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    'Keeps the whole match from the beginning to the end of the column
                    Dim beginningOfStringToMatchRegEx1 As New Regex("\s", RegexOptions.IgnoreCase) 'gets whitespace after match
                    ' atendofmatchedstring: matchPosition moves to the first whitespace after the
                    ' match start, which ends the matched word. If there is none, it moves to the
                    ' end of the item.
                    If beginningOfStringToMatchRegEx1.IsMatch(resultItem, matchPosition + 1) Then
                        matchPosition = beginningOfStringToMatchRegEx1.Match(resultItem, matchPosition + 1).Index
                    Else
                        matchPosition = resultItem.Length
                    End If
                    ' Keeps the cut position inside the item.
                    If matchPosition > Len(resultItem) Then
                        matchPosition = Len(resultItem)
                    End If
                    ' Example with columnLength 20 and a 40-character item: a word ending at 12
                    ' gives the first 12 characters plus "...". A word ending at 30 shows the 14
                    ' characters before it, between ellipses.
                    If matchPosition <= columnLength Then
                        If matchPosition = Len(resultItem) Then
                            finalResult = resultItem.Substring(0, matchPosition) 'whole thing will fit
                        Else
                            finalResult = resultItem.Substring(0, matchPosition) & "..."
                        End If
                    Else
                        If matchPosition = Len(resultItem) Then
                            finalResult = "..." & resultItem.Substring((matchPosition - (columnLength - 3)), columnLength - 3)
                        Else
                            finalResult = "..." & resultItem.Substring((matchPosition - (columnLength - 6)), columnLength - 6) & "..."
                        End If
                    End If
                End If
                
                ' The prefix is located again in the cut snippet. If cutting dropped it, this is
                ' -1 and both line-break trims below are skipped.
                Dim matchStart As Integer = finalResult.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                'Return no line breaks to the JavaScript
                Dim lineBreakRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase) 'find line break after matched, if there is one
                Dim lineBreakAfterIndex As Integer = -1
                ' Searching forward from the match, the snippet is cut at the first CRLF or LF
                ' after it, and a trailing "..." is kept if there was one.
                If matchStart > -1 AndAlso lineBreakRegex.IsMatch(finalResult, matchStart) Then
                    lineBreakAfterIndex = lineBreakRegex.Match(finalResult, matchStart).Index
                End If
                If lineBreakAfterIndex > -1 Then 'line break found, qualifies as a cut-off-able event for the string
                    If finalResult.EndsWith("...") Then
                        finalResult = finalResult.Substring(0, lineBreakAfterIndex) & "..."
                    Else
                        finalResult = finalResult.Substring(0, lineBreakAfterIndex)
                    End If
                End If
                
                Dim lineBreakBackRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft) 'find line break before matched, if there is one
                Dim lineBreakBeforeIndex As Integer = -1
                ' The RightToLeft search from matchStart finds the nearest line break before the
                ' match. The text up to and including that break is dropped, and a leading "..."
                ' is kept.
                If matchStart > -1 AndAlso lineBreakBackRegex.IsMatch(finalResult, matchStart) Then
                    lineBreakBeforeIndex = lineBreakBackRegex.Match(finalResult, matchStart).Index
                End If
                If lineBreakBeforeIndex > -1 Then 'line break found, qualifies as a cut-off-able event for the string
                    If finalResult.StartsWith("...") Then
                        finalResult = "..." & finalResult.Substring(lineBreakBeforeIndex + lineBreakBackRegex.Match(finalResult, matchStart).Length)
                    Else
                        finalResult = finalResult.Substring(lineBreakBeforeIndex + lineBreakBackRegex.Match(finalResult, matchStart).Length)
                    End If
                End If
                
                If Not finalResult Is Nothing Then
                    ' Duplicates are compared by final snippet text, so two items that trim to the
                    ' same snippet add only one suggestion.
                    If Not resultList.Contains(finalResult) Then  ' only add the item to the list if it's not already present
                        resultList.Add(finalResult)
                        itemAddedToList = True
                    End If
                    
                End If
            End If
            Return itemAddedToList
        End Function
        
        ''' <summary>
        ''' Called by SaveData after the record is reloaded and before GetUIData reads the controls.
        ''' </summary>
        Public Overridable Sub Validate()
        
            ' To customize the validation of this record, override this method in EmployeesRecordControl.
          
        End Sub
        
        ''' <summary>
        ''' A record flagged as new by DataBind returns at once. Otherwise the XML key that DataBind
        ''' stored in view state is parsed and the row is deleted through EmployeesTable. DataSource
        ''' and the displayed values are left as they are.
        ''' </summary>
        Public Overridable Sub Delete()

            If Me.IsNewRecord Then
                Return
            End If

            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
            EmployeesTable.DeleteRecord(pkValue)
                
        End Sub

        ''' <summary>
        ''' Runs on every request. It opens a transaction and calls RegisterPostback. It reloads and
        ''' rebinds only when the page has no error and a refresh, DataChanged or ResetData asks for
        ''' it. An exception becomes a JavaScript alert under the key BUTTON_CLICK_MESSAGE, and
        ''' Finally ends the transaction on both paths.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(sender as Object, e as System.EventArgs) Handles MyBase.PreRender
            Try
        
                DbUtils.StartTransaction
            
                Me.RegisterPostback()

                ' When ErrorOnPage is set, the controls are not rebound, so they are not
                ' overwritten with the stored values.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        
                    ' re-load the data because something on the page changed.
                    Me.LoadData()
                    Me.DataBind()
        
                End If
            
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        	Finally
                DbUtils.EndTransaction
        	End Try
        End Sub

        ' Retrieve the 'state'
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
 
          ' Load the ViewState
          MyBase.LoadViewState(savedState)
            
          Dim s As String
          
          ' SaveViewState wrote these values as strings. A missing or blank entry leaves the field
          ' default, which makes IsNewRecord True. Boolean.Parse accepts the "True" or "False"
          ' produced by ToString.
          s = CType(Me.ViewState("IsNewRecord"), String)
          If Not s Is Nothing AndAlso s.Trim() <> ""
            Me.IsNewRecord = Boolean.Parse(s)
          End If 
          
          s = CType(Me.ViewState("CheckSum"), String)
          If Not s Is Nothing AndAlso s.Trim() <> ""
            Me.CheckSum = s
          End If
        End Sub

        ' Save the 'state'
        Protected Overrides Function SaveViewState() As Object
          ' IsNewRecord and CheckSum live in plain fields, so they are copied into ViewState
          ' before the base class saves it.
          Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
          Me.ViewState("CheckSum") = Me.CheckSum
          Return MyBase.SaveViewState()
        End Function


        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable()

        Public Overridable Property IsNewRecord() As Boolean
            Get
                return Me._IsNewRecord 
            End Get
            Set (ByVal value As Boolean)
                Me._IsNewRecord = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to True, so a control that was never bound counts as new and Delete does
        ''' nothing.
        ''' </summary>
        Private _IsNewRecord As Boolean = True 

		Public Overridable Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = false

		Public Overridable Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = false




        ''' <summary>
        ''' Kept directly in ViewState under its own key, so it survives postbacks without being
        ''' copied by SaveViewState.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                return CType(Me.ViewState("BaseEmployeesRecordControl_Rec"),String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseEmployeesRecordControl_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Not persisted. After a postback it is Nothing until LoadData runs, and GetRecord then
        ''' falls back to RecordUniqueId.
        ''' </summary>
        Public Property DataSource() As ValraNix.Business.EmployeesRecord
            Get
                Return Me._DataSource 
            End Get
            Set(ByVal value As ValraNix.Business.EmployeesRecord)
                Me._DataSource = value
            End Set
        End Property
        Private _DataSource As ValraNix.Business.EmployeesRecord 

        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum 
            End Get
            Set (ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
        Private _checkSum As String

        ' pagination properties
      
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal Value As Integer)
                Me._TotalPages = Value
            End Set
        End Property
        Private _TotalPages as Integer
        
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal Value As Integer)
                Me._PageIndex = Value
            End Set
        End Property
        Private _PageIndex as Integer = 0
        
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal Value As Integer)
                Me._PageSize = Value
            End Set
        End Property
        Private _PageSize as Integer
    
        ''' <summary>
        ''' Setting this also sets TotalPages when PageSize is positive. For example, 45 records
        ''' with PageSize 10 gives Ceiling(4.5) = 5 pages. With PageSize 0 or less, TotalPages keeps
        ''' its old value, so set PageSize first.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal Value As Integer)
                if (me.PageSize > 0)
                    me.TotalPages = CInt(Math.Ceiling(Value / me.PageSize))
                end if 
                Me._TotalRecords = Value
            End Set
        End Property
        Private _TotalRecords as Integer
    
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal Value As Boolean)
                Me._DisplayLastPage = Value
            End Set
        End Property
        Private _DisplayLastPage as Boolean
        
      
	' Method to access the controls
	Public ReadOnly Property Address1() As System.Web.UI.WebControls.Literal 
    Get
        ' Each accessor looks the control up by ID on every call, with nothing cached. A missing
        ' control gives Nothing.
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address1"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property BirthDate() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDate"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property City1() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City1"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property Country1() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country1"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property Extension() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Extension"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property FirstName() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property HireDate() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDate"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property LastName() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property Notes() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Notes"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image 
    Get
        ' The only accessor that returns an Image instead of a Literal. SetPhoto sets its
        ' attributes, URL and visibility.
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property PostalCode1() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode1"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property Region1() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region1"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
    
	' Method to access the controls
	Public ReadOnly Property TitleOfCourtesy() As System.Web.UI.WebControls.Literal 
    Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy"), System.Web.UI.WebControls.Literal)
    End Get
    End Property
       
    ''' <summary>
    ''' Hands the work to the page's EvaluateExpressions and passes this control along with the url.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ' For popup windows only: if the underlying .aspx page has passed values
        ' into this control, use these values in the url, as a replacement for
        ' <%# %> expressions.  Also, evaluate the expressions that are inside <%#  %> 
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As ValraNix.Business.EmployeesRecord = Nothing
        Try 
            rec = Me.GetRecord
        Catch
        End Try
        ' An error from GetRecord is swallowed. A missing record only becomes an error when the
        ' url contains "{".
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' this means Me.DataSource was not initialized.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
        End If
        ' The base overload that takes a record does the substitution. The record may be Nothing
        ' when the url has no "{".
        Return EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
    End Function

    ''' <summary>
    ''' Prefers the in-memory DataSource. Otherwise it reads the record again by the key DataBind
    ''' stored, which makes it usable on postbacks before LoadData. Returns Nothing when neither
    ''' exists.
    ''' </summary>
    Public Overridable Overloads Function GetRecord() As ValraNix.Business.EmployeesRecord
        ' First, check to see if Me.DataSource is set and return that
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        
        If Not RecordUniqueId Is Nothing Then
            Return ValraNix.Business.EmployeesTable.GetRecord(RecordUniqueId, True)
        End If
        
        ' No way to find the record!
        Return Nothing
    End Function
    
  ''' <summary>
  ''' Shadows Page with a cast to BaseApplicationPage so that Encrypt, GetResourceValue and
  ''' ErrorOnPage can be called. The cast throws if the hosting page is of another type.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property
#End Region

        
End Class
    
End Namespace
