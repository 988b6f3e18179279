#Region "Imports statements"

Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Data.NumberFieldFormat

Imports ValraNix.Business
Imports ValraNix.Data
Imports Report

Imports System.Web.UI
Imports System.Web.UI.WebControls


#End Region


''' <summary>
''' Page for editing one order and its detail rows. Page_Load loads the order record control and
''' binds the page on first request. Save writes the record control's changes inside a transaction.
''' Both Save and Cancel either redirect back, or close the window when the page was opened with a
''' Target query value.
''' </summary>
Public Class EditOrders
    Inherits BaseApplicationPage

#Region "Controls"

        ''' <summary>
        ''' Fields bound by name to server controls in the page markup; WithEvents lets handlers
        ''' attach to them.
        ''' </summary>
        Public WithEvents CancelButton As Global.ValraNix.UI.ThemeButton

        Public WithEvents CustomerID As Global.System.Web.UI.WebControls.DropDownList

        Public WithEvents CustomerIDLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents DiscountLabel As Global.System.Web.UI.WebControls.LinkButton

        Public WithEvents EmployeeID As Global.System.Web.UI.WebControls.DropDownList

        Public WithEvents EmployeeIDLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ExtendedPriceLabel As Global.System.Web.UI.WebControls.Label

        Public WithEvents FreightLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents Order_DetailsAddButton As Global.System.Web.UI.WebControls.ImageButton

        Public WithEvents Order_DetailsDeleteButton As Global.System.Web.UI.WebControls.ImageButton

        Public WithEvents Order_DetailsPagination As Global.ValraNix.UI.Pagination

        Public WithEvents Order_DetailsResetButton As Global.System.Web.UI.WebControls.ImageButton

        Public WithEvents Order_DetailsTableControl As Global.ValraNix.UI.Controls.EditOrders.Order_DetailsTableControl

        Public WithEvents Order_DetailsToggleAll As Global.System.Web.UI.WebControls.CheckBox

        Public WithEvents OrderDateLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents OrdersRecordControl As Global.ValraNix.UI.Controls.EditOrders.OrdersRecordControl

        Public WithEvents OrdersTitle As Global.System.Web.UI.WebControls.Literal

        Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ProductIDLabel1 As Global.System.Web.UI.WebControls.LinkButton

        Public WithEvents QuantityLabel As Global.System.Web.UI.WebControls.LinkButton

        Public WithEvents RequiredDateLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents SaveButton As Global.ValraNix.UI.ThemeButton

        Public WithEvents ShipAddressLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ShipCityLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ShipCountryLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ShipNameLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ShippedDateLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ShipPostalCodeLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ShipRegionLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ShipVia As Global.System.Web.UI.WebControls.DropDownList

        Public WithEvents ShipViaLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents TotalLabel As Global.System.Web.UI.WebControls.Label

        Public WithEvents TotalQuantityOrdered As Global.System.Web.UI.WebControls.Literal

        Public WithEvents UnitPriceLabel1 As Global.System.Web.UI.WebControls.LinkButton

        Public WithEvents UpdatedOnLabel As Global.System.Web.UI.WebControls.Literal

        Public WithEvents Total As Global.System.Web.UI.WebControls.Literal

        Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

#End Region

#Region " Code from Base Page_Load"

        ''' <summary>
        ''' Runs at Init, so the click handlers are attached before postback events are raised in
        ''' later stages. ThemeButton wraps an inner Button, so the handlers go on its Button
        ''' property.
        ''' </summary>
        Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init

            ' The form's encoding type is replaced only when the page defines one; otherwise the
            ' form keeps its own.
            If Not String.IsNullOrEmpty(Me.Enctype) Then
                Me.Page.Form.Enctype = Me.Enctype
            End If

            AddHandler CancelButton.Button.Click, AddressOf CancelButton_Click
            AddHandler SaveButton.Button.Click, AddressOf SaveButton_Click
        
            ' Adds client script to the Save button's onclick that passes the localized
            ' Txt:SaveRecord resource text to SubmitHRefOnce before the click posts.
            SaveButton.Button.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "ValraNix") & """);")
        
        End Sub

        ''' <summary>
        ''' Searches the whole control tree for SaveButton and registers it as a postback trigger;
        ''' PreRender calls this on every request.
        ''' </summary>
        Private Sub Base_RegisterPostback()

            Me.RegisterPostBackTrigger(Utils.MiscUtils.FindControlRecursively(Me, "SaveButton"))
        
        End Sub

        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            Me.SetPageFocus()
            ' Authorization is checked before any data is loaded.
            Me.Authorize("")
            
            If Not IsPostBack Then
                ' The validation header text is set only on the first request.
                Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "ValraNix")
            End If
            
            ' The hidden field tells client script how the request arrived: "Y" for an ordinary
            ' postback, "N" for the first request or a postback whose __EVENTTARGET is
            ' ChildWindowPostBack.
            Dim hidden As HtmlControls.HtmlInputHidden = CType(Me.FindControlRecursively("_clientSideIsPostBack"), HtmlControls.HtmlInputHidden)
            If hidden IsNot Nothing Then
                If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" Then
                    hidden.Value = "Y"
                Else
                    hidden.Value = "N"
                End If
            End If

            ' Data is loaded in the same two cases that set the hidden field to "N". Other
            ' postbacks work with the controls as they were posted.
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
                    
                Me.LoadData()
            End If
            
            ' The title is the localized Title:Edit text plus a space and "Orders"; if that
            ' resource reads "Edit", the title is "Edit Orders".
            Me.Page.Title = Me.GetResourceValue("Title:Edit") + " " + "Orders"
        
        End Sub

        ''' <summary>
        ''' Reads one column of one record as text, HTML-encodes it and returns it with the popup
        ''' settings. The fixed slot order is title, content, persist, width, height, scrollbar;
        ''' note that width comes before height, the reverse of the parameter order.
        ''' </summary>
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, _
          ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' A null record ID skips URL decoding and is passed on as is.
            If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            Dim content As String = Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
            ' The field text is encoded for HTML display before it goes back to the client.
            content = NetUtils.EncodeStringForHtmlDisplay(content)
            Dim result(6) As Object
            result(0) = title
            result(1) = content
            result(2) = persist
            result(3) = popupWindowWidth
            result(4) = popupWindowHeight
            result(5) = popupWindowScrollBar
            Return result
        End Function

        ''' <summary>
        ''' Builds an IMG tag whose source is the shared ExportFieldValue.aspx page for the given
        ''' table, column and record. It packs the tag into the same slot order as
        ''' GetRecordFieldValue_Base.
        ''' </summary>
        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Dim content As String
            Dim result As Object()
            ' For Table=Orders, Field=Photo, Record=5 this gives
            ' ../Shared/ExportFieldValue.aspx?Table=Orders&Field=Photo&Record=5, and attribute
            ' encoding writes each & as &amp; inside the tag.
            Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
            content = "<IMG src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
            result = New Object(6) {}
            result(0) = title
            result(1) = content
            result(2) = persist
            result(3) = popupWindowWidth
            result(4) = popupWindowHeight
            result(5) = popupWindowScrollBar
            Return result
        End Function

        Public Sub SaveData_Base()
            Me.OrdersRecordControl.SaveData()
        End Sub

        Public Sub PreInit_Base()
        End Sub

        ''' <summary>
        ''' Start and end share the same IsPostBack test, so a transaction is opened and closed only
        ''' on the first request. A ChildWindowPostBack reload runs without one here. Any load error
        ''' becomes a client-side alert instead of propagating.
        ''' </summary>
        Public Sub LoadData_Base()
            Try
                If Not Me.IsPostBack Then
                    DbUtils.StartTransaction()
                End If

                Me.OrdersRecordControl.LoadData()
                ' Page binding also reaches child controls, including the order-details table and
                ' its row binding.
                Me.DataBind()

            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If Not Me.IsPostBack Then
                    DbUtils.EndTransaction()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Evaluates the formula against the given record. A null result becomes an empty string,
        ''' so the caller always gets a string.
        ''' </summary>
        Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
            evaluator.DataSource = dataSourceForEvaluate
            Dim resultObj As Object = evaluator.Evaluate(formula)
            If resultObj Is Nothing Then
                Return ""
            End If
            Return resultObj.ToString()
        End Function

        ''' <summary>
        ''' Cancel saves nothing. Without a Target query value it redirects back; with one, even an
        ''' empty one, it closes the window. Either way it first asks for the control state to be
        ''' kept in session.
        ''' </summary>
        Public Sub CancelButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
            Dim shouldRedirect As Boolean = True
            Dim target As String = Nothing
            Dim DFKA As String = Nothing
            Dim id As String = Nothing
            Dim value As String = Nothing

            Try
                target = Me.Page.Request.QueryString("Target")
                If target IsNot Nothing Then
                    shouldRedirect = False
                End If
            Catch ex As Exception
                shouldRedirect = False
                Me.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

            If shouldRedirect Then
                Me.ShouldSaveControlsToSession = True
                Me.RedirectBack()
            ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
                Me.ShouldSaveControlsToSession = True
                Me.CloseWindow(True)
            End If
        End Sub

        ''' <summary>
        ''' Save runs inside a transaction that is always ended in Finally. Afterwards it redirects
        ''' back, closes the window when a Target is given, or stays on the page with an alert after
        ''' an error.
        ''' </summary>
        Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
            Dim shouldRedirect As Boolean = True
            Dim target As String = Nothing
            Dim DFKA As String = Nothing
            Dim id As String = Nothing
            Dim value As String = Nothing

            Try
                DbUtils.StartTransaction()

                ' When IsPageRefresh is true the data is not saved again, but the transaction is
                ' still committed and the redirect or close still follows.
                If Not Me.IsPageRefresh Then
                    Me.SaveData()
                End If

                ' The commit comes before the Target handling, so values sent back to the opener
                ' are read from the record after it has been saved.
                Me.CommitTransaction(sender)

                target = Me.Page.Request.QueryString("Target")
                ' In Target mode the opener receives the OrderID plus the value of the column
                ' named by the DFKA query value. If a Formula query value is present, its result
                ' replaces that column value.
                If target IsNot Nothing Then
                    DFKA = Me.Page.Request.QueryString("DFKA")
                    If Me.OrdersRecordControl IsNot Nothing AndAlso Me.OrdersRecordControl.DataSource IsNot Nothing Then
                        id = Me.OrdersRecordControl.DataSource.OrderID.ToString()
                        ' The DFKA name is matched against the Orders table's column list by any
                        ' of its names.
                        value = Me.OrdersRecordControl.DataSource.GetValue(Me.OrdersRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(DFKA)).ToString()
                        If value Is Nothing Then
                            value = id
                        End If
                        Dim formula As String = Me.Page.Request.QueryString("Formula")
                        If formula IsNot Nothing Then
                            value = EvaluateFormula(formula, Me.OrdersRecordControl.DataSource)
                        End If
                        ' Registers script that hands the target, ID and display value to the
                        ' opener.
                        Utils.MiscUtils.RegisterAddButtonScript(Me, target, id, value)
                    End If
                    shouldRedirect = False
                End If

            Catch ex As Exception
                ' On failure the transaction is rolled back and the message shown as an alert. If
                ' the error came before Target was read, the page stays open; if it came after,
                ' target is set and the window still closes below.
                Me.RollBackTransaction(sender)
                shouldRedirect = False
                Me.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

            If shouldRedirect Then
                Me.ShouldSaveControlsToSession = True
                Me.RedirectBack()
            ElseIf target IsNot Nothing AndAlso Not shouldRedirect Then
                Me.ShouldSaveControlsToSession = True
                Me.CloseWindow(True)
            End If
        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' The Save button's postback trigger is registered on every request, after the base
        ''' PreRender work.
        ''' </summary>
        Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)

            MyBase.BasePage_PreRender(sender, e)

            Me.RegisterPostback()

        End Sub
 
        Protected Sub RegisterPostback()

            Base_RegisterPostback()

        End Sub
        
#End Region
  
#Region "Event Handlers"

        ''' <summary>
        ''' Thin wrapper that the Init handler wires to the Cancel button.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            CancelButton_Click_Base(sender, args)
        End Sub
  
        ''' <summary>
        ''' Thin wrapper that the Init handler wires to the Save button.
        ''' </summary>
        Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            SaveButton_Click_Base(sender, args)
        End Sub
 
   
#End Region

#Region "Page Methods"

        ''' <summary>
        ''' Runs first in Page_Load so the focus script is in place whatever the request type.
        ''' </summary>
        Public Sub SetPageFocus()
            ' Add Java-Script to the page to set the focus of the page based on prior user input
            LoadFocusScripts(Me.Page)
            SetFocusOnLoad()
        End Sub
        
        Public Sub LoadData()
            LoadData_Base()
        End Sub
    
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
        End Function
        
        ''' <summary>
        ''' Saving the page means saving the order record control; Save calls this only when
        ''' IsPageRefresh is false.
        ''' </summary>
        Public Overrides Sub SaveData()
            SaveData_Base()
        End Sub

        ''' <summary>
        ''' If PreInit_Base throws, the master page's own MasterPageFile is switched to an alternate
        ''' master file; a failure of that switch is ignored.
        ''' </summary>
        Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
            Try
                PreInit_Base()
            
            Catch ex As System.Exception
                Try
                    Me.Master.MasterPageFile = "../Master Pages/SharePointMaster.master"
                Catch ex2 As System.Exception
                End Try
            End Try

        End Sub
        
        ' Ajax method.
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, _
          ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' Static page method that client script can call; it delegates to
            ' GetRecordFieldValue_Base.
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function
		
        ' Ajax method.
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' Static page method that client script can call; it delegates to GetImage_Base.
            Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

#End Region
    
End Class ' EditOrders
