' Renders one customer record as a row of HTML-encoded Literal controls in a customers table
' report, and can reload, save or delete that record. At PreRender, inside a database transaction,
' the row calls LoadData and then DataBind when the page has no error and is a refresh or the row
' is flagged changed or reset. LoadData fetches the record by the id kept in view state, or
' creates a blank one. DataBind runs each Set method and then stores the record's key back into
' that id. SaveData and Delete flag both this row and the parent CustomersTableControl so they
' reload, and IsNewRecord and CheckSum are carried across postbacks through view state.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Namespace Controls.CustomersWebReport

#Region "BaseCustomersTableControlRow Class "
'Save control state in BaseCustomersTableControlRow Class, since the instances aren't persisted
Public Class BaseCustomersTableControlRow
        Inherits BaseApplicationRecordControl
		
		#Region "Section 1: Public Methods."	
		
		''' <summary>
		''' Empty Init handler, left as an overridable hook for subclasses.
		''' </summary>
		Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
		End Sub
        
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			Page.LoadFocusScripts(Me)
        End Sub

		''' <summary>
		''' A non-blank id fetches the stored record; Nothing, an empty id or a whitespace-only id
		''' yields a new unsaved CustomersRecord, so DataSource is never left Nothing after this
		''' call.
		''' </summary>
		Public Overridable Sub LoadData()
			If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
				Me.DataSource = ValraNix.Business.BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
				Exit Sub
			End If
			
			Me.DataSource = New ValraNix.Business.CustomersRecord()
			
		End Sub
	
		''' <summary>
		''' Base binding runs first; the Set methods then overwrite the Literal text, so they must
		''' run after MyBase.DataBind.
		''' </summary>
		Public Overrides Sub DataBind()
			' The DataBind method binds the user interface controls
			' on the web form to the data fields.
			
			MyBase.DataBind() 
			
			' Make sure that the DataSource is initialized.
			If Me.DataSource Is Nothing Then
				Exit Sub
			End If
			
			Me.SetAddress()
			
			Me.SetCompanyName()
			
			Me.SetContactName()
			
			Me.SetContactTitle()
			
			Me.SetCustomerID()
			
			Me.SetEmailAddress()
			
			Me.SetFax()
			
			Me.SetPhone()
			
			' IsNewRecord is reset to True before the check, so a record that has not been created
			' in the database stays marked as new even if an earlier bind marked it otherwise.
			Me.IsNewRecord = True
		
			If Me.DataSource.IsCreated Then
				Me.IsNewRecord = False
				' The key is stored as XML, which is the form Delete later parses with
				' KeyValue.XmlToKey.
				Me.RecordUniqueId = DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID.ToXmlString()
			End If
			
		End Sub
		
		''' <summary>
		''' Tests IsCreated rather than a per-field Specified flag, because the value is built from
		''' several columns through formulas instead of a single field.
		''' </summary>
		Public Overridable Sub SetAddress()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then 
				
				Dim streetValue As String = Me.EvaluateFormula("Address", Me.DataSource)
				' With City "Vancouver", Region "BC", Country "Canada" and PostalCode "V3F 2K1",
				' this gives "Vancouver,BC Canada - V3F 2K1".
				Dim localityValue As String = Me.EvaluateFormula("City + "","" + Region + "" "" + Country + "" - "" + PostalCode", Me.DataSource)
				
				' Each part is encoded on its own and then joined with a literal <br>, so the line
				' break stays markup while the data itself is escaped.
				Dim formulaValue As String = HttpUtility.HtmlEncode(streetValue) & "<br>" & HttpUtility.HtmlEncode(localityValue)
				
				Me.Address.Text = formulaValue
			Else
				Me.Address.Text = ValraNix.Business.BaseCustomersTable.Address.Format(ValraNix.Business.BaseCustomersTable.Address.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then
				' A blank or whitespace-only result is replaced with a non-breaking space entity
				' so the cell still has content; every Set method ends this way.
				Me.Address.Text = "&nbsp;"
			End If
		End Sub


		''' <summary>
		''' Shows the formatted field only when the record marks it as specified; otherwise it shows
		''' the column's formatted default. The same pattern is used by the contact, id and fax
		''' setters.
		''' </summary>
		Public Overridable Sub SetCompanyName()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CompanyNameSpecified Then 
				
				Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseCustomersTable.CompanyName ) 
			
				formattedValue = HttpUtility.HtmlEncode(formattedValue)
				
				Me.CompanyName.Text = formattedValue
			Else
				Me.CompanyName.Text = ValraNix.Business.BaseCustomersTable.CompanyName.Format(ValraNix.Business.BaseCustomersTable.CompanyName.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.CompanyName.Text Is Nothing OrElse Me.CompanyName.Text.Trim = "" Then
				Me.CompanyName.Text = "&nbsp;"
			End If
		End Sub


		Public Overridable Sub SetContactName()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ContactNameSpecified Then 
				
				Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseCustomersTable.ContactName ) 
			
				formattedValue = HttpUtility.HtmlEncode(formattedValue)
				
				Me.ContactName.Text = formattedValue
			Else
				Me.ContactName.Text = ValraNix.Business.BaseCustomersTable.ContactName.Format(ValraNix.Business.BaseCustomersTable.ContactName.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.ContactName.Text Is Nothing OrElse Me.ContactName.Text.Trim = "" Then
				Me.ContactName.Text = "&nbsp;"
			End If
		End Sub


		Public Overridable Sub SetContactTitle()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ContactTitleSpecified Then 
				
				Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseCustomersTable.ContactTitle ) 
			
				formattedValue = HttpUtility.HtmlEncode(formattedValue)
				
				Me.ContactTitle.Text = formattedValue
			Else
				Me.ContactTitle.Text = ValraNix.Business.BaseCustomersTable.ContactTitle.Format(ValraNix.Business.BaseCustomersTable.ContactTitle.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.ContactTitle.Text Is Nothing OrElse Me.ContactTitle.Text.Trim = "" Then
				Me.ContactTitle.Text = "&nbsp;"
			End If
		End Sub


		Public Overridable Sub SetCustomerID()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CustomerIDSpecified Then 
				
				Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseCustomersTable.CustomerID ) 
			
				formattedValue = HttpUtility.HtmlEncode(formattedValue)
				
				Me.CustomerID.Text = formattedValue
			Else
				Me.CustomerID.Text = ValraNix.Business.BaseCustomersTable.CustomerID.Format(ValraNix.Business.BaseCustomersTable.CustomerID.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.CustomerID.Text Is Nothing OrElse Me.CustomerID.Text.Trim = "" Then
				Me.CustomerID.Text = "&nbsp;"
			End If
		End Sub


		''' <summary>
		''' The value is HTML-encoded before its length is measured, so entity characters count
		''' toward the 100-character limit.
		''' </summary>
		Public Overridable Sub SetEmailAddress()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.EmailAddressSpecified Then 
				
				Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseCustomersTable.EmailAddress ) 
			
				formattedValue = HttpUtility.HtmlEncode(formattedValue)
				
				If Not (formattedValue Is Nothing) Then
					Dim lMaxLength As Integer = 100
					Dim nLength As Integer = Len(formattedValue)
					' nLength is capped at 100, so any value of 100 characters or more is cut to
					' its first 100 characters.
					If nLength > 100 Then
						nLength = 100
					End If
					' A value of 40 characters is shown unchanged. A value of 120 characters is
					' cut to 100, followed by "...", and wrapped in a link whose hover popup
					' requests the full value.
					If (Len(formattedValue) >= lMaxLength) Then
						 ' The rollover script waits 500 before calling
						 ' PageMethods.GetRecordFieldValue with the encrypted table type name, the
						 ' URL-encoded record id, the encrypted field name and popup sizes. Each
						 ' backslash in the id becomes four because the id sits inside nested
						 ' quoted script strings.
						 formattedValue = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""" & "PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.CustomersTable, ValraNix.Business") & "\"",\""" & HttpUtility.UrlEncode(DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID.ToString()).Replace("\", "\\\\") & "\"", \""" & Page.Encrypt("EmailAddress") & "\"", \""EmailAddress\"", \""Email Address\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0,nLength))
						If nLength = 100 Then
							 formattedValue = formattedValue & "..." & "</a>"
						 else
							 formattedValue = formattedValue & "</a>"
						 End If
					ElseIf nLength = 100 Then
						formattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0,nLength))
						formattedValue = formattedValue & "..." 
					End If
				End If
				Me.EmailAddress.Text = formattedValue
			Else
				Me.EmailAddress.Text = ValraNix.Business.BaseCustomersTable.EmailAddress.Format(ValraNix.Business.BaseCustomersTable.EmailAddress.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
				Me.EmailAddress.Text = "&nbsp;"
			End If
		End Sub


		Public Overridable Sub SetFax()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.FaxSpecified Then 
				
				Dim formattedValue As String = Me.DataSource.Format(ValraNix.Business.BaseCustomersTable.Fax ) 
			
				formattedValue = HttpUtility.HtmlEncode(formattedValue)
				
				Me.Fax.Text = formattedValue
			Else
				Me.Fax.Text = ValraNix.Business.BaseCustomersTable.Fax.Format(ValraNix.Business.BaseCustomersTable.Fax.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.Fax.Text Is Nothing OrElse Me.Fax.Text.Trim = "" Then
				Me.Fax.Text = "&nbsp;"
			End If
		End Sub


		''' <summary>
		''' Like SetAddress, this is gated on IsCreated because the shown value comes from a formula
		''' rather than from the Phone field alone.
		''' </summary>
		Public Overridable Sub SetPhone()
		
			If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then 
				
				' Phone "(503) 555-7555" with Country "USA" becomes "+1 (503) 555-7555"; for any
				' other country the phone is shown as stored.
				Dim formulaValue As String = Me.EvaluateFormula("IF(Country = ""USA"", ""+1 "" + Phone, Phone)", Me.DataSource)
				
				formulaValue = HttpUtility.HtmlEncode(formulaValue)
			
				Me.Phone.Text = formulaValue
			Else
				Me.Phone.Text = ValraNix.Business.BaseCustomersTable.Phone.Format(ValraNix.Business.BaseCustomersTable.Phone.DefaultValue)
			End If
			
			' Set the default and null value.
			If Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim = "" Then
				Me.Phone.Text = "&nbsp;"
			End If
		End Sub

		''' <summary>
		''' Evaluates against the given record, or against DataSource when none is passed, and sets
		''' CallingControl to this row for the evaluator.
		''' </summary>
		Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
			Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
			If dataSourceForEvaluate Is Nothing Then
				evaluator.DataSource = Me.DataSource
			Else
				evaluator.DataSource = dataSourceForEvaluate
			End If
			
			evaluator.CallingControl = Me
			Dim val As Object = evaluator.Evaluate(formula)
		
			If val Is Nothing Then
				' A null result returns "" so the caller's blank check swaps in "&nbsp;".
				Return ""
			End If
			' Without a format string the raw result's ToString is returned; with one,
			' BaseFormulaUtils.Format applies it.
			If format Is Nothing Then
				Return val.ToString()
			End If
			
			Return ValraNix.Data.BaseFormulaUtils.Format(val, format)
		End Function

		''' <summary>
		''' Empty hook, called on every PreRender before any reload.
		''' </summary>
		Public Overridable Sub RegisterPostback()
		
		End Sub

        ''' <summary>
        ''' The record is reloaded first, so edits apply to a fresh copy, or to a new record when no
        ''' id is stored.
        ''' </summary>
        Public Overridable Sub SaveData()
            
			LoadData()
			
			Me.Validate()
			
			GetUIData()
			' Save runs only when some value changed; the parent table is then flagged to reload.
			' The parent is found by the id "CustomersTableControl", so the row must be placed
			' inside that control.
			If Me.DataSource.IsAnyValueChanged Then
				Me.DataSource.Save()
				DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"),  Controls.CustomersWebReport.CustomersTableControl).DataChanged = True
				DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"),  Controls.CustomersWebReport.CustomersTableControl).ResetData = True
			End If
			' Set even when nothing was saved, so the row rebinds at PreRender.
			DataChanged = True
			ResetData = True
        End Sub

		''' <summary>
		''' Each Get method below is empty in this class, so GetUIData copies nothing from the UI
		''' unless a subclass overrides them.
		''' </summary>
		Public Overridable Sub GetUIData()
		
			Me.GetAddress()
		
			Me.GetCompanyName()
		
			Me.GetContactName()
		
			Me.GetContactTitle()
		
			Me.GetCustomerID()
		
			Me.GetEmailAddress()
		
			Me.GetFax()
		
			Me.GetPhone()
		
		End Sub

		Public Overridable Sub GetAddress()
		
		End Sub
		Public Overridable Sub GetCompanyName()
		
		End Sub
		Public Overridable Sub GetContactName()
		
		End Sub
		Public Overridable Sub GetContactTitle()
		
		End Sub
		Public Overridable Sub GetCustomerID()
		
		End Sub
		Public Overridable Sub GetEmailAddress()
		
		End Sub
		Public Overridable Sub GetFax()
		
		End Sub
		Public Overridable Sub GetPhone()
		
		End Sub
		
		''' <summary>
		''' Returning Nothing applies no filter.
		''' </summary>
		Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
		' Create a where clause for the filter.
		
			Return Nothing
		End Function
		
		Public Overridable Sub Validate()
		
		End Sub
	
		''' <summary>
		''' A row that was never created has no stored key, so it returns without touching the
		''' database.
		''' </summary>
		Public Overridable Sub Delete()
			If Me.IsNewRecord = True Then 
				Return
			End If
			' RecordUniqueId holds the XML key written by DataBind.
			Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
			
			ValraNix.Business.BaseCustomersTable.DeleteRecord(pk)
			
			' Only the parent table is flagged here; the row's own flags are left unchanged.
			DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), Controls.CustomersWebReport.CustomersTableControl).DataChanged = true
			DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CustomersTableControl"), Controls.CustomersWebReport.CustomersTableControl).ResetData = true
			
		End Sub
        
        ''' <summary>
        ''' EndTransaction sits in Finally, so it runs whether the reload succeeds or throws. An
        ''' exception is shown to the user as a script alert and does not propagate.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            Try
                BaseClasses.Utils.DbUtils.StartTransaction
                Me.RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
					Me.LoadData
					Me.DataBind
                End If
            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction
            End Try
        End Sub

		''' <summary>
		''' Values are restored only when present and non-blank. IsNewRecord is parsed from the
		''' "True" or "False" string that SaveViewState writes.
		''' </summary>
		Protected Overrides Sub LoadViewState(ByVal savedState As Object)
			MyBase.LoadViewState(savedState)
			
			Dim isNewRecordValue As String = CType(Me.ViewState("IsNewRecord"), String)
			if isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
				Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
			End If
			
			Dim checkSumValue As String = CType(Me.ViewState("CheckSum"), String)
			if checkSumValue IsNot Nothing AndAlso checkSumValue.Trim <> "" Then
				Me.CheckSum = checkSumValue
			End If
			
		End Sub

		''' <summary>
		''' The entries are written before MyBase.SaveViewState, so they are included in the state
		''' it returns.
		''' </summary>
		Protected Overrides Function SaveViewState() As Object
			Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
			Me.ViewState("CheckSum") = Me.CheckSum
			
			Return MyBase.SaveViewState()
		End Function
	
#End Region

#Region "Section 2: Public Properties."

		' To customize, override this property in 
		' CustomersTableControlRow.
        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
			Get
				Return Me._PreviousUIData
			End Get
			Set(ByVal value As System.Collections.Hashtable)
				Me._PreviousUIData = value
			End Set
		End Property
		Private _PreviousUIData As New System.Collections.Hashtable 

		' To customize, override this property in 
		' CustomersTableControlRow.
        Public Overridable Property IsNewRecord() As Boolean
			Get
				Return Me._IsNewRecord
			End Get
			Set(ByVal value As Boolean)
				Me._IsNewRecord = value
			End Set
		End Property
		''' <summary>
		''' Starts True until DataBind finds a created record or view state restores the saved
		''' value.
		''' </summary>
		Private _IsNewRecord As Boolean = True

		' To customize, override this property in 
		' CustomersTableControlRow.
        Public Overridable Property DataChanged() As Boolean
			Get
				Return Me._DataChanged
			End Get
			Set(ByVal value As Boolean)
				Me._DataChanged = value
			End Set
		End Property
		Private _DataChanged As Boolean = False

		' To customize, override this property in 
		' CustomersTableControlRow.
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
		''' Kept in ViewState so the record id survives postbacks; DataSource does not, and is
		''' rebuilt by LoadData.
		''' </summary>
		Public Property RecordUniqueId() As String
			Get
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
		''' Hidden from the designer's property grid and from designer serialization; the field
		''' lives only for the current request.
		''' </summary>
		<System.ComponentModel.Browsable(False), _
		System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
		Private _DataSource As ValraNix.Business.CustomersRecord = Nothing
		
		''' <summary>
		''' Persisted only through the view state round trip in LoadViewState and SaveViewState.
		''' </summary>
		Public Overridable Property CheckSum() As String
			Get
				Return Me._checkSumValue
			End Get
			Set(ByVal value As String)
				Me._checkSumValue = value
			End Set
		End Property
		Private _checkSumValue As String

		''' <summary>
		''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not saved to view
		''' state, so they reset on each request.
		''' </summary>
		Public Property TotalPages() As Integer
			Get
				Return Me._TotalPages
			End Get
			Set (ByVal value As Integer)
			   Me._TotalPages = value
			End Set
		End Property
		Private _TotalPages As Integer

		Public Property PageIndex() As Integer
			Get
				Return Me._PageIndex
			End Get
			Set (ByVal value As Integer)
			   Me._PageIndex = value
			End Set
		End Property
		Private _PageIndex As Integer

		Public Property DisplayLastPage() As Boolean
			Get
				Return Me._DisplayLastPage
			End Get
			Set (ByVal value As Boolean)
			   Me._DisplayLastPage = value
			End Set
		End Property
		Private _DisplayLastPage As Boolean

#End Region

#Region "Section 3: Public Controls properties."
		
		''' <summary>
		''' Each control property searches the row's control tree by id on every access. If the
		''' found control is not a Literal, CType throws.
		''' </summary>
		Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

		Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

		Public ReadOnly Property ContactName() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

		Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

		Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

		Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

		Public ReadOnly Property Fax() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

		Public ReadOnly Property Phone() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.Literal)
			End Get
		End Property

#End Region

#Region "Section 4: Helper Properties and Functions."

		''' <summary>
		''' Delegates to the page, passing this row so its record can supply values for expressions.
		''' </summary>
		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
			
			Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
		End Function
		Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
			' Evaluate INPUTPARAMETERS and OUTPUTPARAMETERS expressions.
			Dim rec As ValraNix.Business.CustomersRecord = Nothing

			' First try to get the rec using GetRecord.
			Try
				' A failure here is ignored, because a URL with no expressions can still be
				' evaluated without a record.
				rec = Me.GetRecord
			Catch ex As Exception
				' If GetRecord throws an exception then if the expression needs the record,
				' it will throw again.
				' If we are here, it means the expression can be evaluated without the rec.
			End Try

			' "Details.aspx" passes with no record, while any URL still containing "{" throws the
			' resource error, because its expressions need record data.
			If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
				' Expression still remains unevaluated. This means either GetRecord failed or there is atleast one
				' expression that needs to be processed thar requires the rec to be present.
				 
				Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
		    End If
			
			Return EvaluateExpressions(url, arg, rec, bEncrypt)
		End Function

		''' <summary>
		''' Prefers the already loaded DataSource. Unlike LoadData, it fetches by id whenever the id
		''' is not Nothing, even if the id is blank, and throws only when no id exists.
		''' </summary>
		Public Overridable Function GetRecord() As ValraNix.Business.CustomersRecord
			
			If Not Me.DataSource Is Nothing Then
				Return Me.DataSource
			End If
			
			If Not Me.RecordUniqueId Is Nothing Then
				Return ValraNix.Business.BaseCustomersTable.GetRecord(Me.RecordUniqueId, True)
			End If
			 
			Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
		End Function
	
		''' <summary>
		''' Narrows the host page to BaseApplicationPage; DirectCast throws if the row is placed on
		''' any other page type.
		''' </summary>
		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get
				Return DirectCast(MyBase.Page,BaseApplicationPage)
			End Get
		End Property

#End Region

End Class
	
#End Region

End Namespace
