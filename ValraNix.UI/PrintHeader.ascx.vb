#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Data.SqlTypes
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.ComponentModel
Imports BaseClasses.Data.SqlProvider
Imports System.Runtime.CompilerServices

Imports ValraNix.Business
Imports ValraNix.Data

#End Region


''' <summary>
''' The PrintHeader UserControl
''' </summary>
Public Class PrintHeader
        Inherits BaseApplicationUserControl 
        Implements IPrintHeader

#Region "Event Handlers"

		' Setup the event handlers
        Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender 
            Page_PreRender_Base(sender, e)
		End Sub
		
        ''' <summary>
        ''' Exposed as a web method, it forwards every argument unchanged to
        ''' GetRecordFieldValue_Base and returns that method's array as is.
        ''' </summary>
        <WebMethod()> _
        Public Shared Function GetRecordFieldValue( _
            ByVal tableName As String _
            , ByVal recordID As String _
            , ByVal columnName As String _
            , ByVal fieldName As String _
            , ByVal title As String _
            , ByVal persist As Boolean _
            , ByVal popupWindowHeight As Integer _
            , ByVal popupWindowWidth As Integer _
            , ByVal popupWindowScrollBar As Boolean _
            ) As Object()
            Return GetRecordFieldValue_Base( _
                tableName _
                , recordID _
                , columnName _
                , fieldName _
                , title _
                , persist _
                , popupWindowHeight _
                , popupWindowWidth _
                , popupWindowScrollBar _
                )
        End Function

        ''' <summary>
        ''' Exposed as a web method, it forwards every argument unchanged to GetImage_Base and
        ''' returns that method's array as is.
        ''' </summary>
        <WebMethod()> _
        Public Shared Function GetImage( _
            ByVal tableName As String _
            , ByVal recordID As String _
            , ByVal columnName As String _
            , ByVal title As String _
            , ByVal persist As Boolean _
            , ByVal popupWindowHeight As Integer _
            , ByVal popupWindowWidth As Integer _
            , ByVal popupWindowScrollBar As Boolean _
            ) As Object()
            Return GetImage_Base( _
                tableName _
                , recordID _
                , columnName _
                , title _
                , persist _
                , popupWindowHeight _
                , popupWindowWidth _
                , popupWindowScrollBar _
                )
        End Function

		Protected Overridable Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init

        End Sub

        Private Sub Base_RegisterPostback()
        End Sub
        
		Protected  Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			
            ' This local copy shadows the inherited IsPostBack property with the same value for
            ' the rest of the handler.
            Dim IsPostBack As Boolean = Me.IsPostBack

			' Data loads on the first request. It also loads on a postback whose __EVENTTARGET
			' form value is exactly "ChildWindowPostBack". Any other postback skips LoadData, so
			' controls keep the state posted back from the form.
			If (Not IsPostBack) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
				
				LoadData()
				
			End If
			
		End Sub


#End Region  
  
#Region "Shared Methods"

		Public Shared Function GetRecordFieldValue_Base( _
            ByVal tableName As String _
            , ByVal recordID As String _
            , ByVal columnName As String _
            , ByVal fieldName As String _
            , ByVal title As String _
            , ByVal persist As Boolean _
            , ByVal popupWindowHeight As Integer _
            , ByVal popupWindowWidth As Integer _
            , ByVal popupWindowScrollBar As Boolean _
            ) As Object()
            
            ' Decode the recordID.
            If Not IsNothing(recordID) Then
                ' The recordID arrives URL-encoded, so it is decoded before the lookup. A Nothing
                ' recordID skips decoding and is passed to GetFieldData as Nothing.
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            
            ' Get the value of the field.
            Dim fieldValue As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
            ' The raw field text is HTML-encoded so the caller can show it as text without the
            ' browser reading it as markup.
            fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
            ' The array has seven slots: title, value, persist, width, height, scroll bar, and a
            ' final Nothing. Width comes before height, which is the reverse of the parameter
            ' order. GetImage_Base returns the same layout.
            Return New Object() {title, _
                fieldValue, _
                persist, _
                popupWindowWidth, _
                popupWindowHeight, _
                popupWindowScrollBar, _
                Nothing}
                
		End Function

        Public Shared Function GetImage_Base( _
            ByVal tableName As String _
            , ByVal recordID As String _
            , ByVal columnName As String _
            , ByVal title As String _
            , ByVal persist As Boolean _
            , ByVal popupWindowHeight As Integer _
            , ByVal popupWindowWidth As Integer _
            , ByVal popupWindowScrollBar As Boolean _
            ) As Object()
            
            ' This builds an IMG tag that points at ExportFieldValue.aspx, with the table, column
            ' and record in the query string. Each value is HtmlAttributeEncode'd. For example,
            ' tableName "Orders", columnName "Photo" and recordID "5" give <IMG src
            ' ="../Shared/ExportFieldValue.aspx?Table=Orders&Field=Photo&Record=5"/>. The path is
            ' relative, so it resolves against the requesting page's folder.
            Dim encodedInfo As String = "<IMG src =""../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + System.Web.HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + System.Web.HttpUtility.HtmlAttributeEncode(recordID) + """/>"
            ' The markup sits in the value slot, using the same seven-slot layout as
            ' GetRecordFieldValue_Base.
            Return New Object() {title, _
                encodedInfo, _
                persist, _
                popupWindowWidth, _
                popupWindowHeight, _
                popupWindowScrollBar, _
                Nothing}

        End Function

#End Region
        
		Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs) 

		End Sub

        '''<summary>
        ''' This function retrieves data from the database and attempts to populate all the Panel Controls with this data.
        ''' Steps to accomplish this task are:
        ''' 1) Get a record containing the data
        ''' 2) Call a function to populate the panel using the record.
        '''</summary>
        Public Sub LoadData_Base() 
  
            ' A transaction is opened only on the first request, and the Finally block ends it
            ' under the same condition, so each start is paired with an end. Any exception from
            ' binding is not rethrown; it is shown to the user as a script alert registered under
            ' the key "Page_Load_Error_Message".
            Try
                ' Note: No need to load the data if it is a PostBack (the data is already in the form).
                If Not Me.IsPostBack Then
                   	Utils.DbUtils.StartTransaction
                End If

                ' DataBind evaluates the binding expressions of this control and all its child
                ' controls, which is how the panels get populated.
                Me.DataBind()
            
            Catch ex As Exception
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                ' Cleanup
                If Not Me.IsPostBack Then
                    ' This runs whether binding succeeded or failed, so a transaction opened above
                    ' is always closed.
                    Utils.DbUtils.EndTransaction
                End If
            End Try

        End Sub
                    
#Region "Methods to make it easier to interact with the controls"

Private Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    'Evaluate a formula string using a FormulaEvaluator instance and return the text value of the result
    Dim calculator As New ValraNix.UI.FormulaEvaluator
    calculator.DataSource = dataSourceForEvaluate
    Dim resultObj As Object = calculator.Evaluate(formula)
   
    Dim resultStr As String
    ' A Nothing result from the evaluator becomes an empty string instead of causing a null
    ' reference. Any other result is converted with ToString; for example, a numeric result of 12
    ' becomes "12".
    If resultObj Is Nothing Then
        resultStr = ""
    Else
        resultStr = resultObj.ToString
    End If
    
    Return resultStr
End Function

#End Region

#Region "Public Properties"
	
        '''<summary>
        ''' Gets the Logo ASP control 
        '''</summary>
        <BindableAttribute(true), CategoryAttribute("Behavior"), DefaultValueAttribute(""), NotifyParentPropertyAttribute(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>   _
        Public ReadOnly Property Logo() As System.Web.UI.WebControls.Image Implements IPrintHeader.Logo
            get
                ' FindControlRecursively searches below this control for the ID "_Logo". If
                ' nothing is found the property returns Nothing. If the found control is not an
                ' Image, CType throws an InvalidCastException.
                Return CType(Utils.MiscUtils.FindControlRecursively(Me,"_Logo"), System.Web.UI.WebControls.Image)
            End Get
        End Property 

#End Region

#Region "Methods to handle the serialization of the user control."
        
        '''<summary>
        ''' Gets or sets whether the control is visible
        '''</summary>        
        <Browsable(True)> Public Overrides Property Visible() As Boolean Implements IPrintHeader.Visible
            Get
                ' This passes straight through to the base property. The override exists so that
                ' the control implements IPrintHeader.Visible.
                return MyBase.Visible
            End Get 
            Set(value As Boolean)
                MyBase.Visible = value
            End Set
        End Property

#End Region

#Region  "Public/Protected Functions"

        ''' <summary>
        ''' LoadData is the public entry that Page_Load uses. The actual work lives in
        ''' LoadData_Base.
        ''' </summary>
        Public Sub LoadData()
            LoadData_Base() 
        End Sub 

        ''' <summary>
        ''' This private wrapper sends formula evaluation to EvaluateFormula_Base, which runs it
        ''' against the given record.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate)
        End Function
        
        Public Sub LogOut()
            
        End Sub
        

#End Region

#Region "Base Control Properties"
		
        ''' <Summary>Returns the Page instance that holds this control.</Summary>
        Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                ' This shadows the inherited Page property with a typed version. CType throws if
                ' the hosting page does not derive from ValraNix.UI.BaseApplicationPage.
                Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property
        
#End Region

End Class
