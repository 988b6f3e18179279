#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
#End Region

Namespace Controls.ShowEmployeesTable

#Region "BaseEmployeesTableControlRow Class"
  ' Base class for the EmployeesTableControlRow control.
  ' Do not modify this class. Instead override any method in EmployeesTableControlRow.
Public Class BaseEmployeesTableControlRow
        Inherits BaseApplicationRecordControl

#Region "Previous Data Members among Page Members"


    ''' <summary>
    ''' Displays one employee record as a read-only row of a table control: each field is formatted
    ''' into its own Literal or Image child control, and a per-row delete button removes the record.
    ''' On PreRender the row reloads and rebinds when the page is refreshed or a data-changed or
    ''' reset flag is set: LoadData fetches the record by RecordUniqueId, and DataBind calls the Set
    ''' methods and records the key. SaveData and Delete both work from the same key, and both flag
    ''' the enclosing EmployeesTableControl so it reloads. RecordUniqueId, IsNewRecord and CheckSum
    ''' go into ViewState so they survive postbacks; DataSource does not and must be reloaded on
    ''' each request that binds.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
      Get
        Return _PreviousUIData
      End Get
      Set(ByVal value As Hashtable)
        _PreviousUIData = value
      End Set
    End Property
  ''' <summary>
  ''' Starts as an empty table rather than Nothing, so callers can add entries without a null check.
  ''' </summary>
  Private _PreviousUIData As Hashtable = New Hashtable()


    ''' <summary>
    ''' Defaults to True until DataBind sees a created record; Delete does nothing while it is True,
    ''' and SaveViewState keeps it across postbacks.
    ''' </summary>
    Public Overridable Property IsNewRecord() As Boolean
      Get
        Return _IsNewRecord
      End Get
      Set(ByVal value As Boolean)
        _IsNewRecord = value
      End Set
    End Property
  Private _IsNewRecord As Boolean = True


    ''' <summary>
    ''' Set by SaveData; once True, the PreRender handler reloads and rebinds this row.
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


    ''' <summary>
    ''' Like DataChanged, this forces the PreRender reload; SaveData sets both together.
    ''' </summary>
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
    ''' Holds the record key as produced by KeyValue.ToXmlString in DataBind, and Delete parses it
    ''' back with KeyValue.XmlToKey. Keeping it in ViewState is what lets a postback find the same
    ''' record again.
    ''' </summary>
    Public Property RecordUniqueId() As String
      Get
        Return CStr(ViewState("BaseEmployeesTableControlRow_Rec"))
      End Get
      Set(ByVal value As String)
        ViewState("BaseEmployeesTableControlRow_Rec") = value
      End Set
    End Property


    ''' <summary>
    ''' Lives only for the current request; LoadData fills it from RecordUniqueId, and GetRecord
    ''' prefers it over a fresh database read.
    ''' </summary>
    Public Property DataSource() As EmployeesRecord
      Get
        Return Me._DataSource
      End Get
      Set(ByVal value As EmployeesRecord)
        Me._DataSource = value
      End Set
    End Property
    Private _DataSource As EmployeesRecord


    ''' <summary>
    ''' Not computed in this class; SaveViewState and LoadViewState carry it across postbacks, and a
    ''' blank saved value leaves it unset.
    ''' </summary>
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

#End Region

#Region "Control Utility Methods"

#Region "Public Members"

#Region "Convenience Methods to get/set ui controls"

    ''' <summary>
    ''' Each accessor like this one searches the child control tree recursively on every access, so
    ''' cache the result in a local when it is used repeatedly. A control found under the name but
    ''' of another type makes CType throw.
    ''' </summary>
    Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property Date1() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Date1"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property EmployeesRecordRowSelection() As System.Web.UI.WebControls.CheckBox
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "EmployeesRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
      End Get
    End Property


    Public ReadOnly Property EmployeesRowDeleteButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "EmployeesRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property


    Public ReadOnly Property Extension() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Extension"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property Name() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Name"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property Notes() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Notes"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
      End Get
    End Property


    Public ReadOnly Property ReportsTo() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "ReportsTo"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
      End Get
    End Property


    Public ReadOnly Property TitleOfCourtesy() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "TitleOfCourtesy"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

#End Region


    ''' <summary>
    ''' Hands the URL to the page, which evaluates its expressions with this row as the context
    ''' control.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, _
        ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Errors from GetRecord are swallowed on purpose, so a URL without "{" placeholders still
    ''' evaluates even when no record can be found. Only a URL that needs record data, signalled by
    ''' a "{", fails with the localized error.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, _
        ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Dim rec As EmployeesRecord = Nothing
      Try
        rec = Me.GetRecord
      Catch ignore As Exception
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
      End If

      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    ''' <summary>
    ''' Lookup order: the in-memory DataSource first, then a database read by RecordUniqueId, and
    ''' otherwise an exception. This never returns Nothing from the database branch without trying
    ''' the key.
    ''' </summary>
    Public Overridable Function GetRecord() As EmployeesRecord
      If Me.DataSource IsNot Nothing Then
        Return Me.DataSource
      End If

      If Not (Me.RecordUniqueId Is Nothing) Then
        Return EmployeesTable.GetRecord(Me.RecordUniqueId, True)
      End If

      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
    End Function


    ''' <summary>
    ''' Shadows the base Page to return the application page type, so its helpers (Encrypt,
    ''' GetResourceValue, the transaction calls) can be used without casting each time.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Empty hook for subclasses to run code at Init.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Init

    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Load
      ' Runs on every Load, because handlers added with AddHandler are not kept between requests;
      ' without this line the delete click would not reach EmployeesRowDeleteButton_Click on
      ' postback.
      Page.LoadFocusScripts(Me)

      ' The client-side confirm returns False when the user cancels, which stops the image button
      ' from posting back, so Delete never runs.
      Me.EmployeesRowDeleteButton.Attributes.Add("onClick", _
          "return (confirm('" & CType(Page.GetResourceValue("DeleteRecordConfirm", "ValraNix"), String) & "'));")
      AddHandler Me.EmployeesRowDeleteButton.Click, AddressOf EmployeesRowDeleteButton_Click

    End Sub


    ' Load data from the database into the DataSource. Based on the
    ' RecordUniqueId (Primary Key) property. 
    Public Overridable Sub LoadData()
      ' read the record based on the RecordUniqueId
      ' this record will be stored in the DataSource object
      If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
         ' A non-blank key reads the stored row; a Nothing, empty or all-space key gives a new
         ' empty record instead.
         DataSource = EmployeesTable.GetRecord(Me.RecordUniqueId, True)
      Else
        ' No record selected. Create a blank one.
        DataSource = New EmployeesRecord
      End If
    End Sub

    ' Force the formatted values from the data source into the ui
    Public Overrides Sub DataBind()
      ' The base binding runs first; the field setters after it overwrite the Text of each
      ' control.
      MyBase.DataBind()

      ' bail if there is no data source
      If DataSource Is Nothing Then
        ' With no record nothing is set, so controls keep whatever they held before.
        Exit Sub
      End If

      ' The setters are independent of each other; each one reads DataSource itself and writes its
      ' own control.
      Me.SetAddress()
      Me.SetDate1()
      Me.SetEmailAddress()
      Me.SetExtension()
      Me.SetHomePhone()
      Me.SetName()
      Me.SetNotes()
      Me.SetPhoto()
      Me.SetReportsTo()
      Me.SetTitle()
      Me.SetTitleOfCourtesy()


      ' RecordUniqueId is refreshed only for a created record, so a blank record keeps any earlier
      ' key while IsNewRecord goes back to True.
      IsNewRecord = True
      If Me.DataSource.IsCreated Then
        IsNewRecord = False
        RecordUniqueId = DataSource.GetID.ToXmlString()
      End If

      Dim formatStyle As Boolean = False
    End Sub


    Public Overridable Sub SetAddress()
      ' When the record is created, the street line and the locality line are HTML-encoded
      ' separately and joined with a literal "<br>", so the break renders as markup. The second
      ' formula gives "City,Region Country - PostalCode". Otherwise the column default is
      ' formatted.
      If DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
                Dim value As String = HttpUtility.HtmlEncode(Me.EvaluateFormula("Address", Me.DataSource)) & "<br>" & _
                    HttpUtility.HtmlEncode(Me.EvaluateFormula("City + "","" + Region + "" "" + Country + "" - "" + PostalCode", Me.DataSource))
        Me.Address.Text = value
      Else
        Me.Address.Text = EmployeesTable.Address.Format(EmployeesTable.Address.DefaultValue)
      End If

      ' Every Set method ends with this step: blank text becomes a non-breaking space so the cell
      ' still renders with content.
      If Me.Address.Text = Nothing OrElse Me.Address.Text.Trim = "" Then
        Me.Address.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetEmailAddress()
      ' Unlike the other text fields, this branch depends on IsCreated rather than on a
      ' field-specified flag.
      If DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
        ' Convert the value to a string
        Dim email As String = Me.EvaluateFormula("EmailAddress", Me.DataSource)
        ' The encoded address is used both in the href and as the visible text of the mailto link.
        Dim encodedEmail As String = HttpUtility.HtmlEncode(email)
        Dim value As String = "<a href='mailto:" & encodedEmail & "'>" & encodedEmail & "</a>"

        If value IsNot Nothing Then
          ' 100 characters is the cutoff for email display. An address of 150 characters gives
          ' endIndex 100: its first 100 characters become the text of a rollover link ending in
          ' "...". A 40-character address stays a mailto link wrapped in a one-cell table.
          Dim maxSize As Integer = 100
          Dim endIndex As Integer = email.Length
          If endIndex > 100 Then
            endIndex = 100
          End If
          If email.Length >= maxSize Then
            ' The rollover passes the encrypted table name, the URL-encoded record key with
            ' backslashes escaped for the nested script strings, and the encrypted field name. The
            ' popup script then fetches the full value on demand, so the whole value never has to
            ' go into the row HTML.
            value = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' " & _
      "onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & _
      Page.Encrypt("ValraNix.Business.EmployeesTable, ValraNix.Business") & "\"",\""" & System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString).Replace("\", "\\\\") & _
              "\"", \""" & Page.Encrypt("EmailAddress") & "\"", \""EmailAddress\"", \""Email Address\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" &
             NetUtils.EncodeStringForHtmlDisplay(email.Substring(0, endIndex))
            ' With length at least 100, endIndex is always 100 here, so a value of exactly 100
            ' characters also gets "...".
            If endIndex = 100 Then
              value += "...</a>"
            Else
              value += "</a>"
              value = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & value & "</td></tr></table>"
            End If
          Else
            If endIndex = 100 Then
              value = NetUtils.EncodeStringForHtmlDisplay(value.Substring(0, endIndex))
              value += "..."
            Else
              value = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & value & "</td></tr></table>"
            End If
          End If
        End If
        ' This is the one place the email control is written for a created record; the blank check
        ' below then applies to it.
        Me.EmailAddress.Text = value
      Else
        Me.EmailAddress.Text = EmployeesTable.EmailAddress.Format(EmployeesTable.EmailAddress.DefaultValue)
      End If

      If Me.EmailAddress.Text = Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
        Me.EmailAddress.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetExtension()
      ' Data fields in this style show the formatted, HTML-encoded value only when the field is
      ' specified on the record; otherwise they show the formatted column default.
      If DataSource IsNot Nothing AndAlso Me.DataSource.ExtensionSpecified Then
        ' Convert the value to a string
        Dim value As String = Me.DataSource.Format(EmployeesTable.Extension)

        ' HTML encode text.
        value = HttpUtility.HtmlEncode(value)
        Me.Extension.Text = value
      Else
        Me.Extension.Text = EmployeesTable.Extension.Format(EmployeesTable.Extension.DefaultValue)
      End If

      If Me.Extension.Text = Nothing OrElse Me.Extension.Text.Trim = "" Then
        Me.Extension.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetHomePhone()
      If DataSource IsNot Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
        ' Convert the value to a string
        Dim value As String = Me.DataSource.Format(EmployeesTable.HomePhone)

        ' HTML encode text.
        value = HttpUtility.HtmlEncode(value)
        Me.HomePhone.Text = value
      Else
        Me.HomePhone.Text = EmployeesTable.HomePhone.Format(EmployeesTable.HomePhone.DefaultValue)
      End If

      If Me.HomePhone.Text = Nothing OrElse Me.HomePhone.Text.Trim = "" Then
        Me.HomePhone.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetNotes()
      ' Notes uses the same 100-character rule as the email field. Formatted text of 30 characters
      ' is HTML-encoded inside a one-cell table. Text of 100 or more characters becomes a rollover
      ' link showing the first 100 characters plus "...", with the full text loaded by the popup.
      If DataSource IsNot Nothing AndAlso Me.DataSource.NotesSpecified Then
        ' Convert the value to a string
        Dim value As String = Me.DataSource.Format(EmployeesTable.Notes)

        ' A Nothing value from Format skips the truncation and leaves Notes.Text as Nothing, which
        ' the blank check below turns into a non-breaking space.
        If value IsNot Nothing Then
          Dim maxSize As Integer = 100
          Dim endIndex As Integer = value.Length
          If endIndex > 100 Then
            endIndex = 100
          End If
          If value.Length >= maxSize Then
            ' Display link
            value = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' " & _
                    "onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & _
                    Page.Encrypt("ValraNix.Business.EmployeesTable, ValraNix.Business") & "\"",\""" & System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString).Replace("\", "\\\\") & _
                            "\"", \""" & Page.Encrypt("Notes") & "\"", \""Notes\"", \""Notes\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & _
                           NetUtils.EncodeStringForHtmlDisplay(value.Substring(0, endIndex))
            If endIndex = 100 Then
              value += "...</a>"
            Else
              value += "</a>"
              value = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & value & "</td></tr></table>"
            End If
          Else
            If endIndex = 100 Then
              value = NetUtils.EncodeStringForHtmlDisplay(value.Substring(0, endIndex))
              value += "..."
            Else
              value = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & HttpUtility.HtmlEncode(value) & "</td></tr></table>"
            End If
          End If
        End If
        Me.Notes.Text = value
      Else
        Me.Notes.Text = EmployeesTable.Notes.Format(EmployeesTable.Notes.DefaultValue)
      End If

      If Me.Notes.Text = Nothing OrElse Me.Notes.Text.Trim = "" Then
        Me.Notes.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetPhoto()
      ' The image is shown only when the record has a photo; otherwise it is hidden, so there is
      ' no default here and no blank-text step.
      If DataSource IsNot Nothing AndAlso Me.DataSource.PhotoSpecified Then
        ' Clicking sets gPersist so the popup opened on mouseover can stay open; mouseout closes
        ' it.
        Me.Photo.Attributes.Add("onclick", "gPersist=true;")
        Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
        Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);" & _
                              "delayRolloverPopup(""PageMethods.GetImage(\""" & _
                              Page.Encrypt("Employees") & _
                              "\"", \""" & _
                              Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString)) & _
                              "\"", \""" & _
                              Page.Encrypt("Photo") & _
                              "\"", \""Photo\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
        ' The thumbnail URL carries the encrypted table name, field name and XML key. The rollover
        ' uses the URL-encoded ToString form of the key instead, so the two encode the key
        ' differently.
        Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(EmployeesTable.Photo, _
            Page.Encrypt("Employees"), _
            Page.Encrypt("Photo"), _
            Page.Encrypt(DataSource.GetID.ToXmlString), 50)

        Me.Photo.Visible = True
      Else
        Me.Photo.Visible = False
      End If
    End Sub

    Public Overridable Sub SetReportsTo()
      If DataSource IsNot Nothing AndAlso Me.DataSource.ReportsToSpecified Then
        ' Convert the value to a string
        Dim value As String = Me.DataSource.Format(EmployeesTable.ReportsTo)

        ' HTML encode text.
        value = HttpUtility.HtmlEncode(value)
        Me.ReportsTo.Text = value
      Else
        Me.ReportsTo.Text = EmployeesTable.ReportsTo.Format(EmployeesTable.ReportsTo.DefaultValue)
      End If

      If Me.ReportsTo.Text = Nothing OrElse Me.ReportsTo.Text.Trim = "" Then
        Me.ReportsTo.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetTitle()
      If DataSource IsNot Nothing AndAlso Me.DataSource.TitleSpecified Then
        ' Convert the value to a string
        Dim value As String = Me.DataSource.Format(EmployeesTable.Title)

        ' HTML encode text.
        value = HttpUtility.HtmlEncode(value)
        Me.Title.Text = value
      Else
        Me.Title.Text = EmployeesTable.Title.Format(EmployeesTable.Title.DefaultValue)
      End If

      If Me.Title.Text = Nothing OrElse Me.Title.Text.Trim = "" Then
        Me.Title.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetTitleOfCourtesy()
      If DataSource IsNot Nothing AndAlso Me.DataSource.TitleOfCourtesySpecified Then
        ' Convert the value to a string
        Dim value As String = Me.DataSource.Format(EmployeesTable.TitleOfCourtesy)

        ' HTML encode text.
        value = HttpUtility.HtmlEncode(value)
        Me.TitleOfCourtesy.Text = value
      Else
        Me.TitleOfCourtesy.Text = EmployeesTable.TitleOfCourtesy.Format(EmployeesTable.TitleOfCourtesy.DefaultValue)
      End If

      If Me.TitleOfCourtesy.Text = Nothing OrElse Me.TitleOfCourtesy.Text.Trim = "" Then
        Me.TitleOfCourtesy.Text = "&nbsp;"
      End If
    End Sub

    Public Overridable Sub SetDate1()
            ' Passing Nothing makes EvaluateFormula use Me.DataSource. The result is not
            ' HTML-encoded, so the "<br>" between the birth and hire dates (each formatted with
            ' "d") renders as a line break. This setter has no blank fallback.
            Me.Date1.Text = EvaluateFormula("""Birth:"" + FORMAT(BirthDate, ""d"") + ""<br>"" + ""Hire:"" + FORMAT(HireDate, ""d"")", Nothing)
    End Sub


    Public Overridable Sub SetName()
      ' Name is the last name, a space, then the first name, HTML-encoded, using the row's
      ' DataSource.
      Me.Name.Text = HttpUtility.HtmlEncode(EvaluateFormula("LastName + "" "" +FirstName", Nothing))
    End Sub

    ''' <summary>
    ''' A new evaluator is created for each call, bound to this control and to the given record, or
    ''' to DataSource when none is given. A Nothing result becomes "". When a format string is
    ''' passed, BaseFormulaUtils.Format applies it; otherwise ToString is used.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
      Dim oEvaluator As FormulaEvaluator = New FormulaEvaluator
      If dataSourceForEvaluate Is Nothing Then
        oEvaluator.DataSource = Me.DataSource
      Else
        oEvaluator.DataSource = dataSourceForEvaluate
      End If
      oEvaluator.CallingControl = Me

      Dim value As Object = oEvaluator.Evaluate(formula)
      If value Is Nothing Then
        Return ""
      End If

      If format IsNot Nothing Then
        Return Data.BaseFormulaUtils.Format(value, format)
      Else
        Return value.ToString
      End If
    End Function

    ''' <summary>
    ''' Empty hook called from the PreRender handler on each pass; subclasses can register postback
    ''' controls here.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub

    ' Performs saving UI data into a database
    Public Overridable Sub SaveData()
      'Read the record from the database
      LoadData()

      ' Validate is empty here, so anything a subclass throws from it stops the save before the
      ' record changes.
      Validate()

      ' Save data into a database
      GetUIData()

      ' save the data record, this will save only if data has changed.
      If (DataSource.IsAnyValueChanged) Then
        ' Save runs only when a field value changed. The parent table is flagged only in that
        ' case, while this row is flagged in every case so it always rebinds at PreRender.
        DataSource.Save()
            CType(MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
      End If
      Me.DataChanged = True
      Me.ResetData = True
    End Sub


    ''' <summary>
    ''' Copies UI values into DataSource through the Get hooks. Here every hook is empty, so
    ''' SaveData writes only what LoadData read unless a subclass fills them in.
    ''' </summary>
    Public Overridable Sub GetUIData()
      Me.GetAddress()
      Me.GetEmailAddress()
      Me.GetExtension()
      Me.GetHomePhone()
      Me.GetNotes()
      Me.GetReportsTo()
      Me.GetTitle()
      Me.GetTitleOfCourtesy()
    End Sub

    Public Overridable Sub GetAddress()

    End Sub
    Public Overridable Sub GetEmailAddress()

    End Sub
    Public Overridable Sub GetExtension()

    End Sub
    Public Overridable Sub GetHomePhone()

    End Sub
    Public Overridable Sub GetNotes()

    End Sub
    Public Overridable Sub GetReportsTo()

    End Sub
    Public Overridable Sub GetTitle()

    End Sub
    Public Overridable Sub GetTitleOfCourtesy()

    End Sub

    ''' <summary>
    ''' Returns Nothing; no filter is built here.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause

      Return Nothing
    End Function

    ' Validates the data; server side.
    Public Overridable Sub Validate()

    End Sub

    ' Performs deleting record from the database
    Public Overridable Sub Delete()
      ' bail if this is a new record
      If IsNewRecord Then
        ' A row whose record was never created has no key to delete by.
        Exit Sub
      End If

      ' RecordUniqueId holds the XML form of the key written in DataBind, and it is turned back
      ' into a key here.
      Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)

      ' Delete the data record from the database.
      EmployeesTable.DeleteRecord(pk)

      ' Reset the data on the parent table control.
      CType(MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).DataChanged = True
      ' Flagging the parent makes it reload its rows, so the deleted row disappears.
      CType(MiscUtils.GetParentControlObject(Me, "EmployeesTableControl"), EmployeesTableControl).ResetData = True
    End Sub


    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.PreRender
      ' Any exception during the rebind becomes a script alert rather than failing the request.
      ' The transaction started here is ended in Finally whether or not the rebind succeeds.
      Try
        DbUtils.StartTransaction
        ' The rebind is skipped when the page already has an error, so controls keep what the user
        ' saw alongside the error message.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Bind controls with current values in the dataSource
          LoadData()
          DataBind()
        End If

        RegisterPostback
      Catch ex As Exception
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
    End Sub


    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      ' restore base control state
      MyBase.LoadViewState(savedState)

      ' IsNewRecord is stored as the string "True" or "False" and parsed back; a missing or blank
      ' entry keeps the current value, which defaults to True.
      Dim isNewText As String = CStr(ViewState("IsNewRecord"))
      If Not isNewText Is Nothing AndAlso isNewText.Trim <> "" Then
        Me.IsNewRecord = Boolean.Parse(isNewText)
      End If
      Dim savedCheckSum As String = CStr(ViewState("CheckSum"))
      If Not savedCheckSum Is Nothing AndAlso savedCheckSum.Trim <> "" Then
        Me.CheckSum = savedCheckSum
      End If
    End Sub

    ''' <summary>
    ''' These ViewState writes must come before the base call, since that call serializes ViewState.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
      ' Save control state
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      ViewState("CheckSum") = CheckSum

      ' Save base control state
      Return (MyBase.SaveViewState())
    End Function

    ''' <summary>
    ''' The delete runs inside a transaction: success commits and any exception rolls back. After a
    ''' rollback ErrorOnPage is set, which also stops the PreRender rebind, and the message is shown
    ''' as a script alert.
    ''' </summary>
    Public Overridable Sub EmployeesRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        DbUtils.StartTransaction
        ' When the page reports a refresh, Delete is skipped but the transaction is still
        ' committed.
        If Not Page.IsPageRefresh Then

          Me.Delete()

        End If
        Me.Page.CommitTransaction(sender)
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
    End Sub

#End Region



#End Region
End Class
#End Region

End Namespace
