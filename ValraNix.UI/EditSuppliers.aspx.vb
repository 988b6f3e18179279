#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region
  

#Region "Section 1: Do not modify this section."
  
Public Class EditSuppliers
        Inherits ValraNix.UI.BaseApplicationPage

#Region "Controls"

    Public WithEvents AddressLabel As System.Web.UI.WebControls.Literal
    Public WithEvents CancelButton As ValraNix.UI.ThemeButton
    Public WithEvents CategoryIDLabel1 As System.Web.UI.WebControls.LinkButton
    Public WithEvents CityLabel As System.Web.UI.WebControls.Literal
    Public WithEvents CompanyNameLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ContactNameLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ContactTitleLabel As System.Web.UI.WebControls.Literal
    Public WithEvents CountryLabel As System.Web.UI.WebControls.Literal
    Public WithEvents DiscontinuedLabel As System.Web.UI.WebControls.LinkButton
    Public WithEvents FaxLabel As System.Web.UI.WebControls.Literal
    Public WithEvents HomePageLabel As System.Web.UI.WebControls.Literal
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
    Public WithEvents PhoneLabel As System.Web.UI.WebControls.Literal
    Public WithEvents PostalCodeLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ProductNameLabel1 As System.Web.UI.WebControls.LinkButton
    Public WithEvents ProductsAddButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsDeleteButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsEditButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsPagination As ValraNix.UI.Pagination
    Public WithEvents ProductsResetButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents ProductsTableControl As ValraNix.UI.Controls.EditSuppliers.ProductsTableControl
    Public WithEvents ProductsToggleAll As System.Web.UI.WebControls.CheckBox
    Public WithEvents QuantityPerUnitLabel As System.Web.UI.WebControls.LinkButton
    Public WithEvents RegionLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ReorderLevelLabel As System.Web.UI.WebControls.LinkButton
    Public WithEvents SaveButton As ValraNix.UI.ThemeButton
    Public WithEvents SuppliersRecordControl As ValraNix.UI.Controls.EditSuppliers.SuppliersRecordControl
    Public WithEvents SuppliersTitle As System.Web.UI.WebControls.Literal
    Public WithEvents UnitPriceLabel As System.Web.UI.WebControls.LinkButton
    Public WithEvents UnitsInStockLabel As System.Web.UI.WebControls.LinkButton
    Public WithEvents UnitsOnOrderLabel As System.Web.UI.WebControls.LinkButton
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

#Region "Event Handlers"

    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
        Try
            Me.PreInit_Base()
        Catch ex As Exception
            Try
                Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

#End Region

#Region "Page_InitializeEventHandlers"

    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            If Not String.IsNullOrEmpty(Me.Enctype) Then
                Page.Form.Enctype = Me.Enctype
            End If
            AddHandler Me.CancelButton.Button.Click, AddressOf CancelButton_Click
            AddHandler Me.SaveButton.Button.Click, AddressOf SaveButton_Click
            SaveButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & GetResourceValue("Txt:SaveRecord", "ValraNix") + """);")
            
    End Sub

    Private Sub Base_RegisterPostback()
        RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveButton"))
    End Sub

#End Region

#Region "Page_Load Event Handler"

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetPageFocus()
            Authorize("")

            ' If this is the first time the page is accessed then set the validation summary header text
            If Not IsPostBack Then
                Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
                
            End If
            
            Dim clientSideHandler As System.Web.UI.HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), System.Web.UI.HtmlControls.HtmlInputHidden)
            If clientSideHandler IsNot Nothing Then
                ' We have simulated a postback by manipulating form fields within the browser, and do not
                ' want to actually POST back data, so in these cases we must set an additional hidden field
                ' to determine in code if the POST was real or not.
                If Me.IsPostBack AndAlso Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                    clientSideHandler.Value = "Y"
                Else
                    clientSideHandler.Value = "N"
                End If
            End If

            If (Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack") Then
                Me.LoadData()
            End If

            Page.Title = GetResourceValue("Title:Edit") + " Suppliers"
                 
    End Sub

#End Region

#Region "Utility"

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

            If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            Dim recordData As String = MiscUtils.GetFieldData(tableName, recordID, columnName)

            ' Encode the recordData to preserve illegal HTML characters.
            recordData = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(recordData)

            Dim fieldValue As Object() = {title, recordData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
            Return fieldValue
    End Function
      
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Dim recordData As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + System.Web.HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + System.Web.HttpUtility.HtmlAttributeEncode(recordID) + """/>"
            Dim fieldValue As Object() = {title, recordData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
            Return fieldValue
    End Function

#End Region

#Region "Data Access"

    
      Public Sub SaveData_Base()
        Me.SuppliersRecordControl.SaveData() 
      End Sub   

    Public Sub PreInit_Base()
    End Sub

    Public Sub LoadData_Base()
        Try
            If (Not Me.IsPostBack) Then
                DbUtils.StartTransaction()
            End If
            Me.SuppliersRecordControl.LoadData()

            Me.DataBind()

        Catch ex As Exception
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If (Not Me.IsPostBack) Then
                DbUtils.EndTransaction()
            End If
        End Try

        
    End Sub

      
      Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
            evaluator.DataSource = dataSourceForEvaluate
            Dim result As Object = evaluator.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            End If
            Return result.ToString()
      End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

#End Region

#Region "Ajax Update/Insert Methods"

#End Region

#Region "Postback Event Handling"

    Public Sub CancelButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
            Dim thisColumnName As String
            Dim thisPrimaryKeyValue As String
            Dim shouldRedirect As Boolean = True
            Dim url As String = Nothing
            thisColumnName = Nothing
            thisPrimaryKeyValue = Nothing
            Dim thisDisplayValue As String = Nothing

            Try
                url = Me.Page.Request.QueryString("Target")
                If (url IsNot Nothing) Then
                    shouldRedirect = False
                End If

            Catch ex As Exception
                shouldRedirect = False
                Me.ErrorOnPage = True

                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

            If (shouldRedirect) Then
                Me.ShouldSaveControlsToSession = True

                '<INSERT BEFORE REDIRECT EVENT HANDLER> Do not remove this line. Any code inserted before this line will be lost! 
                '</INSERT BEFORE REDIRECT EVENT HANDLER> Do not remove this line. Any code inserted after this line will be lost! 
                Me.RedirectBack()

            ElseIf url IsNot Nothing AndAlso Not (shouldRedirect) Then
                Me.ShouldSaveControlsToSession = True

                '<INSERT BEFORE CLOSE WINDOW EVENT HANDLER> Do not remove this line. Any code inserted before this line will be lost! 
                '</INSERT BEFORE CLOSE WINDOW EVENT HANDLER> Do not remove this line. Any code inserted after this line will be lost! 
                Me.CloseWindow(True)
            End If
    End Sub

    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
            Dim thisColumnName As String
            Dim thisPrimaryKeyValue As String
            Dim shouldRedirect As Boolean = True
            Dim url As String = Nothing
            thisColumnName = Nothing
            thisPrimaryKeyValue = Nothing
            Dim thisDisplayValue As String = Nothing
            Try
                DbUtils.StartTransaction()
                If (Not Me.IsPageRefresh) Then
                    Me.SaveData()
                End If
                Me.CommitTransaction(sender)

                url = Me.Page.Request.QueryString("Target")
              
                If (url IsNot Nothing) Then
                    thisColumnName = Me.Page.Request.QueryString("DFKA")
                    If Me.SuppliersRecordControl IsNot Nothing AndAlso Me.SuppliersRecordControl.DataSource IsNot Nothing Then
                        thisPrimaryKeyValue = CType(Me.SuppliersRecordControl.DataSource, ValraNix.Business.BaseSuppliersRecord).SupplierID.ToString()
                        thisDisplayValue = CType(Me.SuppliersRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetValue(CType(CType(Me.SuppliersRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(thisColumnName)).ToString()
                        If (thisDisplayValue Is Nothing) Then
                            thisDisplayValue = thisPrimaryKeyValue
                        End If
                        Dim formula As String = Me.Page.Request.QueryString("Formula")
                        If formula IsNot Nothing Then
                            thisDisplayValue = EvaluateFormula(formula, Me.SuppliersRecordControl.DataSource)
                        End If
                        ' Register the javascript to add the new item to the opener dropdown list
                        MiscUtils.RegisterAddButtonScript(Me, url, thisPrimaryKeyValue, thisDisplayValue)
                    End If
                    shouldRedirect = False
                End If
                

            Catch ex As Exception
                Me.RollBackTransaction(sender)
                shouldRedirect = False
                Me.ErrorOnPage = True

                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

            ' The redirect is outside the try block to avoid the 
            ' ThreadAbortException from being caught
            If (shouldRedirect) Then
                Me.ShouldSaveControlsToSession = True

                '<INSERT BEFORE REDIRECT EVENT HANDLER> Do not remove this line. Any code inserted before this line will be lost! 
                '</INSERT BEFORE REDIRECT EVENT HANDLER> Do not remove this line. Any code inserted after this line will be lost! 
                Me.RedirectBack()

            ElseIf url IsNot Nothing AndAlso Not (shouldRedirect) Then
                Me.ShouldSaveControlsToSession = True

                '<INSERT BEFORE CLOSE WINDOW EVENT HANDLER> Do not remove this line. Any code inserted before this line will be lost! 
                '</INSERT BEFORE CLOSE WINDOW EVENT HANDLER> Do not remove this line. Any code inserted after this line will be lost! 
                Me.CloseWindow(True)
            End If
    End Sub

    Public Overrides Sub SaveData()

        '<DO NOT WRITE YOUR CODE BELOW THIS LINE. Otherwise, your changes will be lost during next upgrade!>
        Me.SaveData_Base()
        '<DO NOT WRITE YOUR CODE ABOVE THIS LINE. Otherwise, your changes will be lost during next upgrade!>

    End Sub

#End Region

#Region "Web Methods"

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

#End Region

#Region "State Management"

#End Region

#Region "Handle Button Events"

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.CancelButton_Click_Base(sender, args)
    End Sub

    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.SaveButton_Click_Base(sender, args)
    End Sub

#End Region

    Public Sub LoadData()
      Me.LoadData_Base()
    End Sub

    Public Sub SetPageFocus()
      Me.LoadFocusScripts(Me.Page)
      Me.SetFocusOnLoad()
    End Sub

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
      MyBase.BasePage_PreRender(sender, e)
      RegisterPostback()
    End Sub
    
    ' Base method, do not alter
    Protected Sub RegisterPostback()
      Base_RegisterPostback()
    End Sub
    
End Class
  
#End Region
  
