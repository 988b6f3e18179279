' Renders one supplier record as a read-only row inside a suppliers table control and handles the
' row's delete, edit and select buttons. LoadData fetches the record named by RecordUniqueId,
' which is kept in view state, into DataSource. DataBind then sends each column through its Set
' method into a Literal, HTML-encoding the value and replacing a blank with a non-breaking space.
' Control_PreRender reloads and rebinds only when the page was refreshed or DataChanged or
' ResetData was raised, and the button handlers and SaveData raise those flags after changing
' data. The update-panels button stores the chosen supplier key in session and resets the page's
' products table control so that it follows the selected row.
Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data


Namespace Controls.ShowSuppliersTable

  ''' <summary>
  ''' Base row class for the suppliers table. Its members are public or Overridable, so a derived
  ''' row class can replace single steps, such as one column's Set or Get method, without copying
  ''' the rest.
  ''' </summary>
  Public Class BaseSuppliersTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Nothing is done at Init; all event wiring happens in Control_Load.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        ''' <summary>
        ''' Runs on every request, so the confirm script and the three click handlers are attached
        ''' again each time. Because control Load runs before postback events are raised, handlers
        ''' attached here still receive the click from the current post.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Page.LoadFocusScripts(Me)
            ' The confirm text comes from the DeleteRecordConfirm resource. When confirm returns
            ' false, the onClick returns false and the browser does not submit, so
            ' SuppliersRowDeleteButton_Click runs only after the user accepts.
            Me.SuppliersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
            AddHandler Me.SuppliersRowDeleteButton.Click, AddressOf SuppliersRowDeleteButton_Click
            AddHandler Me.SuppliersRowEditButton.Click, AddressOf SuppliersRowEditButton_Click
            AddHandler Me.SuppliersRowUpdatePanelsButton.Click, AddressOf SuppliersRowUpdatePanelsButton_Click
        End Sub

        ''' <summary>
        ''' Chooses the record to show. A non-blank RecordUniqueId is looked up through
        ''' BaseSuppliersTable.GetRecord; anything else gives an unsaved SuppliersRecord, so the Set
        ''' methods fall back to column defaults. It replaces any DataSource already assigned, and
        ''' it is called from Control_PreRender and at the start of SaveData.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseSuppliersTable.GetRecord(Me.RecordUniqueId, True)
            Else
                Me.DataSource = New SuppliersRecord
            End If
        End Sub

        ''' <summary>
        ''' Fills the row's literals from DataSource and then records whether the row is backed by a
        ''' stored record. When DataSource is Nothing, only the base bind runs.
        ''' </summary>
        Public Overrides Sub DataBind()
            'Bind the data to the controls on the current page.
            MyBase.DataBind()

            If Me.DataSource Is Nothing Then Return

            ' Each Set method reads only DataSource and writes only its own Literal, so the calls
            ' do not depend on one another's order.
            SetAddress()
            SetCity()
            SetCompanyName()
            SetContactName()
            SetContactTitle()
            SetCountry()
            SetFax()
            SetHomePage()
            SetPhone()
            SetPostalCode()
            SetRegion()
            
            ' IsNewRecord starts True and is cleared only for a record that already exists in
            ' storage. Delete relies on this flag to skip rows that were never saved.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' The key is stored as XML in view state through RecordUniqueId. LoadData and
                ' GetRecord read it on later postbacks, and Delete turns it back into a KeyValue
                ' with XmlToKey.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If

            Dim hasSessionState As Boolean = False

        End Sub

        ''' <summary>
        ''' Pattern shared by the plain text Set methods. A specified value is formatted by the
        ''' record and HTML-encoded, because a Literal writes its text straight into the page; for
        ''' example an address "1 &amp; 2 Main" is shown as "1 &amp;amp; 2 Main". An unspecified
        ''' value shows the column default, formatted by the column itself.
        ''' </summary>
        Public Overridable Sub SetAddress()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.AddressSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.Address)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Address.Text = formattedValue
            Else
                ' The formatted default is assigned as the column's Format returns it, without the
                ' HtmlEncode step used in the branch above.
                Me.Address.Text = BaseSuppliersTable.Address.Format(BaseSuppliersTable.Address.DefaultValue)
            End If
            ' Only Nothing or whitespace-only text is replaced with &nbsp;, so the cell never
            ' renders empty. A value such as "0" is kept.
            If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then Me.Address.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same steps as SetAddress (encode a specified value, otherwise use the column default,
        ''' &amp;nbsp; when blank), applied to the City column and its literal.
        ''' </summary>
        Public Overridable Sub SetCity()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CitySpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.City)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.City.Text = formattedValue
            Else
                Me.City.Text = BaseSuppliersTable.City.Format(BaseSuppliersTable.City.DefaultValue)
            End If
            If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then Me.City.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for CompanyName.
        ''' </summary>
        Public Overridable Sub SetCompanyName()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CompanyNameSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.CompanyName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CompanyName.Text = formattedValue
            Else
                Me.CompanyName.Text = BaseSuppliersTable.CompanyName.Format(BaseSuppliersTable.CompanyName.DefaultValue)
            End If
            If Me.CompanyName.Text Is Nothing OrElse Me.CompanyName.Text.Trim = "" Then Me.CompanyName.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for ContactName.
        ''' </summary>
        Public Overridable Sub SetContactName()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ContactNameSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.ContactName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ContactName.Text = formattedValue
            Else
                Me.ContactName.Text = BaseSuppliersTable.ContactName.Format(BaseSuppliersTable.ContactName.DefaultValue)
            End If
            If Me.ContactName.Text Is Nothing OrElse Me.ContactName.Text.Trim = "" Then Me.ContactName.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for ContactTitle.
        ''' </summary>
        Public Overridable Sub SetContactTitle()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ContactTitleSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.ContactTitle)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ContactTitle.Text = formattedValue
            Else
                Me.ContactTitle.Text = BaseSuppliersTable.ContactTitle.Format(BaseSuppliersTable.ContactTitle.DefaultValue)
            End If
            If Me.ContactTitle.Text Is Nothing OrElse Me.ContactTitle.Text.Trim = "" Then Me.ContactTitle.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for Country.
        ''' </summary>
        Public Overridable Sub SetCountry()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CountrySpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.Country)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Country.Text = formattedValue
            Else
                Me.Country.Text = BaseSuppliersTable.Country.Format(BaseSuppliersTable.Country.DefaultValue)
            End If
            If Me.Country.Text Is Nothing OrElse Me.Country.Text.Trim = "" Then Me.Country.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for Fax.
        ''' </summary>
        Public Overridable Sub SetFax()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FaxSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.Fax)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Fax.Text = formattedValue
            Else
                Me.Fax.Text = BaseSuppliersTable.Fax.Format(BaseSuppliersTable.Fax.DefaultValue)
            End If
            If Me.Fax.Text Is Nothing OrElse Me.Fax.Text.Trim = "" Then Me.Fax.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Unlike the other Set methods, a long home page value is cut to 100 characters and shown
        ''' as a link. Hovering the link opens a popup that fetches the full value through
        ''' PageMethods.GetRecordFieldValue; the table type name and the field name are passed
        ''' through Page.Encrypt before they go into the script.
        ''' </summary>
        Public Overridable Sub SetHomePage()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.HomePageSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.HomePage)

                ' A Nothing result skips all shaping and reaches the &nbsp; replacement at the end
                ' of the method.
                If formattedValue IsNot Nothing Then
                    Dim length As Integer
                    Dim widthSize As Integer = 100
                    ' length is the visible character count, capped at 100, and widthSize is the
                    ' threshold for adding the popup link. Worked cases: 150 characters gives
                    ' length 100, the value is encoded, and a link over its first 100 characters
                    ' ending in "..." is built. Exactly 100 characters keeps length 100, skips the
                    ' encode below and takes the same link path. 40 characters gives length 40 and
                    ' ends in the table wrapper with HtmlEncode.
                    length = Len(formattedValue)
                    'Set length to max visible
                    If length > 100 Then
                        ' Only values longer than 100 characters are encoded here; shorter values
                        ' are encoded later, on the branch that displays them.
                        length = 100
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
                    End If
                    ' The test uses the length after any encoding, which can exceed the original.
                    ' In the link, the record ID is URL-encoded and each backslash becomes four,
                    ' because the ID sits inside a JavaScript string that is itself quoted inside
                    ' another string in an HTML attribute.
                    If Len(formattedValue) >= widthSize Then
                        'Add the See More link
                        formattedValue = "<a onclick = 'gPersist=true;' " & _
                        "onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.SuppliersTable, ValraNix.Business") & "\"",\""" & _
                        HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()).Replace("\", "\\\\") & _
                        "\"", \""" & Page.Encrypt("HomePage") & "\"", \""HomePage\"", \""Home Page\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, length))
                        ' A value cut to 100 characters gets "..." inside the link text, which
                        ' shows that the popup holds more.
                        If length = 100 Then
                            formattedValue &= "...</a>"
                        Else
                            formattedValue &= "</a>"
                            formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & formattedValue & "</td></tr></table>"
                        End If
                    Else
                        If length = 100 Then
                            formattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, length))
                            formattedValue &= "..."
                        Else
                            formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & HttpUtility.HtmlEncode(formattedValue) & "</td></tr></table>"
                        End If
                    End If
                End If
                ' The result is assigned without a further encode. The text displayed by each
                ' branch above has already passed through HtmlEncode or
                ' NetUtils.EncodeStringForHtmlDisplay.
                Me.HomePage.Text = formattedValue
            Else
                Me.HomePage.Text = BaseSuppliersTable.HomePage.Format(BaseSuppliersTable.HomePage.DefaultValue)
            End If
            If Me.HomePage.Text Is Nothing OrElse Me.HomePage.Text.Trim = "" Then Me.HomePage.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for Phone.
        ''' </summary>
        Public Overridable Sub SetPhone()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhoneSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.Phone)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Phone.Text = formattedValue
            Else
                Me.Phone.Text = BaseSuppliersTable.Phone.Format(BaseSuppliersTable.Phone.DefaultValue)
            End If
            If Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim = "" Then Me.Phone.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for PostalCode.
        ''' </summary>
        Public Overridable Sub SetPostalCode()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PostalCodeSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.PostalCode)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.PostalCode.Text = formattedValue
            Else
                Me.PostalCode.Text = BaseSuppliersTable.PostalCode.Format(BaseSuppliersTable.PostalCode.DefaultValue)
            End If
            If Me.PostalCode.Text Is Nothing OrElse Me.PostalCode.Text.Trim = "" Then Me.PostalCode.Text = "&nbsp;"
        End Sub
        ''' <summary>
        ''' Same specified, default and blank handling as SetAddress, for Region.
        ''' </summary>
        Public Overridable Sub SetRegion()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RegionSpecified Then
                Dim formattedValue As String
                formattedValue = Me.DataSource.Format(BaseSuppliersTable.Region)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Region.Text = formattedValue
            Else
                Me.Region.Text = BaseSuppliersTable.Region.Format(BaseSuppliersTable.Region.DefaultValue)
            End If
            If Me.Region.Text Is Nothing OrElse Me.Region.Text.Trim = "" Then Me.Region.Text = "&nbsp;"
        End Sub

        ''' <summary>
        ''' Evaluates a formula against DataSource, or against dataSourceForEvaluate when one is
        ''' given, with this row as the calling control. A Nothing result becomes an empty string. A
        ''' non-Nothing format sends the value through BaseFormulaUtils.Format instead of ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' Create an FormulaEvaluator to process the formula
            Dim formulaEvaluator As New FormulaEvaluator
            If dataSourceForEvaluate Is Nothing Then
                formulaEvaluator.DataSource = Me.DataSource
            Else
                formulaEvaluator.DataSource = dataSourceForEvaluate
            End If

            ' This control provides the DataSource
            formulaEvaluator.CallingControl = Me

            ' Invoke the FormulaEvaluator
            Dim newValue As Object = formulaEvaluator.Evaluate(formula)

            If newValue Is Nothing Then
                Return ""
            Else
                If format IsNot Nothing Then
                    Return ValraNix.Data.BaseFormulaUtils.Format(newValue, format)
                Else
                    Return newValue.ToString()
                End If
            End If
        End Function

        ''' <summary>
        ''' Empty hook that Control_PreRender calls on every request, inside its transaction and
        ''' before the conditional reload.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub


   
        ''' <summary>
        ''' The order of steps matters. LoadData replaces DataSource with a fresh copy of the stored
        ''' record (or a new one), and Validate runs before GetUIData copies UI values onto it. Save
        ''' happens only when that copy reports a changed value. All Get methods in this class are
        ''' empty, so without overrides nothing is copied and nothing is saved.
        ''' </summary>
        Public Overridable Sub SaveData()
            Me.LoadData()
            Me.Validate()

            Me.GetUIData()

            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()

                ' Flags the parent SuppliersTableControl, found by ID up the control tree, as
                ' changed and to be reset after a save.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SuppliersTableControl"), SuppliersTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SuppliersTableControl"), SuppliersTableControl).ResetData = True
            End If



            ' These flags are set even when nothing was saved, so this row reloads and rebinds in
            ' its PreRender regardless.
            Me.DataChanged = True
            Me.ResetData = True
     
            ' Saving a supplier row also saves the products table control found anywhere on the
            ' page by ID. The cast result is used without a Nothing check, so the page is expected
            ' to contain that control.
            Dim db As ProductsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "ProductsTableControl"), ProductsTableControl)

            db.SaveData()

        End Sub

        ''' <summary>
        ''' Collects UI values into DataSource by calling each column's Get method in turn. Every
        ''' Get method below is empty, so overrides decide what, if anything, is copied before
        ''' SaveData checks IsAnyValueChanged.
        ''' </summary>
        Public Overridable Sub GetUIData()
            GetAddress()
            GetCity()
            GetCompanyName()
            GetContactName()
            GetContactTitle()
            GetCountry()
            GetFax()
            GetHomePage()
            GetPhone()
            GetPostalCode()
            GetRegion()
        End Sub
        
        ''' <summary>
        ''' Empty placeholder. Overriding it lets SaveData pick up an Address value from the UI; the
        ''' other Get methods work the same way for their columns.
        ''' </summary>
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
        Public Overridable Sub GetFax()
        End Sub
        Public Overridable Sub GetHomePage()
        End Sub
        Public Overridable Sub GetPhone()
        End Sub
        Public Overridable Sub GetPostalCode()
        End Sub
        Public Overridable Sub GetRegion()
        End Sub

    
        ''' <summary>
        ''' Returns Nothing, so no filter is built at row level.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Return Nothing
        End Function

        ' Functions for Customization
        
        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' A row with IsNewRecord set has no stored record, so it returns at once. Otherwise the
        ''' XML key written by DataBind is parsed back, the record is deleted, and the parent table
        ''' is flagged as changed and to be reset.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord Then Exit Sub

            Dim rec As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            BaseSuppliersTable.DeleteRecord(rec)


            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SuppliersTableControl"), SuppliersTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SuppliersTableControl"), SuppliersTableControl).ResetData = True
        End Sub


        ''' <summary>
        ''' Reloads and rebinds at the last stage before rendering, after the click handlers have
        ''' run, so their changes are shown. Exceptions become a script alert, and the Finally
        ''' always ends the transaction.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction

                Me.RegisterPostback

                ' Rebinds only when no error was recorded and the page was refreshed or
                ' DataChanged or ResetData is True. Otherwise the controls keep what view state
                ' restored, and a handler that set ErrorOnPage leaves the posted state on screen.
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

		' save control state
        Protected Overloads Overrides Sub LoadViewState(ByVal savedState As Object)
            ' The base state is loaded first, so ViewState holds the saved entries before they are
            ' read back. Missing or blank entries leave the current values, which keeps
            ' IsNewRecord at its default True.
            MyBase.LoadViewState(savedState)

            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                ' SaveViewState writes IsNewRecord as the text "True" or "False", which
                ' Boolean.Parse reads back.
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
            
        End Sub

        ''' <summary>
        ''' The values are written into ViewState before the base call, because that call serializes
        ''' the state; anything written afterwards would not be kept.
        ''' </summary>
        Protected Overloads Overrides Function SaveViewState() As Object

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()
        End Function

   

        ' Generate the event handling functions for button and links

      
        ' "Button_Click" event handler for the "Delete" button
        Public Overridable Sub SuppliersRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            ' Delete runs inside a transaction committed through the page. The IsPageRefresh check
            ' keeps a browser resubmit of the same post from running the delete again. Any
            ' exception rolls back, sets ErrorOnPage so that PreRender skips the rebind, and shows
            ' the message as an alert.
            Try
                DbUtils.StartTransaction
                If Not Me.Page.IsPageRefresh Then
        
                    Me.Delete()
    
                End If

                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub
      
       
        ' event handler for Linkbutton 
        Public Overridable Sub SuppliersRowEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' {PK} is replaced with this row's key by ModifyRedirectUrl, first on the row and then
            ' on the page. When no record is available, EvaluateExpressions throws; the Catch
            ' receives it and clears shouldRedirect.
            Dim url As String = "../Suppliers/EditSuppliers.aspx?Suppliers={PK}"
            Dim shouldRedirect As Boolean = true
            Dim pageToRedirect As String = Nothing
            Dim target As String = Nothing
            Dim parameters As String = Nothing
            Dim value As String = Nothing

            Try
                DbUtils.StartTransaction
               
                url = Me.ModifyRedirectUrl(url, "",False)
                url = Me.Page.ModifyRedirectUrl(url, "",False)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = false
                
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

            ' The redirect comes after the Finally, so the transaction has already ended.
            ' Response.Redirect ends the response by throwing ThreadAbortException, which the
            ' Catch above would otherwise intercept.
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf pageToRedirect IsNot Nothing AndAlso shouldRedirect = false Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(true)
            End If
        End Sub
       
        ''' <summary>
        ''' Marks this row as the selected supplier. When SupplierID is specified it becomes the
        ''' single element of an XML key; otherwise the key has no elements. The key is saved in
        ''' session under selectedRowID for the parent table control.
        ''' </summary>
        Public Overridable Sub SuppliersRowUpdatePanelsButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try
                DbUtils.StartTransaction

                Dim recKey As KeyValue = New KeyValue
                Dim rec As SuppliersRecord = Me.GetRecord()
                If rec.SupplierIDSpecified Then
                    recKey.AddElement(BaseSuppliersTable.SupplierID.InternalName, rec.SupplierID.ToString())
                End If

                Dim tableControl As SuppliersTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SuppliersTableControl"), SuppliersTableControl)
                Me.SaveToSession(tableControl, "selectedRowID", recKey.ToXmlString())

                ' Every row the table returns gets the plain icon first, and then only this row
                ' gets the second image, so only the clicked row looks selected.
                For Each rowControl As SuppliersTableControlRow In tableControl.GetRecordControls()
                    rowControl.SuppliersRowUpdatePanelsButton.ImageUrl = "../Images/icon_updatepanels.gif"
                Next
                Me.SuppliersRowUpdatePanelsButton.ImageUrl = "../Images/icon_updatepanels2.gif"

                Dim singleControlDB As ProductsTableControl
                ' The products table control is found by ID anywhere on the page, flagged as
                ' changed and reset, so it rebuilds against the selection just saved to session.
                singleControlDB = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "ProductsTableControl"), ProductsTableControl)
                singleControlDB.DataChanged = True

                singleControlDB.ResetControl()
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub

    
        '/////////////////////////////////////////////////////////////////////////
        ' The properties for the controls in your Table
        '/////////////////////////////////////////////////////////////////////////
    
        Public Overridable Property PreviousUIData() As Hashtable
			'The PreviousUIData property saved data from the UI values.
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable
    
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
			End Get
            Set(ByVal value As Boolean)
                 _IsNewRecord = value
            End Set
        End Property
		''' <summary>
		''' Defaults to True, so a row counts as new until DataBind sees a created record or
		''' LoadViewState restores the saved value.
		''' </summary>
		Private _IsNewRecord As Boolean = true

        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(ByVal value As Boolean)
                _DataChanged = value
            End Set
        End Property
        ''' <summary>
        ''' DataChanged and ResetData are plain fields that are not saved in view state, so they
        ''' start False on each request. The handlers and SaveData raise them to trigger the reload
        ''' in Control_PreRender.
        ''' </summary>
        Private _DataChanged As Boolean = false
        
        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(ByVal value As Boolean)
                _ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = false

        ''' <summary>
        ''' Kept in view state, unlike DataSource, so the record key survives postbacks. The record
        ''' itself is fetched again by LoadData or GetRecord.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseSuppliersTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseSuppliersTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Not saved in view state, so on a postback it stays Nothing until something assigns it,
        ''' such as LoadData.
        ''' </summary>
        Private _DataSource As SuppliersRecord 
        Public Property DataSource() As SuppliersRecord
            Get
                Return Me._DataSource
            End Get
            Set(value As SuppliersRecord)
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Carried across postbacks by SaveViewState and LoadViewState.
        ''' </summary>
        Private _checkSum As String 
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(value As String)
                Me._checkSum = value
            End Set
        End Property

        Private _TotalPages as integer 
        Public Property TotalPages() As integer
            Get
                Return Me._TotalPages
            End Get
            Set(value As integer)
                Me._TotalPages = value
            End Set
        End Property

        Private _PageIndex as integer 
        Public Property PageIndex() As integer
            Get
                Return Me._PageIndex
            End Get
            Set(value As integer)
                Me._PageIndex = value
            End Set
        End Property

        Private _DisplayLastPage as Boolean 
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        
        '*********************************************************************
        'Property: Address
        '*********************************************************************

        Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal 
            Get
                ' Each control property searches the row's control tree by ID on every access
                ' rather than caching the result.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: Address
        '*********************************************************************	

        '*********************************************************************
        'Property: City
        '*********************************************************************

        Public ReadOnly Property City() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: City
        '*********************************************************************	

        '*********************************************************************
        'Property: CompanyName
        '*********************************************************************

        Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: CompanyName
        '*********************************************************************	

        '*********************************************************************
        'Property: ContactName
        '*********************************************************************

        Public ReadOnly Property ContactName() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: ContactName
        '*********************************************************************	

        '*********************************************************************
        'Property: ContactTitle
        '*********************************************************************

        Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: ContactTitle
        '*********************************************************************	

        '*********************************************************************
        'Property: Country
        '*********************************************************************

        Public ReadOnly Property Country() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: Country
        '*********************************************************************	

        '*********************************************************************
        'Property: Fax
        '*********************************************************************

        Public ReadOnly Property Fax() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: Fax
        '*********************************************************************	

        '*********************************************************************
        'Property: HomePage
        '*********************************************************************

        Public ReadOnly Property HomePage() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePage"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: HomePage
        '*********************************************************************	

        '*********************************************************************
        'Property: Phone
        '*********************************************************************

        Public ReadOnly Property Phone() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: Phone
        '*********************************************************************	

        '*********************************************************************
        'Property: PostalCode
        '*********************************************************************

        Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: PostalCode
        '*********************************************************************	

        '*********************************************************************
        'Property: Region
        '*********************************************************************

        Public ReadOnly Property Region() As System.Web.UI.WebControls.Literal 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
	
        '*********************************************************************
        '' END of Property: Region
        '*********************************************************************	

         Public ReadOnly Property SuppliersRecordRowSelection() As System.Web.UI.WebControls.CheckBox            
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
            End Get
         End Property

        Public ReadOnly Property SuppliersRowDeleteButton() As System.Web.UI.WebControls.ImageButton            
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property SuppliersRowEditButton() As System.Web.UI.WebControls.ImageButton            
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersRowEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property SuppliersRowUpdatePanelsButton() As System.Web.UI.WebControls.ImageButton            
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersRowUpdatePanelsButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

		''' <summary>
		''' The page resolves redirect URLs and receives this row as the context for expression
		''' evaluation.
		''' </summary>
		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)

        End Function

        ''' <summary>
        ''' An exception from GetRecord is swallowed and treated as no record. That is an error only
        ''' when the URL contains "{", as the edit URL with {PK} does; any other URL is evaluated
        ''' with a Nothing record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url as String, arg as String, bEncrypt as Boolean) As String
            Dim parentRecord As SuppliersRecord = Nothing
            Try
                parentRecord = Me.GetRecord()
            Catch vEx As Exception
                ' do nothing
            End Try

            If parentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If

            Return Me.EvaluateExpressions(url, arg, CType(parentRecord, BaseClasses.IRecord), bEncrypt)
        End Function

        ' ============================================================================       
        '  Get parent record 
        ' ============================================================================ 
  
        Public Overridable Function GetRecord() As SuppliersRecord
  
            ' Prefers the loaded DataSource, then a fresh lookup by RecordUniqueId, and otherwise
            ' throws a localized error. EvaluateExpressions swallows that error, while the
            ' update-panels handler reports it through its Catch.
            If Not Me.DataSource Is Nothing Then 
                Return Me.DataSource
            End If
                
            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseSuppliersTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))


        End Function


        ''' <summary>
        ''' Shadows the base Page with the application page type, so members such as
        ''' GetResourceValue, ErrorOnPage and the transaction methods can be called directly. The
        ''' cast assumes the row is placed on a BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() as BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


   End Class

  
End Namespace
