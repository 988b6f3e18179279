#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.SelectEditOrders

#Region "Class BaseShippersRecordControl"

''' <summary>
''' The BaseShippersRecordControl implements the user interface logic for the Shippers table.
''' </summary>
Public Class BaseShippersRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl
    
          Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
              
          End Sub
    
          Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
              
              
              ' Setup the filter and search events.
              
            AddHandler CompanyName1.TextChanged, AddressOf CompanyName1_TextChanged
            AddHandler Phone1.TextChanged, AddressOf Phone1_TextChanged
              
          End Sub
    
#Region "Public Properties"
  
          
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                return _PreviousUIData
            End Get
            Set
                _PreviousUIData = Value
            End Set
        End Property
        Private _PreviousUIData As New Hashtable
  
          
        Public Overridable Property IsNewRecord() As Boolean
            Get
                return _IsNewRecord
            End Get
            Set
                _IsNewRecord = Value
            End Set
        End Property
        Private _IsNewRecord As Boolean = True
  
          
        Public Overridable Property DataChanged() As Boolean
            Get
                return _DataChanged
            End Get
            Set
                _DataChanged = Value
            End Set
        End Property
        Private _DataChanged As Boolean = False
  
          
        Public Overridable Property ResetData() As Boolean
            Get
                return _ResetData
            End Get
            Set
                _ResetData = Value
            End Set
        End Property
        Private _ResetData As Boolean = False
  
        ''' <summary>
        ''' This key is kept in ViewState so it survives postbacks. DataSource is a plain field and
        ''' is Nothing on each new request until LoadData or a caller sets it.
        ''' </summary>
        Public Property RecordUniqueId() As String        
          Get
            Return CType(ViewState("BaseShippersRecordControl_Rec"), String)
          End Get
          Set (ByVal value As String)
            ViewState("BaseShippersRecordControl_Rec") = value
          End Set
        End Property

        Public Property DataSource() As ShippersRecord
            Get
                Return Me._DataSource
            End Get
            Set
                Me._DataSource = Value
            End Set
        End Property
        Private _DataSource As ShippersRecord

        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set
                _checkSum = Value
            End Set
        End Property

        Private _checkSum As String

#End Region
  
#Region "Events"

#End Region

#Region "Paging Properties"
    
        '''<Summary>
        ''' This property hold the total pages 
        ''' </Summary>
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set
                _TotalPages = Value
            End Set
        End Property
        Private _TotalPages As Integer
    
        '''<Summary>
        ''' This property hold the Page index 
        ''' </Summary>
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set
                _PageIndex = Value
            End Set
        End Property
        Private _PageIndex As Integer

        '''<Summary>
        ''' This property hold the page size 
        ''' </Summary>
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set
                _PageSize = Value
            End Set
        End Property
        Private _PageSize As Integer

        '''<Summary>
        ''' This property hold the total records 
        ''' </Summary>
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set
                ' The PageSize > 0 check avoids dividing by zero. TotalPages is recalculated only
                ' here, so PageSize must be set before TotalRecords. Example: 45 records with
                ' PageSize 10 give Ceiling(4.5) = 5 pages.
                If PageSize > 0 Then
                    'when the total records get set, caculate the total pages
                    TotalPages = CInt(Math.Ceiling(CType(value, Double) / CType(PageSize, Double)))
                End If
                _TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer
        
        '''<Summary>
        ''' This property to check last page 
        ''' </Summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set
                _DisplayLastPage = Value
            End Set
        End Property
        Private _DisplayLastPage As Boolean
        
  #End Region
  
#Region "Convenience methods to set, get, validate and binding the UI controls"

        Public ReadOnly Property CompanyName1() As TextBox
          Get
            ' The control tree is searched again on each access. Cache the result in a local
            ' variable when using it repeatedly.
            Return CType(MiscUtils.FindControlRecursively(Me, "CompanyName1"), TextBox)
          End Get
        End Property

        Public ReadOnly Property CompanyNameLabel1() As Literal
          Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CompanyNameLabel1"), Literal)
          End Get
        End Property

        Public ReadOnly Property Phone1() As TextBox
          Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Phone1"), TextBox)
          End Get
        End Property

        Public ReadOnly Property PhoneLabel1() As Literal
          Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PhoneLabel1"), Literal)
          End Get
        End Property

    
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As ShippersRecord = Nothing
            
            ' Failures while fetching the record are ignored on purpose. A missing record is an
            ' error only when the URL contains "{" expressions that need record values.
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overridable Function GetRecord() As ShippersRecord

            ' A DataSource set directly takes priority. Otherwise the record is re-read by the key
            ' that DataBind kept in ViewState.
            If Me.DataSource IsNot Nothing Then
                '  return the datasource that may be set directly on the control.
                Return Me.DataSource
            End If
            
            If Me.RecordUniqueId IsNot Nothing Then
                Return ValraNix.Business.ShippersTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            Return Nothing

        End Function
    
#End Region

#Region "Public Methods"

        ''' <summary>
        ''' This cast throws if the control sits on a page that does not derive from
        ''' BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property

        
        Public Overridable Sub LoadData()

            Dim wc As WhereClause = Me.CreateWhereClause()
            Dim recPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "ShippersRecordControlPanel"), System.Web.UI.WebControls.Panel)
            
            If recPanel IsNot Nothing Then
                recPanel.Visible = True
            End If

            ' With no usable filter (for example, the order has no ShipVia), an empty
            ' ShippersRecord is bound so that DataBind and the Set methods still have an object.
            ' The panel is hidden.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' Initialize an empty instance of the Data Source
                Me.DataSource = New ValraNix.Business.ShippersRecord()
                If recPanel IsNot Nothing Then
                    recPanel.Visible = False
                End If
                Return

            Else
                ' At most two rows are fetched and only the first is used. That row is then
                ' fetched again by its key with GetRecord(..., True), so DataSource comes from the
                ' by-key lookup, not from the list query.
                Dim recList As ShippersRecord() = Business.ShippersTable.GetRecords(wc, Nothing, 0, 2)
                If recList.Length = 0 Then
                    ' When no shipper matches, the panel is hidden and DataSource is left as it
                    ' was. SaveData treats the hidden panel as "nothing to save".
                    wc.RunQuery = False
                    If recPanel IsNot Nothing Then
                        recPanel.Visible = False
                    End If
                Else
                    Me.DataSource = Business.ShippersTable.GetRecord(recList(0).GetID.ToXmlString, True)
                End If
            End If

        End Sub

        
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from database record.  Once the DataBind method executes, you can manipulate
            ' the user interface controls to further customize the user interface as
            ' needed by your web application.

            MyBase.DataBind()

             ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If
            
            ' For each field set the control's value
            ' and also set any label's for foreign key and other lookup values
            ' For "SelectEditOrders" baseTemplate, these are on the detail panel.

            Me.SetCompanyName1()
            Me.SetCompanyNameLabel1()
            Me.SetPhone1()
            Me.SetPhoneLabel1()

            '  Set the IsNewRecord property to 
            ' track whether this is a new record or
            ' an existing record.  The IsNewRecord property
            ' is set to true when a record is created
            'and then set to false after the record is saved.

            Me.IsNewRecord = True

            ' IsNewRecord is recomputed on every bind. The key is stored only for records that
            ' already exist in the database, which is what Delete and GetRecord rely on.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If

            Dim bNavigationControlProcessing As Boolean = False
            
        End Sub

          
    Public Overridable Sub SetCompanyName1()
          ' If the data source has no value for this field,
          ' set the value to the default value.

          If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CompanyNameSpecified Then
                ' Set the value from the data source value
                Dim val As String = Me.DataSource.Format(ShippersTable.CompanyName)
                ' When the record has no CompanyName value, the column's default is shown instead,
                ' formatted the same way.
                Me.CompanyName1.Text = val
              
          Else
                ' Set the field to the default field value
                Me.CompanyName1.Text = ShippersTable.CompanyName.Format(ShippersTable.CompanyName.DefaultValue)
                    
          End If
          
    End Sub
          
    Public Overridable Sub SetPhone1()
          ' If the data source has no value for this field,
          ' set the value to the default value.

          If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhoneSpecified Then
                ' Set the value from the data source value
                Dim val As String = Me.DataSource.Format(ShippersTable.Phone)
                ' Phone follows the same rule: if the record has no value, the formatted column
                ' default is shown.
                Me.Phone1.Text = val
              
          Else
                ' Set the field to the default field value
                Me.Phone1.Text = ShippersTable.Phone.Format(ShippersTable.Phone.DefaultValue)
                    
          End If
          
    End Sub
          
          ' The following functions set the Label fields for foreign key
          ' and custom fields.  These fields do not have setter functions
          ' generated for them in the base class.
          
    Public Overridable Sub SetCompanyNameLabel1()
      
      ' There is no code in the base class for this control.
      
    End Sub
          
    Public Overridable Sub SetPhoneLabel1()
      
      ' There is no code in the base class for this control.
      
    End Sub
          
        
        '
        ' Resets the values of the controls.
        '
        Public Overridable Sub ResetControl()
        End Sub

        ''' <summary>
        ''' When no record is passed, the control's own DataSource is used. A Nothing result becomes
        ''' "", and format is applied only when one is given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate as BaseRecord = Nothing, Optional format As string = Nothing) As String

            Dim evaluator As New FormulaEvaluator
            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If

            evaluator.CallingControl = Me
            Dim val As Object = evaluator.Evaluate(formula)

            If val Is Nothing Then
                 Return ""
            End If
            If format IsNot Nothing Then
                Return BaseFormulaUtils.Format(val, format)
            End If

            return val.ToString
            
        End Function

        Public Overridable Sub RegisterPostback()

        End Sub

        Public Overridable Sub SaveData()
            ' This function will save the data into the database.

            Me.LoadData()

            Dim recPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "ShippersRecordControlPanel"), System.Web.UI.WebControls.Panel)
            ' A hidden panel means LoadData found no shipper for the order. The method returns
            ' without validating or saving.
            If Not IsNothing(recPanel) AndAlso Not recPanel.Visible Then
                Return
            End If

            If IsNothing(Me.DataSource) Then
                Return
            End If

            ' here we need to set the values that control the relationship with parent and also
            ' any values that were supposed to be set to default values and were not entered because the 
            ' fields were hidden

            Dim MasterOfCurrentRecord As OrdersRecordControl = 
                  CType(Page.FindControlRecursively("OrdersRecordControl"), OrdersRecordControl)
            ' The parent order is loaded on demand. Saving a shipper without a resolvable order
            ' raises the "Err:NoParentRecId" resource message.
            If Not IsNothing(MasterOfCurrentRecord) AndAlso 
                  IsNothing(MasterOfCurrentRecord.DataSource) Then
                MasterOfCurrentRecord.LoadData()
            End If
            If IsNothing(MasterOfCurrentRecord) OrElse 
                    IsNothing(MasterOfCurrentRecord.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
            End If

            ' Perform control specific validation before the data is saved.  Override the Validate function in
            ' ShippersRecordControl.vb to perform any custom validation
            Me.Validate()

            Me.GetUIData()

            ' Save is called only when Parse changed at least one field, so an unchanged form
            ' causes no database write.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If
            
            ' Set DataChanged to True so that the data will be reloaded from the
            ' database when the page is displayed after redirect.
            
            Me.DataChanged = True
            ' These two flags make Control_PreRender reload and rebind from the database after the
            ' save.
            Me.ResetData = True
            
        End Sub
  
      
        '
        ' This method populates the fields of the underlying
        ' data source with the values entered on the form.
        '
        Public Overridable Sub GetUIData()
        
    
          Me.GetCompanyName1()
        
    
          Me.GetPhone1()
        
        End Sub

        '
        ' GetCompanyName1 retrieves the value of the CompanyName1 user
        ' interface control and updates the underlying data 
        '  object (ShippersRecord).
        ' You can manipulate the data before it is saved to the database.
        ' 
        Public Overridable Sub GetCompanyName1()

            ' DataSource must be set before this runs. SaveData ensures that through LoadData and
            ' its Nothing check.
            Me.DataSource.Parse(CompanyName1.Text, ShippersTable.CompanyName)
                    
            
    End Sub

        '
        ' GetPhone1 retrieves the value of the Phone1 user
        ' interface control and updates the underlying data 
        '  object (ShippersRecord).
        ' You can manipulate the data before it is saved to the database.
        ' 
        Public Overridable Sub GetPhone1()

            ' Parse writes the posted text into the record. IsAnyValueChanged in SaveData decides
            ' whether it is saved.
            Me.DataSource.Parse(Phone1.Text, ShippersTable.Phone)
                    
            
    End Sub
            
            
  
#End Region

#Region "Methods to build the where clause"

        ''The CreateWhereClause is used to create the where clause
        ''when the data source for the record control is loaded.
        ''To implement custom code when the data source is loaded
        ''override the CreateWhereClause method in a derived class.

        Public Overridable Function CreateWhereClause() As WhereClause
            ''following where clause will load the Shippers based on the order's ShipVia value.
                    ShippersTable.Instance.InnerFilter = Nothing
                    Dim wc As WhereClause = New WhereClause()
                    Dim keyVal As KeyValue = New KeyValue()
                    Dim fkRecControl As Controls.SelectEditOrders.OrdersRecordControl = Nothing
                    fkRecControl = CType(MiscUtils.FindControlRecursively(Page, "OrdersRecordControl"), Controls.SelectEditOrders.OrdersRecordControl)
                    ' The Shippers row is located only through the parent order's ShipVia value.
                    ' Without an OrdersRecordControl on the page, or with no ShipVia, no query
                    ' runs.
                    If Not IsNothing(fkRecControl) AndAlso Not IsNothing(fkRecControl.GetRecord()) AndAlso Not IsNothing(fkRecControl.GetRecord().ShipVia) Then
                        wc.iAND(ShippersTable.ShipperID, BaseFilter.ComparisonOperator.EqualsTo, fkRecControl.GetRecord().ShipVia.ToString)
                    keyVal.AddElement(ShippersTable.ShipperID.InternalName, fkRecControl.GetRecord().ShipVia.ToString)
                Else
                ' RunQuery = False is the signal LoadData uses to skip the query and hide the
                ' panel.
                wc.RunQuery = False
                Return wc
            End If
            ' The order's shipper key is stored in session under
            ' "ShippersRecordControlWhereClause" because the type-ahead overload of
            ' CreateWhereClause reads it back from there. Until this line has run in the session,
            ' the search clause carries no ShipperID filter. Later calls overwrite the stored key.
            System.Web.HttpContext.Current.Session("ShippersRecordControlWhereClause") = keyVal.ToXmlString()
            Return wc
            
        End Function

  #End Region
  
#Region "Methods to create a where clause for the auto suggest/search feature"

        ''The CreateWhereClause is used to create the where clause for the
        ''auto suggest search feature when the data source for the record
        ''control is loaded. To implement custom code when the data source is
        ''loaded override the CreateWhereClause method in a derived class.

         Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
                        ShippersTable.Instance.InnerFilter = Nothing
                        Dim wc As WhereClause = New WhereClause()
                        Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
                        ' This key is written only by the parameterless CreateWhereClause. If it
                        ' is missing or not an XML key, the returned clause is empty and puts no
                        ' limit on the Shippers search.
                        Dim keyCol As String = DirectCast(HttpContext.Current.Session("ShippersRecordControlWhereClause"), String)
                        If keyCol IsNot Nothing AndAlso KeyValue.IsXmlKey(keyCol) Then
                                Dim Pk As KeyValue = KeyValue.XmlToKey(keyCol)
                                If Not IsNothing(Pk) AndAlso Pk.ContainsColumn(ShippersTable.ShipperID) Then
                                     wc.iAND(ShippersTable.ShipperID, BaseFilter.ComparisonOperator.EqualsTo, Pk.GetColumnValue(ShippersTable.ShipperID).ToString)
                                End If
                        End If

                        return wc
                        
        End Function


  #End Region
        

  #Region "Helper Properties"
        
         
        '''--------------------------------------------------------------------
        ''' <summary>
        ''' Formats values to be suggested in text fields when doing a type ahead search 
        ''' Iterates through each column which will be displayed in the type ahead search results for specified field 
        ''' searchs for the position of each search token within the column and gets the index of the column with 
        ''' minimum index for the resulting string format. Once the column having the minimum index of the search token is identified,
        ''' it is formatted according to specified format <i>AutoTypeAheadDisplayFoundText</i>
        ''' and displayed with in the type ahead search results
        ''' </summary>
        ''' <param name="prefixText">text that will be searched for in the columns displayed in the type ahead search results</param>
        ''' <param name="resultItem">the type ahead search result</param>
        ''' <param name="columnLength">column length to be considered</param>
        ''' <param name="AutoTypeAheadDisplayFoundText">display format for the type ahead search result</param>
        ''' <param name="autoTypeAheadSearch">type ahead search method</param>
        ''' <param name="AutoTypeAheadWordSeparators">regular expression which specifies</param>
        ''' <param name="resultList">list of the type ahead search result</param>
        ''' <returns>boolean indicating the function succeeded or failed</returns>
        Public Overridable Function FormatSuggestions(ByVal prefixText as String, ByVal resultItem As String, 
                                                      ByVal columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList
                                                      ) As Boolean
          'minVal - index of the first line break after the search token in the formatted value
          'maxVal - index of the last line break before the search token in the formatted value
          Dim val As String = ""
          Dim wordsListResultsFound As Boolean = false
          Dim searchTermFound As Boolean = false
          ' This is a case-insensitive position under the current culture, or -1 when prefixText
          ' does not occur in resultItem.
          Dim indexAutoTypeAheadSearch As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
          If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexAutoTypeAheadSearch <> 0) Then
            ' prefixText is escaped, so any regex characters in it match as literal text.
            Dim autoTypeAheadWordMatchRegex As Regex = new Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If autoTypeAheadWordMatchRegex.IsMatch(resultItem) Then
              indexAutoTypeAheadSearch = autoTypeAheadWordMatchRegex.Match(resultItem).Index
              searchTermFound = true
            End If

            If resultItem(indexAutoTypeAheadSearch).ToString() <> " "
              Dim searchTermMatch As Regex = new Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText) , RegexOptions.IgnoreCase)
              If searchTermMatch.IsMatch(resultItem) 'search term present in the middle of the resultItem
                indexAutoTypeAheadSearch = searchTermMatch.Match(resultItem).Index
                searchTermFound = true
              End If
            End If
          End If

          ' A suggestion is produced only if the match is at the very start, a word-level match
          ' was found, or the mode is "AnywhereInString".
          If (indexAutoTypeAheadSearch = 0 Or searchTermFound Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            'If start or word or within the matched string; or AutoTypeAheadSearch is set to "AnywhereInString"
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                  Dim autoTypeAheadMatchRegex As Regex = new Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                  If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso autoTypeAheadMatchRegex.IsMatch(resultItem)) Then
                    indexAutoTypeAheadSearch = autoTypeAheadMatchRegex.Match(resultItem).Index
                    searchTermFound = true
                  End If
                  ' The tail from the match onward fits in columnLength. Example: length 30, match
                  ' at 10, columnLength 25 gives 20 characters, so "..." plus the last 20.
                  If (len(resultItem) - indexAutoTypeAheadSearch) <= columnLength Then
                    'if search index from start to end is less than the column size, return from the searchindex to end
                    If(indexAutoTypeAheadSearch = 0) Then
                        val = resultItem
                    Else
                        val = "..." & resultItem.Substring(indexAutoTypeAheadSearch, len(resultItem) - indexAutoTypeAheadSearch)
                    End If
                  Else
                    'search index from start to end is greater than column size, end after colsize
                    If(indexAutoTypeAheadSearch = 0) Then
                        ' columnLength - 3 characters plus "..." keep the text exactly
                        ' columnLength long. Example: 25 becomes 22 characters plus "...".
                        val = resultItem.Substring(indexAutoTypeAheadSearch, columnLength - 3) & "..."
                    Else
                        ' Ellipses on both sides take six characters, so 25 leaves a 19-character
                        ' window starting at the match.
                        val = "..." & resultItem.Substring(indexAutoTypeAheadSearch, columnLength - 6) & "..."
                    End If
                  End If
              ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") then
                  ' VB "/" produces a Double, and CType rounds half to even. So 25 gives 12, while
                  ' 27 gives 14.
                  Dim half As Integer = CType(columnLength/2, Integer)
                  If len(resultItem) <= columnLength Then
                    'if string size is less than the column size, return the string
                    val = resultItem
                  Else
                    If indexAutoTypeAheadSearch + len(prefixText) = columnLength Then
                        'if search index from start to end is less than the column size
                        val = resultItem.Substring(0, columnLength) & "..."
                    Else
                      ' A match near the end shows the last columnLength characters. A match near
                      ' the start shows the first columnLength characters. Otherwise the window
                      ' starts half a column before the match.
                      If len(resultItem) - indexAutoTypeAheadSearch < half Then
                         val = "..." & resultItem.Substring(len(resultItem)-columnLength, columnLength)
                      Elseif indexAutoTypeAheadSearch <= half Then
                         val = resultItem.Substring(0, columnLength) & "..."
                      Else
                          val = "..." & resultItem.Substring(indexAutoTypeAheadSearch-half, columnLength) & "..."
                      End If
                    End If
                  End If
              ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") then
                  Dim autoTypeAheadWordFindRgx As Regex = new Regex("\s", RegexOptions.IgnoreCase)
                  ' The search starts one past the match to find the whitespace ending that word.
                  ' With no whitespace, the text runs to the end of resultItem.
                  If autoTypeAheadWordFindRgx.IsMatch(resultItem, indexAutoTypeAheadSearch + 1) Then
                    indexAutoTypeAheadSearch = autoTypeAheadWordFindRgx.Match(resultItem, indexAutoTypeAheadSearch + 1).Index
                  Else
                    indexAutoTypeAheadSearch = resultItem.Length
                  End If
                  If indexAutoTypeAheadSearch > len(resultItem) Then
                    indexAutoTypeAheadSearch = len(resultItem)
                  End If
                  ' The shown text always ends at the end of the matched word. If it is longer
                  ' than the column, only its last columnLength - 3 or columnLength - 6 characters
                  ' are kept.
                  If indexAutoTypeAheadSearch <= columnLength Then
                    'if search index from start to end is less than the column size, return from start to searchindex
                    If indexAutoTypeAheadSearch = len(resultItem) Then
                        val =  resultItem.Substring(0, indexAutoTypeAheadSearch) 
                    Else
                        val =  resultItem.Substring(0, indexAutoTypeAheadSearch) & "..."
                    End If
                  Else
                    'if search index from start to end is greater than the column size, end after colsize
                    If indexAutoTypeAheadSearch = len(resultItem) Then
                        val =  "..." & resultItem.Substring(indexAutoTypeAheadSearch-(columnLength-3), columnLength-3)
                    Else
                        val =  "..." & resultItem.Substring(indexAutoTypeAheadSearch - (columnLength-6), columnLength-6) & "..." 
                    End If
                  End If
              End If

              'For LOBs, stop at newline
              Dim idx As Integer = val.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
              ' The newline search starts from where the prefix sits in the already shortened
              ' text.
              Dim newLinefound As Regex = new Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
              Dim minVal As Integer = -1
              If idx > -1 AndAlso newLinefound.IsMatch(val, idx) Then
                    ' The text is cut at the first line break after the match, keeping a trailing
                    ' "..." if one was there.
                    minVal = newLinefound.Match(val, idx).Index
              End If
              If minVal > -1 Then
                    If val.EndsWith("...") Then
                        val = val.Substring(0, minVal) & "..."
                    Else
                        val = val.Substring(0, minVal)
                    End If
              End If
              Dim maxVal As Integer = -1
              ' RightToLeft from the match position finds the last line break before it, so only
              ' the line holding the match remains.
              Dim newLinefindLast As Regex = new Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
              If idx > -1 AndAlso newLinefindLast.IsMatch(val, idx) Then
                    maxVal = newLinefindLast.Match(val, idx).Index
              End If
              If maxVal > -1 Then
                    If val.StartsWith("...") Then
                        val = "..." & val.Substring(maxVal + newLinefindLast.Match(val, idx).Length)
                    Else
                        val = val.Substring(maxVal + newLinefindLast.Match(val, idx).Length)
                    End If
              End If

              ' Duplicate suggestions are dropped. The function returns True only when this call
              ' added a new entry.
              If val IsNot Nothing andalso not resultList.Contains(val)
                  resultList.Add(val)
                  wordsListResultsFound = true
              End If
              
            End If
            Return wordsListResultsFound
        End Function
  #End Region
  
#Region "Validate Method"

        ''The Validate method is used to validate the data entered
        ''on the user interface.
        ''To add custom validation override the Validate method
        ''in a derived class.

        Public Overridable Sub Validate()

            
        End Sub

#End Region


#Region "Delete Method"

        Public Overridable Sub Delete()

            ' A record that was never saved has no stored key, so there is nothing to delete.
            If IsNewRecord = True Then
                Return
            End If
            
            ' The key comes from the ViewState value written in DataBind.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            Business.ShippersTable.DeleteRecord(pk)
            
        End Sub

#End Region


#Region "Event functions"

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Handles the PreRender event of the control.

            ' Use this event to make final modifications to the UI before the page is rendered, such
            ' as disabling buttons based on the state of the control and the data it is bound to.
            ' This is the last event that you can modify values displayed by the control.
            ' The code added to this event handler is always called even when an event on the page
            ' caused a postback.
            
            Try
                ' LoadData and DataBind run inside one transaction. EndTransaction in the Finally
                ' block always runs, including after an exception.
                DbUtils.StartTransaction
                
                ' Ensure that you call the RegisterPostback method here
                Me.RegisterPostback()
                
                
                ' The reload is skipped when the page has an error, so the values the user typed
                ' stay on screen instead of being overwritten from the database.
                If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Reload the data because current user action required the data to change.
                    LoadData
                    DataBind
                End If
                
            Catch ex As Exception
                ' Any exception here is shown to the user as a script alert, not rethrown, so the
                ' page still renders.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        '
        ' This method is called when the control needs to load the previously saved state.
        '
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
    
            Dim val As String
    
            val = CStr(ViewState("IsNewRecord"))

            ' A missing or blank value leaves the default (True). Any text other than "True" or
            ' "False" would make Boolean.Parse throw.
            If (Not (val) Is Nothing) AndAlso (val.Trim <> "") Then
            	Me.IsNewRecord = Boolean.Parse(val)
    
            End If
    
            val = CStr(ViewState("CheckSum"))
    
            If (Not (val) Is Nothing) AndAlso (val.Trim <> "") Then
                Me.CheckSum = val
            End If
        End Sub

        '
        ' This method is called when the control needs to save some state.
        '
        Protected Overrides Function SaveViewState() As Object
        
            ' Save the state of fields that are not updated by LoadData.

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ' Both values must be in ViewState before MyBase.SaveViewState serializes it, or they
            ' are lost on the next postback.
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function

          
    Protected Overridable Sub CompanyName1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the value of the CompanyName1 input field changes.
            
    End Sub
          
    Protected Overridable Sub Phone1_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the value of the Phone1 input field changes.
            
    End Sub
          

#End Region
  
    
End Class
  
#End Region

End Namespace
