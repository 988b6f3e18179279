' Shows one order record as a row of formatted, read-only cells. The row also holds a nested
' order-details table and has action buttons that redirect or delete. On PreRender, when the page
' has no error and a refresh, a change or a reset is flagged, LoadData fetches the record by the
' key kept in ViewState (or starts a new record) and DataBind fills each cell through its Set
' method. DataBind then stores the record's key back into ViewState and loads and binds the nested
' details table. Button handlers build target URLs whose brace tokens are resolved against the
' record from GetRecord. Delete and SaveData flag the parent OrdersTableControl so that it reloads
' too.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.ShowOrdersTableInTable

#Region "BaseOrdersTableControlRow Class"

''' <summary>
''' Row control for the orders table; the record it binds is held in DataSource during a request,
''' and only its key, IsNewRecord and CheckSum persist across postbacks.
''' </summary>
Public class BaseOrdersTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl
#Region "Section 1: Protected Member Variables."

        Private _PreviousUIData As New Hashtable
        ''' <summary>
        ''' Starts True, is reset to True by every DataBind and cleared only when the bound record
        ''' already exists in the database; Delete does nothing while it is True. Round-tripped
        ''' through ViewState.
        ''' </summary>
        Private _IsNewRecord As Boolean = True
        ''' <summary>
        ''' Set by SaveData and read by Control_PreRender, where True forces LoadData and DataBind
        ''' to run again before rendering.
        ''' </summary>
        Private _DataChanged As Boolean = False
        ''' <summary>
        ''' Like DataChanged, True makes Control_PreRender reload and rebind the row from the
        ''' database.
        ''' </summary>
        Private _ResetData As Boolean = False

#End Region
  
#Region "Section 2: Properties."
 
        ''' <summary>
        ''' Only copied to and from ViewState by SaveViewState and LoadViewState in this class.
        ''' </summary>
        Private _checkSum As String    
        ''' <summary>
        ''' Not kept in ViewState, so it is Nothing at the start of each postback until LoadData or
        ''' a caller assigns it; GetRecord falls back to RecordUniqueId in that case.
        ''' </summary>
        Private _DataSource As ValraNix.Business.OrdersRecord
        
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                return Me._PreviousUIData
            End Get
            Set
            	Me._PreviousUIData = value
            End Set
        End Property

        Public Overridable Property IsNewRecord() As Boolean
            Get
                return Me._IsNewRecord
            End Get
            Set
            	Me._IsNewRecord = value
            End Set
        End Property

        Public Overridable Property DataChanged() As Boolean
            Get
                return Me._DataChanged
            End Get
            Set
                Me._DataChanged = value
            End Set
        End Property


      
        Public Overridable Property ResetData() As Boolean
            Get
                return Me._ResetData
            End Get
            Set
                Me._ResetData = value
            End Set
        End Property

	
        ''' <summary>
        ''' Holds the XML form of the record's primary key, written by DataBind. Keeping it in
        ''' ViewState lets LoadData, GetRecord and Delete find the same record on the next postback
        ''' after DataSource has been lost.
        ''' </summary>
        Public  property RecordUniqueId() As string
            Get
               Return CType(Me.ViewState("BaseOrdersTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As string)
               Me.ViewState("BaseOrdersTableControlRow_Rec")= value
            End Set
        End Property

     
       
        Public Property DataSource() As ValraNix.Business.OrdersRecord
            Get
                Return Me._DataSource
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property


       
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set
                Me._checkSum = value
            End Set
        End Property

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages= value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer
		
		 Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean
#End Region

#Region "Section 3: Public Readonly Properties corresponding to the UI controls."
 
       
        ''' <summary>
        ''' Each of these accessors searches the child tree by ID on every call instead of caching
        ''' the result; CType throws if a control with that ID exists but is of another type.
        ''' </summary>
        Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       
       
        Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property

       
        Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

      
        Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       
        Public ReadOnly Property Freight() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       
        ''' <summary>
        ''' Nested details table; LoadData, DataBind and SaveData each look it up again by the same
        ''' ID instead of using this property.
        ''' </summary>
        Public ReadOnly Property Order_DetailsTableControl() As Order_DetailsTableControl
            Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"Order_DetailsTableControl"), Order_DetailsTableControl)
			End Get
        End Property

      
        Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       
        Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property

       
        Public ReadOnly Property OrdersRecordRowSelection() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

       
        Public ReadOnly Property OrdersRowCopyButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowCopyButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

       
        Public ReadOnly Property OrdersRowDeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

       
        Public ReadOnly Property OrdersRowEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

       
        Public ReadOnly Property OrdersRowViewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrdersRowViewButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

      
        Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       
        Public ReadOnly Property RequiredDateLabel1() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RequiredDateLabel1"), System.Web.UI.WebControls.Label)
            End Get
        End Property

     
       
        Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

      
       
        Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        
        Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property

       
        Public ReadOnly Property ShipVia() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShipVia"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

      
        Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

       
        Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property


#End Region

#Region "Section 4: Evaluate Expressions."

        ' Evaluates expressions in the URL.

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
			' Hands this control to the page's evaluator, so tokens in the URL are resolved
			' against this row's record rather than a page-level one.
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
		End Function
		
		Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
			' Failures while fetching the record are swallowed here on purpose; whether a missing
			' record matters is decided by the URL below.
			Dim args As OrdersRecord = Nothing 
			Try
				args = Me.GetRecord()
			Catch ex As Exception
				' Do nothing	'
			End Try

			' A missing record is only an error when the URL contains a brace token. For example,
			' "../Orders/ShowOrders.aspx?Orders={PK}" with no record throws the localized error,
			' while a URL without "{" is evaluated with a Nothing record.
			If args Is Nothing AndAlso url.IndexOf("{") >= 0 Then
				' Localization.
				Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
			End If
			
			' Calls the base overload that takes an IRecord, which does the actual token
			' substitution.
			Return EvaluateExpressions(url, arg, CType(args, BaseClasses.IRecord), bEncrypt)
		End Function
		
		''' <summary>
		''' Prefers the in-memory DataSource. After a postback, when that is Nothing, it reloads the
		''' record by the key kept in ViewState, and it throws a localized error when neither is
		''' available.
		''' </summary>
		Public Overridable Function GetRecord() As OrdersRecord
			If Me.DataSource IsNot Nothing Then
				Return Me.DataSource
			End If
			If Me.RecordUniqueId IsNot Nothing Then
				Return ValraNix.Business.BaseOrdersTable.GetRecord(Me.RecordUniqueId, true)
			End If
			' Localization.
			Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
		End Function

#End Region

#Region "Section 5: Control Events Handlers."
        ' Following  are the Control Event handlers in this Class:
        '     Control_Init: This event occurs when the control is initialized.
        '     Control_Load: This event occurs when the control is loaded.
        '     Control_PreRender: This event occurs just before the control is rendered.
        '
        '     OrdersRowCopyButton_Click: This is the 'Click' event handler for the 'OrdersRowCopyButton' Button.  This event occurs when the control is clicked
        '     OrdersRowDeleteButton_Click: This is the 'Click' event handler for the 'OrdersRowDeleteButton' Button.  This event occurs when the control is clicked
        '     OrdersRowEditButton_Click: This is the 'Click' event handler for the 'OrdersRowEditButton' Button.  This event occurs when the control is clicked
        '     OrdersRowViewButton_Click: This is the 'Click' event handler for the 'OrdersRowViewButton' Button.  This event occurs when the control is clicked
        '
        '     CustomerID_Click: This is the 'Click' event handler for the 'CustomerID' Link.  This event occurs when the control is clicked

#Region "Event Handlers"

        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles Me.Init
    	
        End Sub

        Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles Me.Load
            ' Emits the page's focus scripts for this control.
            Me.Page.LoadFocusScripts(Me)
		
        	' Show confirmation message on Click
			Me.OrdersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" + Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") + "'));")
			
			' Setup the event handlers.
        	AddHandler Me.OrdersRowCopyButton.Click, AddressOf OrdersRowCopyButton_Click
			' Handlers added with AddHandler are not kept between requests, so they are attached
			' again on every Load, which runs before ASP.NET raises postback click events.
			AddHandler Me.OrdersRowDeleteButton.Click, AddressOf OrdersRowDeleteButton_Click
			AddHandler Me.OrdersRowEditButton.Click, AddressOf OrdersRowEditButton_Click
			AddHandler Me.OrdersRowViewButton.Click, AddressOf OrdersRowViewButton_Click
			
			' The customer link uses a LinkButton click, so its handler receives plain EventArgs
			' rather than ImageClickEventArgs.
			AddHandler Me.CustomerID.Click, AddressOf CustomerID_Click
             
        End Sub
        
		
	''' <summary>
	''' Marks the nested details table as changed, then fetches the order by its ViewState key. An
	''' empty or whitespace-only key is treated as a new, unsaved record.
	''' </summary>
	Public Overridable Sub LoadData()
		' Load the data from the database into the DataSource and the 
		' the PreviousUIData so that we can keep track of changes to be saved.
		
		Dim Order_DetailsTableControl AS ValraNix.UI.Controls.ShowOrdersTableInTable.Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsTableControl"), ValraNix.UI.Controls.ShowOrdersTableInTable.Order_DetailsTableControl)
		' Flags the nested table before the parent record is reloaded, so that table treats its
		' own data as stale too.
		Order_DetailsTableControl.DataChanged=True
	
	
			' The Nothing test must come first because AndAlso short-circuits; Trim on a Nothing
			' key would throw.
			If Not (Me.RecordUniqueId Is Nothing) AndAlso (Me.RecordUniqueId.Trim <> "") Then
				' Get the details from the db.
				Me.DataSource = ValraNix.Business.BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
				
			Else
				' No primary Key. Hence it is a new record. 
				Me.DataSource = New OrdersRecord()				
			End If
    
        End Sub
        
        ''' <summary>
        ''' Binds base data, fills every cell through its Set method, records whether the order
        ''' already exists, and then loads and binds the nested details table. The Set calls need
        ''' DataSource to be loaded first, normally by LoadData.
        ''' </summary>
        Public Overrides Sub DataBind()
       
        	' The DataBind method binds the data from the DataSource to the web controls.
        
            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record, the cells, IsNewRecord and RecordUniqueId keep whatever values
                ' they already had.
                Return
            End If
              

            '  This record could have been already created and now ready to be modified.
            ' In order to do that, the record back must get created (from which the container record is derived).                    
            ' Get back from the database a singleton record that corresponds to the data in the DataSource.  This is
            ' necessary in order to preserve any changes made by the user that are not visible and can be lost when the 
            ' postback occurs.
            ' 

            
            Me.SetCreatedOn() 
            Me.SetCreatedOnLabel() 
            Me.SetCustomerID() 
            Me.SetEmployeeID() 
            Me.SetFreight() 
            Me.SetOrderDate() 
            Me.SetOrderDateLabel() 
            Me.SetRequiredDate() 
            Me.SetRequiredDateLabel1() 
        	
            Me.SetShipAddress() 
            Me.SetShippedDate() 
            Me.SetShippedDateLabel() 
            Me.SetShipVia() 
            Me.SetUpdatedOn() 
            Me.SetUpdatedOnLabel() 
            ' Reset on every bind so that a previously existing row is not still treated as saved
            ' after DataSource has been replaced by a new record.
            Me.IsNewRecord = True
            
            If Me.DataSource.IsCreated Then 
				Me.IsNewRecord = False
				' Stores the key in XML form so that the next postback's LoadData, GetRecord and
				' Delete can locate the same row.
				Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
			End If
			 
			Dim Order_DetailsTableControl AS Order_DetailsTableControl
			Dim isLoadDataRequired AS Boolean = Me.DataChanged OR Me.ResetData 

			Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
			' The nested table is loaded and then bound on every DataBind of this row, after this
			' row's key has been refreshed.
			Order_DetailsTableControl.LoadData()
			Order_DetailsTableControl.DataBind()

		End Sub
		
		' The following SetXXX methods are used to display data in the web control.
		' You will need to modify the code in these methods according to your specific display needs.        

        
		Public Overridable Sub SetCreatedOn()
            ' Set the CreatedOn controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CreatedOnSpecified Then

                ' Only formats the value when the record has one; a created date is shown with the
                ' "d" format.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.CreatedOn, "d")
                
                 
                ' Literal controls emit their text as raw markup, so the value is HTML-encoded
                ' first; for example "A<B" becomes "A&lt;B".
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
               
                Me.CreatedOn.Text = formattedValue

            Else
                ' Without a value the column's default is shown in the same format; this branch is
                ' not HTML-encoded.
                Me.CreatedOn.Text = BaseOrdersTable.CreatedOn.Format(BaseOrdersTable.CreatedOn.DefaultValue, "d")
            End If

            ' A blank cell gets a non-breaking space entity instead. It is written after encoding,
            ' so it reaches the page as an entity rather than as escaped text.
            If Me.CreatedOn.Text Is Nothing OrElse Me.CreatedOn.Text.Trim() = "" Then
                Me.CreatedOn.Text = "&nbsp;"
            End If
            
        End Sub
          
		''' <summary>
		''' Unlike the other cells, the customer link gets no placeholder when its text is blank.
		''' </summary>
		Public Overridable Sub SetCustomerID()
            ' Set the CustomerID controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CustomerIDSpecified Then

                ' Formatted with no explicit format string, then encoded because the text is
                ' rendered inside the link.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.CustomerID)                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.CustomerID.Text = formattedValue

            Else
                Me.CustomerID.Text = BaseOrdersTable.CustomerID.Format(BaseOrdersTable.CustomerID.DefaultValue)
            End If

            
        End Sub
          
		Public Overridable Sub SetEmployeeID()
            ' Set the EmployeeID controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployeeIDSpecified Then

                ' Formatted, encoded and given the same blank-cell placeholder as the other
                ' literal cells.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.EmployeeID) 
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.EmployeeID.Text = formattedValue

            Else
                Me.EmployeeID.Text = BaseOrdersTable.EmployeeID.Format(BaseOrdersTable.EmployeeID.DefaultValue)
            End If

            If Me.EmployeeID.Text Is Nothing OrElse Me.EmployeeID.Text.Trim() = "" Then
                Me.EmployeeID.Text = "&nbsp;"
            End If
            
        End Sub
          
		Public Overridable Sub SetFreight()
            ' Set the Freight controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FreightSpecified Then

                ' Two-section pattern: the first section is for positive values and the second for
                ' negative ones. Applied as a .NET custom numeric format, 1234.5 renders as
                ' "$1,234.50" and -12 as "($12.00)".
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Freight.Text = formattedValue

            Else
                ' The default value uses the same currency pattern, so an empty freight still
                ' looks like an amount.
                Me.Freight.Text = BaseOrdersTable.Freight.Format(BaseOrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If

            If Me.Freight.Text Is Nothing OrElse Me.Freight.Text.Trim() = "" Then
                Me.Freight.Text = "&nbsp;"
            End If
            
        End Sub
          
		Public Overridable Sub SetOrderDate()
            ' Set the OrderDate controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.OrderDateSpecified Then

                ' No explicit format is passed, so the date appears in whatever default form the
                ' record's Format method produces.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.OrderDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.OrderDate.Text = formattedValue

            Else
                Me.OrderDate.Text = BaseOrdersTable.OrderDate.Format(BaseOrdersTable.OrderDate.DefaultValue)
            End If

            If Me.OrderDate.Text Is Nothing OrElse Me.OrderDate.Text.Trim() = "" Then
                Me.OrderDate.Text = "&nbsp;"
            End If
            
        End Sub
          
		Public Overridable Sub SetRequiredDate()
            ' Set the RequiredDate controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RequiredDateSpecified Then

                ' Follows the same pattern as OrderDate: record value if present, otherwise the
                ' column default, then the blank placeholder.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.RequiredDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.RequiredDate.Text = formattedValue

            Else
                Me.RequiredDate.Text = BaseOrdersTable.RequiredDate.Format(BaseOrdersTable.RequiredDate.DefaultValue)
            End If

            If Me.RequiredDate.Text Is Nothing OrElse Me.RequiredDate.Text.Trim() = "" Then
                Me.RequiredDate.Text = "&nbsp;"
            End If
            
        End Sub
          
		Public Overridable Sub SetShipAddress()
            
            ' Tests IsCreated rather than a Specified flag because the cell combines several ship
            ' fields instead of showing one column.
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
				' Each field is encoded on its own while the "<br>" separators are added raw, so
				' they still render as line breaks. For example, name "A & B", street "1 Main St",
				' city "Springfield", empty region, country "USA" and code "12345" give "A &amp;
				' B<br>1 Main St<br>Springfield, USA - 12345".
				Dim formattedValue As String = Me.EncodeShipField("ShipName") & "<br>" & Me.EncodeShipField("ShipAddress") & "<br>" & Me.EncodeShipField("ShipCity") & "," & Me.EncodeShipField("ShipRegion") & " " & Me.EncodeShipField("ShipCountry") & " - " & Me.EncodeShipField("ShipPostalCode")
				Me.ShipAddress.Text = formattedValue
            Else
				' A record that has not been saved yet shows the ShipAddress column default
				' instead of the combined address.
				Me.ShipAddress.Text = BaseOrdersTable.ShipAddress.Format(BaseOrdersTable.ShipAddress.DefaultValue)
            End If
            
            If Me.ShipAddress.Text Is Nothing OrElse Me.ShipAddress.Text.Trim() = "" Then
                Me.ShipAddress.Text = "&nbsp;"
            End If
                      
		End Sub

		''' <summary>
		''' Evaluates a field name as a formula against this row's record and HTML-encodes the
		''' result; a formula that evaluates to Nothing yields an empty string.
		''' </summary>
		Private Function EncodeShipField(fieldName As String) As String
			Return HttpUtility.HtmlEncode(Me.EvaluateFormula(fieldName, Me.DataSource, Nothing))
		End Function
          
		Public Overridable Sub SetShippedDate()
            ' Set the ShippedDate controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShippedDateSpecified Then

                ' Formatted, encoded and given the blank placeholder like the other date cells.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShippedDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShippedDate.Text = formattedValue

            Else
                Me.ShippedDate.Text = BaseOrdersTable.ShippedDate.Format(BaseOrdersTable.ShippedDate.DefaultValue)
            End If

            If Me.ShippedDate.Text Is Nothing OrElse Me.ShippedDate.Text.Trim() = "" Then
                Me.ShippedDate.Text = "&nbsp;"
            End If
            
        End Sub
          
		Public Overridable Sub SetShipVia()
            ' Set the ShipVia controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ShipViaSpecified Then

                ' Shows the ShipVia value as the record formats it, encoded for the Literal.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.ShipVia)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ShipVia.Text = formattedValue

            Else
                Me.ShipVia.Text = BaseOrdersTable.ShipVia.Format(BaseOrdersTable.ShipVia.DefaultValue)
            End If

            If Me.ShipVia.Text Is Nothing OrElse Me.ShipVia.Text.Trim() = "" Then
                Me.ShipVia.Text = "&nbsp;"
            End If
            
        End Sub
          
		Public Overridable Sub SetUpdatedOn()
            ' Set the UpdatedOn controls
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UpdatedOnSpecified Then

                ' Uses the "d" format, matching the CreatedOn cell.
                Dim formattedValue As String = Me.DataSource.Format(BaseOrdersTable.UpdatedOn, "d")
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.UpdatedOn.Text = formattedValue

            Else
                Me.UpdatedOn.Text = BaseOrdersTable.UpdatedOn.Format(BaseOrdersTable.UpdatedOn.DefaultValue, "d")
            End If

            If Me.UpdatedOn.Text Is Nothing OrElse Me.UpdatedOn.Text.Trim() = "" Then
                Me.UpdatedOn.Text = "&nbsp;"
            End If
            
        End Sub
          

    	Public Overridable Sub SetCreatedOnLabel()
    	    ' The formula is a quoted string literal, so it evaluates to fixed text and the record
    	    ' passed to the evaluator has no effect on it.
    	    Me.CreatedOnLabel.Text = Me.EvaluateFormula("""Created On:""", Nothing, Nothing)
        
         End Sub
    
    	''' <summary>
    	''' Has no body, so this label keeps the text given in the markup; override it to compute
    	''' the text instead.
    	''' </summary>
    	Public Overridable Sub SetOrderDateLabel()
    	    
        End Sub
    
    	Public Overridable Sub SetRequiredDateLabel1()
    	    
        End Sub
    
    	Public Overridable Sub SetShippedDateLabel()
    	    
        End Sub
    
    	Public Overridable Sub SetUpdatedOnLabel()
    	    ' The formula joins "<br>" with the caption. No format is passed, so EvaluateFormula's
    	    ' "<br>" stripping does not apply, and the label renders the line break before the
    	    ' text.
    	    Me.UpdatedOnLabel.Text = Me.EvaluateFormula("""<br>"" + ""Updated On: """, Nothing, Nothing)
        
         End Sub
    

        ''' <summary>
        ''' Evaluates a formula in the context of this control, using this row's DataSource when no
        ''' record is given. It returns "" for a Nothing result, the plain string form when no
        ''' format is given, and otherwise the formatted text with every "&lt;br&gt;" removed.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional format As String = Nothing) As String
          Dim evaluator As New FormulaEvaluator()

          If (dataSourceForEvaluate Is Nothing) Then
             evaluator.DataSource = Me.DataSource
          Else 
             evaluator.DataSource = dataSourceForEvaluate
          End If
          
          ' Gives the evaluator access to this control so that formulas can refer to the row and
          ' its page.
          evaluator.CallingControl = Me
          Dim evaluatedValue As Object = evaluator.Evaluate(formula)
          If evaluatedValue Is Nothing Then
             return ""
          End If
          If (format Is Nothing) Then
             return evaluatedValue.ToString()
          Else
			' The pattern "<br>" is matched literally and case-sensitively, so "<BR>" or "<br/>"
			' would remain in the formatted text.
			Return System.Text.RegularExpressions.Regex.Replace(BaseClasses.Utils.StringUtils.DoFormat(CType(evaluatedValue, String), format), "<br>", "")
			 
          End If
        End Function

        ''' <summary>
        ''' Hook called at the start of Control_PreRender, before any reload; it does nothing here.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
                     
        End Sub
        
        
#End Region

#End Region

#Region "Handle Duplicate Records "

#End Region

#Region "Methods to process the data."
         ' The following routines either reset the value of controls
         ' to the values from the database,load the records and put this value
         ' in the control or gets the user entered value from the control
         ' and updates the record in the database.
       

        Public Overridable Sub SaveData()
            ' Save data into the database
            
			Me.LoadData()
			' Runs after LoadData has refetched the record. The order matters: validation, then
			' copying UI values into the fresh record, then saving only when something differs.
			Me.Validate()
			Me.GetUIData()
			
			
			' Writes only when a value actually changed, and only then flags the parent table to
			' reload its rows.
			If Me.DataSource.IsAnyValueChanged Then
				Me.DataSource.Save()
				' Finds the enclosing OrdersTableControl by walking up the parent chain; the cast
				' throws if that parent has another type.
				CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
				CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
			 End If
			 
			 ' Set whether or not anything was saved, so Control_PreRender will reload and rebind
			 ' this row.
			 Me.DataChanged = True
			 Me.ResetData = True
			
			Dim Order_DetailsTableControl AS Order_DetailsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Order_DetailsTableControl"), Order_DetailsTableControl)
			' The nested order details are saved after the order record itself.
			Order_DetailsTableControl.SaveData()
			
			
        End Sub

        ''' <summary>
        ''' Calls one Get hook per displayed field, in a fixed order, to copy input back into
        ''' DataSource; each hook can be overridden on its own.
        ''' </summary>
        Public Overridable Sub GetUIData()
            
            Me.GetCreatedOn()
            Me.GetCustomerID()
            Me.GetEmployeeID()
            Me.GetFreight()
            Me.GetOrderDate()
            Me.GetRequiredDate()
            Me.GetShipAddress()
            Me.GetShippedDate()
            Me.GetShipVia()
            Me.GetUpdatedOn()

        End Sub
        
        Public Overridable Sub GetCreatedOn()
        	
        End Sub
        
        Public Overridable Sub GetCustomerID()
        	
        End Sub
        
        Public Overridable Sub GetEmployeeID()
        	
        End Sub
        
        Public Overridable Sub GetFreight()
        	
        End Sub
        
        Public Overridable Sub GetOrderDate()
        	
        End Sub
        
        Public Overridable Sub GetRequiredDate()
        	
        End Sub
        
        Public Overridable Sub GetShipAddress()
        	
        End Sub
        
        Public Overridable Sub GetShippedDate()
        	
        End Sub
        
        Public Overridable Sub GetShipVia()
        	
        End Sub
        
        Public Overridable Sub GetUpdatedOn()
        	
        End Sub
        
        ''' <summary>
        ''' Returns Nothing, meaning this row adds no filter of its own.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            
            Return Nothing
        End Function

		''' <summary>
		''' Validation hook that SaveData calls before reading UI data; as shown it accepts
		''' everything.
		''' </summary>
		Public Overridable Sub Validate()
			
		End Sub

        ''' <summary>
        ''' Deletes the bound order by the key stored in ViewState and flags the parent table to
        ''' reload, so the removed row disappears on the next render.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Delete the data from the database. 
            If Me.IsNewRecord Then            
                ' A row that was never saved has no key in the database, so there is nothing to
                ' delete.
                Return    
            End If

			' Rebuilds the primary key from the XML string that DataBind stored in ViewState.
			Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
			
			ValraNix.Business.BaseOrdersTable.DeleteRecord(pkValue)
			
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
        
        End Sub
#End Region

#Region "Private Functions"
 
		''' <summary>
		''' Reloads and rebinds the row just before rendering, inside a transaction, when the page
		''' is refreshing or this row is flagged as changed or reset.
		''' </summary>
		Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
			' Called just before the page is displayed.
			
			Try
				' The transaction opens before RegisterPostback and the reload, and EndTransaction
				' in Finally closes it even if loading fails.
				DbUtils.StartTransaction
				Me.RegisterPostback()					
				' ErrorOnPage is checked first so that values the user saw alongside an error
				' message are not overwritten by a reload from the database.
				If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
					' Load data from database if page is getting refreshed,
					' or the dataon the page has changed, or the data
					' displayed in the page has to be reset to the
					' values from the database.
					Me.LoadData()
					Me.DataBind()
				End If
    		Catch ex As Exception
                ' Any exception is shown to the user as a JavaScript alert instead of breaking the
                ' page render.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
    		Finally
				DbUtils.EndTransaction
    		End Try
        
		End Sub

		
#End Region

#Region "State Management"

        ''' <summary>
        ''' Restores the base ViewState first, because the two values below are read from it.
        ''' </summary>
        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecord_string As String = CType(Me.ViewState("IsNewRecord"), String)           
            ' A missing or blank entry leaves IsNewRecord at its default of True; Boolean.Parse
            ' accepts "True" or "False" in any case.
            If (isNewRecord_string IsNot Nothing) AndAlso (isNewRecord_string.Trim() <> "") Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord_string)
            End If

            Dim chksum_string As String = CType(Me.ViewState("CheckSum"), String)
            If (chksum_string IsNot Nothing) AndAlso (chksum_string.Trim() <> "") Then
                Me.CheckSum = chksum_string
            End If

        End Sub

        Protected Overrides Function SaveViewState() As Object
    
            ' These must be written before MyBase.SaveViewState runs, or they would not be
            ' included in the saved state.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()		  
            Me.ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()
        End Function

#End Region
  
#Region "Event Handlers"

        ' The following code block contains event handlers for the various action controls
        ' present in the rows of the table/grid.  There is one event hanlder corresponding
        ' to each of the action controls in the table.  Typically, you would perform 
        ' operations like redirect to another page, delete or cancel the row, etc. 
        ' when a user clicks an action button on your page.
        ' The default implementation redirects  to another page, if a redirect page has 
        ' been set.  It also deletes the record and reloads the page with the previous 
        ' search criteria, if the Delete button has been clicked.
        
		
        Public Overridable Sub OrdersRowCopyButton_Click(sender As Object, args As ImageClickEventArgs)
            
            ' {PK} is replaced with this row's key through ModifyRedirectUrl, which throws when
            ' the row has no record.
            Dim url As String = "../Orders/AddOrders.aspx?Orders={PK}"            
			Dim bPageUnload As Boolean = True
			Dim returnValue As String = Nothing
			Try
				DbUtils.StartTransaction 
				url = Me.ModifyRedirectUrl(url, "",false)
				' The page gets a second pass over the URL after this control has resolved the
				' row-specific tokens.
				url = Me.Page.ModifyRedirectUrl(url, "", false)
				Me.Page.CommitTransaction(sender)
			Catch ex As Exception
				
				' On failure the transaction is rolled back, the redirect is cancelled and
				' ErrorOnPage is set, which also stops Control_PreRender from reloading over the
				' error.
				Me.Page.RollBackTransaction(sender)				
                bPageUnload = False
				Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              
			Finally
				DbUtils.EndTransaction 
			End Try
			
			
			' The redirect is placed after the Finally block, so the transaction is already closed
			' when Response.Redirect ends the response.
			If bPageUnload Then ' no unhandled error
				Me.Page.ShouldSaveControlsToSession = True
				
				
				Me.Page.Response.Redirect(url)                
					
			Elseif returnValue IsNot Nothing AndAlso Not bPageUnload Then
				Me.Page.ShouldSaveControlsToSession = True
				Me.Page.CloseWindow(True)				
			End If
                                       
        End Sub
		''' <summary>
		''' Deletes this row's order inside a transaction. It does not redirect; the flags that
		''' Delete sets on the parent table make the list reload when the page renders.
		''' </summary>
		Public Overridable Sub OrdersRowDeleteButton_Click(sender As Object, args As ImageClickEventArgs)
            
			' Setup row to be deleted
			Try
				DbUtils.StartTransaction 
				' Skips the delete when the page reports a refresh, so a repeated request does not
				' run Delete again.
				If Not Page.IsPageRefresh Then
					Me.Delete()
				End If
				Me.Page.CommitTransaction(sender)
			Catch ex As Exception
				
				' A failed delete is rolled back and reported as an alert, and ErrorOnPage keeps
				' the current values on screen.
				Me.Page.RollBackTransaction(sender)				
                
				Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              
			Finally
				DbUtils.EndTransaction 
			End Try
			
			
			Return
		
                                       
        End Sub
		Public Overridable Sub OrdersRowEditButton_Click(sender As Object, args As ImageClickEventArgs)
            
            ' Builds the edit-page URL with the same two-pass token resolution, transaction
            ' handling and redirect rules as the copy button.
            Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"            
			Dim bPageUnload As Boolean = True
			Dim returnValue As String = Nothing
			Try
				DbUtils.StartTransaction 
				url = Me.ModifyRedirectUrl(url, "",false)
				url = Me.Page.ModifyRedirectUrl(url, "", false)
				Me.Page.CommitTransaction(sender)
			Catch ex As Exception
				
				Me.Page.RollBackTransaction(sender)				
                bPageUnload = False
				Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              
			Finally
				DbUtils.EndTransaction 
			End Try
			
			
			If bPageUnload Then ' no unhandled error
				Me.Page.ShouldSaveControlsToSession = True
				
				
				Me.Page.Response.Redirect(url)                
					
			Elseif returnValue IsNot Nothing AndAlso Not bPageUnload Then
				Me.Page.ShouldSaveControlsToSession = True
				Me.Page.CloseWindow(True)				
			End If
                                       
        End Sub
		Public Overridable Sub OrdersRowViewButton_Click(sender As Object, args As ImageClickEventArgs)
            
            ' Builds the view-page URL with the same two-pass token resolution, transaction
            ' handling and redirect rules as the copy button.
            Dim url As String = "../Orders/ShowOrders.aspx?Orders={PK}"            
			Dim bPageUnload As Boolean = True
			Dim returnValue As String = Nothing
			Try
				DbUtils.StartTransaction 
				url = Me.ModifyRedirectUrl(url, "",false)
				url = Me.Page.ModifyRedirectUrl(url, "", false)
				Me.Page.CommitTransaction(sender)
			Catch ex As Exception
				
				Me.Page.RollBackTransaction(sender)				
                bPageUnload = False
				Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              
			Finally
				DbUtils.EndTransaction 
			End Try
			
			
			If bPageUnload Then ' no unhandled error
				Me.Page.ShouldSaveControlsToSession = True
				
				
				Me.Page.Response.Redirect(url)                
					
			Elseif returnValue IsNot Nothing AndAlso Not bPageUnload Then
				Me.Page.ShouldSaveControlsToSession = True
				Me.Page.CloseWindow(True)				
			End If
                                       
        End Sub
		 
		''' <summary>
		''' Opens the customer page for this order; the token names this row and a foreign-key
		''' relation, so the customer key is taken from the order record rather than from the link
		''' text.
		''' </summary>
		Public Overridable Sub CustomerID_Click(sender As Object, args As EventArgs)
                        
            ' Redirect to another page.
            Dim url As String = "../Customers/ShowCustomers.aspx?Customers={OrdersTableControlRow:FK:CustomersOrders}"          
                
			Dim bPageUnload As Boolean = True
			Dim returnValue As String = Nothing
			Try
				DbUtils.StartTransaction 
				' Fails, and so skips the redirect, when the order record cannot be retrieved,
				' because the URL contains a brace token.
				url = Me.ModifyRedirectUrl(url, "",false)
				url = Me.Page.ModifyRedirectUrl(url, "", false)
				Me.Page.CommitTransaction(sender)
			Catch ex As Exception
				
				Me.Page.RollBackTransaction(sender)				
                bPageUnload = False
				Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              
			Finally
				DbUtils.EndTransaction 
			End Try
			
			
			If bPageUnload Then ' no unhandled error
				Me.Page.ShouldSaveControlsToSession = True
				
				
				Me.Page.Response.Redirect(url)                
					
			Elseif returnValue IsNot Nothing AndAlso Not bPageUnload Then
				Me.Page.ShouldSaveControlsToSession = True
				Me.Page.CloseWindow(True)				
			End If
                           
        End Sub

#End Region

		''' <summary>
		''' Shadows the base Page property with the application page type, so members such as
		''' GetResourceValue, ErrorOnPage and CommitTransaction can be called directly; the cast
		''' throws if the control is hosted on another page type.
		''' </summary>
		public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
			Get
				Return CType(MyBase.Page,ValraNix.UI.BaseApplicationPage)
			End Get
		End Property
	
    End Class
#End Region

    
End Namespace
