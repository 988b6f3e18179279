#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.ShowOrdersRecordInSeparateColumn

#Region "Section 1: This region contains the base control class for ShippersRecordControl class"

''' <summary>
''' The base class class for the ShippersRecordControl control on the Shippers_adm_orders_ShowOrdersRecordInSeparateColumn page.
''' </summary>
''' <remarks>
''' </remarks>
Public Class BaseShippersRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Constructor"

  Public Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Event Handlers"

  ''' <summary>
  ''' Handles the Init event for the control.
  ''' </summary>
  ''' <param name="sender">Refers to the control that raised the event.</param>
  ''' <param name="e">Stores the arguments for this handler.</param>
  ''' <seealso cref="Control_PreRender"></seealso>
  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.Init

  End Sub

  ''' <summary>
  ''' Handles the Load event for the control.
  ''' </summary>
  ''' <param name="sender">Refers to the control that raised the event.</param>
  ''' <param name="e">Stores the arguments for this handler.</param>
  ''' <seealso cref="Control_PreRender"></seealso>
  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.Load

  End Sub

  ''' <summary>
  ''' Handles the PreRender event for the control.
  ''' </summary>
  ''' <param name="sender">Refers to the control that raised the event.</param>
  ''' <param name="e">Stores the arguments for this handler.</param>
  ''' <remarks>
  ''' The event handler handles the event where other control events, such as the button clicks and postbacks,
  ''' have already been handled, and is about to be rendered. This event is handled for saving the state of submitted
  ''' data, ensuring that the changes are persisted. This would not be possible in the <see cref="Control_Load"></see> 
  ''' event, because the changes are written to the database before the Update or Create button Click events have been handled.
  ''' </remarks>
  ''' <seealso cref="Control_Init"></seealso>
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.PreRender
    ' The load and bind run inside one database transaction, and EndTransaction in Finally closes
    ' it even when they throw. Errors are shown to the user as a script alert instead of ending
    ' the request.
    Try
      DbUtils.StartTransaction

      Me.RegisterPostback()

      ' Reload only when the page has no error and a refresh, a save or a reset asked for it.
      ' Skipping the reload after an error leaves the rebind to happen only on a later request.
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        Me.LoadData()
        Me.DataBind()
      End If

    Catch ex As Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
  End Sub

#End Region

#Region "Control Properties"

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
    ' IsNewRecord travels through ViewState as a string written by SaveViewState. A missing or
    ' blank value keeps the default of True. Boolean.Parse throws on any text other than "True" or
    ' "False".
    Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
    If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecord)
    End If
    Dim myCheckSum As String = CType(ViewState("CheckSum"), String)

    If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
      Me.CheckSum = myCheckSum
    End If
  End Sub

  Protected Overrides Function SaveViewState() As Object
    ' This is stored as a string so that LoadViewState can parse it back. Change both methods
    ' together.
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum
    Return MyBase.SaveViewState()

  End Function

  Public Overridable Property PreviousUIData() As Hashtable = New Hashtable()

  Public Overridable Property IsNewRecord() As Boolean = True

  Public Overridable Property DataChanged() As Boolean = False

  Public Overridable Property ResetData() As Boolean = False

  Public Property RecordUniqueId() As String
    Get
      ' The record key lives in ViewState so it survives postbacks. Delete and GetRecord rebuild
      ' the record from it after the DataSource is gone.
      Return CType(ViewState("BaseShippersRecordControl_Rec"), String)
    End Get

    Set(ByVal value As String)
      ViewState("BaseShippersRecordControl_Rec") = value
    End Set
  End Property

  Private _DataSource As ShippersRecord

  Public Property DataSource() As ShippersRecord
    Get
      Return Me._DataSource
    End Get

    Set(ByVal value As ShippersRecord)
      Me._DataSource = value
    End Set
  End Property
  
  Private _checkSum As String

  Public Overridable Property CheckSum() As String
    Get
      Return Me._checkSum
    End Get
    Set(ByVal value As String)
      Me._checkSum = value
    End Set
  End Property
  
  
  
  Private _TotalPages As Integer

  Public Property TotalPages() As Integer
    Get
      Return Me._TotalPages
    End Get
    Set(ByVal value As Integer)
      Me._TotalPages = value
    End Set
  End Property
  
  Private _PageIndex As Integer

  Public Property PageIndex() As Integer
    Get
      Return Me._PageIndex
    End Get
    Set(ByVal value As Integer)
      Me._PageIndex = value
    End Set
  End Property

  Private _PageSize As Integer

  Public Property PageSize() As Integer
    Get
      Return Me._PageSize
    End Get
    Set(ByVal value As Integer)
      Me._PageSize = value
    End Set
  End Property

  Private _TotalRecords As Integer

  Public Property TotalRecords() As Integer
    Get
      Return Me._TotalRecords
    End Get
    Set(ByVal value As Integer)

      ' TotalPages rounds up, so 25 records with a PageSize of 10 give 3 pages. When PageSize is
      ' zero or less, TotalPages is left unchanged, so set PageSize before TotalRecords.
      If Me.PageSize > 0 Then
        Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
      End If
      'Getting the no of rows in total
      Me._TotalRecords = value
    End Set
  End Property

  Private _DisplayLastPage As Boolean

  Public Property DisplayLastPage() As Boolean
    Get
      Return Me._DisplayLastPage
    End Get

    Set(ByVal value As Boolean)
      Me._DisplayLastPage = value
    End Set
  End Property

#End Region

#Region "Control Methods"

  ''' <summary>
  ''' Loads the shipper record that matches the current where clause into the DataSource.
  ''' </summary>
  ''' <remarks>
  ''' The record panel is hidden when no query is run or no matching record is found.
  ''' </remarks>
  Public Overridable Sub LoadData()
    Dim panel As Panel
    Dim recList() As ShippersRecord
    Dim wc As WhereClause = Me.CreateWhereClause()

    ' The panel is made visible first so that a hide from an earlier load does not stick. The
    ' branches below hide it again when there is nothing to show.
    panel = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippersRecordControlPanel"), Panel)
    If panel IsNot Nothing Then
      panel.Visible = True
    End If

    ' With no query to run, an empty record is bound so that the fields show their default values.
    ' The panel stays hidden.
    If wc Is Nothing OrElse Not wc.RunQuery Then
      Me.DataSource = New ShippersRecord()
      If panel IsNot Nothing Then
        panel.Visible = False
      End If
    Else
      ' Only the first match is used.
      recList = ShippersTable.GetRecords(wc, Nothing, 0, 2)
      ' With no match, the clause is marked as not run and the panel is hidden. SaveData checks
      ' that panel to skip saving.
      If recList.Length = 0 Then
        wc.RunQuery = False
        If panel IsNot Nothing Then
          panel.Visible = False
        End If
      Else
        ' The record is read again by its key, so the DataSource is a single-record fetch of the
        ' first match.
        Me.DataSource = ShippersTable.GetRecord(recList(0).GetID().ToXmlString(), True)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Populates the UI controls.
  ''' </summary>
  ''' <remarks>
  ''' The population of the UI controls is separated from loading of the data to make the code more adaptable to change.
  ''' Although the amount of code in this partiular method seems superfluous given its simplicity, in the life of the
  ''' application it may turn out that more complex population scenarios are introduced in which case having the code
  ''' in a separate method would turn out to be more manageable.
  ''' Note to developers: This method is called once for each record displayed in the control. It is often tempting
  ''' to perform expensive operations within this method, such as extensive calculations or database queries. This
  ''' will adversely affect the performance of the page, which displays multiple records of this type. Therefore,
  ''' one should avoid such operations in this method. 
  ''' </remarks>
  Public Overrides Sub DataBind()
    ' Child controls are bound before the field texts are set.
    MyBase.DataBind()

    If Me.DataSource Is Nothing Then
      Return
    End If

    Me.SetCompanyName1()
    Me.SetPhone1()

    ' IsNewRecord is cleared, and RecordUniqueId is set, only for a record that already exists.
    ' Delete relies on this to do nothing for an unsaved record.
    Me.IsNewRecord = True

    If Me.DataSource.IsCreated Then
      Me.IsNewRecord = False
      Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
    End If

    Dim isOndemand As Boolean = False
    
  End Sub

  ''' <summary>
  ''' Populates the CompanyName1 UI control.
  ''' </summary>
  ''' <remarks>
  ''' The population of the UI controls is separated from loading of the data to make the code more adaptable to change.
  ''' Note to developers: This method is called once for each record displayed in the control. It is often tempting
  ''' to perform expensive operations within this method, such as extensive calculations or database queries. This
  ''' will adversely affect the performance of the page. Therefore, one should avoid such operations in this method. 
  ''' </remarks>
  Public Overridable Sub SetCompanyName1()

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CompanyNameSpecified Then

      Dim formattedValue As String = Me.DataSource.Format(ShippersTable.CompanyName)
      ' A Literal writes its text as raw markup, so the database value is HTML-encoded before
      ' display.
      formattedValue = HttpUtility.HtmlEncode(formattedValue)


      Me.CompanyName1.Text = formattedValue

    Else

      Me.CompanyName1.Text = ShippersTable.CompanyName.Format(ShippersTable.CompanyName.DefaultValue)

    End If

    If Me.CompanyName1.Text Is Nothing OrElse Me.CompanyName1.Text.Trim = "" Then
      ' An empty field renders a non-breaking space so the cell does not collapse. It is raw
      ' markup and is not encoded.
      Me.CompanyName1.Text = "&nbsp;"
    End If
  End Sub

  ''' <summary>
  ''' Populates the Phone1 UI control.
  ''' </summary>
  ''' <remarks>
  ''' The population of the UI controls is separated from loading of the data to make the code more adaptable to change.
  ''' Note to developers: This method is called once for each record displayed in the control. It is often tempting
  ''' to perform expensive operations within this method, such as extensive calculations or database queries. This
  ''' will adversely affect the performance of the page. Therefore, one should avoid such operations in this method. 
  ''' </remarks>
  Public Overridable Sub SetPhone1()

    If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhoneSpecified Then

      Dim formattedValue As String = Me.DataSource.Format(ShippersTable.Phone)
      ' Encoded for the same reason as the company name.
      formattedValue = HttpUtility.HtmlEncode(formattedValue)


      Me.Phone1.Text = formattedValue

    Else

      Me.Phone1.Text = ShippersTable.Phone.Format(ShippersTable.Phone.DefaultValue)

    End If

    If Me.Phone1.Text Is Nothing OrElse Me.Phone1.Text.Trim = "" Then
      ' An empty phone number renders as a non-breaking space for the same reason as the company
      ' name.
      Me.Phone1.Text = "&nbsp;"
    End If
  End Sub

  Public Overridable Sub ResetControl()

  End Sub

  ''' <summary>
  ''' Evaluates the formula string specified in the parameter.
  ''' </summary>
  ''' <param name="formula">The formula string to be evaluated. Field names can be specified using
  ''' the $ escape character, fields of related records can be specified using the ^ escape character</param>
  ''' <param name="dataSourceForEvaluate">The record to be used as a context for formula evaluator. If not specified, the control's data source will
  ''' be used. If the field in the formula belongs to a different record, an attempt will be made to find the related record</param>
  ''' <param name="format">The format applied to the result, if specified.</param>
  ''' <remarks>This function is used to calculate the formula's value which could be used by the web page
  ''' when setting the value of other field/working with other variables.</remarks>
  Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String

    Dim ev As New FormulaEvaluator
    ' With no record given, the formula is evaluated against this control's DataSource.
    If dataSourceForEvaluate Is Nothing Then
      ev.DataSource = Me.DataSource
    Else
      ev.DataSource = dataSourceForEvaluate
    End If
    ev.CallingControl = Me
    Dim valueAsObject As Object = ev.Evaluate(formula)

    ' A formula that evaluates to nothing yields an empty string rather than Nothing.
    If valueAsObject Is Nothing Then
      Return ""
    End If

    If format IsNot Nothing Then
      Return FormulaUtils.Format(valueAsObject, format)
    Else
      Return valueAsObject.ToString()
    End If
  End Function

  ''' <summary>
  ''' Causes the control to register the need for postback event to the page.
  ''' </summary>
  ''' <remarks>
  ''' This method handles the registration of postbacks for the UI controls. Controls can
  ''' request postbacks through their properties.
  ''' </remarks>
  Public Overridable Sub RegisterPostback()

  End Sub
  
  ''' <summary>
  ''' Saves the control values to the database.
  ''' </summary>
  ''' <remarks> 
  ''' <para>The save is implemented as follows. First The current control values with the control are loaded from the database. This is done
  ''' to ensure that the we have a record of the current state of the record. Then the user input is validated against the current state of the
  ''' database. This ensures that all the rules required for saving the record are enforced. If the server side validation passes, we
  ''' call the GetUIData method to retrieve the control value and set the corresponding fields of control's record by type casting the
  ''' DataSource.</para>
  ''' <para>
  ''' The record is saved only if any of its values has changed.
  ''' </para>
  ''' </remarks>
  Public Overridable Sub SaveData()
    ' The record is reloaded before saving. When the order has no shipper, LoadData hides the
    ' panel and the save is skipped.
    Me.LoadData()

    Dim panel As Panel = DirectCast(BaseClasses.Utils.MiscUtils. _
                  FindControlRecursively(Me, "ShippersRecordControlPanel"), Panel)
    If Not IsNothing(panel) AndAlso panel.Visible = False Then
      Return
    End If

    If IsNothing(Me.DataSource) Then Return

    ' Following Code block is to check if all the Parent rows are created or not.
    Dim parentRow As OrdersTableControlRow = _
        CType(Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"), OrdersTableControlRow)

    ' The parent order row is loaded on demand. Saving fails with a localized error when there is
    ' no parent row or it has no record.
    If Not IsNothing(parentRow) AndAlso IsNothing(parentRow.DataSource) Then
      parentRow.LoadData()
    End If

    If IsNothing(parentRow) OrElse IsNothing(parentRow.DataSource) Then
      Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
    End If

    ' Validate runs before the UI values are copied into the record. It is empty here, so an
    ' override must throw to stop the save.
    Me.Validate()

    Me.GetUIData()
    ' Nothing is written when no field value changed.
    If Me.DataSource.IsAnyValueChanged Then
      Me.DataSource.Save()
    End If


    ' These flags make the next PreRender reload and rebind, so the page shows what was saved.
    Me.DataChanged = True
    Me.ResetData = True
  End Sub

  ''' <summary>
  ''' Retrieves the values of the UI controls into the record associated with this control.
  ''' </summary>
  ''' <remarks>
  ''' This method is called by <see cref="SaveData" /> just before the record is saved.
  ''' </remarks>

  Public Overridable Sub GetUIData()

        GetCompanyName1()
        GetPhone1()
  End Sub

''' <summary>
''' Retrieves data from the UI controls and push it into the record object.
''' </summary>
''' <remarks>
''' The record object is populated with the UI values just before Save is called.
''' </remarks> 

  Public Overridable Sub GetCompanyName1()
  
  End Sub

  ''' <summary>
  ''' Retrieves data from the UI controls and push it into the record object.
  ''' </summary>
  ''' <remarks>
  ''' The record object is populated with the UI values just before Save is called.
  ''' </remarks> 

  Public Overridable Sub GetPhone1()
  
  End Sub

  ''' <summary>
  ''' Creates a <see cref="WhereClause" /> object using the current search criteria.
  ''' </summary>
  ''' <remarks>
  ''' Note: Do NOT put any code other than the auto-generated code, between the AppRelativeVirtualPath header and
  ''' footer comments. Any custom code will get erased during the next regeneration. If custom code is required
  ''' in this function (rarely the case), this function should be invoked from the web page where this control is
  ''' used.
  ''' </remarks>
  Public Overridable Function CreateWhereClause() As WhereClause
    ' InnerFilter is reset on the shared table instance so that a filter set earlier does not
    ' narrow this query.
    ShippersTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
    ' ---------------------- (begin) web page custom code -------------------------

    Dim filterValue As KeyValue = New KeyValue()

    Dim fv As KeyValue
  
    fv = Nothing
     
    Dim orderControl As OrdersTableControlRow = _
              CType(Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"), OrdersTableControlRow)
    
    ' The shipper is the one whose ShipperID equals the order's ShipVia. With no parent row, no
    ' order record or no ShipVia, RunQuery is False and LoadData hides the panel.
    If Not IsNothing(orderControl) AndAlso _
        Not IsNothing(orderControl.GetRecord()) AndAlso _
        Not IsNothing(orderControl.GetRecord().ShipVia) Then

       
      wc.iAND(ShippersTable.ShipperID, BaseFilter.ComparisonOperator.EqualsTo, orderControl.GetRecord().ShipVia.ToString())
      filterValue.AddElement(ShippersTable.ShipperID.InternalName, orderControl.GetRecord().ShipVia.ToString())
      
    Else
      
      wc.RunQuery = False
      Return wc
    End If
        
    ' ---------------------- (end) web page custom code ---------------------------
    HttpContext.Current.Session("ShippersRecordControlWhereClause") = filterValue.ToXmlString()


    Return wc
  End Function

#Region "Auto Type Ahead Related Function"
  
#Region "CreateWhereClause"
  ''' <summary>
  ''' Creates a <see cref="WhereClause" /> object for populating suggestions in the text box (depending on auto type ahead column in the associated search panel user control).
  ''' </summary>
  '''<param name="searchText">Specifies the search text entered by the user.</param>
  '''<param name="fromSearchControl">Specifies the call is from search panel user control or not</param>
  ''' <remarks>
  ''' Note: Do NOT put any code other than the auto-generated code, between the AppRelativeVirtualPath header and
  ''' footer comments. Any custom code will get erased during the next regeneration. 
  ''' </remarks>
  Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    ShippersTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
    ' ---------------------- (begin) custom code (previously created) --------------------

    Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
    ' The filter is applied only when the session holds a valid key containing ShipperID.
    ' Otherwise the clause is returned empty, with no condition.
    Dim interactionString As String = DirectCast(System.Web.HttpContext.Current.Session("ShippersRecordControlWhereClause"), String)
    If interactionString IsNot Nothing AndAlso KeyValue.IsXmlKey(interactionString) Then
    ' ---------------------- (end) custom code (previously created) ----------------------
      Dim interactionValue As KeyValue = KeyValue.XmlToKey(interactionString)
      If Not IsNothing(interactionValue) AndAlso interactionValue.ContainsColumn(ShippersTable.ShipperID) Then
        wc.iAND(ShippersTable.ShipperID, BaseFilter.ComparisonOperator.EqualsTo, interactionValue.GetColumnValue(ShippersTable.ShipperID).ToString())
      End If
    ' ---------------------- (begin) custom code (previously created) --------------------
        
    End If

    ' ---------------------- (end) custom code (previously created) ----------------------
    Return wc
  End Function

#End Region
  '''<summary>
  '''This method is used to format the suggestion string for the searched keyword, passed in the parameter in order to display the result in the popup div.
  ''' </summary>
  ''' <param name="prefixText">Holds the search text string.</param>
  ''' <param name="resultItem">Holds the suggestion string which has been retrieved from the database.</param>
  '''<param name="columnLength">Holds the maximum length of suggestion value specified at design time in search panel user control.</param>
  '''<param name="AutoTypeAheadDisplayFoundText">Holds any one of the following AutoTypeAheadDisplayFoundText type specified in the UI in search panel user control.</param>
  '''<param name="autoTypeAheadSearch">Holds any one of the following autoTypeAheadSearch type specified in the UI in search panel user control.</param>
''' <param name="AutoTypeAheadWordSeparators">Holds AutoTypeAheadWordSeparators Property specified in search panel user control.</param>
'''<param name="resultList">Holds the list to be displayed in the popup div.</param> 
  Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
    ' This is a case-insensitive position of the search text in the current culture. It is -1 when
    ' the text is absent.
    Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

    Dim flag As Boolean
    Dim OK As Boolean

    Dim OriginalIndex As Integer = 0
    Dim resultText As String = ""
    OK = False
    flag = False
    ' In word-start mode with no match at position 0, the search looks for the text after a word
    ' separator.
    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then
      Dim myRegex1 As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
      If myRegex1.IsMatch(resultItem) Then
        index = myRegex1.Match(resultItem).Index
        flag = True
      End If
      If resultItem.Chars(index).ToString() <> " " Then
        Dim myRegex2 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If myRegex2.IsMatch(resultItem) Then
          index = myRegex2.Match(resultItem).Index
          flag = True
        End If
      End If
    End If

    ' Formatting happens only for a match at the start, a word match, or anywhere-in-string mode.
    ' Otherwise False is returned and nothing is added.
    If index = 0 Or flag = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
      If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
        Dim myRegex3 As New System.Text.RegularExpressions.Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
          If myRegex3.IsMatch(resultItem) Then
            index = myRegex3.Match(resultItem).Index
            flag = True
          End If
        End If
        ' Each "..." takes 3 of the columnLength characters. With columnLength 20 and a
        ' 30-character item: a match at 0 gives 17 characters plus "...". A match at 5 gives "..."
        ' plus 14 characters plus "...", 20 in all.
        If Len(resultItem) - index <= columnLength Then
          If index = 0 Then
            resultText = resultItem
          Else
            resultText = "..." & resultItem.Substring(index, Len(resultItem) - index)
          End If
        Else
          If index = 0 Then
            resultText = resultItem.Substring(index, columnLength - 3) & "..."
          Else
            resultText = "..." & resultItem.Substring(index, columnLength - 6) & "..."
          End If
        End If
      ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
        ' CInt rounds half to even, so a columnLength of 20 gives 10 and 15 gives 8.
        Dim Offset As Integer = CInt(columnLength / 2)
        If Len(resultItem) <= columnLength Then
          resultText = resultItem
        ElseIf index + Len(prefixText) = columnLength Then
          resultText = resultItem.Substring(0, columnLength) & "..."
        ElseIf Len(resultItem) - index < Offset Then
          resultText = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
        ElseIf index <= Offset Then
          resultText = resultItem.Substring(0, columnLength) & "..."
        Else
          ' The window starts Offset characters before the match, so the match sits near the
          ' middle of the text shown.
          resultText = "..." & resultItem.Substring(index - Offset, columnLength) & "..."
        End If
      ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
        ' The end point moves to the first whitespace after the match start, or to the end of the
        ' item when there is none.
        Dim myRegex4 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", RegexOptions.IgnoreCase)
        If myRegex4.IsMatch(resultItem, index + 1) Then
          index = myRegex4.Match(resultItem, index + 1).Index
        Else
          index = resultItem.Length
        End If
        If index > Len(resultItem) Then
          index = Len(resultItem)
        End If
        ' With columnLength 20 and an end point of 12 in a longer item, the first 12 characters
        ' are shown plus "...".
        If index <= columnLength Then
          If index = Len(resultItem) Then
            resultText = resultItem.Substring(0, index)
          Else
            resultText = resultItem.Substring(0, index) & "..."
          End If
        Else
          If index = Len(resultItem) Then
            ' When the end point is past columnLength, the text shown ends there, with room kept
            ' for the leading and, if needed, trailing "...".
            resultText = "..." & resultItem.Substring(index - (columnLength - 3), columnLength - 3)
          Else
            resultText = "..." & resultItem.Substring(index - (columnLength - 6), columnLength - 6) & "..."
          End If
        End If
      End If
      ' The search text is found again in the shortened text so that line breaks are cut relative
      ' to the match.
      Dim Index1 As Integer = resultText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

      Dim lineBreakRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
      OriginalIndex = -1
      ' This cuts at the first line break after the match and keeps any trailing "...".
      If Index1 > -1 AndAlso lineBreakRegex.IsMatch(resultText, Index1) Then
        OriginalIndex = lineBreakRegex.Match(resultText, Index1).Index
      End If

      If OriginalIndex > -1 Then
        If resultText.EndsWith("...") Then
          resultText = resultText.Substring(0, OriginalIndex) & "..."
        Else
          resultText = resultText.Substring(0, OriginalIndex)
        End If
      End If

      ' The right-to-left search from the match finds the last line break before it. The match
      ' length skips 2 characters for CRLF and 1 for LF.
      Dim lineBreakRegex1 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
      OriginalIndex = -1
      If Index1 > -1 AndAlso lineBreakRegex1.IsMatch(resultText, Index1) Then
        OriginalIndex = lineBreakRegex1.Match(resultText, Index1).Index
      End If

      If OriginalIndex > -1 Then
        ' The leading "..." is kept when text before the line break is dropped.
        If resultText.StartsWith("...") Then
          resultText = "..." & resultText.Substring(OriginalIndex + lineBreakRegex1.Match(resultText, Index1).Length)
        Else
          resultText = resultText.Substring(OriginalIndex + lineBreakRegex1.Match(resultText, Index1).Length)
        End If
      End If

      If Not resultText Is Nothing Then
        ' Duplicate suggestions are dropped. True is returned only when a new entry was added.
        If Not resultList.Contains(resultText) Then
          resultList.Add(resultText)
          OK = True
        End If
      End If
    End If
    Return OK
  End Function
  
#End Region

  ''' <summary>
  ''' method for performing custom validation 
  ''' </summary>
  ''' <remarks>
  ''' Code put in the Validate() method is invoked automatically, any time Save is called.
  ''' </remarks>
  ''' <seealso cref="GetUIData"></seealso>
  Public Overridable Sub Validate()

  End Sub

  ''' <summary>
  ''' Deletes the record associated with a control.
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This method is used to delete a record. The primary key is rebuilt from the unique id stored for this record
  ''' and passed to the DeleteRecord method of the table class. Nothing is deleted for a new record.
  ''' </para>
  ''' </remarks>
  Public Overridable Sub Delete()
    ' A record that was never loaded from the database has nothing to delete.
    If Me.IsNewRecord Then
      Return
    End If

    ' The key comes from the RecordUniqueId set in DataBind.
    Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)


    ShippersTable.DeleteRecord(pk)


  End Sub

#End Region
  
#Region "Helper Functions"

  Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Dim rec As ShippersRecord = Nothing

      ' A failure to get the record is ignored here. It matters only if the URL needs record
      ' values.
      Try

        rec = Me.GetRecord()

      Catch ex As Exception
      End Try

      ' Braces in the URL mark expressions that need a record, so a missing record is an error
      ' only then.
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then

        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  Public Overridable Function GetRecord() As ShippersRecord
    ' The loaded DataSource is preferred. Otherwise the record is re-read by its stored key, and
    ' Nothing is returned when neither is available.
    If Me.DataSource IsNot Nothing Then
      Return Me.DataSource
    End If
    If Me.RecordUniqueId IsNot Nothing Then
      Return ShippersTable.GetRecord(Me.RecordUniqueId, True)
    End If

    Return Nothing

  End Function
  

#End Region

#Region "Properties"

    Public ReadOnly Property CompanyName1() As System.Web.UI.WebControls.Literal
      Get
        ' The control is searched for on every access. The result is Nothing when the template has
        ' no control with this ID.
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName1"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    Public ReadOnly Property Phone1() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone1"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
  Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
    Get
      ' This shadows Page to give the application page type. The cast fails if the control is
      ' hosted on any other page type.
      Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
    End Get
  End Property

#End Region

End Class

#End Region

  
End Namespace
