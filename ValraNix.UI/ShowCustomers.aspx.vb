#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.ComponentModel
Imports BaseClasses.Web.UI

Imports ValraNix.Business

#End Region

#Region "Section 1: Class definition and other housekeeping stuff"

''' <summary>
''' The code-behind class for the ShowCustomers Page.
''' </summary>
''' <version  subversion="0"><remarks></remarks></version>
Public Class ShowCustomers
            Inherits ValraNix.UI.BaseApplicationPage

#Region "Section 1.2: Public properties that return CustomersRecord."



#End Region

#Region "Section 2: Methods Intended To Be Overridden In ShowCustomers.aspx.vb"

  ''' <summary>
  ''' Loads the focus scripts into the page before asking for focus to be set on load; Page_Load
  ''' calls this first on every request, postbacks included.
  ''' </summary>
  Public Overloads Sub SetPageFocus()
    
        Me.LoadFocusScripts(Me.Page)
        Me.SetFocusOnLoad()
  End Sub

  ''' <summary>
  ''' Public entry point for loading data; Page_Load calls it only on the first request or on a
  ''' postback whose event target is ChildWindowPostBack.
  ''' </summary>
  Public Overloads Sub LoadData()
    Me.LoadData_Base()
    
  End Sub

  ''' <summary>
  ''' Formula evaluation goes through EvaluateFormula_Base, which returns an empty string when the
  ''' evaluator yields Nothing.
  ''' </summary>
  Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        
        Return Me.EvaluateFormula_Base (formula, dataSourceForEvaluate)
        
    
  End Function

  
  ''' <summary>
  ''' Saving is passed on to SaveData_Base, which hands the work to CustomersRecordControl.
  ''' </summary>
  Public Overloads Overrides Sub SaveData()
    
    Me.SaveData_Base()
    
    
  End Sub

  
  
  ''' <summary>
  ''' Runs on the page's PreInit event, before Init and Load.
  ''' </summary>
  Public Overloads Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
    
    Try    
        Me.PreInit_Base()
        
        
     Catch ex As Exception ' In case the exception occured in the Master Page code
      Try
            
            ' If PreInit_Base throws, the page falls back to this master page file; any error from
            ' that assignment is caught and ignored, so PreInit never raises an exception.
            Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
        
      Catch 
      End Try
    End Try
        
  End Sub

  ''' <summary>
  ''' Exposed as a page web method so client script can fetch a field value for a popup; it returns
  ''' whatever GetRecordFieldValue_Base builds.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Overloads Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        
        Return ShowCustomers.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        
  End Function

  ''' <summary>
  ''' Web method that returns image markup for a popup, built by GetImage_Base.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Overloads Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return ShowCustomers.GetImage_Base (tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

    Protected Overloads Overrides Sub BasePage_PreRender(sender As Object, e As System.EventArgs)
        MyBase.BasePage_PreRender (sender, e)
        ' The base PreRender runs first and postback registration follows; RegisterPostback ends
        ' in Base_RegisterPostback, which has an empty body.
        Me.RegisterPostback()
    End Sub

    Protected Sub RegisterPostback()
        
        Me.Base_RegisterPostback()
        
    End Sub

    ''' <summary>
    ''' Attached at Init to the inner Button of OKButton rather than by a Handles clause; the
    ''' redirect or close decision is made in OKButton_Click_Base.
    ''' </summary>
    Public Overloads Sub OKButton_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        Me.OKButton_Click_Base(sender, args)

		
    End Sub

#End Region

#Region "Section 3: Web Form Designer Generated Code"

    ''' <summary>
    ''' Handles MyBase.Init, so it runs before Page_Load. The form's Enctype is copied only when the
    ''' page's Enctype is not null or empty.
    ''' </summary>
    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
        ' Setup the Enctype for the page
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        
         
        ' OKButton is a ThemeButton, so its click event is reached through its Button property.
        AddHandler Me.OKButton.Button.Click, AddressOf OKButton_Click
    End Sub

    Private Sub Base_RegisterPostback()
        
    End Sub

  Public WithEvents Address As System.Web.UI.WebControls.Literal
  
  Public WithEvents AddressLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents City As System.Web.UI.WebControls.Literal
  
  Public WithEvents CityLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents CompanyName As System.Web.UI.WebControls.Literal
  
  Public WithEvents CompanyNameLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents ContactName As System.Web.UI.WebControls.Literal
  
  Public WithEvents ContactNameLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents ContactTitle As System.Web.UI.WebControls.Literal
  
  Public WithEvents ContactTitleLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents Country As System.Web.UI.WebControls.Literal
  
  Public WithEvents CountryLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents CreatedByLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents CreatedOnLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents CustomerID As System.Web.UI.WebControls.Literal
  
  Public WithEvents CustomerIDLabel As System.Web.UI.WebControls.Literal
  
  ''' <summary>
  ''' LoadData_Base and SaveData_Base both hand their work to this record control.
  ''' </summary>
  Public WithEvents CustomersRecordControl As ValraNix.UI.Controls.ShowCustomers.CustomersRecordControl
  
  Public WithEvents CustomersTitle As System.Web.UI.WebControls.Literal
  
  Public WithEvents EmailAddress As System.Web.UI.WebControls.Literal
  
  Public WithEvents EmailAddressLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents EmployeeIDLabel1 As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents Fax As System.Web.UI.WebControls.Literal
  
  Public WithEvents FaxLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents FreightLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents OKButton As ThemeButton
  
  Public WithEvents OrderDateLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents OrdersCopyButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersDeleteButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersEditButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersExportCSVButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersExportExcelButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersImportButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersNewButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersPagination As Pagination
  
  Public WithEvents OrdersPDFButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersRefreshButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents OrdersResetButton As System.Web.UI.WebControls.ImageButton
  
  ''' <summary>
  ''' Declared with WithEvents so it can be bound to the control of the same ID in the markup.
  ''' </summary>
  Public WithEvents OrdersTableControl As ValraNix.UI.Controls.ShowCustomers.OrdersTableControl
  
  Public WithEvents OrdersToggleAll As System.Web.UI.WebControls.CheckBox
  
  Public WithEvents OrdersWordButton As System.Web.UI.WebControls.ImageButton
  
  Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
  
  Public WithEvents Phone As System.Web.UI.WebControls.Literal
  
  Public WithEvents PhoneLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents PostalCode As System.Web.UI.WebControls.Literal
  
  Public WithEvents PostalCodeLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents Region As System.Web.UI.WebControls.Literal
  
  Public WithEvents RegionLabel As System.Web.UI.WebControls.Literal
  
  Public WithEvents RequiredDateLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShipAddressLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShipCityLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShipCountryLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShipNameLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShippedDateLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShipPostalCodeLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShipRegionLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ShipViaLabel1 As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents UpdatedByLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents UpdatedOnLabel As System.Web.UI.WebControls.LinkButton
  
  Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
  

#End Region

#Region "Section 4: Event handlers for the web controls in  ShowCustomers.aspx"


    ''' <summary>
    ''' Runs on every request, postbacks included. Focus setup comes before Authorize, and data
    ''' loading comes after it.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetPageFocus()
        Me.Authorize("")

        If Not Me.IsPostBack Then
            ' The validation summary header comes from the ValraNix resources and is set only on
            ' the first request.
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")

        End If

        ' When this hidden field is present, it is set to "N" exactly when LoadData runs below and
        ' to "Y" otherwise. For example, an ordinary button postback gives "Y", and a
        ' ChildWindowPostBack gives "N".
        Dim postBackStr As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If (postBackStr IsNot Nothing) Then
            If ((Me.IsPostBack) AndAlso (Not (Request("__EVENTTARGET")= "ChildWindowPostBack"))) Then
                postBackStr.Value = "Y"
            Else
                postBackStr.Value = "N"
            End If
         End If
      ' A postback from a child window forces a reload, so the page shows changes made in that
      ' window.
      If ((Not Me.IsPostBack) OrElse (Request("__EVENTTARGET")= "ChildWindowPostBack")) Then         
        Me.LoadData()  
      End If
      
        ' The title is the "Title:Show" resource followed by " Customers", and it is rebuilt on
        ' every request.
        Me.Page.Title = Me.GetResourceValue("Title:Show") & " Customers"
    End Sub






   Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        
        If Not IsNothing(recordID) Then
            ' The record ID arrives URL-encoded from the client and is decoded before the lookup;
            ' Nothing is passed through as it is.
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If 
        Dim value As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field value is HTML-encoded so it can be shown as text in the popup.
        value = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(value)

        ' Note the order of the array: title, value, persist, width, height, scroll bar, Nothing.
        ' Width (index 3) comes before height (index 4), the reverse of the parameter order, so
        ' callers must read it by these positions.
        Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        
   End Function

   Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        
        ' For example, tableName "Customers", columnName "Logo" and recordID "5" give
        ' "../Shared/ExportFieldValue.aspx?Table=Customers&Field=Logo&Record=5".
        Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
        ' The URL is attribute-encoded, so its & separators become &amp; inside src. The value is
        ' HTML markup, unlike the encoded text that GetRecordFieldValue_Base returns.
        Dim value As String = "<IMG src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
        
        Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        
   End Function

  Public Sub SaveData_Base()
      
    Me.CustomersRecordControl.SaveData()
    
    
  End Sub

  
  ''' <summary>
  ''' Has an empty body; Page_PreInit calls it inside its Try.
  ''' </summary>
  Public Sub PreInit_Base()
    
        
  End Sub

  
  Public Sub LoadData_Base()
    Try
        ' A transaction is opened only on the first request. A ChildWindowPostBack reload runs
        ' without one.
        If (Not Me.IsPostBack) Then
        
            Utils.DbUtils.StartTransaction
        
        End If

        
            Me.CustomersRecordControl.LoadData()
            
            
        ' Binds the whole page after the record control has loaded. If LoadData throws, this step
        ' is skipped.
        Me.DataBind()
        
        
            
    
    Catch ex As Exception
        ' A load failure is shown as a script alert instead of being rethrown, so the page still
        ' renders.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
         ' This uses the same IsPostBack test as the start, so EndTransaction pairs with
         ' StartTransaction and runs even after an exception.
         If  Not Me.IsPostBack Then
         
                    Utils.DbUtils.EndTransaction
         
         End If
    End Try
    
  End Sub

  Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    
        Dim evaluator As New FormulaEvaluator()
        evaluator.DataSource = dataSourceForEvaluate
        Dim result As Object = evaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string; any other result is turned into text with
        ' ToString.
        If result Is Nothing Then
           Return ""
        End If
        Return result.ToString()
        
    
  End Function

  
  Public Sub OKButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
    Dim shouldRedirect As Boolean = True
    Dim targetPage As String = Nothing
    Dim targetUrl As String = Nothing
    Dim qsKey As String =  Nothing
    Try
            
        ' The presence of a Target query string value decides between closing the window and
        ' redirecting back.
        targetPage = Me.Page.Request.QueryString("Target")
        If (Not (targetPage) Is Nothing) Then
            shouldRedirect = False
        End If
        
    Catch ex As Exception
      ' On an error the redirect is cancelled. targetPage then stays Nothing, so neither branch
      ' below runs and the page stays open with the alert.
      shouldRedirect = False
      Me.ErrorOnPage = True
      Utils.MiscUtils.registerJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message )
    Finally
    End Try

    ' With no Target, for example "ShowCustomers.aspx?Customers=5", control state is saved to
    ' session and the user is sent back.
    If  (shouldRedirect = true) Then
    
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()    
    
    Else If (Not (targetPage) Is Nothing) AndAlso (shouldRedirect = false) Then
    
            Me.ShouldSaveControlsToSession = True
            ' With a Target such as "?Target=x", the popup window is closed after control state
            ' has been saved to session.
            Me.CloseWindow(True )
    
    End If
  End Sub

#End Region

End Class

#End Region
