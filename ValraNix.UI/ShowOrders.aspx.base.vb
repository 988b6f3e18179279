#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
	
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data
Imports ValraNix.UI.Controls.ShowOrders
#End Region

  


Partial Public Class ShowOrders
        Inherits BaseApplicationPage

#Region "Base Functions do not modify"
    

    Public Sub PreInit_Base()
    End Sub

    Public Sub LoadData_Base()
        ' Load the data from the database into the various controls
        Try
            If Not Me.IsPostBack Then
                DbUtils.StartTransaction
            End If

            Me.OrdersRecordControl.LoadData()

            Me.DataBind()

        Catch ex As Exception
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            
        Finally
            If Not Me.IsPostBack Then
                DbUtils.EndTransaction
            End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, _
                                     ByVal dataSourceForEvaluate As BaseRecord) As String
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator
        evaluator.DataSource = dataSourceForEvaluate
        Dim result As Object = evaluator.Evaluate(formula)
        If result Is Nothing Then
            Return ""
        Else 
            Return result.ToString
        End If
    End Function

' No Base LoadDropDownCriteria required for BaseApplicationPage

    Public Sub SaveData_Base()
        Me.OrdersRecordControl.SaveData()

    End Sub

    Public Sub EditButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
        Dim validateUser As Boolean = True
        Dim isTargetPage As String = Nothing
        Dim sDefaultValues As String = Nothing
        Dim lockRecord As String = Nothing
        Dim parameters As String = Nothing
        Try
            ' Enclose all database retrieval/update code within a Transaction boundary
            DbUtils.StartTransaction

            url = Me.ModifyRedirectUrl(url,"",False)
            
            Me.CommitTransaction(sender)
            
        Catch ex As Exception
            Me.RollBackTransaction(sender)
            validateUser = false
            Me.ErrorOnPage = True

            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
            DbUtils.EndTransaction
        End Try

        If validateUser Then
            ' Shouldn't save the controls' data to ViewState since we are navigating away from the page
            Me.ShouldSaveControlsToSession = True

            Me.Response.Redirect(url)
                        
        ElseIf isTargetPage IsNot Nothing AndAlso Not validateUser Then
                         
            Me.ShouldSaveControlsToSession = True
                        
            Me.CloseWindow(True)
                        
        End If
    End Sub

    Public Sub OKButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Dim validateUser As Boolean = True
        Dim isTargetPage As String = Nothing
        Dim sDefaultValues As String = Nothing
        Dim lockRecord As String = Nothing
        Dim parameters As String = Nothing
        Try
            isTargetPage = Me.Page.Request.QueryString("Target")
            If isTargetPage IsNot Nothing Then
                ' Validate that the user has access to the Target page
                validateUser = False
            End If


        Catch ex As Exception
            
            validateUser = false
            Me.ErrorOnPage = True

            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
            
        End Try

        If validateUser Then
            ' Shouldn't save the controls' data to ViewState since we are navigating away from the page
            Me.ShouldSaveControlsToSession = True

            Me.RedirectBack()
        ElseIf isTargetPage IsNot Nothing AndAlso Not validateUser Then
            ' Shouldn't save the controls' data to ViewState since we are navigating away from the page
            Me.ShouldSaveControlsToSession = True

            Me.CloseWindow(True)

        End If
    End Sub


#End Region

End Class
    
