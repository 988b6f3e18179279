Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ValraNix.Business
Imports Report
Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Utils

''' <summary>
''' Serves a read-only employees report page whose work is done in paired wrapper and "_Base"
''' members, where each public or overridable entry point forwards to its "_Base" counterpart. On
''' the first request, or when a child window posts back, Page_Load calls LoadData, which loads
''' EmployeesTableControl and binds the page inside a database transaction opened only on the first
''' request. Two shared web methods serve tooltip popups for a field value or an image and return
''' the same seven-element array layout. PreRender runs the base handler first and then the postback
''' registration hook.
''' </summary>
Public Class EmployeesWebReport
    Inherits BaseApplicationPage


#Region "Section 1: Do not modify this section."

    Public Sub SetPageFocus()
        Me.LoadFocusScripts(Me.Page)
        ' Runs after LoadFocusScripts, so the focus scripts are already registered on the page
        ' when the focus target is set.
        Me.SetFocusOnLoad()
    End Sub

    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    Public Overrides Sub SaveData()
        Me.SaveData_Base()
    End Sub

    ''' <summary>
    ''' If PreInit_Base throws, the page falls back to the SharePoint master page, and any error
    ''' from that fallback is also swallowed, so PreInit never raises.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            Me.PreInit_Base()
        Catch ex As Exception
            Try
                'use SharePoint master page when page is used in SharePoint
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Takes fieldName but forwards it as well; GetRecordFieldValue_Base reads the value by
    ''' tableName, recordID and columnName and never uses fieldName.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        'called by BasePage.js when user right clicks on a field with data and selects
        'to show tooltip

        Return EmployeesWebReport.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        'called by BasePage.js when user right clicks on a thumbnail image and selects
        'to show tooltip

        Return EmployeesWebReport.GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The base PreRender runs before the postback hook, so anything the base registers is
        ' already in place when RegisterPostback runs.
        MyBase.BasePage_PreRender(sender, e)
        Me.RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        Me.Base_RegisterPostback()
    End Sub

    Public WithEvents AddressLabel As System.Web.UI.WebControls.Literal

    Public WithEvents AgeLabel As System.Web.UI.WebControls.Label

    Public WithEvents BirthDateLabel As System.Web.UI.WebControls.Literal

    Public WithEvents CityLabel As System.Web.UI.WebControls.Literal

    Public WithEvents CountryLabel As System.Web.UI.WebControls.Literal

    Public WithEvents EmailAddressLabel As System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Holds the only data-bound region on the page; LoadData_Base and SaveData_Base both delegate
    ''' to it.
    ''' </summary>
    Public WithEvents EmployeesTableControl As Controls.EmployeesWebReport.EmployeesTableControl

    Public WithEvents EmployeesTitle As System.Web.UI.WebControls.Literal

    Public WithEvents ExtensionLabel As System.Web.UI.WebControls.Literal

    Public WithEvents FirstNameLabel As System.Web.UI.WebControls.Literal

    Public WithEvents HireDateLabel As System.Web.UI.WebControls.Literal

    Public WithEvents HomePhoneLabel As System.Web.UI.WebControls.Literal

    Public WithEvents LastNameLabel1 As System.Web.UI.WebControls.Literal

    Public WithEvents NotesLabel As System.Web.UI.WebControls.Literal

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents PhotoLabel As System.Web.UI.WebControls.Literal

    Public WithEvents PostalCodeLabel As System.Web.UI.WebControls.Literal

    Public WithEvents RegionLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ReportsToLabel1 As System.Web.UI.WebControls.Literal

    Public WithEvents TitleLabel As System.Web.UI.WebControls.Literal

    Public WithEvents TitleOfCourtesyLabel As System.Web.UI.WebControls.Literal

    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary


    ''' <summary>
    ''' Changes the form's encoding type only when Enctype has a value, so an empty or null Enctype
    ''' leaves the form's existing setting in place.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        If Not String.IsNullOrEmpty(Enctype) Then
            Page.Form.Enctype = Enctype
        End If
    End Sub

    ''' <summary>
    ''' Has an empty body, so RegisterPostback and the PreRender override currently register nothing
    ''' beyond what the base PreRender does.
    ''' </summary>
    Private Sub Base_RegisterPostback()

    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetPageFocus()
        ' Authorization is checked with an empty argument before any data is loaded or the page
        ' title is set.
        Authorize("")

        If Not Me.IsPostBack Then
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
        End If

        ' The hidden field tells client script whether this request is an ordinary postback; when
        ' the field is absent, the step is skipped.
        Dim isPostBackControl As HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), HtmlControls.HtmlInputHidden)
        If isPostBackControl IsNot Nothing Then
            ' A postback whose __EVENTTARGET is "ChildWindowPostBack" is treated like a first
            ' load, so it gets "N" just as the initial GET does.
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                isPostBackControl.Value = "Y"
            Else
                isPostBackControl.Value = "N"
            End If
        End If

        ' Data reloads only on the first request or on a child-window postback; for example, a
        ' postback from a button on this page skips LoadData and relies on view state.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            Me.LoadData()
        End If

        ' Runs on every request, so the title is rebuilt even when LoadData is skipped.
        Me.Page.Title = "Employees " + Me.GetResourceValue("Title:WebReport")
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        If (Not IsNothing(recordID)) Then
            ' The client sends the record ID URL-encoded, so it is decoded before the lookup; a
            ' null ID is passed through unchanged.
            recordID = HttpUtility.UrlDecode(recordID)
        End If

        'get field data
        Dim fieldData As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

        'encode text to html
        fieldData = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldData)

        'show data text
        Return (New Object() {title, fieldData, _
            persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing})
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record ID goes into the query string exactly as received, without the URL decoding
        ' that GetRecordFieldValue_Base applies.
        Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
        ' The whole URL is attribute-encoded so that its ampersands and any quotes are escaped
        ' inside the src attribute.
        Dim fieldData As String = "<IMG src =""" & HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"

        'return image content
        Return (New Object() {title, fieldData, _
            persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing})
    End Function

    Public Sub SaveData_Base()
        'call the SaveData on the table control
        Me.EmployeesTableControl.SaveData()

    End Sub

    ''' <summary>
    ''' Has an empty body, so Page_PreInit's try block always completes and the SharePoint master
    ''' fallback is not reached.
    ''' </summary>
    Public Sub PreInit_Base()

    End Sub

    Public Sub LoadData_Base()
        Try
            ' The transaction is opened only on the first request; the Finally block uses the same
            ' IsPostBack test, so each EndTransaction matches a StartTransaction.
            If Not IsPostBack Then
                'start a transaction for the first load of the page
                DbUtils.StartTransaction()

            End If
            'load all of the DataSource controls on this page

            EmployeesTableControl.LoadData()

            '  Load data from each DataSource control on the page
            Me.DataBind()

        Catch ex As Exception
            'show the error message to the user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not (IsPostBack) Then
                'end the transaction started above
                DbUtils.EndTransaction()

            End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim eval As New FormulaEvaluator()

        eval.DataSource = dataSourceForEvaluate

        Dim result As Object = eval.Evaluate(formula)

        ' A null evaluation result becomes an empty string, so callers always get a String back.
        If (result Is Nothing) Then
            Return ""
        Else
            Return result.ToString()
        End If
    End Function

#End Region

End Class

#Region "Section 2: Do not modify this section."

Namespace Controls.EmployeesWebReport

    ''' <summary>
    ''' Adds no members of its own; all row behaviour comes from BaseEmployeesTableControlRow.
    ''' </summary>
    Public Class EmployeesTableControlRow
        Inherits BaseEmployeesTableControlRow

    End Class

    ''' <summary>
    ''' Adds no members of its own; the LoadData and SaveData calls made by the page are served by
    ''' BaseEmployeesTableControl.
    ''' </summary>
    Public Class EmployeesTableControl
        Inherits BaseEmployeesTableControl

    End Class

End Namespace

#End Region
