''' <summary>
''' Serves an include user control whose public members hand their work to matching _Base methods.
''' On each Load, it binds data on the first request, or on a postback whose event target is
''' ChildWindowPostBack. On the first request, that binding runs inside a database transaction, and
''' any error becomes a script alert instead of an exception. Two shared web methods build the
''' seven-element array a client popup expects: one carries a record's field text and the other an
''' image tag. Both arrays use the same slot order.
''' </summary>
Public Class IncludeComponent
        Inherits BaseApplicationUserControl
    Implements IIncludeComponent

#Region "Page Methods"

    ''' <summary>
    ''' Casts the hosting page to BaseApplicationPage, so reading this property on a page of any
    ''' other type throws InvalidCastException.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
        End Get
    End Property

    ''' <summary>
    ''' Overridden so the control satisfies IIncludeComponent.Visible; get and set go straight to
    ''' the base control.
    ''' </summary>
    Public Overrides Property [Visible]() As Boolean Implements IIncludeComponent.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

#End Region


#Region "Event Handlers"

#Region "IncludeComponent Control class"

    Public Shadows Sub LoadData()
        '
        ' Load data from data source.
        '
        LoadData_Base()

    End Sub

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        'Evaluates the provided formula using the values of the dataSource. This method is essentially a wrapper for the formula evaluator. 

        Return EvaluateFormula_Base(formula, dataSourceForEvaluate)

    End Function

    Public Overrides Sub SaveData() Implements IIncludeComponent.SaveData
        ' Save data

        SaveData_Base()

    End Sub

    ''' <summary>
    ''' Exposed to client script as a page method; the work happens in GetRecordFieldValue_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
       Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> _
       Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

#End Region

    Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

    End Sub

#Region "Control Methods"
    Private Sub Base_RegisterPostback()

    End Sub

    ' On Page Load event for Web page that includes this control
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim PreviousIsPostBack As Boolean = IsPostBack
        ' Any other postback skips LoadData, so the controls keep what they already hold from view
        ' state.
        If (Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack") Then
            LoadData()
        End If

    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' The client sends recordID URL-encoded, so it is decoded before the lookup; Nothing is
        ' passed on unchanged.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim value As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field value is HTML-encoded before it reaches the client, so markup stored in the
        ' data shows as text.
        value = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(value)

        ' Slot order is title, value, persist, width, height, scrollbar, Nothing. Width comes
        ' before height, the reverse of the parameter order, and client code reading by index
        ' depends on this.
        Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Values are joined as given; for example Table=T, Field=Photo, Record=5 gives
        ' ../Shared/ExportFieldValue.aspx?Table=T&Field=Photo&Record=5.
        Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
        ' The whole URL is attribute-encoded, so each & becomes &amp; inside src, and the browser
        ' turns it back when it requests the image.
        Dim value As String = "<IMG src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
        Return New Object() {title, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

#End Region

#Region "Save Data Method"

    Public Sub SaveData_Base()

    End Sub

#End Region

#Region "Data Load Methods"

    Public Sub LoadData_Base()
        '
        ' Load data from data source. This method is provides you with a way to load control.
        '
        Try
            ' The transaction opens only on the first request, and the Finally block checks the
            ' same condition, so every start is paired with an end even when DataBind throws.
            If Not (IsPostBack) Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If

            DataBind()
        Catch ex As Exception
            ' The exception is not rethrown; its message is shown to the user as an alert
            ' registered under the key Page_Load_Error_Message.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not (IsPostBack) Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        'Evaluates the provided formula using the values of the dataSource. This method is essentially a wrapper for the formula evaluator. 

        Dim result As Object
        Dim formulaEvaluator As FormulaEvaluator

        formulaEvaluator = New FormulaEvaluator
        ' The evaluator resolves field references in the formula against this record.
        CType(formulaEvaluator, FormulaEvaluator).DataSource = dataSourceForEvaluate
        result = formulaEvaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers always get a String back.
        If IsNothing(result) Then
            Return ""
        End If
        Return result.ToString()

    End Function

#End Region

#End Region

End Class
' End of the include component class     
