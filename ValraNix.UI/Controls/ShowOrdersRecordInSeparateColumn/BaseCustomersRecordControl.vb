' Shows, read-only, the customer who placed the order in the enclosing OrdersTableControlRow, and
' offers the load, bind, save and delete steps used by its derived control. LoadData asks
' CreateWhereClause for a filter built from the parent order's CustomerID, fetches the matching
' customer and hides the panel when none is found. DataBind then fills each Literal through its
' Set method. PreRender runs LoadData and DataBind inside a DbUtils transaction when the page is
' refreshed or when SaveData has raised the DataChanged or ResetData flags. The record's identity
' survives postbacks through view state (RecordUniqueId, IsNewRecord, CheckSum) and through the
' session key "CustomersRecordControlWhereClause", which CreateWhereClause writes and its search
' overload reads back.
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports ValraNix.Business
Imports ValraNix.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils


Namespace Controls.ShowOrdersRecordInSeparateColumn

  ''' <summary>
  ''' The empty overridable members (Control_Init, Control_Load, Validate, RegisterPostback,
  ''' ResetControl and the Get methods) are hooks that the lifecycle and SaveData call in a fixed
  ''' order, so a derived control can fill them in without changing that order.
  ''' </summary>
  Public Class BaseCustomersRecordControl
      Inherits BaseApplicationRecordControl

#Region "Event Handlers"
  
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    End Sub
    
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub
    
    ''' <summary>
    ''' Fetches the customer for the current parent order into DataSource and sets panel visibility
    ''' to match. It is called from PreRender before DataBind, and from SaveData before anything is
    ''' saved.
    ''' </summary>
    Public Overridable Sub LoadData()
			
      Dim _panel As System.Web.UI.WebControls.Panel
      
      ' The filter is built before anything else, because building it also clears the table's
      ' InnerFilter and stores the customer key in session.
      Dim wc As WhereClause = CreateWhereClause()
      ' The panel may be absent, so every visibility change below is guarded; it is shown first
      ' and hidden again only when there is nothing to display.
      _panel = DirectCast(MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), System.Web.UI.WebControls.Panel)
      If _panel IsNot Nothing Then _panel.Visible = True
 		
      ' RunQuery is False when the parent order or its CustomerID could not be found.
      If wc IsNot Nothing AndAlso wc.RunQuery Then
          
        
        ' Only the first returned record is used. Its key is then used to read the record again.
        Dim recList As CustomersRecord() = CustomersTable.GetRecords(wc, Nothing, 0, 2  )
        
        ' When no customer matches, DataSource is left holding whatever it held before, and only
        ' the panel is hidden.
        If recList.Length = 0 Then
          ' Do not run query
          wc.RunQuery = False
	          If _panel IsNot Nothing Then _panel.Visible = False
        Else
          ' The record is read again by the XML form of its primary key, the same form that
          ' RecordUniqueId stores.
          DataSource = CustomersTable.GetRecord(recList(0).GetID().ToXmlString, True)
        End If
         
      Else
         
        ' Initialize an empty record if no query to be performed as defined in CreateWhereClause() 
        DataSource = new CustomersRecord()
      
	      ' No parent customer to show: the blank record assigned just above keeps DataBind
	      ' working, while the panel stays hidden.
	      If _panel IsNot Nothing Then _panel.Visible = False
                  
      End If

    End Sub

    ''' <summary>
    ''' The base binding runs first, then each literal is filled, and only then are the new-record
    ''' flag and the persisted key updated.
    ''' </summary>
    Public Overrides Sub DataBind()
		
			' The DataBind method binds the columns in the record to the corresponding
			' Web server controls defined in CustomersRecordControl. It then calls
			' the DataBind method of the base class.		
			MyBase.DataBind()
		
      ' With no record, the literals, IsNewRecord and RecordUniqueId keep the values from an
      ' earlier bind or from view state.
      If DataSource Is Nothing Then
         Return
      End If
      Me.SetAddress()
      Me.SetCity()
      Me.SetCompanyName()
      Me.SetContactName()
      Me.SetContactTitle()
      Me.SetCountry()
      Me.SetCustomerID()
      Me.SetFax()
      Me.SetPostalCode()
      ' IsNewRecord is reset on every bind and cleared only for a record that exists in the
      ' database. RecordUniqueId is never cleared here, so binding an uncreated record keeps the
      ' previous key.
      IsNewRecord = True
      If DataSource.IsCreated Then
         IsNewRecord = False
        ' This key string is what GetRecord and Delete turn back into a record lookup on later
        ' postbacks.
        RecordUniqueId = CType(DataSource, IRecord).GetID().ToXmlString()
        
      End If
		End Sub	' DataBind

    ''' <summary>
    ''' Every Set method follows this pattern. A specified column value is formatted by the record
    ''' and HTML-encoded. Otherwise the column's default value is formatted, without encoding. Any
    ''' result that is blank after trimming becomes a non-breaking space.
    ''' </summary>
    Public Overridable Sub SetAddress()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).AddressSpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.Address)
        
        ' Encoding makes markup characters show as text in the Literal; for example "A & B" is
        ' rendered from "A &amp; B".
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.Address.Text = formattedValue
                
      Else
                
        ' The default-value branch also covers a missing DataSource, which DataBind already
        ' excludes before calling here.
        Me.Address.Text = CustomersTable.Address.Format(CustomersTable.Address.DefaultValue)
  
      End If
  
		  ' The check runs after encoding, so a value of only spaces, such as "   ", also ends up
		  ' as "&nbsp;".
		  If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then
			  Me.Address.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the City column and literal.
    ''' </summary>
    Public Overridable Sub SetCity()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).CitySpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.City)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.City.Text = formattedValue
                
      Else
                
        Me.City.Text = CustomersTable.City.Format(CustomersTable.City.DefaultValue)
  
      End If
  
		  If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then
			  Me.City.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the CompanyName column and literal.
    ''' </summary>
    Public Overridable Sub SetCompanyName()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).CompanyNameSpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.CompanyName)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.CompanyName.Text = formattedValue
                
      Else
                
        Me.CompanyName.Text = CustomersTable.CompanyName.Format(CustomersTable.CompanyName.DefaultValue)
  
      End If
  
		  If Me.CompanyName.Text Is Nothing OrElse Me.CompanyName.Text.Trim = "" Then
			  Me.CompanyName.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the ContactName column and literal.
    ''' </summary>
    Public Overridable Sub SetContactName()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).ContactNameSpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.ContactName)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.ContactName.Text = formattedValue
                
      Else
                
        Me.ContactName.Text = CustomersTable.ContactName.Format(CustomersTable.ContactName.DefaultValue)
  
      End If
  
		  If Me.ContactName.Text Is Nothing OrElse Me.ContactName.Text.Trim = "" Then
			  Me.ContactName.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the ContactTitle column and literal.
    ''' </summary>
    Public Overridable Sub SetContactTitle()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).ContactTitleSpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.ContactTitle)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.ContactTitle.Text = formattedValue
                
      Else
                
        Me.ContactTitle.Text = CustomersTable.ContactTitle.Format(CustomersTable.ContactTitle.DefaultValue)
  
      End If
  
		  If Me.ContactTitle.Text Is Nothing OrElse Me.ContactTitle.Text.Trim = "" Then
			  Me.ContactTitle.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the Country column and literal.
    ''' </summary>
    Public Overridable Sub SetCountry()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).CountrySpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.Country)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.Country.Text = formattedValue
                
      Else
                
        Me.Country.Text = CustomersTable.Country.Format(CustomersTable.Country.DefaultValue)
  
      End If
  
		  If Me.Country.Text Is Nothing OrElse Me.Country.Text.Trim = "" Then
			  Me.Country.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the CustomerID column and literal.
    ''' </summary>
    Public Overridable Sub SetCustomerID()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).CustomerIDSpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.CustomerID)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.CustomerID.Text = formattedValue
                
      Else
                
        Me.CustomerID.Text = CustomersTable.CustomerID.Format(CustomersTable.CustomerID.DefaultValue)
  
      End If
  
		  If Me.CustomerID.Text Is Nothing OrElse Me.CustomerID.Text.Trim = "" Then
			  Me.CustomerID.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the Fax column and literal.
    ''' </summary>
    Public Overridable Sub SetFax()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).FaxSpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.Fax)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.Fax.Text = formattedValue
                
      Else
                
        Me.Fax.Text = CustomersTable.Fax.Format(CustomersTable.Fax.DefaultValue)
  
      End If
  
		  If Me.Fax.Text Is Nothing OrElse Me.Fax.Text.Trim = "" Then
			  Me.Fax.Text = "&nbsp;"
		  End If
    End Sub
    ''' <summary>
    ''' Same rules as SetAddress, applied to the PostalCode column and literal.
    ''' </summary>
    Public Overridable Sub SetPostalCode()
    
      
      If Not DataSource Is Nothing AndAlso CType(DataSource, CustomersRecord).PostalCodeSpecified Then
      
        Dim formattedValue As String = DataSource.Format(CustomersTable.PostalCode)
        
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
		
        Me.PostalCode.Text = formattedValue
                
      Else
                
        Me.PostalCode.Text = CustomersTable.PostalCode.Format(CustomersTable.PostalCode.DefaultValue)
  
      End If
  
		  If Me.PostalCode.Text Is Nothing OrElse Me.PostalCode.Text.Trim = "" Then
			  Me.PostalCode.Text = "&nbsp;"
		  End If
    End Sub
    Public Overridable Sub ResetControl()

    End Sub

    ''' <summary>
    ''' Evaluates a formula against either the given record or, when none is passed, this control's
    ''' DataSource. It returns "" for a Nothing result, the BaseFormulaUtils formatting when a
    ''' format string is given, and ToString otherwise.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String _
        , Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing _
        , Optional ByVal format As String = Nothing) As String

      Dim evaluator As FormulaEvaluator = New FormulaEvaluator()

      If dataSourceForEvaluate Is Nothing Then
        evaluator.DataSource = DataSource
      Else
        evaluator.DataSource = dataSourceForEvaluate
      End If
      ' maintain a current instance of CustomersRecordControl

      evaluator.CallingControl = Me

      ' CallingControl is set before evaluation, so the formula can refer to this control as well
      ' as to the record.
      Dim result As Object = evaluator.Evaluate(formula)

      If result Is Nothing Then
        Return ""
      ElseIf Not format Is Nothing Then
        Return BaseFormulaUtils.Format(result, format)
      Else
        return result.ToString()
      End If
    End Function

    ''' <summary>
    ''' PreRender calls this first, before any reload or bind in the same request.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub

    ''' <summary>
    ''' Save order: reload the record, stop if the panel is hidden or there is no record, make sure
    ''' the parent order is loaded, copy its CustomerID, validate, read UI values, save only if
    ''' something changed, then flag a reload.
    ''' </summary>
    Public Overridable Sub SaveData()
			' 1. Load the existing record from the database. Since we save the record and not the table
			' only the modified fields are updated in the database.
			Me.LoadData()
      
      ' 2. Validate the data.  Override in CustomersRecordControl to add custom validation.
      Dim panel As System.Web.UI.WebControls.Panel = DirectCast(MiscUtils.FindControlRecursively(Me, "CustomersRecordControlPanel"), System.Web.UI.WebControls.Panel)
      ' LoadData hides the panel when there is no parent key or no matching customer, so a hidden
      ' panel means there is nothing here to save.
      if Not IsNothing(panel) AndAlso Not panel.Visible Then
        ' The record control has been hidden by the validate function and should be ignored.
        Return
      End If
      ' A Nothing DataSource also ends the save quietly, with no exception.
      If IsNothing(Me.DataSource) Then
        Return
      End If
			' The parent row is found by searching up the control tree for the
			' OrdersTableControlRow type name.
			Dim parentRecord as OrdersTableControlRow = DirectCast(MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"), OrdersTableControlRow)
			' The parent is loaded on demand when it exists but has not bound its record yet.
			If Not IsNothing(parentRecord) AndAlso IsNothing(parentRecord.DataSource) Then

				parentRecord.LoadData()
			End If
			If IsNothing(parentRecord) OrElse IsNothing(parentRecord.DataSource) Then
				' Without a parent order, saving is refused with a localized error instead of
				' writing a customer with no link.
				Throw New System.Exception(Page.GetResourceValue("Err:NoParentRecId", "ValraNix"))
			End If
			' The customer's key is overwritten with the order's CustomerID, keeping the same link
			' that CreateWhereClause filtered on.
			CType(Me.DataSource, CustomersRecord).CustomerID = CType(parentRecord.DataSource, OrdersRecord).CustomerID
			' Validate runs before GetUIData, so it sees the record as loaded plus the copied
			' CustomerID, but no UI values.
			Me.Validate()

      ' 4. Get the modified data from the UI.
      Me.GetUIData()

      ' 5. Save the record to the DBMS if it needs saving. Since we save the record and not the table
      ' only the modified fields are updated in the DBMS.	
      If Me.DataSource.IsAnyValueChanged Then
        ' Save runs only when IsAnyValueChanged reports a change, so an unchanged record causes no
        ' write.
        Me.DataSource.Save()
      End If

      ' 83.  Set DataChanged to True so that the record is refreshed in DataBind()
      DataChanged = True
      
      ' 84. Set the ResetData flag so the record is loaded again from the database in PreRender. 
      ResetData = True

    End Sub

    ''' <summary>
    ''' Calls one Get method per displayed column, in the same order as DataBind. Each one is empty
    ''' here, so the Literal texts are never copied back into the record.
    ''' </summary>
    Public Overridable Sub GetUIData()

      Me.GetAddress()
      Me.GetCity()
      Me.GetCompanyName()
      Me.GetContactName()
      Me.GetContactTitle()
      Me.GetCountry()
      Me.GetCustomerID()
      Me.GetFax()
      Me.GetPostalCode()
    End Sub

    Public Overridable Sub GetAddress()
    
      
    End Sub
    Public Overridable Sub GetCity()
    
      
    End Sub
    Public Overridable Sub GetCompanyName()
    
      
    End Sub
    Public Overridable Sub GetContactName()
    
      
    End Sub
    Public Overridable Sub GetContactTitle()
    
      
    End Sub
    Public Overridable Sub GetCountry()
    
      
    End Sub
    Public Overridable Sub GetCustomerID()
    
      
    End Sub
    Public Overridable Sub GetFax()
    
      
    End Sub
    Public Overridable Sub GetPostalCode()
    
      
    End Sub

    ''' <summary>
    ''' Builds an equality filter on CustomerID from the parent order row and records that key in
    ''' session for the search overload. When there is no parent, no record or no CustomerID, it
    ''' returns a filter with RunQuery False.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
      ' InnerFilter belongs to the shared table instance, so it is cleared before each filter is
      ' built to keep an earlier filter from carrying over.
      CustomersTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
	
		Dim pKey As KeyValue = New KeyValue
		Dim masterRecord As OrdersTableControlRow
      
      ' The same parent lookup SaveData uses. The order record is fetched again through GetRecord
      ' for each check and value below.
      masterRecord = DirectCast(MiscUtils.GetParentControlObject(Me, "OrdersTableControlRow"), OrdersTableControlRow) 
			If Not IsNothing(masterRecord) _
					 AndAlso Not IsNothing(masterRecord.GetRecord()) _
					  AndAlso Not IsNothing(CType(masterRecord.GetRecord(), OrdersRecord).CustomerID) Then
				' The filter and the key get the same value. For example, an order with CustomerID
				' "ALFKI" yields CustomerID = 'ALFKI' and a key with that single column.
				wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, CType(masterRecord.GetRecord(), OrdersRecord).CustomerID.ToString())
				pKey.AddElement(CustomersTable.CustomerID.InternalName, CType(masterRecord.GetRecord(), OrdersRecord).CustomerID.ToString())
			Else
          ' Returning early skips the session write, so the value stored by an earlier call is
          ' left in place.
          wc.RunQuery = False
          Return wc
			End If
		' The key name is fixed, so each call overwrites the value left by the previous one; the
		' search overload reads whatever was written last.
		HttpContext.Current.Session("CustomersRecordControlWhereClause") = pKey.ToXmlString()
      Return wc
    End Function

		''' <summary>
		''' Rebuilds the CustomerID filter from the key in session and does not use its four
		''' parameters. If the session value is missing, is not an XML key or lacks a CustomerID
		''' column, it returns the filter with no condition added.
		''' </summary>
		Public Overridable Function CreateWhereClause(ByVal searchText As String _
						, ByVal fromSearchControl As String _
						, ByVal AutoTypeAheadSearch As String _
						, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

      CustomersTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
	
			Dim pKeyStr As String = Ctype(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
			Dim pKeyVal As String = DirectCast(HttpContext.Current.Session( "CustomersRecordControlWhereClause" ), String)
			If pKeyVal IsNot Nothing AndAlso _
					KeyValue.IsXmlKey( pKeyVal ) Then
				
				Dim pKey As KeyValue = KeyValue.XmlToKey( pKeyVal )
				
				If Not IsNothing(pKey) AndAlso pKey.ContainsColumn(CustomersTable.CustomerID) Then
					wc.iAND(CustomersTable.CustomerID, BaseFilter.ComparisonOperator.EqualsTo, pKey.GetColumnValue(CustomersTable.CustomerID).ToString())
				End If
			End If
		Return wc
      
    End Function
		

				''' <summary>
				''' Formats one type-ahead result for the suggestion list. It finds where the prefix
				''' matches, cuts the result to at most columnLength characters around that spot
				''' with "..." marks, trims it to the line holding the match, and adds it to
				''' resultList unless it is already there. It returns True only when it adds an
				''' entry.
				''' </summary>
				Public Overridable Function FormatSuggestions(ByVal prefixText As String, _
																ByVal resultItem As String, _
																ByVal columnLength As Integer _
                ,ByVal AutoTypeAheadDisplayFoundText As String _
                ,ByVal autoTypeAheadSearch As String _
                ,ByVal AutoTypeAheadWordSeparators As String _
                ,ByVal resultList As System.Collections.ArrayList _
                ) As Boolean
    '****************************************************************************
    'DESCRIPTION: Receives each result from Auto Type Ahead Extender and formats as needed this sets the first
    'substring result that matches prefix text and sets the beginning of the
    'string as that position. It also truncates the resultItem to max column length
    'for display.
    '****************************************************************************
		Dim matchLocation As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))				    	
		' matchLocation starts as the culture-aware, case-insensitive index of the prefix, or -1
		' when the prefix does not occur.
		Dim lineBreakAfterIndex As Integer
    Dim matchStart As Integer
    Dim lineBreakBeforeIndex As Integer

    Dim tempString As String
    Dim isResultHasPrefixAtWordStart As Boolean
    Dim wasAdded As Boolean
    tempString = ""
    isResultHasPrefixAtWordStart = False
    wasAdded = False
   
    ' In word-start mode with a match away from position 0, the separators string is joined into
    ' the regex unescaped, so it must be a valid pattern fragment such as a character class. The
    ' match index lands on the separator, not on the prefix.
    If ((BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (matchLocation <> 0)) Then
            Dim wordStartRegex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)						      
            If wordStartRegex.IsMatch(resultItem) Then
                matchLocation = wordStartRegex.Match(resultItem).Index				
								isResultHasPrefixAtWordStart = True
            End If			
            ' Example: prefix "sm", separators "[ ,]", result "John Smith". IndexOf gives 5, the
            ' regex matches " Sm" at 4, and a space is found there, so 4 is kept. For any other
            ' separator character, the \S* pattern moves back to the start of the non-space run
            ' before it.
            If resultItem(matchLocation).ToString = " " Then
            Else
								Dim wordPrefixRegex As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)						      
                If wordPrefixRegex.IsMatch(resultItem) Then
                     matchLocation = wordPrefixRegex.Match(resultItem).Index				
								isResultHasPrefixAtWordStart = True
								End If 
            End If			
    End If    
    Dim lineBreakBackRegex As Regex
    Dim anywhereWordRegex As Regex
    Dim halfColumnLength As Integer
    Dim whitespaceRegex As Regex
    Dim lineBreakRegex As Regex
    ' Results reach formatting only when the prefix is at position 0, starts a word, or the mode
    ' is anywhere-in-string; otherwise nothing is added and False is returned.
    If matchLocation = 0 Or isResultHasPrefixAtWordStart = True Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then				
                ' In anywhere mode, \S* moves matchLocation back to the start of the word that
                ' contains the match, so the display begins on a word boundary.
                anywhereWordRegex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso anywhereWordRegex.IsMatch(resultItem) Then
                    matchLocation = anywhereWordRegex.Match(resultItem).Index
                    isResultHasPrefixAtWordStart = True
                End If                
                ' Whenever the result is cut, the shown text including the ellipses is exactly
                ' columnLength long. For example, columnLength 10 and a 15-character result
                ' matched at 0 gives the first 7 characters plus "...".
                If Len(resultItem) - matchLocation <= columnLength Then
                    If matchLocation = 0 Then
                        tempString = resultItem
                    Else                    
                        tempString = "..." & resultItem.Substring(matchLocation, Len(resultItem) - matchLocation)
                    End If
                Else
                    If matchLocation = 0 Then
                        tempString = resultItem.Substring(matchLocation, columnLength - 3) & "..."
                    Else
                        tempString = "..." & resultItem.Substring(matchLocation, columnLength - 6) & "..."
                    End If
                End If                
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then               
                ' CInt rounds halves to even, so a columnLength of 15 gives 8 and a columnLength
                ' of 5 gives 2.
                halfColumnLength = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    tempString = resultItem
                Else
                    ' The cases are: the whole result fits; the prefix ends exactly at the column
                    ' limit; the match lies in the last half-column, so the tail is shown; the
                    ' match lies in the first half-column, so the head is shown; or a window
                    ' starts half a column before the match.
                    If matchLocation + Len(prefixText) = columnLength Then
                        tempString = resultItem.Substring(0, columnLength) & "..."
                    Else
                        If Len(resultItem) - matchLocation < halfColumnLength Then
                            tempString = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                        Else
                            If matchLocation <= halfColumnLength Then
                                tempString = resultItem.Substring(0, columnLength) & "..."
                            Else
                                ' Example: a 50-character result, columnLength 20 and a match at
                                ' 30 give "..." plus characters 20 through 39 plus "...".
                                tempString = "..." & resultItem.Substring(matchLocation - halfColumnLength, columnLength) & "..."
                            End If
                        End If
                    End If
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then               
                ' matchLocation moves to the first whitespace after the first matched character,
                ' meaning the end of the matched word, or to the end of the string. The text shown
                ' then ends there.
                whitespaceRegex = New Regex("\s", RegexOptions.IgnoreCase)                
                If whitespaceRegex.IsMatch(resultItem, matchLocation + 1) Then
                    matchLocation = whitespaceRegex.Match(resultItem, matchLocation + 1).Index
                Else
                    matchLocation = resultItem.Length
                End If                
                If matchLocation > Len(resultItem) Then
                    matchLocation = Len(resultItem)
                End If                
                ' Example: "alpha beta gamma" with prefix "be" matches at 6 and ends at the space
                ' at 10. With columnLength 20 the result is "alpha beta...". A word end beyond
                ' columnLength instead shows the columnLength-3 or columnLength-6 characters just
                ' before it.
                If matchLocation <= columnLength Then
                    If matchLocation = Len(resultItem) Then
                        tempString = resultItem.Substring(0, matchLocation)
                    Else
                        tempString = resultItem.Substring(0, matchLocation) & "..."
                    End If                   
                Else                   
                    If matchLocation = Len(resultItem) Then
                        tempString = "..." & resultItem.Substring(matchLocation - (columnLength - 3), columnLength - 3)
                    Else
                        tempString = "..." & resultItem.Substring(matchLocation - (columnLength - 6), columnLength - 6) & "..."
                    End If
                End If
            End If            
            ' The match is located again inside the cut text, because cutting and the leading
            ' "..." shift every index.
            matchStart = tempString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            ' Everything from the first line break after the match onward is dropped, and a
            ' trailing "..." is put back if the cut text had one.
            lineBreakRegex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            lineBreakAfterIndex = -1
            If matchStart > -1 AndAlso lineBreakRegex.IsMatch(tempString, matchStart) Then
                lineBreakAfterIndex = lineBreakRegex.Match(tempString, matchStart).Index
            End If
            If lineBreakAfterIndex > -1 Then
                If tempString.EndsWith("...") Then
                    tempString = tempString.Substring(0, lineBreakAfterIndex) & "..."
                Else
                    tempString = tempString.Substring(0, lineBreakAfterIndex)
                End If
            End If           
            ' The break after the match is removed first, so matchStart still points at the match.
            ' The right-to-left search then finds the nearest break before it and drops the text
            ' up to and including that break, two characters for CRLF and one for LF.
            lineBreakBackRegex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            lineBreakBeforeIndex = -1
            If matchStart > -1 AndAlso lineBreakBackRegex.IsMatch(tempString, matchStart) Then
                lineBreakBeforeIndex = lineBreakBackRegex.Match(tempString, matchStart).Index
            End If
            
            If lineBreakBeforeIndex > -1 Then
                If tempString.StartsWith("...") Then
                    tempString = "..." & tempString.Substring(lineBreakBeforeIndex + lineBreakBackRegex.Match(tempString, matchStart).Length)
                Else
                    tempString = tempString.Substring(lineBreakBeforeIndex + lineBreakBackRegex.Match(tempString, matchStart).Length)
                End If
            End If

            ' Duplicates are skipped. When the display mode matches none of the three recognised
            ' values, tempString is still "", so an empty entry is what may be added.
            If Not tempString Is Nothing AndAlso Not resultList.Contains(tempString) Then
                resultList.Add(tempString)
                wasAdded = True
            End If

        End If
        Return wasAdded
    End Function

    ''' <summary>
    ''' Called by SaveData after the CustomerID copy and before GetUIData.
    ''' </summary>
    Public Overridable Sub Validate()

    End Sub

		''' <summary>
		''' Deletes only a record that DataBind saw as already created, looking it up by the key
		''' kept in RecordUniqueId.
		''' </summary>
		Public Overridable Sub Delete()
			If IsNewRecord Then
					Return
			End If
			Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
			
			CustomersTable.DeleteRecord(pkValue)
		End Sub
    
    ''' <summary>
    ''' Reloads and rebinds inside a database transaction on page refresh or after SaveData raised
    ''' DataChanged or ResetData, unless the page already reported an error. Any exception is shown
    ''' as a script alert, and EndTransaction runs in Finally whether or not the Try block failed.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.PreRender

      Try
        ' The PreRender DB transaction has begun.  Any errors in the PreRender event of the
        ' UI pages should be handled by the Page.OnError event.
			DbUtils.StartTransaction
      
     			   Me.RegisterPostback()

      ' 97. Load the record from the database before data values asre used but after onpreinit of the page.            
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh Or DataChanged Or ResetData) Then
        
        ' LoadData must run before DataBind, because DataBind returns early when DataSource is
        ' Nothing.
        LoadData()
        DataBind()
        
      End If

      ' The transaction end code will check if the database context is still
      ' valid before ending the transaction. Any unhandled exception in this
      ' page will be handled by the Page.OnError event.
			 
      
		Catch ex As Exception
			' Trap the error, if it is not trapped by the page. Message has already been sent.
			MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
	  Finally
		  DbUtils.EndTransaction		
      End Try
    End Sub

    ''' <Summary>
    ''' This method is called after the LoadViewState event of the ASP.NET page. If a
    ''' control state has been saved, it restores the new record flag and the checksum.
    ''' </Summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
			' The base state is restored first, so the ViewState entries written by SaveViewState
			' are available to read.
			MyBase.LoadViewState(savedState)
		
      Dim isNewRecordStr As String = CType(Me.ViewState("IsNewRecord"), String)
      
      ' A blank or missing entry keeps the field default of True; otherwise the "True" or "False"
      ' text written by SaveViewState is parsed back.
      If Not ((isNewRecordStr Is Nothing) OrElse (isNewRecordStr.Trim = "")) Then
        Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
      End If
      Dim checkSumStr as String = CType(Me.ViewState("CheckSum"), String)
      If Not ((checkSumStr Is Nothing) OrElse (checkSumStr.Trim() = "")) Then
        CheckSum = checkSumStr
      End If
    End Sub

    ''' <Summary>
    ''' This method is called before the SaveViewState event of the ASP.NET page. It saves
    ''' the new record flag and the checksum.
    ''' </Summary>
    Protected Overrides Function SaveViewState() As Object

      ' These entries are written before the base call so they are included in the state the base
      ' method returns.
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      ViewState("CheckSum") = CheckSum
      Return MyBase.SaveViewState()

    End Function

#End Region

#Region "Member Variables"

    Private _PreviousUIData As Hashtable = New Hashtable()
    Public Overridable Property PreviousUIData() As Hashtable
      Get
        Return _PreviousUIData
      End Get
      Set(ByVal value As Hashtable)
        _PreviousUIData = value
      End Set
    End Property

    ''' <summary>
    ''' Starts True. DataBind clears it only for a created record; it is persisted in view state and
    ''' checked by Delete.
    ''' </summary>
    Private _IsNewRecord As Boolean = True
    Public Overridable Property IsNewRecord() As Boolean
      Get
        Return _IsNewRecord
      End Get
      Set(ByVal value As Boolean)
        _IsNewRecord = value
      End Set
    End Property

    ''' <summary>
    ''' Set by SaveData and read by PreRender to force a reload. As a plain field it lasts only for
    ''' the current request.
    ''' </summary>
    Private _DataChanged As Boolean = False
    Public Overridable Property DataChanged() As Boolean
      Get
        Return _DataChanged
      End Get
      Set(ByVal value As Boolean)
        _DataChanged = value
      End Set
    End Property

    ''' <summary>
    ''' Also set by SaveData and read by PreRender. Like DataChanged, it is not saved in view state.
    ''' </summary>
    Private _ResetData As Boolean = False
    Public Overridable Property ResetData() As Boolean
      Get
        Return _ResetData
      End Get
      Set(Byval value as Boolean)
        _ResetData = value
      End Set
    End Property

    ''' <summary>
    ''' Holds the XML key of the bound record in view state, so GetRecord and Delete can find the
    ''' record again on a postback even when DataSource is empty.
    ''' </summary>
    Public Property RecordUniqueId() As String
      Get
        Return CType(ViewState("BaseCustomersRecordControl_Rec"), String)
      End Get
      Set(ByVal value As String)
        ViewState("BaseCustomersRecordControl_Rec") = value
      End Set
    End Property

    ''' <summary>
    ''' Kept only in a field, so it is Nothing at the start of each request until LoadData assigns
    ''' it.
    ''' </summary>
    Private _DataSource As CustomersRecord
    Public Property DataSource() As CustomersRecord 
      Get
        Return _DataSource
      End Get
      Set(ByVal value As CustomersRecord)
        _DataSource = value
      End Set
    End Property

    ''' <summary>
    ''' Carried across postbacks through SaveViewState and LoadViewState.
    ''' </summary>
    Private _checkSum As String
    Public Overridable Property CheckSum() As String
      Get
        Return _checkSum
      End Get
      Set(ByVal value As String)
        _checkSum = value
      End Set
    End Property
    
#End Region

 #Region "Paging Implementation"

    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
      Get
        Return _TotalPages
      End Get
      Set(ByVal value As Integer)
        _TotalPages = value
      End Set
    End Property

    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
      Get
        Return _PageIndex
      End Get
      Set(ByVal value As Integer)
        _PageIndex = value
      End Set
    End Property


    Private _PageSize As Integer
    Public Property PageSize() As Integer
      Get
        Return _PageSize
      End Get
      Set(ByVal value As Integer)
        _PageSize = value
      End Set
    End Property


    ''' <summary>
    ''' Setting TotalRecords also updates TotalPages when PageSize is positive. For example, 45
    ''' records with a PageSize of 20 gives Ceiling(2.25) = 3. PageSize must therefore be set first;
    ''' a PageSize of 0 leaves TotalPages unchanged.
    ''' </summary>
    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
      Get
        Return _TotalRecords
      End Get
      Set(ByVal value As Integer)
        If PageSize > 0 Then
          TotalPages = CInt(Math.Ceiling(CType(value, Double) / CType(PageSize, Double)))
        End If
        _TotalRecords = value
      End Set
    End Property

    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
      Get
        Return _DisplayLastPage
      End Get
      Set(ByVal Value As Boolean)
        _DisplayLastPage = Value
      End Set
    End Property

#End Region

#Region "Controls"

    ''' <summary>
    ''' Each control property repeats the recursive ID search on every access and returns Nothing
    ''' when no control has that ID.
    ''' </summary>
    Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property City() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property ContactName() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Country() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Fax() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
   
#End Region

#Region "Helper Properties"
    
    ''' <summary>
    ''' Hands URL expression evaluation to the page, passing this control so its record is used.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
		
    ''' <summary>
    ''' Errors from GetRecord are swallowed. A missing record is an error only when the URL contains
    ''' a "{" placeholder that needs record data; otherwise the URL is evaluated with a Nothing
    ''' record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt as Boolean) As String
      Dim rec As CustomersRecord = Nothing 
      Try
        rec = Me.GetRecord()
      Catch
        ' Do nothing. We do not need to throw an error for URLs that 
        ' load when the page is displayed.
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    ''' <summary>
    ''' Returns the bound record when there is one. Otherwise it reads the record again by
    ''' RecordUniqueId, which on a postback comes from view state. It returns Nothing when neither
    ''' is set.
    ''' </summary>
    Public Overridable Function GetRecord() As Business.CustomersRecord
      If DataSource IsNot Nothing Then
        Return DataSource
      End If
      If RecordUniqueId IsNot Nothing Then
        Return CustomersTable.GetRecord(RecordUniqueId, True)
      End If    
      ' No records are selected to be modified
      Return Nothing
    End Function

    ''' <summary>
    ''' Gives members typed access to the application page, whose GetResourceValue,
    ''' EvaluateExpressions, ErrorOnPage and IsPageRefresh this control uses. The cast fails if the
    ''' hosting page is of another type.
    ''' </summary>
    Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
      Get
        Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
      End Get
    End Property


 #End Region

   
End Class
  
End Namespace
