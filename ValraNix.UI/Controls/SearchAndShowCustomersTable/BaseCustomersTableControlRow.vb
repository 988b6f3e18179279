' Renders one customer record as a row of read-only literals inside a customers table control, and
' handles that row's view and delete buttons. The record's key travels between requests as an XML
' string in view state. LoadData turns that key back into a CustomersRecord, and DataBind fills
' each literal through its Set method and then writes the key back. Control_PreRender reloads and
' rebinds the row inside a database transaction when the page is refreshed or the row is flagged
' as changed or reset. Deleting or saving flags both the row and the parent CustomersTableControl
' so they rebind, and the view button redirects to a detail page whose URL carries the record key.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Web


Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.SearchAndShowCustomersTable

#Region "BaseCustomersTableControlRow Class"

'  ----------------------------------------------------------------------------
' |                            BaseCustomersTableControlRow                             |
'  ----------------------------------------------------------------------------

''' <summary>
''' Class that provides record specific functionality
''' for the BaseCustomersTableControlRow control.
''' </summary>
Public Class BaseCustomersTableControlRow
    Inherits BaseApplicationRecordControl

#Region "Event Handlers"

' To customize, override this method in CustomersTableControlRow.
Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

End Sub

' To customize, override this method in CustomersTableControlRow.
Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs on every load, postbacks included. The Click handlers below must be attached by the
        ' end of Load, because a handler added in code is not kept between requests and ASP.NET
        ' raises postback click events after Load.
        Me.Page.LoadFocusScripts(Me)
        
        ' Setup the script to show the delete confirm panel
        Me.CustomersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" + Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") + "'));")
      
    
    ' The CustomersRowDeleteButton requires a Click event handler.
    AddHandler CustomersRowDeleteButton.Click, AddressOf Me.CustomersRowDeleteButton_Click
        
    ' The CustomersRowViewButton requires a Click event handler.
    AddHandler CustomersRowViewButton.Click, AddressOf CustomersRowViewButton_Click
        
    
End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Rebuilds DataSource from the key kept in view state, because the DataSource field itself is
    ''' not persisted between requests. A key that is Nothing, empty or only whitespace yields a
    ''' fresh CustomersRecord instead of a database lookup. Control_PreRender calls this before
    ''' DataBind, and SaveData calls it before reading UI values.
    ''' </summary>
    Public Overridable Sub LoadData() 
        If (Not Me.RecordUniqueId Is Nothing) AndAlso (Me.RecordUniqueId.Trim() <> "") Then 
            ' The key is the XML string written by DataBind, so the lookup finds the same record
            ' that was shown on the previous request.
            Me.DataSource = BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
            Return 
        Else 
            Me.DataSource = New CustomersRecord()
        End If
    End Sub ' LoadData
    
     
    ''' <summary>
    ''' The base binding runs first, so the text set by the Set methods below is what remains on the
    ''' literals. With no DataSource the method returns early, and the literals keep whatever text
    ''' they already had.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()
        
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

                        
            ' Call setter functions to populate controls with the content of record fields.
        Me.SetAddress()
         
            SetCity()
         
            SetCompanyName()
         
            SetContactName()
         
            SetContactTitle()
         
            SetCountry()
         
            SetCustomerID()
         
            SetEmailAddress()
         
            SetFax()
         
            SetPhone()
         
            SetPostalCode()
         
            SetRegion()
        
            ' A row counts as new until the record reports that it exists in the database. Only
            ' then is the key refreshed from the record, so Delete never receives a key for an
            ' unsaved row.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
    
                ' Stores the key as XML in view state. LoadData, GetRecord and Delete (through
                ' KeyValue.XmlToKey) all read it back in this form.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString 
                End If
        
    End Sub
    
    ''' <summary>
    ''' Each Set method follows the same pattern. When the field has a value, the record formats it
    ''' and the result is HTML-encoded, because the Literal writes its text straight into the page.
    ''' Otherwise the column's default value is formatted instead. Example: a stored address "5 Rue
    ''' &amp; Co" is shown as "5 Rue &amp;amp; Co".
    ''' </summary>
    Public Overridable Sub SetAddress() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.Address)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.Address.Text = formattedValue
        Else
            ' Reached when DataSource is Nothing or the record reports the field as not specified.
            Me.Address.Text = BaseCustomersTable.Address.Format(BaseCustomersTable.Address.DefaultValue)
        End If
        
        ' Whitespace-only text counts as empty. "&nbsp;" keeps the table cell from collapsing and
        ' renders as a space because the Literal emits it as markup.
        If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then
            Me.Address.Text = "&nbsp;"
        End If
    End Sub
    
    ''' <summary>
    ''' Same value, default and blank handling as SetAddress, applied to the City literal and
    ''' column.
    ''' </summary>
    Public Overridable Sub SetCity() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.City)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.City.Text = formattedValue
        Else
            Me.City.Text = BaseCustomersTable.City.Format(BaseCustomersTable.City.DefaultValue)
        End If
        
        If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then
            Me.City.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetCompanyName() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CompanyNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.CompanyName)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.CompanyName.Text = formattedValue
        Else
            Me.CompanyName.Text = BaseCustomersTable.CompanyName.Format(BaseCustomersTable.CompanyName.DefaultValue)
        End If
        
        If Me.CompanyName.Text Is Nothing OrElse Me.CompanyName.Text.Trim = "" Then
            Me.CompanyName.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetContactName() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ContactNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.ContactName)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.ContactName.Text = formattedValue
        Else
            Me.ContactName.Text = BaseCustomersTable.ContactName.Format(BaseCustomersTable.ContactName.DefaultValue)
        End If
        
        If Me.ContactName.Text Is Nothing OrElse Me.ContactName.Text.Trim = "" Then
            Me.ContactName.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetContactTitle() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ContactTitleSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.ContactTitle)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.ContactTitle.Text = formattedValue
        Else
            Me.ContactTitle.Text = BaseCustomersTable.ContactTitle.Format(BaseCustomersTable.ContactTitle.DefaultValue)
        End If
        
        If Me.ContactTitle.Text Is Nothing OrElse Me.ContactTitle.Text.Trim = "" Then
            Me.ContactTitle.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetCountry() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CountrySpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.Country)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.Country.Text = formattedValue
        Else
            Me.Country.Text = BaseCustomersTable.Country.Format(BaseCustomersTable.Country.DefaultValue)
        End If
        
        If Me.Country.Text Is Nothing OrElse Me.Country.Text.Trim = "" Then
            Me.Country.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetCustomerID() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CustomerIDSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.CustomerID)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.CustomerID.Text = formattedValue
        Else
            Me.CustomerID.Text = BaseCustomersTable.CustomerID.Format(BaseCustomersTable.CustomerID.DefaultValue)
        End If
        
        If Me.CustomerID.Text Is Nothing OrElse Me.CustomerID.Text.Trim = "" Then
            Me.CustomerID.Text = "&nbsp;"
        End If
    End Sub
    
    ''' <summary>
    ''' Unlike the other Set methods, this one checks only that the record exists in the database,
    ''' not whether the email field is specified, and it reads the address through EvaluateFormula.
    ''' Short addresses become a mailto link, and addresses of 100 characters or more become a hover
    ''' popup anchor instead. Example: a 40-character address gives length 40, skips the popup
    ''' branch and ends up as a mailto link wrapped in a one-cell table. A 120-character address is
    ''' cut to its first 100 characters plus "...", and the full value is loaded on hover.
    ''' </summary>
    Public Overridable Sub SetEmailAddress() 
    
                If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                Dim foreignValue As String
                ' The address is HTML-encoded in the href and in the link text,
                ' because the Literal writes the whole string into the page as markup.
                Dim emailValue As String = EvaluateFormula("EmailAddress", Me.DataSource)
                Dim encodedEmail As String = HttpUtility.HtmlEncode(emailValue)
                foreignValue = "<a href='mailto:" + encodedEmail + "'>" + encodedEmail + "</a>"
                
                If (Not foreignValue Is Nothing) Then
                
                    Dim maxLength As Integer = 100
                    
                    ' EvaluateFormula returns an empty string rather than Nothing, so an empty
                    ' address gives length 0 and ends up as an empty mailto link inside the table.
                    Dim foreignValueLength As Integer = Len(emailValue)
                    ' The length is the bare address's, capped at 100. An address of exactly 100
                    ' characters keeps its length, still reaches the popup branch below, and gets
                    ' the "..." suffix.
                    If foreignValueLength > 100 Then
                       foreignValueLength = 100
                    End If
                    
                    ' Taken for addresses of 100 characters or more. Shorter addresses go to the
                    ' Else branch and keep the mailto link built above.
                    If Len(emailValue) >= maxLength Then
                    
                       ' When the address reaches 100 characters, a rollover popup anchor
                       ' replaces the link. The anchor shows only the first 100 characters,
                       ' display-encoded, and the full value is fetched by record ID on hover. The
                       ' ID is URL-encoded, and each backslash becomes four because the ID sits
                       ' inside a script string nested in another script string. Each of those two
                       ' levels removes one round of escaping.
                       foreignValue = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" + Page.Encrypt("ValraNix.Business.CustomersTable, ValraNix.Business") + "\"",\"""  + HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()).Replace("\", "\\\\") + "\"", \""" + Page.Encrypt("EmailAddress") + "\"", \""EmailAddress\"", \""Email Address\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" + _
                        BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(emailValue.Substring(0, foreignValueLength))
                        
                        If foreignValueLength = 100 Then
                           foreignValue += "..." + "</a>"
                        Else
                           foreignValue += "</a>"
                            ' force the text and link to be on the same line.
                            foreignValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" + foreignValue + "</td></tr></table>"
                        End If
                    Else
                        If foreignValueLength = 100 Then
                           foreignValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(foreignValue.Substring(0, foreignValueLength))
                           foreignValue += "..." 
                        Else
                            ' force the text and link to be on the same line.
                            foreignValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" + foreignValue + "</td></tr></table>"
                        End If
                    End If
                End If
                ' The Literal receives markup here, not plain text, so any change to how this
                ' string is built must keep the address encoded.
                Me.EmailAddress.Text = foreignValue
         Else
            ' A record that is not yet in the database shows the column default instead of a link.
            Me.EmailAddress.Text = BaseCustomersTable.EmailAddress.Format(BaseCustomersTable.EmailAddress.DefaultValue)
        End If
        
        If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
            Me.EmailAddress.Text = "&nbsp;"
        End If
     End Sub
    
    Public Overridable Sub SetFax() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FaxSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.Fax)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.Fax.Text = formattedValue
        Else
            Me.Fax.Text = BaseCustomersTable.Fax.Format(BaseCustomersTable.Fax.DefaultValue)
        End If
        
        If Me.Fax.Text Is Nothing OrElse Me.Fax.Text.Trim = "" Then
            Me.Fax.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetPhone() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhoneSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.Phone)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.Phone.Text = formattedValue
        Else
            Me.Phone.Text = BaseCustomersTable.Phone.Format(BaseCustomersTable.Phone.DefaultValue)
        End If
        
        If Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim = "" Then
            Me.Phone.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetPostalCode() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PostalCodeSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.PostalCode)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.PostalCode.Text = formattedValue
        Else
            Me.PostalCode.Text = BaseCustomersTable.PostalCode.Format(BaseCustomersTable.PostalCode.DefaultValue)
        End If
        
        If Me.PostalCode.Text Is Nothing OrElse Me.PostalCode.Text.Trim = "" Then
            Me.PostalCode.Text = "&nbsp;"
        End If
    End Sub
    
    Public Overridable Sub SetRegion() 
       
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RegionSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseCustomersTable.Region)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.Region.Text = formattedValue
        Else
            Me.Region.Text = BaseCustomersTable.Region.Format(BaseCustomersTable.Region.DefaultValue)
        End If
        
        If Me.Region.Text Is Nothing OrElse Me.Region.Text.Trim = "" Then
            Me.Region.Text = "&nbsp;"
        End If
    End Sub
    

    ''' <summary>
    ''' Evaluates a formula against a record, defaulting to this row's DataSource, with this control
    ''' as the calling context. A Nothing result becomes an empty string. When a format string is
    ''' given, BaseFormulaUtils.Format shapes the value; otherwise plain ToString is used.
    ''' SetEmailAddress calls it with the formula "EmailAddress" and no format.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
        Dim evaluator As New FormulaEvaluator()
        
        If dataSourceForEvaluate Is Nothing Then
            evaluator.DataSource = Me.DataSource
        Else
            evaluator.DataSource = dataSourceForEvaluate
        End If
        evaluator.CallingControl = Me
        
        Dim formulaValue As Object
        formulaValue = evaluator.Evaluate(formula)
        
        If formulaValue Is Nothing Then
            Return ""
        End If
        
        If Not format Is Nothing Then
            Return BaseFormulaUtils.Format(formulaValue, format)
        End If
        
        Return formulaValue.ToString()

    End Function
  
    ''' <summary>
    ''' Hook called at the start of Control_PreRender, inside its transaction. It does nothing here
    ''' and can be overridden.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
     
    End Sub

    ''' <summary>
    ''' The order of steps matters. The record is reloaded from the database first, so GetUIData
    ''' writes onto current values and IsAnyValueChanged compares against what is stored. Validate
    ''' runs before any value is copied. The record is saved only when something changed, but the
    ''' row's own DataChanged and ResetData are set either way, so Control_PreRender rebinds it on
    ''' this request unless the page has an error.
    ''' </summary>
    Public Overridable Sub SaveData()
        Me.LoadData()
        
        Me.Validate()
      
        Me.GetUIData()
        
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
            ' Looks up the enclosing control by the name CustomersTableControl and uses the cast
            ' result directly, so the row must sit inside such a parent. The parent's DataChanged
            ' and ResetData flags are set just as the row sets its own.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).ResetData = True
        End If
         
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Copies each field from the UI into DataSource through overridable Get methods, in a fixed
    ''' order. Each Get method has an empty body in this class, so only a derived class that fills
    ''' them in copies anything.
    ''' </summary>
    Public Overridable Sub GetUIData()
        
        GetAddress()
        
        GetCity()
        
        GetCompanyName()
        
        GetContactName()
        
        GetContactTitle()
        
        GetCountry()
        
        GetCustomerID()
        
        GetEmailAddress()
        
        GetFax()
        
        GetPhone()
        
        GetPostalCode()
        
        GetRegion()
        
    End Sub
    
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
      
    Public Overridable Sub GetCustomerID() 
        
     
    End Sub
      
    Public Overridable Sub GetEmailAddress() 
        
     
    End Sub
      
    Public Overridable Sub GetFax() 
        
     
    End Sub
      
    Public Overridable Sub GetPhone() 
        
     
    End Sub
      
    Public Overridable Sub GetPostalCode() 
        
     
    End Sub
      
    Public Overridable Sub GetRegion() 
        
     
    End Sub
    

    Public Overridable Function CreateWhereClause() As WhereClause
    
        Return Nothing
   
    End Function

    
    ''' <summary>
    ''' Called by SaveData before GetUIData. It is empty here, so no check is made unless a derived
    ''' class adds one.
    ''' </summary>
    Public Overridable Sub Validate()
        
    End Sub

    ''' <summary>
    ''' Deletes the stored record behind this row. A row that was never saved has no key to delete
    ''' and is left alone. The key is taken from the XML kept in view state, so the delete does not
    ''' depend on DataSource having been loaded during the click postback.
    ''' </summary>
    Public Overridable Sub Delete()
        
        If Me.IsNewRecord Then 
            Return
        End If
        
        Dim keys As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
        ' Call Delete on the primary key if the delete button was clicked.
        
        BaseCustomersTable.DeleteRecord(keys)
        
        ' Set DataChanged to True so that the data will be refreshed from the database.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).ResetData = True
    End Sub
    
    ''' <summary>
    ''' Last step that can refresh the row before rendering. The row is reloaded and rebound when
    ''' the page reports a refresh or this row is flagged by SaveData. This never happens while
    ''' ErrorOnPage is set, so the page keeps what it showed when the error occurred.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        
        Try
            ' EndTransaction in the Finally block runs whether or not the reload fails, so each
            ' StartTransaction here is paired with an end.
            DbUtils.StartTransaction
            Me.RegisterPostback()
            If Not Me.Page.ErrorOnPage And (Me.Page.IsPageRefresh Or Me.DataChanged Or Me.ResetData) Then
            
                Me.LoadData()
                Me.DataBind()
            End If
            
        Catch ex As Exception
            ' A failure is logged and shown to the user as a script alert. ErrorOnPage is not set
            ' here, unlike in the button handlers.
            Logger.LogException(ex)
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' The base call must run first so that ViewState holds the saved entries before they are read.
    ''' IsNewRecord is stored as the text "True" or "False" and parsed back. A missing or blank
    ''' entry leaves the field at its default, which is True for IsNewRecord and Nothing for
    ''' CheckSum.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        
        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If Not isNewRecordValue Is Nothing AndAlso (isNewRecordValue.Trim <> "") Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If Not myCheckSum Is Nothing AndAlso (myCheckSum.Trim <> "") Then
            Me.CheckSum = myCheckSum
        End If
    End Sub
    
    ''' <summary>
    ''' Writes the flags into ViewState before the base call, so they are included in the state it
    ''' returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState
    End Function

    ' event handler for ImageButton
    Public Overridable Sub CustomersRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
        Try
            DbUtils.StartTransaction
            ' When the page reports a refresh, Delete is skipped, so replaying the same click does
            ' not run the delete again. The transaction is still committed.
            If Not Me.Page.IsPageRefresh Then
                Me.Delete()
            End If
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            ' On failure the work is rolled back, ErrorOnPage keeps Control_PreRender from
            ' rebinding, and the message is shown as a script alert.
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub CustomersRowViewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
        ' {PK} is a placeholder to be filled from this row's record. Because the URL contains "{",
        ' EvaluateExpressions needs a record and throws if none can be found.
        Dim url As String = "../Customers/ShowCustomers.aspx?Customers={PK}"
        Dim shouldRedirect As Boolean = True
        
        Try
            DbUtils.StartTransaction
            ' The URL is expanded first by this row and then by the page. If either step fails,
            ' the work is rolled back, the redirect is cancelled and the message is shown as an
            ' alert.
            url = Me.ModifyRedirectUrl(url, "", False)
            url = Me.Page.ModifyRedirectUrl(url, "", False)
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        
        ' The redirect runs only after the transaction block has ended, so nothing it raises
        ' reaches the Catch above.
        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
        
    End Sub


    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property
    Private _PreviousUIData As New Hashtable

    ''' <summary>
    ''' Starts as True, and DataBind clears it once the record exists in the database. It survives
    ''' postbacks through SaveViewState and LoadViewState. Delete relies on it to skip unsaved rows.
    ''' </summary>
    Public Overridable Property IsNewRecord() As Boolean
        Get
            Return _IsNewRecord
        End Get
        Set(ByVal Value As Boolean)
            _IsNewRecord = Value
        End Set
    End Property
    Private _IsNewRecord As Boolean = True
    
    ''' <summary>
    ''' Set by SaveData. Either this flag or ResetData makes Control_PreRender reload and rebind the
    ''' row. Neither flag is persisted in view state, so each request starts with both False.
    ''' </summary>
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

    ''' <summary>
    ''' Kept in ViewState rather than in a field, so the key outlives the request that set it.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseCustomersTableControlRow_Rec"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("BaseCustomersTableControlRow_Rec") = Value
        End Set
        End Property
    ''' <summary>
    ''' A plain field, rebuilt on each request by LoadData and Nothing until then.
    ''' </summary>
    Public Property DataSource() As CustomersRecord
        Get
            Return Me._DataSource
        End Get
        
        Set(ByVal Value As CustomersRecord)
            Me._DataSource = Value
        End Set
    End Property
    Private _DataSource As CustomersRecord

    ''' <summary>
    ''' Carried through view state by SaveViewState and LoadViewState. Nothing in this class
    ''' computes it.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
             Return Me._checkSum
        End Get
        Set(ByVal Value As String)
             Me._checkSum = value
        End Set
    End Property
    Private _checkSum As String
    
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal Value As Integer)
            _TotalPages = Value
        End Set
        End Property
    Private _TotalPages As Integer
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal Value As Integer)
            _PageIndex = Value
        End Set
        End Property
    Private _PageIndex As Integer
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal Value As Boolean)
            _DisplayLastPage = Value
        End Set
    End Property
    Private _DisplayLastPage As Boolean

#End Region  

#Region "Protected Properties"

    
    ''' <summary>
    ''' Each control property searches the row's control tree by ID on every access instead of
    ''' caching the result. If no child has that ID, the property returns Nothing, and a Set method
    ''' that uses it fails on the Text assignment.
    ''' </summary>
    Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property City() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property ContactName() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Country() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property CustomersRecordRowSelection() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    Public ReadOnly Property CustomersRowDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property CustomersRowViewButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CustomersRowViewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Fax() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Phone() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Region() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


#End Region

#Region "Helper Properties"
    
    ''' <summary>
    ''' Delegates to the page and passes this row, so placeholders in the URL can be resolved
    ''' against it.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    ''' <summary>
    ''' Any error from GetRecord is discarded here. A missing record matters only when the URL
    ''' contains a "{" placeholder, and then a localized error is thrown. Example:
    ''' "../Customers/ShowCustomers.aspx?Customers={PK}" needs the record, while a URL with no
    ''' braces is expanded with rec left as Nothing.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As CustomersRecord = Nothing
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

    ''' <summary>
    ''' Prefers the loaded DataSource. Otherwise it looks the record up by the view-state key
    ''' without storing the result in DataSource, and it throws a localized error when there is no
    ''' key at all.
    ''' </summary>
    Public Overridable Function GetRecord() As CustomersRecord
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If

        If Not Me.RecordUniqueId Is Nothing Then
            Return BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
        End If

        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
    End Function

    ''' <summary>
    ''' Casts the base Page so that members such as LoadFocusScripts, Encrypt and the transaction
    ''' methods can be reached. The row must therefore be hosted on a BaseApplicationPage.
    ''' </summary>
    Public ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class ' BaseCustomersTableControlRow 

#End Region

End Namespace ' ValraNix.UI.Controls.SearchAndShowCustomersTable
