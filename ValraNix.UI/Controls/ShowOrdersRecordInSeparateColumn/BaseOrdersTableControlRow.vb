' Shows one order as a row of an orders table and handles that row's buttons. LoadData picks the
' row's OrdersRecord: it fetches it by the key string kept in view state, or creates a new empty
' record. DataBind then writes each column as HTML-encoded literal text and loads and binds the
' embedded customers, employees and shippers record controls. The DataChanged and ResetData flags,
' set by SaveData and Delete, make PreRender run LoadData and DataBind again. Copy, edit and view
' clicks redirect to URLs whose {PK} placeholder is filled from this row's record. IsNewRecord and
' CheckSum travel between requests through SaveViewState and LoadViewState.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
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

Public Class BaseOrdersTableControlRow
        Inherits BaseApplicationRecordControl
        ''' <summary>
        ''' Holds a table that is only reachable through the PreviousUIData property.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable
        ''' <summary>
        ''' Starts True and becomes False only in DataBind, once the bound record exists in the
        ''' database. It is kept in view state so that Delete can still skip unsaved rows on a
        ''' postback.
        ''' </summary>
        Private _IsNewRecord As Boolean = True
        ''' <summary>
        ''' Set to True by SaveData. Any True value of this flag or ResetData makes PreRender reload
        ''' and rebind the row.
        ''' </summary>
        Private _DataChanged As Boolean = False
        Private _ResetData As Boolean = False
		
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
				
                
        End Sub
        
        ''' <summary>
        ''' Handlers added with AddHandler are not kept between requests, so they are attached again
        ''' on every Load, before ASP.NET raises postback click events.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
				
                
                        Me.Page.LoadFocusScripts(Me)
            ' Returning false from the browser confirm cancels the postback, so
            ' OrdersRowDeleteButton_Click never runs when the user declines.
            OrdersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")

                    AddHandler OrdersRowCopyButton.Click, AddressOf OrdersRowCopyButton_Click
                    AddHandler OrdersRowDeleteButton.Click, AddressOf OrdersRowDeleteButton_Click
                    AddHandler OrdersRowEditButton.Click, AddressOf OrdersRowEditButton_Click
                    AddHandler OrdersRowViewButton.Click, AddressOf OrdersRowViewButton_Click
        End Sub
	
        Public Overridable Sub LoadData()
            'Since this is a row in the table, the data for this row is loaded by the 
            'LoadData method of the BaseOrdersTableControl when the data for the entire
            'table is loaded.
            ' So as to use the DataSource on the CustomersRecordControl, marking DataChanged=true to ensure that 
            ' the CustomersRecordControl loads the DataSource.
            Dim CustomersRecordControlCtl As CustomersRecordControl
            ' The row template must contain a control with this ID, because the result is used
            ' without a check for Nothing. The same holds for the two lookups below.
            CustomersRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControl"), CustomersRecordControl)
            CustomersRecordControlCtl.DataChanged = True
		
            ' So as to use the DataSource on the EmployeesRecordControl, marking DataChanged=true to ensure that 
            ' the EmployeesRecordControl loads the DataSource.
            Dim EmployeesRecordControlCtl As EmployeesRecordControl
            EmployeesRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "EmployeesRecordControl"), EmployeesRecordControl)
            EmployeesRecordControlCtl.DataChanged = True
		
            ' So as to use the DataSource on the ShippersRecordControl, marking DataChanged=true to ensure that 
            ' the ShippersRecordControl loads the DataSource.
            Dim ShippersRecordControlCtl As ShippersRecordControl
            ShippersRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "ShippersRecordControl"), ShippersRecordControl)
            ShippersRecordControlCtl.DataChanged = True
		
            ' A key that is Nothing or only whitespace counts as missing, so the row falls back to
            ' a new record.
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
				
                ' The key is the XML string that DataBind stored, so each postback reloads the
                ' same record for this row.
                DataSource = BaseOrdersTable.GetRecord(RecordUniqueId, True)
		
                Return
            End If
		
            ' Since control is being rendered in "insert mode", get the default data.
            
            DataSource = New OrdersRecord()
		
        End Sub
		
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the
            ' database record for each row in the table.  It also calls the DataBind method of
            ' each of the embedded record controls, so that the data from related tables
            ' is set properly.
            
            
            ' Before the call to DataBind may assign event handler for the DropDowns that would 
            ' provide the Cascading DropDown behavior.
            MyBase.DataBind()
            
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record, the literals and the embedded controls keep whatever they showed
                ' before.
                Return
            End If
		
            ' Call a SetXXX method for each column in the table.
            
          SetCreatedOn()
          ' Each Set method writes only its own control, so the order of these calls does not
          ' change the result.
          SetCreatedOnLabel()
          SetFreight()
          SetOrderDate()
          SetOrderDateLabel()
          SetOrderStatus()
          SetRequiredDate()
          SetRequiredDateLabel1()
          SetShipDetails()
          SetShippedDate()
          SetShippedDateLabel()
          SetUpdatedOn()
          SetUpdatedOnLabel()
            ' Setup the state of the Delete logic.
            ' Note: Since the delete operation will recreate the row, do not put formatting logic after this code.
            ' Since the same logic is executed on a postback, do not put formatting logic here as it won't
            ' affect anything on the page.
            
        Dim LastPkValue As Integer
        ' The delete button's argument is always "1"; Delete finds its record through
        ' RecordUniqueId, not through this argument.
        LastPkValue = 1
            OrdersRowDeleteButton.CommandArgument = LastPkValue.ToString

            ' Setup UniqueId for the row.  This value is typically used to preserve selection of the row
            ' when the page is redirected to another page and back.
            ' Note: Do not put formatting logic here.
            Dim pkValue As String
            ' Reset on every bind so a row that is rebound to a record that does not exist yet is
            ' treated as new again.
            IsNewRecord = True
            If DataSource.IsCreated Then
                IsNewRecord = False
                ' This key string round-trips: LoadData passes it to GetRecord, and Delete turns
                ' it back into a KeyValue with XmlToKey.
                RecordUniqueId = DataSource.GetID.ToXmlString()
                
            End If
            
    
            ' Bind the buttons for CustomersRecordControl.
            Dim CustomersRecordControlCtl As CustomersRecordControl
            Dim CustomersRecordControlDS As CustomersRecord
			
            ' Initialised the flag to instruct if the embedded record control need to be displayed
            Dim ShowCustomersRecordControl As Boolean
            ShowCustomersRecordControl = False
			
            ' Call the LoadData method in case the DataSource has not been populated
            CustomersRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControl"), CustomersRecordControl)
            If CustomersRecordControlCtl IsNot Nothing Then
                
                ' The embedded control is loaded before it is bound, the same order PreRender uses
                ' for this row. When the control is absent from the template, it is skipped.
                CustomersRecordControlCtl.LoadData()
                CustomersRecordControlCtl.DataBind()
                
            End If
  		
            ' Bind the buttons for EmployeesRecordControl.
            Dim EmployeesRecordControlCtl As EmployeesRecordControl
            Dim EmployeesRecordControlDS As EmployeesRecord
			
            ' Initialised the flag to instruct if the embedded record control need to be displayed
            Dim ShowEmployeesRecordControl As Boolean
            ShowEmployeesRecordControl = False
			
            ' Call the LoadData method in case the DataSource has not been populated
            EmployeesRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "EmployeesRecordControl"), EmployeesRecordControl)
            If EmployeesRecordControlCtl IsNot Nothing Then
                
                EmployeesRecordControlCtl.LoadData()
                EmployeesRecordControlCtl.DataBind()
                
            End If
  		
            ' Bind the buttons for ShippersRecordControl.
            Dim ShippersRecordControlCtl As ShippersRecordControl
            Dim ShippersRecordControlDS As ShippersRecord
			
            ' Initialised the flag to instruct if the embedded record control need to be displayed
            Dim ShowShippersRecordControl As Boolean
            ShowShippersRecordControl = False
			
            ' Call the LoadData method in case the DataSource has not been populated
            ShippersRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "ShippersRecordControl"), ShippersRecordControl)
            If ShippersRecordControlCtl IsNot Nothing Then
                
                ShippersRecordControlCtl.LoadData()
                ShippersRecordControlCtl.DataBind()
                
            End If
  		
        End Sub
		
            
    ''' <summary>
    ''' A stored value is formatted with the short-date pattern "d" and HTML-encoded. A missing
    ''' value shows the column default in the same pattern. Blank text becomes a non-breaking space
    ''' so the cell is not empty.
    ''' </summary>
    Public Overridable Sub SetCreatedOn()
                   
          If(DataSource IsNot Nothing AndAlso DataSource.CreatedOnSpecified) Then
              Dim formattedValue As String = DataSource.Format(BaseOrdersTable.CreatedOn, "d")
              formattedValue = HttpUtility.HtmlEncode(formattedValue)
              Me.CreatedOn.Text = formattedValue
          Else		
            Me.CreatedOn.Text = BaseOrdersTable.CreatedOn.Format(BaseOrdersTable.CreatedOn.DefaultValue, "d") 
          End If
          ' A Literal renders its Text without encoding, which is why the stored value was encoded
          ' first and why "&nbsp;" arrives as markup.
          If(Me.CreatedOn.Text Is Nothing OrElse Me.CreatedOn.Text.Trim() = "") Then
              Me.CreatedOn.Text = "&nbsp;"
          End If
    End Sub
                  
    Public Overridable Sub SetFreight()
                   
          If(DataSource IsNot Nothing AndAlso DataSource.FreightSpecified) Then
              ' The two-section pattern shows positive amounts with a dollar sign and grouping,
              ' and negative amounts in parentheses. For example, 1234.5 becomes "$1,234.50" and
              ' -12 becomes "($12.00)".
              Dim formattedValue As String = DataSource.Format(BaseOrdersTable.Freight, "$#,##0.00;($#,##0.00)")
              formattedValue = HttpUtility.HtmlEncode(formattedValue)
              Me.Freight.Text = formattedValue
          Else		
            Me.Freight.Text = BaseOrdersTable.Freight.Format(BaseOrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)") 
          End If
          If(Me.Freight.Text Is Nothing OrElse Me.Freight.Text.Trim() = "") Then
              Me.Freight.Text = "&nbsp;"
          End If
    End Sub
                  
    Public Overridable Sub SetOrderDate()
                   
          If(DataSource IsNot Nothing AndAlso DataSource.OrderDateSpecified) Then
              ' No format argument is passed, so the column's own formatting applies. Encoding,
              ' the default fallback and the "&nbsp;" filler follow the same pattern as
              ' SetCreatedOn.
              Dim formattedValue As String = DataSource.Format(BaseOrdersTable.OrderDate)
              formattedValue = HttpUtility.HtmlEncode(formattedValue)
              Me.OrderDate.Text = formattedValue
          Else		
            Me.OrderDate.Text = BaseOrdersTable.OrderDate.Format(BaseOrdersTable.OrderDate.DefaultValue) 
          End If
          If(Me.OrderDate.Text Is Nothing OrElse Me.OrderDate.Text.Trim() = "") Then
              Me.OrderDate.Text = "&nbsp;"
          End If
    End Sub
                  
    Public Overridable Sub SetRequiredDate()
                   
          If(DataSource IsNot Nothing AndAlso DataSource.RequiredDateSpecified) Then
              ' Same steps as SetOrderDate, applied to the required date.
              Dim formattedValue As String = DataSource.Format(BaseOrdersTable.RequiredDate)
              formattedValue = HttpUtility.HtmlEncode(formattedValue)
              Me.RequiredDate.Text = formattedValue
          Else		
            Me.RequiredDate.Text = BaseOrdersTable.RequiredDate.Format(BaseOrdersTable.RequiredDate.DefaultValue) 
          End If
          If(Me.RequiredDate.Text Is Nothing OrElse Me.RequiredDate.Text.Trim() = "") Then
              Me.RequiredDate.Text = "&nbsp;"
          End If
    End Sub
                  
    Public Overridable Sub SetShippedDate()
                   
          If(DataSource IsNot Nothing AndAlso DataSource.ShippedDateSpecified) Then
              ' Same steps as SetOrderDate, applied to the shipped date.
              Dim formattedValue As String = DataSource.Format(BaseOrdersTable.ShippedDate)
              formattedValue = HttpUtility.HtmlEncode(formattedValue)
              Me.ShippedDate.Text = formattedValue
          Else		
            Me.ShippedDate.Text = BaseOrdersTable.ShippedDate.Format(BaseOrdersTable.ShippedDate.DefaultValue) 
          End If
          If(Me.ShippedDate.Text Is Nothing OrElse Me.ShippedDate.Text.Trim() = "") Then
              Me.ShippedDate.Text = "&nbsp;"
          End If
    End Sub
                  
    Public Overridable Sub SetUpdatedOn()
                   
          If(DataSource IsNot Nothing AndAlso DataSource.UpdatedOnSpecified) Then
              ' Same short-date pattern and blank handling as SetCreatedOn, applied to the update
              ' time.
              Dim formattedValue As String = DataSource.Format(BaseOrdersTable.UpdatedOn, "d")
              formattedValue = HttpUtility.HtmlEncode(formattedValue)
              Me.UpdatedOn.Text = formattedValue
          Else		
            Me.UpdatedOn.Text = BaseOrdersTable.UpdatedOn.Format(BaseOrdersTable.UpdatedOn.DefaultValue, "d") 
          End If
          If(Me.UpdatedOn.Text Is Nothing OrElse Me.UpdatedOn.Text.Trim() = "") Then
              Me.UpdatedOn.Text = "&nbsp;"
          End If
    End Sub
                  
        Public Overridable Sub SetCreatedOnLabel()
            ' The formula is a quoted string literal, so it always evaluates to the same text
            ' whatever the record holds.
            CreatedOnLabel.Text = Me.EvaluateFormula("""Created On:""", Nothing)
        End Sub
                  
        ''' <summary>
        ''' Left empty: the label keeps the text set in the markup.
        ''' </summary>
        Public Overridable Sub SetOrderDateLabel()
        End Sub
                  
    Public Overridable Sub SetOrderStatus()
                   
        ' DateTime.MinValue stands for "no date" in this formula. With no shipped date the status
        ' is "Pending". When shipped but with no required date, it is "Shipped". When shipped
        ' later than required, it is "Shipped after Required Date"; otherwise it is "Shipped". The
        ' result is always one of these fixed strings, so it is not encoded.
        OrderStatus.Text = Me.EvaluateFormula("IF( ShippedDate= DateTime.MinValue , ""Pending"", If(RequiredDate=DateTime.Minvalue,""Shipped"",  (IF(ShippedDate > RequiredDate, ""Shipped after Required Date"", ""Shipped""))))")
    End Sub
                  
        Public Overridable Sub SetRequiredDateLabel1()
        End Sub
                  
        Public Overridable Sub SetShipDetails()
            ' Each field is encoded on its own so that the "<br>" separators stay markup. Empty
            ' fields keep their separators. For example, city "Lyon", no region and country
            ' "France" give "Lyon, France - " followed by the postal code.
            ShipDetails.Text = HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipName")) & "<br>" & _
                HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipAddress")) & "<br>" & _
                HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipCity")) & "," & _
                HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipRegion")) & " " & _
                HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipCountry")) & " - " & _
                HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipPostalCode"))
        End Sub
                  
        Public Overridable Sub SetShippedDateLabel()
        End Sub
                  
        Public Overridable Sub SetUpdatedOnLabel()
            ' The two string literals join into "<br>Updated On: ". A Label does not encode its
            ' Text, so this starts a new line under the created-on text.
            UpdatedOnLabel.Text = Me.EvaluateFormula("""<br>"" + ""Updated On: """, Nothing)
        End Sub
		
        ''' <summary>
        ''' Builds a new evaluator on each call. It uses the row's record unless another record is
        ''' passed, and sets the calling control to this row. A result of Nothing becomes an empty
        ''' string. A format, when given, goes through BaseFormulaUtils.Format; otherwise the
        ''' result's ToString is used.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            Dim e As New FormulaEvaluator
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim objAns As Object = e.Evaluate(formula)
            If objAns Is Nothing Then
                Return ""
            Else
                If format IsNot Nothing Then
                    Return ValraNix.Data.BaseFormulaUtils.Format(objAns, format)
                Else
                    Return objAns.ToString
                End If
            End If
        End Function
	
        ''' <summary>
        ''' Empty here; PreRender calls it inside its transaction before any rebind.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub
	
        ''' <summary>
        ''' LoadData must come first: it replaces DataSource with a freshly fetched or new record,
        ''' and only then are Validate and GetUIData applied to it. Reordering these calls would
        ''' drop values read from the page.
        ''' </summary>
        Public Overridable Sub SaveData()
            'The SaveData method is called by the PreRender event handler to save the
            ' data from row back to the database.  It also calls the SaveData for any 
            ' embedded record controls so that the data from related tables is saved
            ' correctly.
            
            ' Reload the dataSource using current values from query string etc.
            
            LoadData()
		
            'The Validate method is called to ensure that all of the data entered on
            'the page conforms to the rules established in the Table Definition.
            Validate()
		
            ' The GetUIData method loads the data entered on the page
            ' into a databased based record.
            GetUIData()
		
            ' Save the data to the database
            
            If DataSource.IsAnyValueChanged Then
                ' The record is written only when some value changed. Only a real save forces the
                ' parent table to refetch.
                DataSource.Save()
			
                ' Since the DataSource has changed, force the table control to refetch
                ' data from the database.
                CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
                CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
            End If
		
            ' Set the DataChanged flags to alert the parent table control to reload the data from the database.
            ' Set DataChanged to True so that the DataSource of BaseOrdersTableControl will refetch the data.
            Me.DataChanged = True
            ' The ResetData flag is to instruct that record controls to reload the data  from DB or use the current data.
            Me.ResetData = True
            ' Save the data of the embedded CustomersRecordControl as well.
            Dim CustomersRecordControlCtl As CustomersRecordControl
            CustomersRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControl"), CustomersRecordControl)
            
            ' The embedded controls save after this row. Like LoadData, this requires each of them
            ' to exist in the template.
            CustomersRecordControlCtl.SaveData()
		
            ' Save the data of the embedded EmployeesRecordControl as well.
            Dim EmployeesRecordControlCtl As EmployeesRecordControl
            EmployeesRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "EmployeesRecordControl"), EmployeesRecordControl)
            
            EmployeesRecordControlCtl.SaveData()
		
            ' Save the data of the embedded ShippersRecordControl as well.
            Dim ShippersRecordControlCtl As ShippersRecordControl
            ShippersRecordControlCtl = CType(MiscUtils.FindControlRecursively(Me, "ShippersRecordControl"), ShippersRecordControl)
            
            ShippersRecordControlCtl.SaveData()
		
        End Sub
			
        ''' <summary>
        ''' Calls one Get method per editable column, all empty in this class. An override therefore
        ''' decides what reaches DataSource before SaveData checks IsAnyValueChanged.
        ''' </summary>
        Public Overridable Sub GetUIData()
            
            GetCreatedOn()
            GetFreight()
            GetOrderDate()
            GetRequiredDate()
            GetShippedDate()
            GetUpdatedOn()
                                
        End Sub
			
        Public Overridable Sub GetCreatedOn() 
                    
        End Sub
            
        Public Overridable Sub GetFreight() 
                    
        End Sub
            
        Public Overridable Sub GetOrderDate() 
                    
        End Sub
            
        Public Overridable Sub GetRequiredDate() 
                    
        End Sub
            
        Public Overridable Sub GetShippedDate() 
                    
        End Sub
            
        Public Overridable Sub GetUpdatedOn() 
                    
        End Sub
            
        ''' <summary>
        ''' Returns Nothing; this row is located by RecordUniqueId, not by a filter.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
			
            Return Nothing
        End Function
		
        Public Overridable Sub Validate()
		
        End Sub
	
      ''' <summary>
      ''' A new row has nothing in the database, so it returns without deleting. Otherwise the
      ''' stored XML key is turned back into a KeyValue, the record is deleted, and the parent table
      ''' is flagged to refetch so the row disappears on rebind.
      ''' </summary>
      Public Overridable Sub Delete()
		
            If Me.IsNewRecord Then
                Return
            End If
		
            Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
		
            BaseOrdersTable.DeleteRecord(pk)
		
            ' Set the DataChanged flags to alert the parent table control to reload the data from the database.
            ' Set DataChanged to True so that the DataSource of BaseOrdersTableControl will refetch the data.
            CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
            ' The ResetData flag is to instruct that record controls to reload the data  from DB or use the current data.
            CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
        End Sub
		
        ''' <summary>
        ''' Runs inside a transaction that the Finally block always ends. An exception only becomes
        ''' a browser alert; it does not propagate.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
          Try
            DbUtils.StartTransaction
            RegisterPostback()
    
            ' After a button handler sets ErrorOnPage, no reload happens, so the row keeps what it
            ' showed when the error occurred.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data in the event the original event handler
                ' caused a change in the data (such as sorting).
                LoadData()
                DataBind()
            End If
                        
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction 
        End Try
        End Sub
	
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            ' The text comes from SaveViewState as "True" or "False". A missing or blank value
            ' leaves IsNewRecord at its default of True.
            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim() <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If			
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim() <> "" Then
                Me.CheckSum = myCheckSum
            End If			
            
        End Sub
	
        Protected Overrides Function SaveViewState() As Object
                        
            ' The values are written before MyBase.SaveViewState runs. Values written after that
            ' call would not be part of the saved state.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function
        
        ''' <summary>
        ''' Fills the {PK} placeholder in two passes: first through this row's ModifyRedirectUrl,
        ''' then through the page. Both run inside a transaction. On failure the transaction is
        ''' rolled back, the error is shown as an alert and ErrorOnPage is set. The redirect happens
        ''' only when both passes succeed.
        ''' </summary>
        Public Overridable Sub OrdersRowCopyButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Dim url As String = "../Orders/AddOrders.aspx?Orders={PK}"
            
            Dim success As Boolean = True
            Dim redirectUrl As String = Nothing
            
            Try
                DbUtils.StartTransaction
                url = ModifyRedirectUrl(url, "",False)
                url = Me.Page.ModifyRedirectUrl(url, "",False)
                Me.Page.CommitTransaction(sender)
            Catch e As Exception
                'Rollback transaction                
                Page.RollBackTransaction(sender)
                success = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", e.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If success Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf redirectUrl IsNot Nothing AndAlso Not success Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
	
        ''' <summary>
        ''' When the page reports a refresh, Delete is skipped, so a resubmitted request does not
        ''' delete a second time. Errors roll back the transaction and set ErrorOnPage, which also
        ''' stops PreRender from reloading.
        ''' </summary>
        Public Overridable Sub OrdersRowDeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
                DbUtils.StartTransaction
        
                If Not Me.Page.IsPageRefresh Then
        
                    Me.Delete()
        
                End If
                Me.Page.CommitTransaction(sender)
            Catch e As Exception
                'Rollback transaction                
                Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", e.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
        ''' <summary>
        ''' Same flow as the copy button, with the edit page as the target.
        ''' </summary>
        Public Overridable Sub OrdersRowEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
            
            Dim success As Boolean = True
            Dim redirectUrl As String = Nothing
            
            Try
                DbUtils.StartTransaction
                url = ModifyRedirectUrl(url, "",False)
                url = Me.Page.ModifyRedirectUrl(url, "",False)
                Me.Page.CommitTransaction(sender)
            Catch e As Exception
                'Rollback transaction                
                Page.RollBackTransaction(sender)
                success = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", e.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If success Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf redirectUrl IsNot Nothing AndAlso Not success Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
	
        ''' <summary>
        ''' Same flow as the copy button, with the read-only order page as the target.
        ''' </summary>
        Public Overridable Sub OrdersRowViewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Dim url As String = "../Orders/ShowOrders.aspx?Orders={PK}"
            
            Dim success As Boolean = True
            Dim redirectUrl As String = Nothing
            
            Try
                DbUtils.StartTransaction
                url = ModifyRedirectUrl(url, "",False)
                url = Me.Page.ModifyRedirectUrl(url, "",False)
                Me.Page.CommitTransaction(sender)
            Catch e As Exception
                'Rollback transaction                
                Page.RollBackTransaction(sender)
                success = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", e.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If success Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf redirectUrl IsNot Nothing AndAlso Not success Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
	
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
			
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return Me._IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                Me._IsNewRecord = value
            End Set
        End Property
	
        Public Overridable Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
	
        Public Overridable Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stored in view state under a key specific to this class, so the record key survives
        ''' postbacks even though DataSource does not.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseOrdersTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseOrdersTableControlRow_Rec") = value
            End Set
        End Property
            
        ''' <summary>
        ''' A plain field that is not kept in view state. LoadData rebuilds it on each request that
        ''' needs it.
        ''' </summary>
        Public Property DataSource() As OrdersRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As OrdersRecord)
                Me._DataSource = value
            End Set
        End Property
                
        Private _DataSource As OrdersRecord
        Private _checkSum As String
        ''' <summary>
        ''' Round-trips through view state together with IsNewRecord.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
        
    
        Private _TotalPages As Integer
        Private _PageIndex As Integer 
        Private _DisplayLastPage As Boolean 				
            
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = Value
            End Set
        End Property
            
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = Value
            End Set
        End Property
            
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = Value
            End Set
        End Property
            
      
        ''' <summary>
        ''' Each accessor searches this row's control tree on every call. The cast of a missing
        ''' control yields Nothing.
        ''' </summary>
        Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Label
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Label)
                      End Get
                    End Property
        Public ReadOnly Property CustomersRecordControl() As CustomersRecordControl
                Get
                        Return CType(MiscUtils.FindControlRecursively(Me, "CustomersRecordControl"), CustomersRecordControl)
                End Get
                    End Property
        Public ReadOnly Property EmployeesRecordControl() As EmployeesRecordControl
                Get
                        Return CType(MiscUtils.FindControlRecursively(Me, "EmployeesRecordControl"), EmployeesRecordControl)
                End Get
                    End Property
        Public ReadOnly Property Freight() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Label
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Label)
                      End Get
                    End Property
        Public ReadOnly Property OrdersRecordRowSelection() As CheckBox
                    Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordRowSelection"), CheckBox)
                    End Get
                    End Property
        Public ReadOnly Property OrdersRowCopyButton() As System.Web.UI.WebControls.ImageButton
                    Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRowCopyButton"), System.Web.UI.WebControls.ImageButton)
                    End Get
                    End Property
        Public ReadOnly Property OrdersRowDeleteButton() As System.Web.UI.WebControls.ImageButton
                    Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRowDeleteButton"), System.Web.UI.WebControls.ImageButton)
                    End Get
                    End Property
        Public ReadOnly Property OrdersRowEditButton() As System.Web.UI.WebControls.ImageButton
                    Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRowEditButton"), System.Web.UI.WebControls.ImageButton)
                    End Get
                    End Property
        Public ReadOnly Property OrdersRowViewButton() As System.Web.UI.WebControls.ImageButton
                    Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRowViewButton"), System.Web.UI.WebControls.ImageButton)
                    End Get
                    End Property
        Public ReadOnly Property OrderStatus() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrderStatus"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property RequiredDateLabel1() As System.Web.UI.WebControls.Label
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel1"), System.Web.UI.WebControls.Label)
                      End Get
                    End Property
        Public ReadOnly Property ShipDetails() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "ShipDetails"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Label
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Label)
                      End Get
                    End Property
        Public ReadOnly Property ShippersRecordControl() As ShippersRecordControl
                Get
                        Return CType(MiscUtils.FindControlRecursively(Me, "ShippersRecordControl"), ShippersRecordControl)
                End Get
                    End Property
        Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.Literal
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.Literal)
                      End Get
                    End Property
        Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.Label
                      Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.Label)
                      End Get
                    End Property
  
        ''' <summary>
        ''' Hands the URL, argument and encryption flag to the page's EvaluateExpressions unchanged,
        ''' passing this row as the control.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        ''' <summary>
        ''' Any failure to get the record is swallowed, leaving rec as Nothing. An error is thrown
        ''' only when the URL still contains "{". For example, "EditOrders.aspx?Orders={PK}" with no
        ''' record throws, while a URL without braces passes through.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As OrdersRecord = Nothing
            Try
                rec = GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' An already loaded DataSource is returned first. Otherwise the record is fetched by its
        ''' stored key, and with no key a localized error is thrown.
        ''' </summary>
        Public Overridable Function GetRecord() As OrdersRecord
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If
            If RecordUniqueId IsNot Nothing Then
                Return BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
                End If
            ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
        End Function
      ''' <summary>
      ''' Gives typed access to members such as ErrorOnPage and GetResourceValue. DirectCast throws
      ''' when the hosting page is not a BaseApplicationPage.
      ''' </summary>
      Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                    Return DirectCast(MyBase.Page,BaseApplicationPage)
                End Get
            End Property
End Class
  
End Namespace
