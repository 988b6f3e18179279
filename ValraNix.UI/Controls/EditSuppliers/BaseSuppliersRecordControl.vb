' Drives an edit form for one supplier row. It finds the row from view state or from the
' "Suppliers" query-string value, copies its columns into text boxes and a rich-text editor, and
' on save parses the inputs back into the record, writing it only if a value changed. LoadData
' picks the record, DataBind fills the inputs and then reloads the products table control found on
' the page, and SaveData reloads, validates, parses, saves and then asks that same products
' control to save. The key survives postbacks in view state as RecordUniqueId, while DataSource
' holds only the current request's record, so LoadData must run before the record is read or
' written. FormatSuggestions separately shapes one matched text into a shortened, single-line
' entry for a type-ahead list.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports ValraNix.Business
Imports ValraNix.Data

#End Region

Namespace Controls.EditSuppliers

#Region "Section 1: Do not modify this section."

#End Region

#Region "Section 2: Do not modify this section."

    Public Class BaseSuppliersRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

#Region "Previous Conflict Dictionary"

        Private _PreviousUIData As New System.Collections.Hashtable()

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
#End Region

#Region "Control events"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Registers a statement that the browser runs when the form submits, calling
            ' FCKUpdateLinkedField with the HomePage editor's client ID. The registration is keyed
            ' by the editor's type plus "HomePage", so repeated loads on one page add it only
            ' once.
            Me.Page.ClientScript.RegisterOnSubmitStatement(Me.HomePage.GetType(), "HomePage", "FCKUpdateLinkedField('" & Me.HomePage.ClientID & "');")

            ' Wires each text box's TextChanged event to an empty overridable hook, so a subclass
            ' can react to an edited field by overriding the hook alone. HomePage is not a TextBox
            ' and is not wired here, although a HomePage_TextChanged hook exists.
            AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
            AddHandler Me.City.TextChanged, AddressOf City_TextChanged
            AddHandler Me.CompanyName.TextChanged, AddressOf CompanyName_TextChanged
            AddHandler Me.ContactName.TextChanged, AddressOf ContactName_TextChanged
            AddHandler Me.ContactTitle.TextChanged, AddressOf ContactTitle_TextChanged
            AddHandler Me.Country.TextChanged, AddressOf Country_TextChanged
            AddHandler Me.Fax.TextChanged, AddressOf Fax_TextChanged
            AddHandler Me.Phone.TextChanged, AddressOf Phone_TextChanged
            AddHandler Me.PostalCode.TextChanged, AddressOf PostalCode_TextChanged
            AddHandler Me.Region.TextChanged, AddressOf Region_TextChanged
        End Sub

        ''' <summary>
        ''' Chooses the record to edit. A key already held in view state wins; otherwise the record
        ''' comes from the query-string filter built by CreateWhereClause. When no record is found,
        ''' the record panel is hidden, which SaveData later uses as its signal that there is
        ''' nothing to save.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' A key kept from an earlier DataBind means this is a postback on a known row.
            ' Reloading by key skips the query string and leaves the panel's visibility as it is.
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = SuppliersTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Dim recordPanel As System.Web.UI.WebControls.Panel
            Dim recList() As SuppliersRecord
            ' CreateWhereClause throws when the "Suppliers" query parameter is missing or blank,
            ' so this line fails before the panel is looked up.
            Dim wc As WhereClause = Me.CreateWhereClause()

            recordPanel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersRecordControlPanel"), System.Web.UI.WebControls.Panel)
            If Not recordPanel Is Nothing Then
                recordPanel.Visible = True
            End If

            ' A missing or non-running filter binds a fresh, empty record. The early Return is
            ' inside the panel check, so without a panel the method simply falls through with the
            ' empty record bound.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                Me.DataSource = New SuppliersRecord()
                If Not recordPanel Is Nothing Then
                    recordPanel.Visible = False
                    Return
                End If
            Else
                ' Only recList(0) is ever used; the extra arguments bound how many rows the query
                ' returns.
                recList = SuppliersTable.GetRecords(wc, Nothing, 0, 2)
                If recList.Length = 0 Then
                    ' Marks the filter as not run, and hides the panel when one exists. If no
                    ' panel is found, DataSource keeps whatever it held before this call.
                    wc.RunQuery = False
                    If Not recordPanel Is Nothing Then
                        recordPanel.Visible = False
                        Return
                    End If
                Else
                    ' Reloads the first match by its key rather than binding the list row
                    ' directly, so the bound record comes from the same GetRecord path used when
                    ' the key is in view state.
                    Me.DataSource = SuppliersTable.GetRecord(recList(0).GetID.ToXmlString(), True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills the form from DataSource, records whether the row already exists, and then
        ''' refreshes the dependent products table. The base DataBind runs first, so the field
        ''' setters overwrite anything it bound.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' With no record there is nothing to show, and the products table is not refreshed
            ' either.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Each value setter is followed by its label setter. The label setters are empty hooks
            ' that a subclass may override.
            SetAddress()
            SetAddressLabel()
            SetCity()
            SetCityLabel()
            SetCompanyName()
            SetCompanyNameLabel()
            SetContactName()
            SetContactNameLabel()
            SetContactTitle()
            SetContactTitleLabel()
            SetCountry()
            SetCountryLabel()
            SetFax()
            SetFaxLabel()
            SetHomePage()
            SetHomePageLabel()
            SetPhone()
            SetPhoneLabel()
            SetPostalCode()
            SetPostalCodeLabel()
            SetRegion()
            SetRegionLabel()

            ' A record not yet created in the database stays new. An existing one also stores its
            ' key in view state, so the next postback's LoadData reloads it by key instead of
            ' re-reading the query string.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If

            Dim recProductsTableControl As ProductsTableControl
            Dim shouldResetControl As Boolean = False
            ' The products control is searched across the whole page, not just inside this
            ' control.
            recProductsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "ProductsTableControl"), ProductsTableControl)
            ' shouldResetControl is set to False just above, so as written only a page refresh
            ' resets the products table before it reloads.
            If shouldResetControl OrElse Me.Page.IsPageRefresh Then
                recProductsTableControl.ResetControl()
            End If
            recProductsTableControl.LoadData()
            recProductsTableControl.DataBind()
        End Sub

        ''' <summary>
        ''' Shows the stored value through the column's own formatting when the record has it set.
        ''' Otherwise it shows the column's default value, formatted the same way, which is what a
        ''' new record displays. The other value setters below follow this same pattern for their
        ''' columns.
        ''' </summary>
        Public Overridable Sub SetAddress()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.AddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.Address)
                Me.Address.Text = formattedValue
            Else
                Me.Address.Text = SuppliersTable.Address.Format(SuppliersTable.Address.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetCity()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CitySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.City)
                Me.City.Text = formattedValue
            Else
                Me.City.Text = SuppliersTable.City.Format(SuppliersTable.City.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetCompanyName()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CompanyNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.CompanyName)
                Me.CompanyName.Text = formattedValue
            Else
                Me.CompanyName.Text = SuppliersTable.CompanyName.Format(SuppliersTable.CompanyName.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetContactName()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ContactNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.ContactName)
                Me.ContactName.Text = formattedValue
            Else
                Me.ContactName.Text = SuppliersTable.ContactName.Format(SuppliersTable.ContactName.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetContactTitle()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ContactTitleSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.ContactTitle)
                Me.ContactTitle.Text = formattedValue
            Else
                Me.ContactTitle.Text = SuppliersTable.ContactTitle.Format(SuppliersTable.ContactTitle.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetCountry()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CountrySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.Country)
                Me.Country.Text = formattedValue
            Else
                Me.Country.Text = SuppliersTable.Country.Format(SuppliersTable.Country.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetFax()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FaxSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.Fax)
                Me.Fax.Text = formattedValue
            Else
                Me.Fax.Text = SuppliersTable.Fax.Format(SuppliersTable.Fax.DefaultValue)
            End If
        End Sub

        ''' <summary>
        ''' Unlike the text boxes, the editor takes its content through Value. Both branches also
        ''' set the editor's DefaultLanguage to the name of the current thread's UI culture.
        ''' </summary>
        Public Overridable Sub SetHomePage()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.HomePageSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.HomePage)
                Me.HomePage.Value = formattedValue
                Me.HomePage.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
            Else
                Me.HomePage.DefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
                Me.HomePage.Value = SuppliersTable.HomePage.Format(SuppliersTable.HomePage.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetPhone()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhoneSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.Phone)
                Me.Phone.Text = formattedValue
            Else
                Me.Phone.Text = SuppliersTable.Phone.Format(SuppliersTable.Phone.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetPostalCode()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PostalCodeSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.PostalCode)
                Me.PostalCode.Text = formattedValue
            Else
                Me.PostalCode.Text = SuppliersTable.PostalCode.Format(SuppliersTable.PostalCode.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetRegion()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RegionSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(SuppliersTable.Region)
                Me.Region.Text = formattedValue
            Else
                Me.Region.Text = SuppliersTable.Region.Format(SuppliersTable.Region.DefaultValue)
            End If
        End Sub

        Public Overridable Sub SetAddressLabel()
        End Sub

        Public Overridable Sub SetCityLabel()
        End Sub

        Public Overridable Sub SetCompanyNameLabel()
        End Sub

        Public Overridable Sub SetContactNameLabel()
        End Sub

        Public Overridable Sub SetContactTitleLabel()
        End Sub

        Public Overridable Sub SetCountryLabel()
        End Sub

        Public Overridable Sub SetFaxLabel()
        End Sub

        Public Overridable Sub SetHomePageLabel()
        End Sub

        Public Overridable Sub SetPhoneLabel()
        End Sub

        Public Overridable Sub SetPostalCodeLabel()
        End Sub

        Public Overridable Sub SetRegionLabel()
        End Sub

        Public Overridable Sub ResetControl()
        End Sub

        ''' <summary>
        ''' Evaluates a formula against a record, defaulting to this control's DataSource when none
        ''' is passed. CallingControl is set to this control before evaluation. A Nothing result
        ''' becomes the empty string. When a format is supplied, the result goes through
        ''' BaseFormulaUtils.Format; otherwise plain ToString is used.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim evaluator As FormulaEvaluator = New FormulaEvaluator()
            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            evaluator.CallingControl = Me

            Dim resultObj As Object = evaluator.Evaluate(formula)
            If resultObj Is Nothing Then
                Return ""
            End If

            If Not format Is Nothing Then
                Return BaseFormulaUtils.Format(resultObj, format)
            Else
                Return resultObj.ToString()
            End If
        End Function

        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Writes the user's edits. The steps run in a fixed order: reload the record, skip when
        ''' the panel is hidden, validate, copy the inputs onto the record, save if anything
        ''' changed, flag the control for a rebind, and finally save the products table.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Reloads a fresh record before the posted values are parsed onto it, because
            ' DataSource does not survive between requests.
            Me.LoadData()

            Dim recordPanel As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersRecordControlPanel"), System.Web.UI.WebControls.Panel)
            ' LoadData hides the panel when no record was found, so a hidden panel means there is
            ' no row to update.
            If Not IsNothing(recordPanel) AndAlso Not recordPanel.Visible Then
                Return
            End If

            If IsNothing(Me.DataSource) Then
                Return
            End If

            ' Validate is an empty hook here; a subclass that overrides it and throws stops the
            ' save before any input is parsed.
            Me.Validate()
            Me.GetUIData()

            ' Unchanged records are not written. The flags below are still set, so PreRender
            ' rebinds the form either way.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

            ' DataChanged and ResetData are both checked in Control_PreRender, which then reloads
            ' and rebinds this control.
            Me.DataChanged = True
            Me.ResetData = True

            ' The products table control is saved after this record, so both saves happen in the
            ' same request.
            Dim recProductsTableControl As ProductsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "ProductsTableControl"), ProductsTableControl)
            recProductsTableControl.SaveData()
        End Sub

        ''' <summary>
        ''' Copies every input back into DataSource through the column parsers. It assumes
        ''' DataSource is set, which SaveData checks before calling it.
        ''' </summary>
        Public Overridable Sub GetUIData()
            GetAddress()
            GetCity()
            GetCompanyName()
            GetContactName()
            GetContactTitle()
            GetCountry()
            GetFax()
            GetHomePage()
            GetPhone()
            GetPostalCode()
            GetRegion()
        End Sub

        Public Overridable Sub GetAddress()
            Me.DataSource.Parse(Me.Address.Text, SuppliersTable.Address)
        End Sub

        Public Overridable Sub GetCity()
            Me.DataSource.Parse(Me.City.Text, SuppliersTable.City)
        End Sub

        Public Overridable Sub GetCompanyName()
            Me.DataSource.Parse(Me.CompanyName.Text, SuppliersTable.CompanyName)
        End Sub

        Public Overridable Sub GetContactName()
            Me.DataSource.Parse(Me.ContactName.Text, SuppliersTable.ContactName)
        End Sub

        Public Overridable Sub GetContactTitle()
            Me.DataSource.Parse(Me.ContactTitle.Text, SuppliersTable.ContactTitle)
        End Sub

        Public Overridable Sub GetCountry()
            Me.DataSource.Parse(Me.Country.Text, SuppliersTable.Country)
        End Sub

        Public Overridable Sub GetFax()
            Me.DataSource.Parse(Me.Fax.Text, SuppliersTable.Fax)
        End Sub

        ''' <summary>
        ''' The editor's content is read from Value, matching how SetHomePage writes it.
        ''' </summary>
        Public Overridable Sub GetHomePage()
            Me.DataSource.Parse(Me.HomePage.Value, SuppliersTable.HomePage)
        End Sub

        Public Overridable Sub GetPhone()
            Me.DataSource.Parse(Me.Phone.Text, SuppliersTable.Phone)
        End Sub

        Public Overridable Sub GetPostalCode()
            Me.DataSource.Parse(Me.PostalCode.Text, SuppliersTable.PostalCode)
        End Sub

        Public Overridable Sub GetRegion()
            Me.DataSource.Parse(Me.Region.Text, SuppliersTable.Region)
        End Sub

        ''' <summary>
        ''' Builds a filter on SupplierID from the "Suppliers" query-string value. The shared table
        ''' instance's InnerFilter is cleared first, so no filter left over from earlier use is
        ''' combined into this query.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            SuppliersTable.Instance.InnerFilter = Nothing
            Dim recId As String
            Dim wc As WhereClause = New WhereClause()

            recId = Me.Page.Request.QueryString.Item("Suppliers")
            ' A missing or blank parameter throws a localized message whose {URL} placeholder is
            ' replaced with the parameter name.
            If recId Is Nothing OrElse recId.Trim = "" Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "ValraNix").Replace("{URL}", "Suppliers"))
            End If
            ' Copies the raw parameter into session state under a fixed key that other code can
            ' read.
            System.Web.HttpContext.Current.Session("QueryString in EditSuppliers") = recId

            ' An XML-encoded key is unpacked and only its SupplierID column value is compared. Any
            ' other text is compared to SupplierID as it stands.
            If KeyValue.IsXmlKey(recId) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
                wc.iAND(SuppliersTable.SupplierID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(SuppliersTable.SupplierID).ToString())
            Else
                wc.iAND(SuppliersTable.SupplierID, BaseFilter.ComparisonOperator.EqualsTo, recId)
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Clears the table's inner filter and returns a new, empty WhereClause. The search
        ''' arguments do not affect the clause it returns.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            SuppliersTable.Instance.InnerFilter = Nothing
            Dim appRelativeVirtualPath As String
            Dim wc As WhereClause = New WhereClause()
            appRelativeVirtualPath = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
            Return wc
        End Function

        ''' <summary>
        ''' Turns one matching text into a display string of about columnLength characters and adds
        ''' it to resultList if that string is not already there. It returns True only when
        ''' something was added. autoTypeAheadSearch decides whether a match must start a word or
        ''' may occur anywhere, and AutoTypeAheadDisplayFoundText decides where the visible window
        ''' sits around the match.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                      ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                      ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                      ByVal resultList As ArrayList) As Boolean
            ' Case-insensitive position of the prefix under the current culture. It is 0 when the
            ' text starts with the prefix and -1 when the prefix is absent.
            Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim isAdded As Boolean
            Dim isFound As Boolean
            Dim itemToAdd As String = ""
            isFound = False
            isAdded = False

            ' In word-start mode, a match that is not at position 0 counts only if it follows one
            ' of the separators. The first regex finds a separator immediately followed by the
            ' prefix.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not index = 0 Then
                ' The separators and the prefix are joined into one pattern. The separators are read
                ' as regular-expression text and the prefix as literal characters.
                Dim separatorRegex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If separatorRegex.IsMatch(resultItem) Then
                    index = separatorRegex.Match(resultItem).Index
                    isFound = True
                End If
                ' When the character at the found position is not a space, the match is moved back
                ' over any preceding non-space characters, so the shown window starts at the
                ' beginning of the word containing the separator.
                If resultItem(index).ToString() <> " " Then
                    Dim wordRegex As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordRegex.IsMatch(resultItem) Then
                        index = wordRegex.Match(resultItem).Index
                        isFound = True
                    End If
                End If
            End If

            ' A suggestion is built when the text starts with the prefix, when a word-start match
            ' was found, or in anywhere mode. Or evaluates all three conditions rather than
            ' short-circuiting.
            If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' In anywhere mode, the start moves back over non-space characters to the
                    ' beginning of the word that holds the prefix. For "pre-payment" with prefix
                    ' "pay", the index moves from 4 back to 0.
                    Dim beginningRegex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso beginningRegex.IsMatch(resultItem) Then
                        index = beginningRegex.Match(resultItem).Index
                        isFound = True
                    End If
                    ' A window starting at index is kept whole if it fits; otherwise it is cut,
                    ' reserving 3 characters for each added ellipsis. Example with columnLength 20
                    ' and a 30-character text: index 0 gives Substring(0, 17) plus "...", which is
                    ' 20 characters; index 5 gives "..." plus Substring(5, 14) plus "...", which
                    ' is also 20.
                    If Len(resultItem) - index <= columnLength Then
                        If index = 0 Then
                            itemToAdd = resultItem
                        Else
                            itemToAdd = "..." & resultItem.Substring(index, Len(resultItem) - index)
                        End If
                    Else
                        If index = 0 Then
                            itemToAdd = resultItem.Substring(index, columnLength - 3) & "..."
                        Else
                            itemToAdd = "..." & resultItem.Substring(index, columnLength - 6) & "..."
                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Half of columnLength, rounded by CInt to the nearest even number on ties.
                    ' For example, 20 gives 10, while 21 gives 10.5, which rounds to 10.
                    Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        itemToAdd = resultItem
                    Else
                        ' The window is placed so that the match sits near its centre. Example
                        ' with columnLength 20, a 50-character text, a match at index 30 and a
                        ' 3-letter prefix: 33 is not 20, 50-30=20 is not below 10, and 30 is above
                        ' 10, so the result is "..." plus Substring(20, 20) plus "...".
                        If index + Len(prefixText) = columnLength Then
                            itemToAdd = resultItem.Substring(0, columnLength) & "..."
                        ElseIf Len(resultItem) - index < subStringBeginIndex Then
                            itemToAdd = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                        ElseIf index <= subStringBeginIndex Then
                            itemToAdd = resultItem.Substring(0, columnLength) & "..."
                        Else
                            itemToAdd = "..." & resultItem.Substring(index - subStringBeginIndex, columnLength) & "..."
                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' In end mode, the window ends at the first whitespace after the match
                    ' position, or at the end of the text when there is none.
                    Dim spaceRegex As New Regex("\s", RegexOptions.IgnoreCase)
                    If spaceRegex.IsMatch(resultItem, index + 1) Then
                        index = spaceRegex.Match(resultItem, index + 1).Index
                    Else
                        index = resultItem.Length
                    End If
                    If index > Len(resultItem) Then
                        index = Len(resultItem)
                    End If
                    ' If that end point fits within columnLength, the text is shown from its
                    ' start. Otherwise the window is taken backwards from the end point, reserving
                    ' 3 characters per ellipsis.
                    If index <= columnLength Then
                        If index = Len(resultItem) Then
                            itemToAdd = resultItem.Substring(0, index)
                        Else
                            itemToAdd = resultItem.Substring(0, index) & "..."
                        End If
                    Else
                        If index = Len(resultItem) Then
                            itemToAdd = "..." & resultItem.Substring(index - (columnLength - 3), columnLength - 3)
                        Else
                            itemToAdd = "..." & resultItem.Substring(index - (columnLength - 6), columnLength - 6) & "..."
                        End If
                    End If
                End If

                ' Keeps only the line that holds the prefix. The line break after the prefix is
                ' found first, and the one before it second.
                Dim prefixIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' CRLF is listed before LF, so a Windows line break is matched as one
                ' two-character break rather than a lone LF.
                Dim nextLineRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim newLineIndexAfterPrefix As Integer = -1
                If prefixIndex >= 0 AndAlso nextLineRegex.IsMatch(itemToAdd, prefixIndex) Then
                    newLineIndexAfterPrefix = nextLineRegex.Match(itemToAdd, prefixIndex).Index
                End If
                If newLineIndexAfterPrefix > -1 Then
                    ' A trailing ellipsis is kept when the text is cut at the line break. Cutting
                    ' only after the prefix leaves prefixIndex valid for the backward search
                    ' below.
                    If itemToAdd.EndsWith("...") Then
                        itemToAdd = itemToAdd.Substring(0, newLineIndexAfterPrefix) & "..."
                    Else
                        itemToAdd = itemToAdd.Substring(0, newLineIndexAfterPrefix)
                    End If
                End If

                ' RightToLeft starting at prefixIndex finds the last line break before the prefix.
                ' Example: for "abc" CRLF "foo bar", prefix "foo" is at 5, the break is found at 3
                ' with length 2, and the text is cut to start at 5, giving "foo bar".
                Dim previousLineRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim newLineIndexBeforePrefix As Integer = -1
                If prefixIndex >= 0 AndAlso previousLineRegex.IsMatch(itemToAdd, prefixIndex) Then
                    newLineIndexBeforePrefix = previousLineRegex.Match(itemToAdd, prefixIndex).Index
                End If
                If newLineIndexBeforePrefix > -1 Then
                    If itemToAdd.StartsWith("...") Then
                        itemToAdd = "..." & itemToAdd.Substring(newLineIndexBeforePrefix + previousLineRegex.Match(itemToAdd, prefixIndex).Length)
                    Else
                        itemToAdd = itemToAdd.Substring(newLineIndexBeforePrefix + previousLineRegex.Match(itemToAdd, prefixIndex).Length)
                    End If
                End If

                ' Duplicates are skipped, so equal strings built from different texts appear once.
                ' When no display mode matched, itemToAdd is still the empty string and is added
                ' once under the same rule.
                If Not itemToAdd Is Nothing AndAlso Not resultList.Contains(itemToAdd) Then
                    resultList.Add(itemToAdd)
                    isAdded = True
                End If
            End If

            Return isAdded
        End Function

        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' A record never saved has nothing in the database to delete. Otherwise the key is rebuilt
        ''' from the XML string that DataBind stored in view state.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord Then
                Return
            End If

            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            SuppliersTable.DeleteRecord(pkValue)
        End Sub

        ''' <summary>
        ''' Reloads and rebinds before rendering when the page was refreshed or a save set
        ''' DataChanged or ResetData, and skips this when the page already reported an error.
        ''' RegisterPostback and the reload run inside one database transaction. Any exception
        ''' becomes a browser alert with its message, and the Finally block ends the transaction on
        ''' both paths.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Restores the flags that SaveViewState wrote. A missing or blank value leaves the field
        ''' at its default, so IsNewRecord stays True until a value is restored. Boolean.Parse
        ''' accepts the "True" and "False" strings that ToString writes.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecordValue As String = CStr(Me.ViewState("IsNewRecord"))
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = CStr(Me.ViewState("CheckSum"))
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Both values are stored before the base SaveViewState runs, so they are included in
            ' the state it returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub CompanyName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub ContactName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub ContactTitle_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub Country_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub Fax_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub HomePage_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub Phone_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub PostalCode_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        Protected Overridable Sub Region_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub
#End Region

#Region "The Record property which is a Business.SuppliersRecord object"

        ''' <summary>
        ''' Starts as True. It becomes False when DataBind finds a created record or view state
        ''' restores "False", and Delete does nothing while it is True.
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
        ''' Set by SaveData and read in Control_PreRender to force a reload and rebind after a save.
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

        Private _ResetData As Boolean = False

        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(ByVal value As Boolean)
                _ResetData = value
            End Set
        End Property
#End Region

#Region "Security Section"

#End Region

#Region "Properties"

        ''' <summary>
        ''' Kept in view state, so unlike DataSource it lasts across postbacks. It holds the XML
        ''' form of the record key and is what LoadData, GetRecord and Delete use to find the row
        ''' again.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseSuppliersRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseSuppliersRecordControl_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the record for the current request only. It is Nothing at the start of each
        ''' request until LoadData sets it.
        ''' </summary>
        Private _DataSource As SuppliersRecord

        Public Property DataSource() As SuppliersRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As SuppliersRecord)
                Me._DataSource = value
            End Set
        End Property

        Private _checkSum As String

        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property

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

        Private _TotalRecords As Integer

        ''' <summary>
        ''' Also recomputes TotalPages when PageSize is positive, using floating-point division
        ''' rounded up. For example, 25 records with PageSize 10 gives 2.5, which becomes 3 pages.
        ''' With PageSize 0, TotalPages is left unchanged.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property

        ''' <summary>
        ''' Each control property searches this control's tree by ID on every access and casts the
        ''' result. It returns Nothing when no control has that ID, and the cast throws if a control
        ''' with that ID has another type.
        ''' </summary>
        Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property CompanyName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property CompanyNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CompanyNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ContactName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property ContactNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ContactTitle() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitle"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property ContactTitleLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ContactTitleLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Country() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Country"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property CountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CountryLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Fax() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Fax"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property FaxLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FaxLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property HomePage() As FredCK.FCKeditorV2.FCKeditor
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePage"), FredCK.FCKeditorV2.FCKeditor)
            End Get
        End Property

        Public ReadOnly Property HomePageLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePageLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Phone() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property PostalCode() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCode"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property PostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PostalCodeLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Region() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Region"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property RegionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RegionLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property SuppliersTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SuppliersTitle"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Builds a URL by substituting values from this control's record. Failures while fetching
        ''' the record are swallowed, and the record is then required only when the URL contains "{"
        ''' expressions. Otherwise a Nothing record is passed on to the four-argument overload.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String

            Dim record As SuppliersRecord = Nothing

            Try
                'Get the record on which the where clause is evaluated
                record = Me.GetRecord
            Catch ex As Exception
            End Try

            If record Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, record, bEncrypt)
        End Function

        ''' <summary>
        ''' Returns the record already loaded this request, or else fetches it by the key in view
        ''' state. With neither available, it throws a localized error.
        ''' </summary>
        Public Overridable Function GetRecord() As SuppliersRecord

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return ValraNix.Business.SuppliersTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
        End Function

        ''' <summary>
        ''' Shadows the base Page with the application page type, which supplies IsPageRefresh,
        ''' ErrorOnPage, GetResourceValue and EvaluateExpressions used above.
        ''' </summary>
        Public ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property
#End Region

    End Class

#End Region

End Namespace
