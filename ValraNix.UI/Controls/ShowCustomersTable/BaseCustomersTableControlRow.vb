#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.ShowCustomersTable

#Region "Section 1: Do not modify this section."

Public Class BaseCustomersTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property
    ''' <summary>
    ''' Each row starts with an empty table of previous UI values; nothing in this class reads or
    ''' writes it.
    ''' </summary>
    Private _PreviousUIData As Hashtable = New Hashtable()

    Public Overridable Property IsNewRecord() As Boolean
        Get
            Return Me._IsNewRecord
        End Get
        Set(ByVal value As Boolean)
            Me._IsNewRecord = value
        End Set
    End Property
    ''' <summary>
    ''' A row counts as new until DataBind finds a created record or LoadViewState restores the
    ''' flag.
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

    Public Property RecordUniqueId() As String
        Get
            ' This is kept in ViewState so the record key survives postbacks, unlike DataSource.
            Return CType(Me.ViewState("BaseCustomersTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseCustomersTableControlRow_Rec") = value
        End Set
    End Property

    Public Property DataSource() As ValraNix.Business.CustomersRecord
        Get
            Return Me._DataSource
        End Get
        Set(ByVal value As ValraNix.Business.CustomersRecord)
            Me._DataSource = value
        End Set
    End Property
    ''' <summary>
    ''' Not kept across postbacks; LoadData must repopulate it on each request.
    ''' </summary>
    Private _DataSource As ValraNix.Business.CustomersRecord

#End Region

#Region "Section 3: You may modify the following code."
    
        ''' <summary>
        ''' Empty by design; Load does the handler wiring.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender as System.Object, ByVal e as System.EventArgs) Handles Me.Init
            
        End Sub
        
        Protected Overridable Sub Control_Load(ByVal sender as System.Object, ByVal e as System.EventArgs) Handles Me.Load
            
            Page.LoadFocusScripts(Me)
            ' The confirm dialog returns false on cancel, which stops the postback, so the Click
            ' handler never runs.
            Me.CustomersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" + Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") + "'));")
            
            ' Handlers are attached on every Load because event wiring is not kept between
            ' requests. Postback click events are raised after Load, so they must be in place by
            ' then.
            AddHandler Me.CustomersRowDeleteButton.Click, AddressOf CustomersRowDeleteButton_Click
                    
            AddHandler Me.CustomersRowViewButton.Click, AddressOf CustomersRowViewButton_Click
                    
        End Sub
        
        Public Overridable Sub LoadData()
            ' Load data from record when the record ID is specified, otherwise create a new record
            If Not (Me.RecordUniqueId is Nothing OrElse Me.RecordUniqueId.Trim = "") Then
                ' Get the record from the database
                Me.DataSource = ValraNix.Business.BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
            Else
                ' No record was specified, create a new record.
                Me.DataSource = New ValraNix.Business.CustomersRecord()
            End If
        End Sub
    
        Public Overrides Sub DataBind()
      
            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record, the fields, IsNewRecord and RecordUniqueId all keep the values
                ' they had before this call.
                Exit Sub
            End If

            ' During process flow, isNewRecord should remain constant.
            ' It should be determined by whether the ID was passed in, it shouldn't 
            ' change in the middle of the page.  You can have a situation where 
            ' the user opens up a record in a different browser window and deletes the
            ' record, then the record is saved when processing occurs.  If this flag 
            ' gets reevaluated, then the record will no longer be considered a new record.
            ' Save this variable to ViewState.
            
    SetAddress()
    SetCity()
    SetCompanyName()
    SetContactName()
    SetContactTitle()
    SetCountry()
    SetCustomerID()
    SetEmailAddress()
    SetFax()
    SetOrdersPlaced()
    SetPhone()
    SetPostalCode()
    SetRegion()

    ' IsNewRecord is recomputed on every bind from whether the record exists in the database.
    ' RecordUniqueId keeps the key in XML form in ViewState, and LoadData, GetRecord and Delete
    ' all read it back on later postbacks.
    Me.IsNewRecord = True
    If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False
        Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
    End If

        End Sub
        
        Public Overridable Sub SetAddress()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.AddressSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.Address)
                
                
                ' Literal controls render their Text as raw markup, so the value is HTML-encoded
                ' before display.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.Address.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.Address.Text = ValraNix.Business.CustomersTable.Address.Format(ValraNix.Business.CustomersTable.Address.DefaultValue)
            End If
            
            ' A blank value is replaced with "&nbsp;" so the table cell keeps its height. The same
            ' rule applies to every Set method here.
            If (Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim() = "") Then
                Me.Address.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetCity()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CitySpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.City)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.City.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.City.Text = ValraNix.Business.CustomersTable.City.Format(ValraNix.Business.CustomersTable.City.DefaultValue)
            End If
            
            If (Me.City.Text Is Nothing OrElse Me.City.Text.Trim() = "") Then
                Me.City.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetCompanyName()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CompanyNameSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.CompanyName)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.CompanyName.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.CompanyName.Text = ValraNix.Business.CustomersTable.CompanyName.Format(ValraNix.Business.CustomersTable.CompanyName.DefaultValue)
            End If
            
            If (Me.CompanyName.Text Is Nothing OrElse Me.CompanyName.Text.Trim() = "") Then
                Me.CompanyName.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetContactName()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ContactNameSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.ContactName)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.ContactName.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.ContactName.Text = ValraNix.Business.CustomersTable.ContactName.Format(ValraNix.Business.CustomersTable.ContactName.DefaultValue)
            End If
            
            If (Me.ContactName.Text Is Nothing OrElse Me.ContactName.Text.Trim() = "") Then
                Me.ContactName.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetContactTitle()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ContactTitleSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.ContactTitle)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.ContactTitle.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.ContactTitle.Text = ValraNix.Business.CustomersTable.ContactTitle.Format(ValraNix.Business.CustomersTable.ContactTitle.DefaultValue)
            End If
            
            If (Me.ContactTitle.Text Is Nothing OrElse Me.ContactTitle.Text.Trim() = "") Then
                Me.ContactTitle.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetCountry()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CountrySpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.Country)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.Country.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.Country.Text = ValraNix.Business.CustomersTable.Country.Format(ValraNix.Business.CustomersTable.Country.DefaultValue)
            End If
            
            If (Me.Country.Text Is Nothing OrElse Me.Country.Text.Trim() = "") Then
                Me.Country.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetCustomerID()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CustomerIDSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.CustomerID)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.CustomerID.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.CustomerID.Text = ValraNix.Business.CustomersTable.CustomerID.Format(ValraNix.Business.CustomersTable.CustomerID.DefaultValue)
            End If
            
            If (Me.CustomerID.Text Is Nothing OrElse Me.CustomerID.Text.Trim() = "") Then
                Me.CustomerID.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetEmailAddress()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso
            Me.DataSource.IsCreated Then
                
                ' Build the mailto link from the record's email address, encoding the address
                ' for both the href attribute and the link text.
                Dim emailValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.EmailAddress)
                ' Treat a missing address as empty so the concatenations below never see Nothing.
                If emailValue Is Nothing Then
                    emailValue = ""
                End If
                Dim encodedEmail As String = HttpUtility.HtmlEncode(emailValue)
                ' The 100-character limit applies to the bare address, not to the built anchor
                ' markup, which is only added once the length has been decided.
                Dim formattedValue As String = emailValue
                
                If formattedValue IsNot Nothing Then
                    Dim maxLength As Integer = 100
                    Dim formattedValueLength As Integer
                    formattedValueLength = formattedValue.Length
                    
                    ' Only values over the limit have their shown length capped at 100.
                    If formattedValueLength > maxLength Then
                        formattedValueLength = maxLength
                        
                    End If
                    
                    ' From here, values of 100 or more characters are cut to 100 with an ellipsis,
                    ' and hovering fetches the full field value into a rollover popup. Shorter
                    ' values go to the table wrapper in the outer Else.
                    If formattedValue.Length >= maxLength Then
                        ' The record key is URL-encoded and has its backslashes escaped because it
                        ' is embedded in a quoted script string, which is itself inside the quoted
                        ' string passed to delayRolloverPopup.
                        formattedValue = "<a href='mailto:" + encodedEmail + "' onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" + Page.Encrypt("ValraNix.Business.CustomersTable, ValraNix.Business") + "\"",\""" + HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()).Replace("\", "\\\\") + "\"", \""" + Page.Encrypt("EmailAddress") + "\"", \""EmailAddress\"", \""Email Address\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'" + ">" + NetUtils.EncodeStringForHtmlDisplay(emailValue.Substring(0, formattedValueLength))
                        If         formattedValueLength = maxLength Then
                            formattedValue += "..." + "</a>"
                        Else
                            formattedValue += "</a>"
                            
                             formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" + formattedValue + "</td></tr></table>"
                            
                        End If
                    Else
                        If formattedValueLength = maxLength Then
                            formattedValue = NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, formattedValueLength))
                            
                            formattedValue += "..."
                        Else
                            
                             formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td><a href='mailto:" + encodedEmail + "'>" + encodedEmail + "</a></td></tr></table>"
                            
                        End If
                    End If
                End If
                            
                Me.EmailAddress.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.EmailAddress.Text = ValraNix.Business.CustomersTable.EmailAddress.Format(ValraNix.Business.CustomersTable.EmailAddress.DefaultValue)
            End If
            
            
            If (Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim() = "") Then
                Me.EmailAddress.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetFax()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.FaxSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.Fax)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.Fax.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.Fax.Text = ValraNix.Business.CustomersTable.Fax.Format(ValraNix.Business.CustomersTable.Fax.DefaultValue)
            End If
            
            If (Me.Fax.Text Is Nothing OrElse Me.Fax.Text.Trim() = "") Then
                Me.Fax.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetPhone()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso
            Me.DataSource.IsCreated Then
                
                ' This formula is later compiled and evaluated.  A static value is returned, which may be encoded.  
                ' The compilation requires the formula to be passed to the Compile method in a canonical form.
                ' We achieve that by turning the formula into a apreadsheet formula first via the ToSpreadsheetFormula() method, 
                ' and then from it to the canonical form via a call to the FormulaEvaluator.Parse() method.  
                ' The next statement does exactly that.
                Dim formattedValue As String = Me.EvaluateFormula("IF(Country = ""USA"", ""+1 "" + Phone, Phone)", Me.DataSource)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.Phone.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.Phone.Text = ValraNix.Business.CustomersTable.Phone.Format(ValraNix.Business.CustomersTable.Phone.DefaultValue)
            End If
            
            
            If (Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim() = "") Then
                Me.Phone.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetPostalCode()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.PostalCodeSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.PostalCode)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.PostalCode.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.PostalCode.Text = ValraNix.Business.CustomersTable.PostalCode.Format(ValraNix.Business.CustomersTable.PostalCode.DefaultValue)
            End If
            
            If (Me.PostalCode.Text Is Nothing OrElse Me.PostalCode.Text.Trim() = "") Then
                Me.PostalCode.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetRegion()
             ' If the DataSource is absent we hide everything
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.RegionSpecified Then
                ' The column has a value.  Format the data
                Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.CustomersTable.Region)
                
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                Me.Region.Text = formattedValue
            Else
                ' The column is not specified.  Use the default value, if any, defined in the Database.
                Me.Region.Text = ValraNix.Business.CustomersTable.Region.Format(ValraNix.Business.CustomersTable.Region.DefaultValue)
            End If
            
            If (Me.Region.Text Is Nothing OrElse Me.Region.Text.Trim() = "") Then
                Me.Region.Text = "&nbsp;"
            End If
        End Sub
        
        Public Overridable Sub SetOrdersPlaced()
            ' This formula is later compiled and evaluated.  A static value is returned, which may be encoded.  
            ' The compilation requires the formula to be passed to the Compile method in a canonical form.
            ' We achieve that by turning the formula into a spreadsheet formula first via the ToSpreadsheetFormula() method, 
            ' and then from it to the canonical form via a call to the FormulaEvaluator.Parse() method.  
            ' The next statement does exactly that.
            Me.OrdersPlaced.Text = EvaluateFormula("GETCOLUMNVALUES(""Orders"", ""OrderID"", ""CustomerID = '"" + CustomerID + ""'"").LENGTH")

        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula as String, Optional ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord = Nothing, Optional format As String = Nothing) As String
            Dim evaluator As FormulaEvaluator

            evaluator = New FormulaEvaluator()
            ' Callers such as SetPhone pass the record explicitly. SetOrdersPlaced omits it and
            ' relies on the current DataSource.
            If dataSourceForEvaluate Is Nothing Then
                ' Evaluate the formula on the current record.
                evaluator.DataSource = Me.DataSource
            Else
                ' Evaluate the formula on the supplied record.
                evaluator.DataSource = dataSourceForEvaluate
            End If
            evaluator.CallingControl = Me
            ' A Nothing result becomes an empty string. A format string, when supplied, replaces
            ' the default ToString conversion.
            Dim result As Object = evaluator.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            ElseIf format IsNot Nothing Then
                Return ValraNix.Data.BaseFormulaUtils.Format(result, format)
            Else
                ' Convert the result to string.
                '    1. Use the appropriate CultureInfo in the conversions. e.g. Date formatting, currency format.
                '    2. Do not truncate the string here. If required truncate in the calling function.
                Return result.ToString()
            End If
        End Function
        
        Public Overridable Sub RegisterPostback()
            
        End Sub
        
        Public Overridable Sub SaveData()
            
            ' The record is reloaded from the database before UI values are copied onto it. Get*
            ' and Validate are empty overridable hooks, so without overrides no value changes and
            ' nothing is saved.
            LoadData()
            Validate()
            GetUIData()
            ' The parent table is told to reload only when something was actually saved. This row
            ' always marks itself for rebinding.
            If Me.DataSource.IsAnyValueChanged Then
                
                
                Me.DataSource.Save()
                ' Both flags are set on the nearest parent named CustomersTableControl; the cast
                ' assumes such a parent exists.
                CType(MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).DataChanged = True
                CType(MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).ResetData = True
                
            End If
            Me.DataChanged = True
            Me.ResetData = True
            
        End Sub
        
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
        
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Return Nothing
            
        End Function
        
        Public Overridable Sub Validate()
            ' This is the ideal place to add your custom validation. For more info, 
            ' refer the documentation article "Adding Custom Validation to your Code".
            
        End Sub
        
        Public Overridable Sub Delete()
            ' A record that was never saved has no key to delete, so this returns without touching
            ' the parent table.
            If Me.IsNewRecord = True Then
                Return
            End If
            
            ' The key comes from the ViewState copy written in DataBind, not from DataSource,
            ' which is not kept across postbacks.
            Dim currentkey As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
            
            ValraNix.Business.CustomersTable.DeleteRecord(currentkey)
            
            ' Flagging the parent table makes it reload in its PreRender so the deleted row
            ' disappears.
            CType(MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), CustomersTableControl).ResetData = True
            
        End Sub
        
        Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
            ' The PreRender event is raised just before the page contents are actually rendered.
            ' If the DataChanged property is true, then call the DataBind method on the table control,
            ' so that the changes are visible.
            ' Note that in an AJAX situation, the page doesnt actually refresh.  We use client-side code
            ' to update the the page contents.  In this situation, your Page Load code will not be invoked.
            ' PreRender here may be your only opportunity to call DataBind.
            ' We set ResetData to true in the SaveData method.  We do this because any code in 
            ' Page_Load may cause DataBind to be called and we know that it should be done here.
            
            Try
                ' LoadData and the formulas read the database, so the rebind runs inside a
                ' transaction. EndTransaction in Finally closes it even when the rebind throws.
                DbUtils.StartTransaction
                
                Me.RegisterPostback()
                
                ' Rebinding is skipped when an error is already flagged, so the data that led to
                ' the error stays visible. Otherwise the row reloads after a refresh, a save or a
                ' delete, because formula fields such as OrdersPlaced depend on other tables.
                If Not Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Databind again so as to refresh formulas in the data, if any.
                    ' Formulas refer to data from other rows and hence may be recalculated due to updates elsewhere.
                    Me.LoadData()
                    ' DataBind rebuilds every field, including the OrdersPlaced count and the
                    ' ViewState key.
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
                    
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' Reading the flag back restores it before any postback event handler runs. A missing
            ' or blank entry leaves the default of True, and any other text makes Boolean.Parse
            ' throw.
            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        Protected Overrides Function SaveViewState() As Object
            
            ' These must be written before MyBase.SaveViewState, or they would not be part of the
            ' saved state.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
            
        End Function
        
        
        Public Overridable Sub CustomersRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
              
          Try
              DbUtils.StartTransaction
      
              ' A page refresh resubmits the same post. Skipping Delete then keeps the earlier
              ' delete from being repeated, while the transaction is still committed.
              If Not Me.Page.IsPageRefresh Then
                  
                  Delete()
                
              End If
        
              ' The commit goes through the page so that the page-level transaction handling
              ' applies. On failure the Catch rolls back, sets ErrorOnPage (which blocks the
              ' rebind in PreRender) and shows the message.
              Page.CommitTransaction(sender)
       
          Catch ex As Exception
              'If an error occurred, roll back all database updates
              Page.RollBackTransaction(sender)
              'Set flag to display custom error page to user.
              Page.ErrorOnPage = True
              ' Report the error message to the end user
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
            
        End Sub

        Public Overridable Sub CustomersRowViewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            ' The {PK} placeholder is replaced with this row's key by the two ModifyRedirectUrl
            ' calls below.
            Dim url As String = "../Customers/ShowCustomers.aspx?Customers={PK}"

            Dim shouldRedirect As Boolean = True

            Dim linkClickActionObj As String = Nothing
            Dim formObj As String = Nothing
            Dim formUniqueIdValue As String = Nothing
            Dim formValue As String = Nothing
            
            Try
              DbUtils.StartTransaction
            
              ' If the row's record cannot be obtained, the placeholder makes EvaluateExpressions
              ' throw. The Catch then cancels the redirect and shows the error.
              url = Me.ModifyRedirectUrl(url, "",False)
              url = Me.Page.ModifyRedirectUrl(url, "",False)
              
              Page.CommitTransaction(sender)
              
            Catch ex As Exception
              'If an error occurred, roll back all database updates
              Page.RollBackTransaction(sender)
              shouldRedirect = False
              'Set flag to display custom error page to user.
              Page.ErrorOnPage = True
              ' Report the error message to the end user
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
            Finally
              DbUtils.EndTransaction
            End Try
            
            If shouldRedirect Then
              
              ' Control values are stored in session before leaving, so the list can restore them
              ' on return.
              Page.ShouldSaveControlsToSession = True
              ' Response.Redirect ends the current response, so it is kept outside the Try to
              ' avoid landing in the Catch.
              Me.Page.Response.Redirect(url)
              

            Else
              If formObj IsNot Nothing AndAlso Not shouldRedirect Then
                Page.ShouldSaveControlsToSession = True
                Page.CloseWindow(True)
              End If
            End If
          
        End Sub


#End Region


#Region "Section 4: Do not modify this section."

    Public Overridable Property CheckSum() As String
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
    
    Public ReadOnly Property [Address]() As System.Web.UI.WebControls.Literal
        Get
            ' Each access searches the control tree again, so repeated use costs one search per
            ' read.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [City]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [CompanyName]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [ContactName]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [ContactTitle]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [Country]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [CustomerID]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [CustomersRecordRowSelection]() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property
    
    Public ReadOnly Property [CustomersRowDeleteButton]() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    
    Public ReadOnly Property [CustomersRowViewButton]() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomersRowViewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    
    Public ReadOnly Property [EmailAddress]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [Fax]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [OrdersPlaced]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersPlaced"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [Phone]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [PostalCode]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property [Region]() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' Expression evaluation is delegated to the page, with this row passed in as the source of
        ' record values.
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As ValraNix.Business.CustomersRecord = Nothing
        Try
            ' Lookup failures are swallowed. A missing record only matters when the URL contains a
            ' "{" placeholder; otherwise the URL is evaluated with rec as Nothing.
            rec = Me.GetRecord
        Catch 
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
        End If
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    Public Overridable Function GetRecord() As ValraNix.Business.CustomersRecord
        
        ' The in-memory record wins, then the key kept in ViewState. With neither, this throws.
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        
        If Me.RecordUniqueId IsNot Nothing Then
            Return ValraNix.Business.BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
        
    End Function
    
    ''' <summary>
    ''' This cast throws if the row is hosted on a page that does not derive from
    ''' BaseApplicationPage.
    ''' </summary>
    Public ReadOnly Property [Page]() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region

    
End Class

End Namespace
