' Displays one Categories row inside a table control, with a nested ProductsTableControl for each
' row. LoadData gets the row's record by RecordUniqueId, or creates an empty one when there is no
' id. DataBind fills the article link, name, description and picture, then reloads and rebinds the
' nested products table. SaveData reloads, validates and copies UI values, saves only when a value
' changed, and then saves the nested table. PreRender reloads and rebinds inside a transaction
' when DataChanged or ResetData is set, the page has no error and the request is not a refresh.
' The row's buttons either delete the record or toggle the clicked row's alternate row, and each
' flags the parent CategoriesTableControl or this row for refresh.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

  
Namespace Controls.ShowCategoriesTableInTable

#Region "Section 2: Do not modify this section."

''' <summary>
''' The row's identity survives postbacks through view state (RecordUniqueId, IsNewRecord,
''' CheckSum), but DataSource lasts only for the current request and LoadData must rebuild it before
''' the record is used.
''' </summary>
Public Class BaseCategoriesTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl
        
        Public Overridable Property PreviousUIData() As Hashtable = New Hashtable()
      
      
    ''' <summary>
    ''' Starts True and becomes False only when DataBind sees a record that already exists in the
    ''' database. Delete does nothing while it is True, and the value round-trips through view state
    ''' as text.
    ''' </summary>
    Public Overridable Property IsNewRecord() As Boolean = True
    ''' <summary>
    ''' Either DataChanged or ResetData being True makes Control_PreRender reload and rebind this
    ''' row. SaveData sets both, and the expand/collapse handler sets DataChanged.
    ''' </summary>
    Public Overridable Property DataChanged() As Boolean = False
    Public Overridable Property ResetData() As Boolean = False
  

#End Region

#Region "Section 3: You may modify this section."

    
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
  
        Me.Page.LoadFocusScripts(Me)
        ' If the user cancels the confirm dialog, the script returns false and the postback is
        ' cancelled, so CategoriesRowDeleteButton_Click runs only after the user accepts.
        CategoriesRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
            
            
                    ' The click handlers are attached on every Load so that click events raised by
                    ' a postback reach this row.
                    AddHandler Me.CategoriesRowDeleteButton.Click, AddressOf CategoriesRowDeleteButton_Click
                            
                
            AddHandler Me.CategoriesRowExpandCollapseRowButton.Click, AddressOf CategoriesRowExpandCollapseRowButton_Click
     
      
    End Sub

  
    
    
    Public Overridable Sub LoadData()
      
          ' Load the data from the database into the DataSource, the column variables and all
          ' other variables.  This function is called only when the record is retrieved from the database.
                  
          Dim theProductsTableControl As ProductsTableControl
          theProductsTableControl = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsTableControl")
          ' Each time this row loads its record, the nested products table is flagged as changed.
          theProductsTableControl.DataChanged = True
                                    
      
          ' A non-blank RecordUniqueId holds the XML key that DataBind wrote. Only a missing or
          ' blank id falls through to a new, empty CategoriesRecord.
          If Not (Me.RecordUniqueId Is Nothing OrElse Me.RecordUniqueId.Trim = "") Then
          Me.DataSource = CategoriesTable.GetRecord(Me.RecordUniqueId, True)
          Return
          End If
                
          ' Since this record is based on the condition statement, it is conceivable that this
          ' record is not available in the database.
      
      ' The record is not available, therefore create a new instance.
      Me.DataSource = New CategoriesRecord()
      
    End Sub

  
    
    ''' <summary>
    ''' Fills this row's display controls from DataSource, records whether that record exists, then
    ''' loads and binds the nested products table.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from database record.
      
        MyBase.DataBind()
        
        ' Nothing is bound when LoadData has not supplied a record.
        If Me.DataSource Is Nothing Then
          Return
        End If
        
              ' Setup the binding for the Article
              Me.SetArticle()
              ' Setup the binding for the CategoryName
              Me.SetCategoryName()
              ' Setup the binding for the Description
              Me.SetDescription()
              ' Setup the binding for the Picture
              Me.SetPicture()
          
            ' IsNewRecord is worked out again on every bind. A record that exists in the database
            ' (IsCreated) clears it and stores its primary key as XML in RecordUniqueId, which
            ' LoadData, GetRecord and Delete read back later.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                
            End If
      
      Dim theProductsTableControl As ProductsTableControl
      Dim setDataSource As Boolean = False
      theProductsTableControl = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsTableControl")
      
      ' The nested products table is loaded and bound after this row's own fields on every
      ' DataBind, so it always follows the current category.
      theProductsTableControl.LoadData()
      theProductsTableControl.DataBind()
    
    End Sub
    
    ''' <summary>
    ''' Shows the Article field as a link that opens the shared export page in a popup window. The
    ''' link is hidden when the record has no article value.
    ''' </summary>
    Public Overridable Sub SetArticle()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ArticleSpecified Then
            
            Me.Article.Text = Me.DataSource.ArticlePath()
                
             ' When the stored path is empty, the link shows the localized "Txt:OpenFile" label
             ' instead.
             If String.IsNullOrEmpty(Me.Article.Text) Then
                Me.Article.Text = Me.Page.GetResourceValue("Txt:OpenFile", "ValraNix")
             End If
    
            ' The table name, field name and URL-encoded record id pass through Page.Encrypt. The
            ' filename is URL-encoded and then JavaScript-string-encoded so it can sit inside the
            ' single-quoted script literal. Returning false keeps the LinkButton from posting
            ' back.
            Me.Article.OnClientClick = "window.open(" & _
                "'../Shared/ExportFieldValue.aspx?Table=" & Me.Page.Encrypt("Categories") & "&Field=" & _
                Me.Page.Encrypt("Article") & "&Record=" & Me.Page.Encrypt(HttpUtility.UrlEncode(DataSource.GetID.ToString())) & "&Filename=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(DataSource.ArticlePath())) & _
                "','','left=100,top=50,width=400,height=300,resizable,scrollbars=1');return false;"
            Me.Article.Visible = True
        Else
            Me.Article.Visible = False  
        End If ' DataSource.ArticleSpecified    
    End Sub

    Public Overridable Sub SetCategoryName()
        ' Formats the value with the column's formatter and then HTML-encodes it. When the value
        ' is not specified, the column's default is formatted instead.
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CategoryNameSpecified Then
  
            Dim formattedValue As String = Me.DataSource.Format(CategoriesTable.CategoryName)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            Me.CategoryName.Text = formattedValue
      
        Else
            Me.CategoryName.Text = CategoriesTable.CategoryName.Format(CategoriesTable.CategoryName.DefaultValue)
        End If
        ' A blank result becomes a non-breaking space so the cell still renders.
        If Me.CategoryName.Text Is Nothing OrElse Me.CategoryName.Text.Trim() = "" Then
            Me.CategoryName.Text = "&nbsp;"
        End If
  
    End Sub
    ''' <summary>
    ''' Shortens long descriptions and puts them in a hover popup that fetches the full value
    ''' through PageMethods.GetRecordFieldValue.
    ''' </summary>
    Public Overridable Sub SetDescription()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DescriptionSpecified Then
  
            Dim formattedValue As String = Me.DataSource.Format(CategoriesTable.Description)
    
            If formattedValue IsNot Nothing Then
        
                ' currentlen is the number of characters shown: the smaller of the text's length
                ' and 100. A 40-character text keeps 40, and a 150-character text is cut to 100.
                Dim lastindex As Integer = 100
                Dim currentlen As Integer = Len(formattedValue)
                ' Text longer than 100 characters is only marked for cutting here. Every value stays raw
                ' until it reaches the branch that encodes or displays it.
                If currentlen > 100 Then
            
                    currentlen = 100
                    
                End If
        
                ' Every description of 100 or more characters takes the popup branch with
                ' currentlen equal to 100. So an exactly-100-character text also gets "..."
                ' appended here.
                If Len(formattedValue) >= lastindex Then
          
                    ' The 100-character cut is taken from the raw text, which is HTML-encoded after
                    ' the cut. For example, a 150-character description shows its first 100
                    ' characters, then "...", with a hover
                    ' popup for the full text. A description of exactly 100 characters shows in
                    ' full inside the popup link, with no ellipsis, wrapped in a table.
                    formattedValue = "<a onclick = 'gPersist=true;' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""" & Page.Encrypt("ValraNix.Business.CategoriesTable, ValraNix.Business") & "\"",\""" & System.Web.HttpUtility.UrlEncode(DataSource.GetID.ToString()).Replace("\", "\\\\") & "\"", \""" & Page.Encrypt("Description") & "\"", \""Description\"", \""Description\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, currentlen))
          ' The popup script embeds the encrypted business type name, the URL-encoded record id
          ' and the encrypted field name. Each backslash in the id is replaced by four backslashes
          ' for the nested script strings.
          If currentlen = 100 Then
            formattedValue &= "...</a>"
            
          Else
            formattedValue &= "</a>"
            
            formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & formattedValue & "</td></tr></table>"
          End If
        Else
        
          
              If currentlen = 100 Then
                formattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, currentlen))
                formattedValue &= "..."
              Else
              
                ' Text under 100 characters is HTML-encoded whole and put in a one-cell borderless
                ' table with no popup. For example, a 40-character description appears in full.
                formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & HttpUtility.HtmlEncode(formattedValue) & "</td></tr></table>"
              End If
        End If
        
      End If
      
      ' formattedValue can still be Nothing here when Format returned Nothing, and the check below
      ' then replaces it with a non-breaking space.
      Me.Description.Text = formattedValue
      
    Else
      ' An unspecified description shows the column's formatted default value.
      Me.Description.Text = CategoriesTable.Description.Format(CategoriesTable.Description.DefaultValue)
    End If
    If Me.Description.Text Is Nothing OrElse Me.Description.Text.Trim() = "" Then
      Me.Description.Text = "&nbsp;"
    End If
  
        
  End Sub
  ''' <summary>
  ''' Builds the image URL with FormatImageUrl from the encrypted table name, field name and record
  ''' key. A hover popup loads the image through PageMethods.GetImage. The image is hidden when no
  ''' picture is specified.
  ''' </summary>
  Public Overridable Sub SetPicture()
    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PictureSpecified Then

        Me.Picture.Attributes.Add("onclick", "gPersist=true;")

        Me.Picture.Attributes.Add("onmouseout", "detailRolloverPopupClose();")

        ' The record id is URL-encoded and then encrypted before it goes into the GetImage call.
        ' FormatImageUrl below takes the encrypted XML form of the key instead.
        Me.Picture.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & _
            Me.Page.Encrypt("Categories") & "\"", \""" & _
            Me.Page.Encrypt(System.Web.HttpUtility.UrlEncode(DataSource.GetID.ToString())) & "\"", \""" & _
            Me.Page.Encrypt("Picture") & "\"", \""Picture\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")

        Me.Picture.ImageUrl = DataSource.FormatImageUrl(CategoriesTable.Picture, _
            Me.Page.Encrypt("Categories"), _
            Me.Page.Encrypt("Picture"), Me.Page.Encrypt(DataSource.GetID.ToXmlString()), 50)

        Me.Picture.Visible = True
    Else
            Me.Picture.Visible = False  
    End If
  End Sub


  
  ''' <summary>
  ''' Evaluates a formula against this row's record unless another record is passed in. A Nothing
  ''' result returns an empty string, a given format routes the value through
  ''' BaseFormulaUtils.Format, and otherwise ToString is used.
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
    Dim oFormulaEvaluator As FormulaEvaluator = New FormulaEvaluator()
    
    If (dataSourceForEvaluate Is Nothing) Then
        oFormulaEvaluator.DataSource = Me.DataSource
    Else
        oFormulaEvaluator.DataSource = dataSourceForEvaluate
    End If
    
    ' The evaluator gets this row as its calling control, together with the chosen record.
    oFormulaEvaluator.CallingControl = Me
    Dim value As Object = oFormulaEvaluator.Evaluate(formula)
    If value Is Nothing Then
      Return ""
    End If
    
    If Not (format Is Nothing) Then
      Return BaseFormulaUtils.Format(value, format)
    End If
    
    Return value.ToString()
      
  End Function
    
    Public Overridable Sub RegisterPostback()
      
    End Sub

    ''' <summary>
    ''' The order matters: LoadData must run first so that GetUIData writes onto the stored record,
    ''' or onto a new one when RecordUniqueId is blank. The record is saved only if
    ''' IsAnyValueChanged reports a change.
    ''' </summary>
    Public Overridable Sub SaveData()
    ' 1. Load the existing record from the database. Since we save the record, the record must exist in the database.
    Me.LoadData()

    ' 2. Validate the data.  Data is validated on the server side only.
    Me.Validate()

    ' 3. Set the values in the record object based on the data entered in the web page
    Me.GetUIData()
    
    
    ' 4. Check if any of the values are different than the values in the database.  If any value is changed, then
    '    set IsValueChanged to True
    If Me.DataSource.IsAnyValueChanged Then
      Me.DataSource.Save()

          
          ' The parent table is found by walking up to the control with ID CategoriesTableControl.
          ' It is flagged only when something was actually saved, while this row is flagged every
          ' time.
          CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CategoriesTableControl"), CategoriesTableControl).DataChanged = True
          CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CategoriesTableControl"), CategoriesTableControl).ResetData = True
    End If

    ' 6. Set DataChanged to True so that the data on the page gets refreshed with latest
    '    data from database.
    Me.DataChanged = True
    Me.ResetData = True
  
    Dim theProductsTableControl As ProductsTableControl
    theProductsTableControl = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsTableControl")
    ' The nested products are saved after the category, whether or not the category itself
    ' changed.
    theProductsTableControl.SaveData()
  End Sub


    ''' <summary>
    ''' Both field getters are empty in this class, so by default SaveData copies no edited values
    ''' onto the record.
    ''' </summary>
    Public Overridable Sub GetUIData()
      
      
         Me.GetCategoryName()
         Me.GetDescription()
    End Sub
    
    Public Overridable Sub GetCategoryName()
      
    End Sub
    
    Public Overridable Sub GetDescription()
      
    End Sub
  

  ''' <summary>
  ''' Returns Nothing, so this row adds no filter condition.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
  	
    Return Nothing
  End Function


    ''' <summary>
    ''' Empty here, so SaveData validates nothing unless this method is overridden.
    ''' </summary>
    Public Overridable Sub Validate()
    ' Val;idate data only on the server side.  Return without doing any validation if the data is not to be validated on server side.
    
  End Sub
  
    ''' <summary>
    ''' Deletes by the primary key rebuilt from the XML in RecordUniqueId, then flags the parent
    ''' table to reload. A row that was never bound to an existing record (IsNewRecord True) is left
    ''' alone.
    ''' </summary>
    Public Overridable Sub Delete()
    ' if the record is not created yet, then return without performing any operation.
    If Me.IsNewRecord Then
      Return
    End If

    Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

    CategoriesTable.DeleteRecord(pkValue)

          CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CategoriesTableControl"), CategoriesTableControl).DataChanged = True
          CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CategoriesTableControl"), CategoriesTableControl).ResetData = True
    
  End Sub

  
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The reload runs inside a database transaction. Any error is shown to the user as a
        ' script alert rather than failing the page, and EndTransaction runs in every case.
        Try
        DbUtils.StartTransaction
      
          ' For example, after a failed delete ErrorOnPage is True, so the row is not rebound even
          ' if DataChanged was set.
          If (Not Me.Page.ErrorOnPage) AndAlso (Not Me.Page.IsPageRefresh) AndAlso (Me.DataChanged OrElse Me.ResetData) Then 
            ' Re-load the data and update the web page only if DataChanged is True.
            ' If DataChanged is False, then assume that the page already contains updated data
            ' to avoid round trip to the database server. 
        
            Me.LoadData()
            Me.DataBind()
          End If
          
          Me.RegisterPostback()
        
        Catch ex As Exception
          ' Report the error message to the end user
          BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        DbUtils.EndTransaction
        End Try
  
    End Sub
    
  
  ''' <summary>
  ''' Restores IsNewRecord and CheckSum as saved by SaveViewState. A missing or blank entry keeps
  ''' the current value, so IsNewRecord stays at its default of True.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
    
    Dim isNewRecordValue As String = CStr(ViewState("IsNewRecord"))
    If Not (isNewRecordValue Is Nothing OrElse isNewRecordValue.Trim = "") Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
    End If
    
    Dim myCheckSum As String = CStr(ViewState("CheckSum"))
    If Not (myCheckSum Is Nothing OrElse myCheckSum.Trim = "") Then
      Me.CheckSum = myCheckSum
    End If
    
  End Sub

  
  Protected Overrides Function SaveViewState() As Object
  
    ' Stored as the text "True" or "False", which Boolean.Parse in LoadViewState reads back.
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum
    
    Return MyBase.SaveViewState()
  End Function
  
        
	    ''' <summary>
	    ''' Deletion is skipped on a page refresh, but the transaction is still committed through
	    ''' the page. On any error the transaction is rolled back, ErrorOnPage is set and the
	    ''' message is shown in an alert.
	    ''' </summary>
	    Public Overridable Sub CategoriesRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)        
		  ' Enclose all database retrieval/update code within Transaction boundary
          Try
            DbUtils.StartTransaction
            If Not (Me.Page.IsPageRefresh) Then
        
                
		         Me.Delete()
            End If
        
            Me.Page.CommitTransaction(sender)
          Catch ex As Exception
        
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
        
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
          
          Finally
          DbUtils.EndTransaction
          End Try
          
       End Sub
        
        ''' <summary>
        ''' Goes through every row of the parent table. Only the clicked row's
        ''' CategoriesTableControlAltRow has its visibility toggled, but every row's button icon is
        ''' reset to match its own alt row's current visibility.
        ''' </summary>
        Public Overridable Sub CategoriesRowExpandCollapseRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
            Dim theCategoriesTableControl As CategoriesTableControl
            theCategoriesTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "CategoriesTableControl"), CategoriesTableControl)
            Dim theCategoriesTableControlRows() As CategoriesTableControlRow = theCategoriesTableControl.GetRecordControls()
            Dim c As Control = Nothing
            For Each theCategoriesTableControlRow As CategoriesTableControlRow In theCategoriesTableControlRows
                c = BaseClasses.Utils.MiscUtils.FindControlRecursively(theCategoriesTableControlRow, "CategoriesTableControlAltRow")
                If Not (c Is Nothing) Then
                    If sender Is theCategoriesTableControlRow.CategoriesRowExpandCollapseRowButton Then
                    ' For example, if a row's alt row was hidden, clicking that row's button shows
                    ' it and switches its icon to icon_expandcollapserow.gif, while other rows
                    ' keep their state.
                    c.Visible = Not c.Visible
                    End If
                    If c.Visible Then
                theCategoriesTableControlRow.CategoriesRowExpandCollapseRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
                    Else
                theCategoriesTableControlRow.CategoriesRowExpandCollapseRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
                    End If
                Else
                    ' A row without the alt-row control sends the browser to the shared
                    ' configuration page instead.
                    Page.Response.Redirect("../Shared/ConfigureCollapseExpandRowBtn.aspx")
                End If 
            Next theCategoriesTableControlRow
            ' Makes PreRender reload and rebind this row.
            Me.DataChanged = True
          Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
			 BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
          Finally
          End Try
          End Sub
        
        
#Region "Utility functions you may use"

    ''' <summary>
    ''' Kept in view state under a key specific to this class so the record key survives postbacks.
    ''' It holds the XML form of the primary key written by DataBind.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CStr(ViewState("BaseCategoriesTableControlRow_Rec"))
        End Get

        Set(ByVal value As String)
            ViewState("BaseCategoriesTableControlRow_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Not kept in view state, so it is Nothing at the start of each request until LoadData or a
    ''' caller sets it.
    ''' </summary>
    Public Property DataSource() As CategoriesRecord
        Get
            Return Me._DataSource
        End Get
        Set(ByVal value As CategoriesRecord)
            Me._DataSource = value
        End Set
    End Property
    
    Private _DataSource As CategoriesRecord
  
  Private _checkSum As String
  ''' <summary>
  ''' Round-trips through view state in SaveViewState and LoadViewState.
  ''' </summary>
  Public Overridable Property CheckSum() As String
    Get
      Return Me._checkSum
    End Get
    Set(ByVal value As String)
      Me._checkSum = value
    End Set
  End Property
  
    Public Property TotalPages() As Integer  
    Public Property PageIndex() As Integer
    Public Property DisplayLastPage() As Boolean
#End Region

#Region "Helper Properties"
  
    ''' <summary>
    ''' Each child-control property searches this row's subtree by ID on every access and casts the
    ''' result. A control that is not found yields Nothing.
    ''' </summary>
    Public ReadOnly Property Article() As System.Web.UI.WebControls.LinkButton
        Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Article"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
    Public ReadOnly Property CategoriesRecordRowSelection() As System.Web.UI.WebControls.CheckBox
        Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoriesRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property
    Public ReadOnly Property CategoriesRowDeleteButton() As System.Web.UI.WebControls.ImageButton
        Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoriesRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property CategoriesRowExpandCollapseRowButton() As System.Web.UI.WebControls.ImageButton
        Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoriesRowExpandCollapseRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property CategoryName() As System.Web.UI.WebControls.Literal
        Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CategoryName"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property Description() As System.Web.UI.WebControls.Literal
        Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Description"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property Picture() As System.Web.UI.WebControls.Image
        Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Picture"), System.Web.UI.WebControls.Image)
        End Get
    End Property
    Public ReadOnly Property ProductsTableControl() As ProductsTableControl
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ProductsTableControl"), ProductsTableControl)
        End Get
    End Property
#End Region

#Region "Overridden Functions"

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Gets the record through GetRecord and ignores any failure. A missing record matters only
    ''' when the URL contains a "{" placeholder, and then a localized error is thrown; otherwise
    ''' evaluation goes on with Nothing as the record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
          Dim recCategoriesTable As CategoriesRecord = Nothing
          Try
          recCategoriesTable = Me.GetRecord()
          
          Catch ex As Exception
            ' Ignore this error since lead record is not needed to evaluate expressions in the Url
          End Try
          
          If (recCategoriesTable Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
          End If
      
          ' Hands off to the overload that takes the record explicitly.
          Return EvaluateExpressions(url, arg, recCategoriesTable, bEncrypt)
      
    End Function

    ''' <summary>
    ''' Prefers the in-memory DataSource and otherwise fetches the record by RecordUniqueId. With
    ''' neither available it throws a localized error.
    ''' </summary>
    Public Overridable Function GetRecord() As CategoriesRecord
        If (Not DataSource Is Nothing) Then
            Return DataSource
        End If
        If (Not RecordUniqueId Is Nothing) Then
            Return CategoriesTable.GetRecord(RecordUniqueId, True)
        End If
    
        ' Localization 
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
    End Function

    ''' <summary>
    ''' Hides the inherited Page behind the application page type so that members such as Encrypt
    ''' and GetResourceValue can be used. The cast throws if the control sits on a page of another
    ''' type.
    ''' </summary>
    Public Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
  
#End Region
  
End Class

#End Region
    
  
End Namespace
