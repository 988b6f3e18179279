Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Xml.XPath
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils.NetUtils


Imports ValraNix.Business
Imports ValraNix.Data

Partial Public Class PaginationShort 
        Inherits BaseApplicationUserControl
        Implements IPaginationShort


#Region "Methods"

        ''' <summary>
        ''' Implements the interface contract. Page_Load calls it on the first request and on a
        ''' child-window postback, and all of the work is passed to LoadData_Base.
        ''' </summary>
        Public Sub LoadData() implements IPaginationShort.LoadData
            Me.LoadData_Base() 
        End Sub ' LoadData
        ''' <summary>
        ''' Gives back the text form of whatever FormulaEvaluator yields when the formula is
        ''' evaluated against the given record; the logic is in EvaluateFormula_Base.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            ' Override this method to provide special formula logic. Make sure you base class the base method.
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
        End Function


#End Region
        
#Region "WebMethods"

        ''' <summary>
        ''' Exposed as a page web method so client script can fetch a record's field value for a
        ''' popup; the returned array is built by GetRecordFieldValue_Base.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        ''' <summary>
        ''' Web method that returns an image tag for a popup; the tag points at a separate export
        ''' page that streams the stored field.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function


#End Region

#Region "Event Handlers"

        Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
                
        End Sub ' Page_InitializeEventHandlers
 
        Private Sub Base_RegisterPostback()
        End Sub

        ''' <summary>
        ''' Data is bound on the first request, and on a postback only when the event target is
        ''' "ChildWindowPostBack", so other postbacks keep their view state instead of being
        ''' rebound.
        ''' </summary>
        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then  
                Me.LoadData()
            End If
        End Sub ' Page_Load

#End Region
    
#Region "Helper Functions"
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' recordID arrives URL-encoded from the client; decoding is skipped for Nothing, so a
            ' null ID reaches GetFieldData unchanged.
            If Not (IsNothing(recordID)) Then
                recordID = HttpUtility.UrlDecode(recordID)
            End If

            Dim returnString As String = Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

            ' HTML-encoding the raw field text makes the popup show it as literal text rather than
            ' interpret it as markup.
            returnString = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(returnString)
            ' The popup array's order is title, content, persist, width, height, scrollbar flag,
            ' then Nothing; width comes before height even though the parameters list height
            ' first.
            Return New Object() {title, returnString, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function

        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' Builds a relative URL with table, field and record as query parameters, for example
            ' Table=Orders&Field=Photo&Record=5.
            Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.UrlEncode(tableName) & "&Field=" & HttpUtility.UrlEncode(columnName) & "&Record=" & recordID
            ' The whole URL is attribute-encoded so its ampersands and any quotes stay valid
            ' inside the src attribute.
            Dim returnString As String = "<IMG src =""" & HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"

            ' Uses the same seven-slot layout as GetRecordFieldValue_Base, so client script can
            ' handle both results alike.
            Return New Object() {title, returnString, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function

        Public Sub LoadData_Base() 
            Try
                ' Open a connection to the database
                If Not Me.IsPostBack Then
                    ' The transaction is opened only on the first request, so a child-window
                    ' postback binds without one; the Finally block tests the same condition,
                    ' keeping Start and End paired.
                    BaseClasses.Utils.DbUtils.StartTransaction()
                End If
        
                Me.DataBind()
            Catch ex As Exception
                ' A binding error is shown as a JavaScript alert under a fixed key instead of
                ' being rethrown, so the page still renders.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If Not Me.IsPostBack Then
                    ' Runs even after an exception, closing the transaction opened above.
                    BaseClasses.Utils.DbUtils.EndTransaction()
                End If
            End Try
        End Sub ' LoadData

        Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Dim formulaEvaluator As New FormulaEvaluator()
            Dim exp As Object
            Dim value As String
            
            ' setup data source
            formulaEvaluator.DataSource = dataSourceForEvaluate

            ' evaluate formula
            exp = formulaEvaluator.Evaluate(formula)

            ' A Nothing result becomes an empty string, so callers never receive Nothing; any
            ' other result is returned through ToString, for example a numeric 12.5 becomes its
            ' string form.
            If exp IsNot Nothing Then
                value = exp.ToString()
                Return value
            Else
                Return ""
            End If

        End Function
#End Region

    End Class ' PaginationShort
    
