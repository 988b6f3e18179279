Imports BaseClasses.Web.UI.WebControls
Imports System.ComponentModel

''' <summary>
''' A user control around one link button found by ID. It binds data on the first request and
''' reports failures as script alerts instead of throwing.
''' </summary>
Public Class Menu_Item
        Inherits BaseApplicationUserControl
Implements IMenu_Item

#Region "Tab Section Region"

#End Region


    ''' <summary>
    ''' Page_Load calls this entry point. It forwards to LoadData_Base, so the transaction and error
    ''' handling there wrap the data binding.
    ''' </summary>
    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub






    ' Formula Evaluator

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate)
    End Function

    ' Wrapper functions for ExportFieldValue.aspx
    <System.Web.Services.WebMethod()> Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' This is a shared web method that uses no instance state. The layout of the returned
        ' array is set in GetRecordFieldValue_Base.
        Return Menu_Item.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    <System.Web.Services.WebMethod()> Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return Menu_Item.GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Public Sub Button_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.Button_Click_Base(sender, args)
    End Sub


    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' The handler is wired at Init so it exists before postback events are raised. Button must
        ' already resolve to a LinkButton named _Button, because AddHandler on Nothing throws.
        AddHandler Me.Button.Click, AddressOf Button_Click
    End Sub

    Private Sub Base_RegisterPostback()
        ' There is no postback data to register for the Menu_Item User Control.
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim isPostBack As Boolean = Me.IsPostBack

        ' Binding runs on the first request and on a postback whose __EVENTTARGET is
        ' ChildWindowPostBack. Other postbacks, such as a click on Button, skip LoadData.
        If (Not isPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack") Then
            LoadData()
        End If
    End Sub



#Region "Helper Properties"

    Public Shared Shadows Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            ' The incoming record ID is URL-decoded. A Nothing ID skips decoding and reaches
            ' GetFieldData as Nothing.
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim result As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        result = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(result)
        ' The seven-element result holds title, encoded value, persist, width, height, scroll bar
        ' flag and Nothing. Width comes before height, although the parameters list height first.
        Return New Object() {title, result, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Shared Shadows Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The table and field names are URL-encoded into the query string, but recordID is
        ' appended exactly as passed in.
        Dim url As String = "../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.UrlEncode(tableName) + "&Field=" + System.Web.HttpUtility.UrlEncode(columnName) + "&Record=" + recordID
        ' The URL is attribute-encoded to sit inside src. For example, "Table=A&Field=B" becomes
        ' "Table=A&amp;Field=B".
        Dim str As String = "<IMG src =""" + System.Web.HttpUtility.HtmlAttributeEncode(url) + """/>"
        Return New Object() {title, str, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

#End Region

#Region "Helper Functions"


    Public Shadows Sub LoadData_Base()
        Try
            ' Only the first request opens a transaction. A ChildWindowPostBack reload binds
            ' without one.
            If Not Me.IsPostBack Then
                'Starting the transaction so that the subsequent changes to the database
                'from control LoadData methods are atomically treated.
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If
            Me.DataBind()
        Catch ex As Exception
            ' Errors do not propagate. The message is registered as a script alert under this key,
            ' and the page still renders.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            ' This repeats the opening condition so that the transaction is ended even when
            ' DataBind threw. It is never ended on a postback that opened none.
            If Not Me.IsPostBack Then
                'Committing the transaction
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Dim evaluator As New FormulaEvaluator()
        evaluator.DataSource = dataSourceForEvaluate
        Dim result As Object = evaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers always receive a String.
        If result Is Nothing Then
            Return ""
        End If
        Return (result.ToString())
    End Function

    Public Shadows Sub Button_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
        Try


        Catch ex As Exception
            ' This relies on the Page property's cast to BaseApplicationPage to set the error flag
            ' before the alert.
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

#End Region

#Region "Default Functions"




#End Region

#Region "Special Methods"


#End Region

    ' Properties
    <NotifyParentProperty(True), Bindable(True), _
    Category("Behavior"), DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton Implements IMenu_Item.Button
        Get
            ' The control is looked up again on every access rather than cached. CType throws if
            ' the control found is not a LinkButton.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Button"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public Overrides Property Visible() As Boolean Implements IMenu_Item.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Overloads ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
        Get
            ' This narrows the inherited Page. Access throws if the hosting page is not a
            ' BaseApplicationPage.
            Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
        End Get
    End Property


End Class   ' Menu_Item
