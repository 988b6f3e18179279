' Displays one employee row of a report table and provides its save and delete paths. During
' PreRender, when the page is refreshed or a data flag is set, LoadData fetches the
' EmployeesRecord named by RecordUniqueId, and DataBind formats each column into its Literal or
' Image, HTML-encoding values and attaching hover popups to long email and notes text. DataBind
' writes the record's XML key back into RecordUniqueId, which lives in view state, so Delete,
' GetRecord and later postbacks can find the same record. Delete and SaveData set DataChanged and
' ResetData on the enclosing EmployeesTableControl so that the table reloads.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data
Imports ValraNix.UI.Controls.EmployeesWebReport

#End Region

Namespace Controls.EmployeesWebReport

''' <summary>
''' Base row control whose steps are all overridable so a subclass can replace single pieces.
''' IsNewRecord and CheckSum survive postbacks through the SaveViewState and LoadViewState
''' overrides, and RecordUniqueId is stored in view state directly. DataSource, DataChanged,
''' ResetData and the paging values are plain fields that start over on every request.
''' </summary>
Public Class BaseEmployeesTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Runs on every load, first requests and postbacks alike, passing this row to the page
            ' so the page can add its focus scripts for the row's controls.
            Me.Page.LoadFocusScripts(Me)
            
        End Sub



        
        ' To customize, override this method in EmployeesTableControlRow.
        Public Overridable Sub LoadData()
            
            ' An id made only of spaces counts as unset. In that case the row gets an empty new
            ' EmployeesRecord instead of Nothing, so DataBind still runs its column setters
            ' against a record whose columns may be unspecified.
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                ' Load the current record based on the record id set into the RecordUniqueId variable
                ' (typically from the query string)
                DataSource = EmployeesTable.GetRecord(RecordUniqueId, True)
            Else
                ' The RecordUniqueId is not set, so don't try to load the record.
                DataSource = New EmployeesRecord()
            End If
        End Sub

        ' To customize, override this method in EmployeesTableControlRow.
        Public Overrides Sub DataBind()
            ' The DataBind method binds your data to the user interface widgets
            ' on this panel.  This method (especially the formatting) often 
            ' requires customization.
            
            MyBase.DataBind()

            ' The null check comes after the base bind, so MyBase.DataBind always runs, but the
            ' column setters below are never reached with a Nothing record from this path.
            If Me.DataSource Is Nothing Then Return

            ' Each setter writes only its own control and reads only the record, so their order
            ' does not matter. SetAge reads BirthDate through the formula evaluator, not from the
            ' BirthDate literal, so it does not depend on SetBirthDate having run first.
            Me.SetAddress()
            Me.SetAge()
            Me.SetBirthDate()
            Me.SetCity()
            Me.SetCountry()
            Me.SetEmailAddress()
            Me.SetExtension()
            Me.SetFirstName()
            Me.SetHireDate()
            Me.SetHomePhone()
            Me.SetLastName()
            Me.SetNotes()
            Me.SetPhoto()
            Me.SetPostalCode()
            Me.SetRegion()
            Me.SetReportsTo()
            Me.SetTitle()
            Me.SetTitleOfCourtesy()


            ' Setting the IsNewRecord property according to whether this is a new record or not
            
            Me.IsNewRecord = True
            ' IsNewRecord is reset to True on every bind and cleared only for a created record.
            ' The XML key string stored next is the same form that Delete later turns back into a
            ' KeyValue with KeyValue.XmlToKey.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                ' Set the record id after getting it from the record.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                
            End If
            
        End Sub

        
        

        ' Methods for setting individual column user interface
        Public Overridable Sub SetAddress()
			
            ' Pattern shared by the plain text columns: a specified value is formatted by the
            ' record and then HTML-encoded; an unspecified one shows the column's default value as
            ' formatted by the table column, and that branch does no encoding.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.Address)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.Address.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.Address.Text = EmployeesTable.Address.Format(EmployeesTable.Address.DefaultValue)
                
            End If

            
            ' A blank result, including one made only of spaces, becomes a non-breaking space so
            ' the cell renders with content instead of collapsing.
            If (Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim() = "") Then
                Me.Address.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same specified, default and non-breaking-space steps as SetAddress; the displayed text
        ''' is whatever the record's Format produces for the BirthDate column.
        ''' </summary>
        Public Overridable Sub SetBirthDate()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.BirthDateSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.BirthDate)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.BirthDate.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.BirthDate.Text = EmployeesTable.BirthDate.Format(EmployeesTable.BirthDate.DefaultValue)
                
            End If

            
            If (Me.BirthDate.Text Is Nothing OrElse Me.BirthDate.Text.Trim() = "") Then
                Me.BirthDate.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the City column and literal.
        ''' </summary>
        Public Overridable Sub SetCity()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.City)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.City.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.City.Text = EmployeesTable.City.Format(EmployeesTable.City.DefaultValue)
                
            End If

            
            If (Me.City.Text Is Nothing OrElse Me.City.Text.Trim() = "") Then
                Me.City.Text = "&nbsp;"
            End If
	
        End Sub
        Public Overridable Sub SetCountry()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CountrySpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.Country)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.Country.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.Country.Text = EmployeesTable.Country.Format(EmployeesTable.Country.DefaultValue)
                
            End If

            
            If (Me.Country.Text Is Nothing OrElse Me.Country.Text.Trim() = "") Then
                Me.Country.Text = "&nbsp;"
            End If
	
        End Sub
        Public Overridable Sub SetEmailAddress()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.EmailAddress)
                
                ' The value is HTML-encoded before its length is measured, so the 100 limit counts
                ' encoded characters. For example, a single "&" counts as 5 because it becomes
                ' "&amp;".
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                'handle the PopupWindow feature
                If currentFormattedValue IsNot Nothing Then
                    Dim display As String
                    Dim maxLength As Integer = 100
                    ' textLength is the count of encoded characters to show, clamped to 100. For
                    ' example, an encoded length of 140 becomes 100, while 60 stays 60.
                    Dim textLength As Integer = Len(currentFormattedValue)

                    If textLength > 100 Then
                        textLength = maxLength
                    End If

                    ' The test is greater-or-equal, so a value of exactly 100 encoded characters
                    ' also gets the popup link and a trailing "..." even though nothing is cut
                    ' off. A value of 99 characters takes neither branch and keeps its encoded
                    ' text unchanged.
                    If Len(currentFormattedValue) >= maxLength Then
                        ' The hover popup fetches the full value from the server through
                        ' PageMethods.GetRecordFieldValue, using the encrypted table type name, the record
                        ' id and the encrypted EmailAddress field. It waits 500 ms after mouseover, so a
                        ' quick pass of the pointer makes no call. A click sets gPersist so the
                        ' popup stays open. The id is URL-encoded before it is embedded, because
                        ' it sits inside a script string that is itself inside a single-quoted
                        ' HTML attribute.
                        display = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.EmployeesTable, ValraNix.Business") & "\"",\""" & HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()).Replace("\", "\\\\") & "\"", \""" & Page.Encrypt("EmailAddress") & "\"", \""EmailAddress" & "\"", \""Email Address" & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>"
                        ' The visible link text is the first textLength characters passed through
                        ' EncodeStringForHtmlDisplay; the full value is only shown through the
                        ' popup.
                        display = display & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(currentFormattedValue.Substring(0, textLength))
                        If textLength = 100 Then
                            display = display & "...</a>"
                        Else
                            display = display & "</a>"
                        End If
                        ' The anchor markup replaces the value and is later assigned to the
                        ' Literal, which writes it to the page as markup.
                        currentFormattedValue = display
                    ElseIf textLength = 100 Then
                        currentFormattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(currentFormattedValue.Substring(0, textLength))
                        currentFormattedValue = currentFormattedValue & "..."
                    End If
                End If
                'End PopupWindow

                Me.EmailAddress.Text = currentFormattedValue
            Else
                ' since it is not specified, show the column's default value
                Me.EmailAddress.Text = EmployeesTable.EmailAddress.Format(EmployeesTable.EmailAddress.DefaultValue)
                
            End If

            
            ' Only reached as blank when the default branch produced an empty string, since any
            ' specified value here is either encoded text or anchor markup.
            If (Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim() = "") Then
                Me.EmailAddress.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the Extension column.
        ''' </summary>
        Public Overridable Sub SetExtension()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ExtensionSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.Extension)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.Extension.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.Extension.Text = EmployeesTable.Extension.Format(EmployeesTable.Extension.DefaultValue)
                
            End If

            
            If (Me.Extension.Text Is Nothing OrElse Me.Extension.Text.Trim() = "") Then
                Me.Extension.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the FirstName column.
        ''' </summary>
        Public Overridable Sub SetFirstName()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstNameSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.FirstName)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.FirstName.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.FirstName.Text = EmployeesTable.FirstName.Format(EmployeesTable.FirstName.DefaultValue)
                
            End If

            
            If (Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim() = "") Then
                Me.FirstName.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress; the text is the record's formatting of the HireDate
        ''' column.
        ''' </summary>
        Public Overridable Sub SetHireDate()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HireDateSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.HireDate)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.HireDate.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.HireDate.Text = EmployeesTable.HireDate.Format(EmployeesTable.HireDate.DefaultValue)
                
            End If

            
            If (Me.HireDate.Text Is Nothing OrElse Me.HireDate.Text.Trim() = "") Then
                Me.HireDate.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the HomePhone column.
        ''' </summary>
        Public Overridable Sub SetHomePhone()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.HomePhone)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.HomePhone.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.HomePhone.Text = EmployeesTable.HomePhone.Format(EmployeesTable.HomePhone.DefaultValue)
                
            End If

            
            If (Me.HomePhone.Text Is Nothing OrElse Me.HomePhone.Text.Trim() = "") Then
                Me.HomePhone.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the LastName column.
        ''' </summary>
        Public Overridable Sub SetLastName()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastNameSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.LastName)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.LastName.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.LastName.Text = EmployeesTable.LastName.Format(EmployeesTable.LastName.DefaultValue)
                
            End If

            
            If (Me.LastName.Text Is Nothing OrElse Me.LastName.Text.Trim() = "") Then
                Me.LastName.Text = "&nbsp;"
            End If
	
        End Sub
        Public Overridable Sub SetNotes()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.NotesSpecified Then
                ' Unlike the other text columns, Notes is not HTML-encoded before the length test,
                ' so the 100 limit counts raw characters and encoding is applied only to the part
                ' that is displayed. For example, a 250-character note gives textLength 100 and
                ' becomes a popup link showing the first 100 characters followed by "...".
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.Notes)

                'handle the PopupWindow feature
                If currentFormattedValue IsNot Nothing Then
                    Dim display As String
                    Dim maxLength As Integer = 100
                    Dim textLength As Integer = Len(currentFormattedValue)

                    If textLength > 100 Then
                        textLength = maxLength
                    End If

                    If Len(currentFormattedValue) >= maxLength Then
                        ' Same popup call as the email column, but with the encrypted "Notes"
                        ' field name and "Notes" as both field and caption.
                        display = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.EmployeesTable, ValraNix.Business") & "\"",\""" & HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()).Replace("\", "\\\\") & "\"", \""" & Page.Encrypt("Notes") & "\"", \""Notes" & "\"", \""Notes" & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>"
                        display = display & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(currentFormattedValue.Substring(0, textLength))
                        If textLength = 100 Then
                            display = display & "...</a>"
                        Else
                            display = display & "</a>"
                            ' The borderless table wrapper is added only in the branch where
                            ' textLength is not 100; the truncated link is assigned without it.
                            display = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & display & "</td></tr></table>"
                        End If
                        currentFormattedValue = display
                    ElseIf textLength = 100 Then
                        currentFormattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(currentFormattedValue.Substring(0, textLength))
                        currentFormattedValue = currentFormattedValue & "..."
                    Else
                        ' Notes shorter than 100 characters are encoded and get the same table
                        ' wrapper without a popup.
                        currentFormattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & HttpUtility.HtmlEncode(currentFormattedValue) & "</td></tr></table>"
                    End If
                End If
                'End PopupWindow

                Me.Notes.Text = currentFormattedValue
            Else
                ' since it is not specified, show the column's default value
                Me.Notes.Text = EmployeesTable.Notes.Format(EmployeesTable.Notes.DefaultValue)
            End If

            
            If (Me.Notes.Text Is Nothing OrElse Me.Notes.Text.Trim() = "") Then
                Me.Notes.Text = "&nbsp;"
            End If
	
        End Sub
        Public Overridable Sub SetPhoto()
			
            ' Photo has no text to fall back on, so an unspecified photo hides the Image instead
            ' of showing a default or a non-breaking space.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
                'handle the PopupWindow feature
                Me.Photo.Attributes.Add("onclick", "gPersist=true;")
                Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                ' This popup calls PageMethods.GetImage rather than GetRecordFieldValue. The table
                ' is passed as the encrypted string "Employees" rather than the encrypted type
                ' name, and the record id is URL-encoded and then encrypted.
                Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Employees") & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString())) & "\"", \""" & Me.Page.Encrypt("Photo") & "\"", \""Photo" & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
                'End PopupWindow

                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(EmployeesTable.Photo, Me.Page.Encrypt("Employees"), Me.Page.Encrypt("Photo"), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString()), 50.0R)

                ' Visible is set in both branches, so rebinding a row whose photo has since been
                ' cleared hides an image that was shown before. The URL just above passes the
                ' encrypted table name, field name and XML record id to the record's
                ' FormatImageUrl.
                Me.Photo.Visible = True
             Else
                ' since it is not specified, hide the image
                Me.Photo.Visible = False
             End If

            
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the PostalCode column.
        ''' </summary>
        Public Overridable Sub SetPostalCode()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PostalCodeSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.PostalCode)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.PostalCode.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.PostalCode.Text = EmployeesTable.PostalCode.Format(EmployeesTable.PostalCode.DefaultValue)
                
            End If

            
            If (Me.PostalCode.Text Is Nothing OrElse Me.PostalCode.Text.Trim() = "") Then
                Me.PostalCode.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the Region column.
        ''' </summary>
        Public Overridable Sub SetRegion()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RegionSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.Region)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.Region.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.Region.Text = EmployeesTable.Region.Format(EmployeesTable.Region.DefaultValue)
                
            End If

            
            If (Me.Region.Text Is Nothing OrElse Me.Region.Text.Trim() = "") Then
                Me.Region.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress; ReportsTo shows the record's formatting of that column,
        ''' not a separate lookup done here.
        ''' </summary>
        Public Overridable Sub SetReportsTo()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ReportsToSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.ReportsTo)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.ReportsTo.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.ReportsTo.Text = EmployeesTable.ReportsTo.Format(EmployeesTable.ReportsTo.DefaultValue)
                
            End If

            
            If (Me.ReportsTo.Text Is Nothing OrElse Me.ReportsTo.Text.Trim() = "") Then
                Me.ReportsTo.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the Title column.
        ''' </summary>
        Public Overridable Sub SetTitle()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.TitleSpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.Title)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.Title.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.Title.Text = EmployeesTable.Title.Format(EmployeesTable.Title.DefaultValue)
                
            End If

            
            If (Me.Title.Text Is Nothing OrElse Me.Title.Text.Trim() = "") Then
                Me.Title.Text = "&nbsp;"
            End If
	
        End Sub
        ''' <summary>
        ''' Same three steps as SetAddress, applied to the TitleOfCourtesy column.
        ''' </summary>
        Public Overridable Sub SetTitleOfCourtesy()
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.TitleOfCourtesySpecified Then
                Dim currentFormattedValue As String = Me.DataSource.Format(EmployeesTable.TitleOfCourtesy)
                
                currentFormattedValue = HttpUtility.HtmlEncode(currentFormattedValue)

                Me.TitleOfCourtesy.Text = currentFormattedValue
                
            Else
                ' since it is not specified, show the column's default value
                Me.TitleOfCourtesy.Text = EmployeesTable.TitleOfCourtesy.Format(EmployeesTable.TitleOfCourtesy.DefaultValue)
                
            End If

            
            If (Me.TitleOfCourtesy.Text Is Nothing OrElse Me.TitleOfCourtesy.Text.Trim() = "") Then
                Me.TitleOfCourtesy.Text = "&nbsp;"
            End If
	
        End Sub

        
        ' To customize, override this method in EmployeesTableControlRow.
        Public Overridable Sub SetAge()
            ' Whole years come from truncating days divided by 365, ignoring leap days: 10,000
            ' days gives 27.397, shown as 27. Passing Nothing for both optional arguments
            ' evaluates against this row's DataSource with no format. If evaluation yields Nothing
            ' the literal gets an empty string, and unlike the other columns no non-breaking space
            ' is substituted.
            Me.Age.Text = EvaluateFormula("TRUNC((Now() - BirthDate).TotalDays / 365)", Nothing, Nothing)
        End Sub
          
          
        
        
        ' To customize, override this method in EmployeesTableControlRow.
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' Except this method does not offer caching the results, this function could handle 
            ' simple arithetic expression when provided the datasource connected in the markup.
            ' For example, the Employees DataSource control's formula expression 
            ' could look like "FirstName + ' ' + LastName"
            
            ' Create a new instance of the Formula Evaluator for Display.
            Dim formulaEvaluator As New FormulaEvaluator()
            
            
            ' A new evaluator is built on each call, so nothing from an earlier evaluation carries
            ' over between rows or columns.
            If (dataSourceForEvaluate Is Nothing) Then
                ' Provide the data or use the data source bound to the web page
                formulaEvaluator.DataSource = Me.DataSource
            Else
                ' Provide the dataSource from current data context. This is useful especially when evaluating formula in a nested grid
                formulaEvaluator.DataSource = dataSourceForEvaluate
            End If
            
            ' Set the Control on which Format Handler will look for Dependent Controls
            ' Helpful when the Dependent Control is in the Header or Footer of the Grid
            formulaEvaluator.CallingControl = Me
            
            ' CallingControl is set before evaluation so the evaluator can look for dependent
            ' controls starting from this row.
            Dim formulaValue As Object = formulaEvaluator.Evaluate(formula)
            
            If (formulaValue Is Nothing) Then
                ' A Nothing result is turned into an empty string rather than being formatted or
                ' converted.
                Return ""
            End If
            
            ' In Visual Basic a string compared with Nothing treats Nothing as an empty string, so
            ' both Nothing and "" skip BaseFormulaUtils.Format and fall through to ToString.
            If format <> Nothing Then
                Return BaseFormulaUtils.Format(formulaValue, format)
            Else
                Return formulaValue.ToString()
            End If
        End Function
        
                
        ''' <summary>
        ''' Empty hook that PreRender calls inside the transaction before any reload, so an override
        ''' can register controls for postback on every request.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub
        
        ' Methods to save the record.
        
        
        ' To customize, override this method in EmployeesTableControlRow.
        Public Overridable Sub SaveData()
            ' LoadData runs first so the changes land on a record freshly fetched by
            ' RecordUniqueId in this request, or on a new record when no id is set, rather than on
            ' data left from binding.
            Me.LoadData()
            ' Validate and every Get method have empty bodies in this class, so values reach the
            ' record only through overrides. Since Validate is a Sub, an override can stop the
            ' save only by throwing.
            Me.Validate()
            Me.GetUIData()
            ' check if anything has changed.
            If Me.DataSource.IsAnyValueChanged() Then
                ' The record is saved, and the parent table is flagged, only when
                ' IsAnyValueChanged reports a change.
                Me.DataSource.Save()
                ' The parent is looked up by the id "EmployeesTableControl" on each line, so the
                ' row must sit inside that control; if the lookup gives Nothing, setting the
                ' property throws.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
            
            End If

            
            ' The row's own flags are set whether or not anything was saved, so the next PreRender
            ' reloads and rebinds this row.
            Me.DataChanged = True
            Me.ResetData = True
            
        End Sub

        ''' <summary>
        ''' SaveData calls this after Validate. Age and Photo have no getters, because in this class
        ''' Age is computed from a formula and Photo is only displayed.
        ''' </summary>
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
            Me.GetPostalCode()
            Me.GetRegion()
            Me.GetReportsTo()
            Me.GetTitle()
            Me.GetTitleOfCourtesy()
               
        End Sub

        ' Get UI Data from the controls
        Public Overridable Sub GetAddress()

            
        End Sub
        Public Overridable Sub GetBirthDate()

            
        End Sub
        Public Overridable Sub GetCity()

            
        End Sub
        Public Overridable Sub GetCountry()

            
        End Sub
        Public Overridable Sub GetEmailAddress()

            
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
        Public Overridable Sub GetPostalCode()

            
        End Sub
        Public Overridable Sub GetRegion()

            
        End Sub
        Public Overridable Sub GetReportsTo()

            
        End Sub
        Public Overridable Sub GetTitle()

            
        End Sub
        Public Overridable Sub GetTitleOfCourtesy()

            
        End Sub

        ' Create Where Clause
        
        ' To customize, override this method in EmployeesTableControlRow.
        Public Overridable Function CreateWhereClause() As WhereClause
            
            ' Returning Nothing means the row applies no filter of its own; it finds its record
            ' through RecordUniqueId instead.
            Return Nothing
          
        End Function
        
        
        ' To customize, override this method in EmployeesTableControlRow.
        Public Overridable Sub Validate()
        
        End Sub
        
          
        ' Methods for deleting the record
        
        ' To customize, override this method in EmployeesTableControlRow.
        Public Overridable Sub Delete()
            ' A row never bound to a created record has no key to delete, so it returns without
            ' touching the table or the parent's flags.
            If Me.IsNewRecord Then
                Return
            End If
            
            ' The XML string parsed here is the one DataBind stored, and because it lives in view
            ' state, Delete works on a postback before LoadData has set DataSource.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            
            EmployeesTable.DeleteRecord(pk)
            
            ' Flagging the parent makes the whole table reload, so the deleted row is no longer
            ' listed.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
            
        End Sub
        
        ' Setting Panel properties 
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            
            ' StartTransaction opens before any load, and EndTransaction in Finally runs whether
            ' the reload succeeds or throws.
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' No reload happens while the page reports an error. Otherwise a page refresh,
                ' DataChanged or ResetData each trigger LoadData and then DataBind, in that order,
                ' because DataBind reads the DataSource that LoadData sets.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load data from the database
                    Me.LoadData()
                    Me.DataBind()
                End If
                
            Catch ex As Exception
                ' The exception is shown as a script alert under the key BUTTON_CLICK_MESSAGE and
                ' is not rethrown, so the page still renders.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        

        ' Saving control state on the view
        
        Protected Overloads Overrides Function SaveViewState() As Object
        
            ' IsNewRecord is saved as the text "True" or "False" from ToString, which
            ' Boolean.Parse in LoadViewState reads back. Only values set before this override runs
            ' are kept for the next request.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            
            Me.ViewState("CheckSum") = Me.CheckSum
            
            
            Return MyBase.SaveViewState()
        End Function
        
        ' Loading control state on the view
        
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            Dim isNewRecordStr As String = CType(Me.ViewState("IsNewRecord"), String)
            ' A missing or blank entry leaves the field at its default of True.
            If (Not (isNewRecordStr) Is Nothing) AndAlso (isNewRecordStr.Trim <> "") Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
            End If
            
            Dim checkSumStr As String = CType(Me.ViewState("CheckSum"), String)
                        
            If (Not (checkSumStr) Is Nothing) AndAlso (checkSumStr.Trim() <> "") Then
                
                ' A missing or blank checksum leaves CheckSum as it was, which is Nothing on a
                ' freshly built control.
                Me.CheckSum = checkSumStr
          
            End If
           
        End Sub
        
        ''' <summary>
        ''' A new empty Hashtable per instance; it is not written to view state here, so it starts
        ''' empty on every request.
        ''' </summary>
        Private _PreviousUIData As New Hashtable
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property

        
        ''' <summary>
        ''' Starts as True on each request; DataBind and LoadViewState are what change it in this
        ''' class.
        ''' </summary>
        Private _IsNewRecord As Boolean = True

        
        ''' <summary>
        ''' Plain field that starts as False on each request; SaveData sets it and PreRender reads
        ''' it in the same request.
        ''' </summary>
        Private _DataChanged As Boolean = False
        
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
        ''' The only record identity kept between requests, stored in view state under a key fixed
        ''' to this class. It holds the XML key string that DataBind writes and that Delete and
        ''' GetRecord read.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseEmployeesTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)

                Me.ViewState("BaseEmployeesTableControlRow_Rec") = value
                 
            End Set
        End Property
        
        ''' <summary>
        ''' Not persisted; stays Nothing on each request until LoadData runs or something assigns
        ''' it.
        ''' </summary>
        Private _DataSource As EmployeesRecord = Nothing
        
        Public Property DataSource() As EmployeesRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As EmployeesRecord)
                Me._DataSource = value
            End Set
        End Property
        
        Private _checkSum As String
        ''' <summary>
        ''' Carried across postbacks only through the SaveViewState and LoadViewState overrides
        ''' above.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
    
        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are plain fields with defaults 0, 0 and True;
        ''' this class does not persist them between requests.
        ''' </summary>
        Private _TotalPages As Integer = 0
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        
        Private _PageIndex As Integer = 0
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        
        Private _DisplayLastPage As Boolean = True
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

#Region "Helper Properties"
        
       ''' <summary>
       ''' Each access runs a new recursive search from this row, and a setter such as SetAddress
       ''' reads its property up to four times, so each read repeats the search. The CType throws
       ''' InvalidCastException if a control with this id is of a different type.
       ''' </summary>
       Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property Age() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Age"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property BirthDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "BirthDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property City() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property Country() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property Extension() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Extension"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property FirstName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property HireDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HireDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property LastName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property Notes() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Notes"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       ''' <summary>
       ''' The only helper typed as Image rather than Literal, which is why SetPhoto sets ImageUrl
       ''' and Visible instead of Text.
       ''' </summary>
       Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
            End Get
        End Property

       Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property Region() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property ReportsTo() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ReportsTo"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       Public ReadOnly Property TitleOfCourtesy() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       

#End Region

#Region "Functions"
        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        
            ' Delegates to the page's expression evaluation, passing this row as the context
            ' control.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        
        End Function
        
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            
            Dim rec As EmployeesRecord = Nothing
            
            ' Any failure while getting the record is swallowed here, leaving rec as Nothing.
            Try
            
                rec = Me.GetRecord()
                
            Catch
            End Try
                        
                        
            ' A missing record is an error only when the url contains "{"; a url without that
            ' character passes on with a Nothing record.
            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If          
            
            
            ' Calls the four-argument overload with the record found above.
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
    
        ''' <summary>
        ''' Prefers the loaded DataSource, then fetches by RecordUniqueId without storing the
        ''' result, so repeated calls fetch again. An empty id string is not Nothing and goes to the
        ''' table lookup, unlike LoadData, which treats a blank id as unset.
        ''' </summary>
        Public Overridable Function GetRecord() As EmployeesRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            
            If Not Me.RecordUniqueId Is Nothing Then
                Return EmployeesTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
        End Function

        Public Overloads ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                ' Shadows the base Page so members such as Encrypt and LoadFocusScripts can be
                ' used; DirectCast throws InvalidCastException if the hosting page does not derive
                ' from BaseApplicationPage.
                Return DirectCast(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property

#End Region

End Class
  
End Namespace
