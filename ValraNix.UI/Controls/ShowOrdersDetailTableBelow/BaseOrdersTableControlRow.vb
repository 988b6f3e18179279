' Shows one order as a row of a table and wires up that row's buttons. LoadData fetches the order
' by the key held in view state, or makes a blank record when there is no key. DataBind then fills
' each cell from that record and writes the record's key back to view state. The click handlers
' redirect to other order or customer pages, delete the order, or mark this row as selected and
' reset the details table. SaveData and Delete set DataChanged and ResetData on the parent
' OrdersTableControl. The PreRender handler reloads and rebinds whenever its own flags say the
' data is stale.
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

  
Namespace Controls.ShowOrdersDetailTableBelow

#Region "Section 1: Do not modify this section."

''' <summary>
''' Base row class for the orders table. Each request it goes through Load (wires handlers), then
''' event handlers, then PreRender (LoadData followed by DataBind when flagged). RecordUniqueId is
''' the only record identity that survives postbacks.
''' </summary>
Public Class BaseOrdersTableControlRow
        Inherits ValraNix.UI.BaseApplicationRecordControl


        ''' <summary>
        ''' Empty hook bound to Init so that a derived class can override it without adding its own
        ''' Handles clause.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
  
        End Sub
#End Region

#Region "Section 2: Do not modify this section."

        ' To customize, override this method in OrdersTableControlRow.
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
            Me.Page.LoadFocusScripts(Me)
        
            ' Returning false from the client onClick cancels the postback, so
            ' OrdersRowDeleteButton_Click only runs after the user confirms the localized prompt.
            Me.OrdersRowDeleteButton.Attributes.Add("onClick", "return (confirm('" & Me.Page.GetResourceValue("DeleteRecordConfirm", "ValraNix") & "'));")
            ' Handlers are attached again on every Load because the controls are rebuilt on each
            ' request, and a click event on a postback only fires if its handler is attached by
            ' then.
            AddHandler Me.OrdersRowCopyButton.Click, AddressOf OrdersRowCopyButton_Click
            AddHandler Me.OrdersRowDeleteButton.Click, AddressOf OrdersRowDeleteButton_Click
            AddHandler Me.OrdersRowEditButton.Click, AddressOf OrdersRowEditButton_Click
            AddHandler Me.OrdersRowUpdatePanelsButton.Click, AddressOf OrdersRowUpdatePanelsButton_Click
            AddHandler Me.OrdersRowViewButton.Click, AddressOf OrdersRowViewButton_Click
            AddHandler Me.CustomerID.Click, AddressOf CustomerID_Click
        
        End Sub
  
        ''' <summary>
        ''' Must run before DataBind. A blank or missing key yields a fresh OrdersRecord rather than
        ''' a lookup, so DataBind then shows column defaults for an unsaved row.
        ''' </summary>
        Overridable Sub LoadData() 
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
        
            Else
                Me.DataSource = New OrdersRecord()
            
            End If
      
        
        End Sub

        ''' <summary>
        ''' Binds the base class first, then calls each Set method to fill its cell, and finally
        ''' recomputes IsNewRecord and RecordUniqueId from the record that was just displayed.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Leaving early here also skips the IsNewRecord reset below, so the flag keeps
                ' whatever value view state restored.
                Return
            End If

        
            ' Call the Set methods for each controls on the panel
            
            SetCreatedOn()
            SetCreatedOnLabel()
            SetCustomerID()
            SetEmployeeID()
            SetFreight()
            SetOrderDate()
            SetRequiredDate()
            SetShipAddress()
            SetShipName()
            SetShippedDate()
            SetShipVia()
            SetUpdatedOn()
            SetUpdatedOnLabel()
        
		

            ' setting IsNewRecord property
            IsNewRecord = True

            ' IsNewRecord starts at True on every bind and turns False only for a record the data
            ' layer reports as created.
            If Me.DataSource.IsCreated Then
                IsNewRecord = False
            
                ' The key is stored as XML in view state. LoadData, GetRecord and Delete read it
                ' on later postbacks, when DataSource is empty again.
                RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        
        End Sub

        
        ''' <summary>
        ''' Each Set method follows the same steps. If the field has a value, it is formatted and
        ''' HTML-encoded. Otherwise the column's default value is formatted. A blank result becomes
        ''' a non-breaking space so the table cell keeps its height. Here "d" is the .NET short-date
        ''' pattern, so the output follows the current culture.
        ''' </summary>
        Public Overridable Sub SetCreatedOn()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.CreatedOnSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.CreatedOn, "d")
                
                    ' A Literal renders its Text as raw markup, so encoding keeps characters such
                    ' as "<" in stored data from being read as HTML (it becomes "&lt;").
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.CreatedOn.Text = formattedValue
            Else
                ' The default-value branch is not HTML-encoded, unlike the specified-value branch
                ' above.
                Me.CreatedOn.Text = OrdersTable.CreatedOn.Format(OrdersTable.CreatedOn.DefaultValue, "d")
            End If
            ' The placeholder is assigned after encoding so that it renders as a space rather than
            ' the visible text "&nbsp;".
            If Me.CreatedOn.Text Is Nothing OrElse Me.CreatedOn.Text.Trim = "" Then
                Me.CreatedOn.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' Fills the text of the customer link button, whose click is handled by CustomerID_Click.
        ''' This setter has no blank-to-space step, so an empty value leaves the link text empty.
        ''' </summary>
        Public Overridable Sub SetCustomerID()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.CustomerIDSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.CustomerID)
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.CustomerID.Text = formattedValue
            Else
                Me.CustomerID.Text = OrdersTable.CustomerID.Format(OrdersTable.CustomerID.DefaultValue)
            End If
            
        End Sub
  
        ''' <summary>
        ''' Same steps as SetCreatedOn, except no format string is passed, so the column's own
        ''' formatting decides the output.
        ''' </summary>
        Public Overridable Sub SetEmployeeID()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.EmployeeIDSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.EmployeeID)
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.EmployeeID.Text = formattedValue
            Else
                Me.EmployeeID.Text = OrdersTable.EmployeeID.Format(OrdersTable.EmployeeID.DefaultValue)
            End If
            If Me.EmployeeID.Text Is Nothing OrElse Me.EmployeeID.Text.Trim = "" Then
                Me.EmployeeID.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' The format string has two sections, one for positive and one for negative values. For
        ''' example, 1234.5 gives "$1,234.50" and -12.3 gives "($12.30)".
        ''' </summary>
        Public Overridable Sub SetFreight()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.FreightSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.Freight.Text = formattedValue
            Else
                Me.Freight.Text = OrdersTable.Freight.Format(OrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
            End If
            If Me.Freight.Text Is Nothing OrElse Me.Freight.Text.Trim = "" Then
                Me.Freight.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' No explicit format is passed, so the date is shown in whatever form the column's Format
        ''' produces. It is encoded and given a placeholder like the other Literal cells.
        ''' </summary>
        Public Overridable Sub SetOrderDate()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.OrderDateSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.OrderDate)
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.OrderDate.Text = formattedValue
            Else
                Me.OrderDate.Text = OrdersTable.OrderDate.Format(OrdersTable.OrderDate.DefaultValue)
            End If
            If Me.OrderDate.Text Is Nothing OrElse Me.OrderDate.Text.Trim = "" Then
                Me.OrderDate.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' Same flow as SetOrderDate, applied to the required-by date.
        ''' </summary>
        Public Overridable Sub SetRequiredDate()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.RequiredDateSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.RequiredDate)
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.RequiredDate.Text = formattedValue
            Else
                Me.RequiredDate.Text = OrdersTable.RequiredDate.Format(OrdersTable.RequiredDate.DefaultValue)
            End If
            If Me.RequiredDate.Text Is Nothing OrElse Me.RequiredDate.Text.Trim = "" Then
                Me.RequiredDate.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' Free-text field, so the HTML encoding step matters most here.
        ''' </summary>
        Public Overridable Sub SetShipName()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.ShipNameSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipName)
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.ShipName.Text = formattedValue
            Else
                Me.ShipName.Text = OrdersTable.ShipName.Format(OrdersTable.ShipName.DefaultValue)
            End If
            If Me.ShipName.Text Is Nothing OrElse Me.ShipName.Text.Trim = "" Then
                Me.ShipName.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' Unshipped orders normally reach the default-value branch; if that yields blank text, the
        ''' cell shows the non-breaking space.
        ''' </summary>
        Public Overridable Sub SetShippedDate()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.ShippedDateSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShippedDate)
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.ShippedDate.Text = formattedValue
            Else
                Me.ShippedDate.Text = OrdersTable.ShippedDate.Format(OrdersTable.ShippedDate.DefaultValue)
            End If
            If Me.ShippedDate.Text Is Nothing OrElse Me.ShippedDate.Text.Trim = "" Then
                Me.ShippedDate.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' Shows the formatted ShipVia value as stored; no lookup of related records happens here.
        ''' </summary>
        Public Overridable Sub SetShipVia()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.ShipViaSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipVia)
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.ShipVia.Text = formattedValue
            Else
                Me.ShipVia.Text = OrdersTable.ShipVia.Format(OrdersTable.ShipVia.DefaultValue)
            End If
            If Me.ShipVia.Text Is Nothing OrElse Me.ShipVia.Text.Trim = "" Then
                Me.ShipVia.Text = "&nbsp;"
            End If
            
        End Sub
  
        ''' <summary>
        ''' Same as SetCreatedOn, using the short-date "d" pattern.
        ''' </summary>
        Public Overridable Sub SetUpdatedOn()

            
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.UpdatedOnSpecified) Then
                
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.UpdatedOn, "d")
                
                    formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                
                
                Me.UpdatedOn.Text = formattedValue
            Else
                Me.UpdatedOn.Text = OrdersTable.UpdatedOn.Format(OrdersTable.UpdatedOn.DefaultValue, "d")
            End If
            If Me.UpdatedOn.Text Is Nothing OrElse Me.UpdatedOn.Text.Trim = "" Then
                Me.UpdatedOn.Text = "&nbsp;"
            End If
            
        End Sub
  
#End Region


#Region "Section 3: You may modify this section."

        ''' <summary>
        ''' The formula is a quoted constant, so the label text does not depend on the record. The
        ''' result is assigned to the Label without encoding.
        ''' </summary>
        Public Overridable Sub SetCreatedOnLabel()
  
             Me.CreatedOnLabel.Text = Me.EvaluateFormula("""Created On:""", Nothing, Nothing)
        End Sub

   
        ''' <summary>
        ''' Assembles the shipping address from four formula results. Each field is encoded
        ''' separately and joined by raw markup, so the line break renders while field values cannot
        ''' add markup.
        ''' </summary>
        Public Overridable Sub SetShipAddress()
  
             ' Worked example: address "12 Main St", city "Lyon", country "France" and postal code
             ' "69001" give "12 Main St<br>Lyon ,France - 69001". Empty fields become "" through
             ' EvaluateFormula, so the separators still appear.
             Me.ShipAddress.Text = HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipAddress", Nothing, Nothing)) & "<br>" & _
                 HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipCity", Nothing, Nothing)) & " ," & _
                 HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipCountry", Nothing, Nothing)) & " - " & _
                 HttpUtility.HtmlEncode(Me.EvaluateFormula("ShipPostalCode", Nothing, Nothing))
        End Sub

         Public Overridable Sub SetUpdatedOnLabel()
  
             ' The formula joins a "<br>" string to the label text. The result is not encoded, so
             ' the label renders on a new line.
             Me.UpdatedOnLabel.Text = Me.EvaluateFormula("""<br>"" + ""Updated On: """, Nothing, Nothing)
        End Sub

#End Region


#Region "Section 4: Do not modify this section."

        ' Evaluates a formula after replacing the field names with their values. Only used in derived classes.
        Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
            ' Each call builds its own evaluator, so no state carries over between formulas. All
            ' callers in this class pass Nothing for both optional arguments, so they evaluate
            ' against this row's DataSource and use ToString.
            Dim evaluator As New FormulaEvaluator
            If dataSourceForEvaluate Is Nothing Then
                evaluator.DataSource = Me.DataSource
            Else
                evaluator.DataSource = dataSourceForEvaluate
            End If
            evaluator.CallingControl = Me
            
            Dim result As Object = evaluator.Evaluate(formula)
            If result Is Nothing Then
                ' A Nothing result becomes an empty string, so string concatenation in callers
                ' such as SetShipAddress never sees Nothing.
                Return ""
            End If
            If Not format Is Nothing Then
                ' Formatting is applied only when a format string is supplied; otherwise the raw
                ' value's ToString is returned.
                Return BaseFormulaUtils.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function


        ''' <summary>
        ''' Empty hook that Control_PreRender calls inside its transaction, before any reload.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
      
        End Sub

        ''' <summary>
        ''' Steps run in a fixed order: reload the record from the key, validate, copy UI values
        ''' into DataSource, then save only if something changed. The Get methods here are empty, so
        ''' values change only when an override copies UI input into DataSource.
        ''' </summary>
        Public Overridable Sub SaveData()
            LoadData()
            Me.Validate()
            Me.GetUIData()
            
                If Me.DataSource.IsAnyValueChanged Then
            
                    Me.DataSource.Save()
                
                    ' A save marks the parent table as changed and to be reset, so it reloads its
                    ' rows.
                    CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
                    CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
                End If
            
            ' These flags make this row's PreRender reload and rebind even when nothing was saved.
            Me.DataChanged = True
            Me.ResetData = True
            Dim childCtl4 As ValraNix.UI.Controls.ShowOrdersDetailTableBelow.Order_DetailsTableControl 
            ' The details table is searched for from the page root, not under this row, and its
            ' SaveData runs on every call, whether or not this order changed.
            childCtl4 = CType(MiscUtils.FindControlRecursively(Me.Page, "Order_DetailsTableControl"), ValraNix.UI.Controls.ShowOrdersDetailTableBelow.Order_DetailsTableControl)
            childCtl4.SaveData()
        
    
        End Sub

        ''' <summary>
        ''' Called by SaveData after Validate. The order of calls follows the columns. ShipAddress
        ''' has no Get method because its cell is built from a formula and is display-only.
        ''' </summary>
        Public Overridable Sub GetUIData()
            
            GetCreatedOn()
            GetCustomerID()
            GetEmployeeID()
            GetFreight()
            GetOrderDate()
            GetRequiredDate()
            GetShipName()
            GetShippedDate()
            GetShipVia()
            GetUpdatedOn()
        
        End Sub

   
        ''' <summary>
        ''' Empty hook. An override would copy the control's value into DataSource so that
        ''' IsAnyValueChanged can detect it.
        ''' </summary>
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
  
        Public Overridable Sub GetShipName()
        
        End Sub
  
        Public Overridable Sub GetShippedDate()
        
        End Sub
  
        Public Overridable Sub GetShipVia()
        
        End Sub
  
        Public Overridable Sub GetUpdatedOn()
        
        End Sub
  

        ''' <summary>
        ''' Returns Nothing; nothing in this class calls it.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        
            Return Nothing
        
        End Function

 

        ''' <summary>
        ''' Runs in SaveData before any data is read from the UI. An override that throws stops the
        ''' save before GetUIData and Save run.
        ''' </summary>
        Public Overridable Sub Validate()
            ' Add custom validation in the overridden Validate in the OrdersTableControlRow class.
        
  
        End Sub

        ''' <summary>
        ''' Unsaved rows have nothing to delete. Otherwise the XML key written by DataBind is parsed
        ''' back into a KeyValue and passed to the table's DeleteRecord.
        ''' </summary>
        Public Overridable Sub Delete()
      
            If Me.IsNewRecord() Then
                Return
            End If
            
      
            Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
      
             BaseOrdersTable.DeleteRecord(pkValue)
            
            ' Only the parent table is flagged. It reloads its rows, so the deleted row is dropped
            ' from the display.
            CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl).ResetData = True
                  
        End Sub

        ''' <summary>
        ''' All reloading happens here, after event handlers have run, so any changes they flagged
        ''' are visible in the same response. Exceptions are shown as a script alert, and
        ''' EndTransaction runs in every case.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Reload and rebind the data when it has changed or the page is refreshed.
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()

                ' When a button handler has set ErrorOnPage, the rebind is skipped so the row
                ' keeps what the user last saw. Otherwise it rebinds on a page refresh or when
                ' either flag is set.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
           
        End Sub
       
     
        ''' <summary>
        ''' Restores the two values SaveViewState wrote as strings. A missing or blank entry leaves
        ''' the defaults in place, so IsNewRecord stays True.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)

            MyBase.LoadViewState(savedState)
              
            Dim isNewRecord As String 
            isNewRecord = CType(Me.ViewState("IsNewRecord"), String)
            If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
                ' Boolean.Parse accepts the "True"/"False" text that IsNewRecord.ToString produces
                ' in SaveViewState.
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String 
            myCheckSum = CType(Me.ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                CheckSum = myCheckSum
            End If
              
         
        End Sub
      
        ''' <summary>
        ''' The values are written into ViewState before the base call, because the base call is
        ''' what persists ViewState.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState
        End Function
    
#End Region

  
        ''' <summary>
        ''' The {PK} token is resolved in two passes, first by this row and then by the page, inside
        ''' a transaction. If either pass throws, there is no redirect and the message is shown as
        ''' an alert.
        ''' </summary>
        Public Overridable Sub OrdersRowCopyButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
            ' The redirect will occur after the event has completed.
        
            Dim url As String = "../Orders/AddOrders.aspx?Orders={PK}"
            Dim shouldRedirect As Boolean = True
            Dim targetKey As String = Nothing
            
        
            Try
                DbUtils.StartTransaction()
                
                url = Me.ModifyRedirectUrl(url, "", False)
                url = Me.Page.ModifyRedirectUrl(url, "", False)
            
                Me.Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                ' Response.Redirect with its default arguments ends the response by throwing
                ' ThreadAbortException. It runs after the Try block, so that exception is not
                ' caught and reported as an error.
                Me.Page.Response.Redirect(url)
            ElseIf Not targetKey Is Nothing AndAlso Not shouldRedirect Then ' this occurs in a popup window
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
  
        ''' <summary>
        ''' The delete runs inside a transaction that is committed only when Delete returns
        ''' normally. Any exception rolls it back, sets ErrorOnPage and alerts the user.
        ''' </summary>
        Public Overridable Sub OrdersRowDeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Enclose all database retrieval/update code within a Transaction boundary
            Try
                BaseClasses.Utils.DbUtils.StartTransaction 
            
                ' Don't execute on page refresh
                If Not Me.Page.IsPageRefresh Then
                    ' The refresh check stops a browser refresh that resubmits the postback from
                    ' running the delete twice.
                    Delete()
                End If
    
                Page.CommitTransaction(sender)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
        End Sub
  
        Public Overridable Sub OrdersRowEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
            ' The redirect will occur after the event has completed.
        
            Dim url As String = "../Orders/EditOrders.aspx?Orders={PK}"
            Dim shouldRedirect As Boolean = True
            Dim targetKey As String = Nothing
            
        
            Try
                DbUtils.StartTransaction()
                
                url = Me.ModifyRedirectUrl(url, "", False)
                url = Me.Page.ModifyRedirectUrl(url, "", False)
            
                Me.Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf Not targetKey Is Nothing AndAlso Not shouldRedirect Then ' this occurs in a popup window
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
  
            ''' <summary>
            ''' Marks this row as the selected order. Its key is stored in session under the parent
            ''' table control, the row icons are swapped to highlight it, and the details table is
            ''' flagged and reset so it rebinds.
            ''' </summary>
            Public Overridable Sub OrdersRowUpdatePanelsButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
          
        
    
            Try
                BaseClasses.Utils.DbUtils.StartTransaction 
                Dim pkRecord As OrdersRecord
                Dim selectedRowID As New KeyValue
                pkRecord = Me.GetRecord()
                ' If OrderID has no value, the KeyValue stays empty and an empty key is still
                ' saved to session.
                If pkRecord.OrderIDSpecified Then
                
                    ' For an order with OrderID 10248, the key gets one element named by the
                    ' column's internal name with the value "10248".
                    selectedRowID.AddElement(OrdersTable.OrderID.InternalName, pkRecord.OrderID.ToString())
                End If
                Dim ctl As OrdersTableControl  = CType(MiscUtils.GetParentControlObject(Me, "OrdersTableControl"), OrdersTableControl)
                Me.SaveToSession(ctl, "selectedRowID", selectedRowID.ToXmlString)

                Dim ctlr As OrdersTableControlRow
                ' Every row is first reset to the normal icon; only this row then gets the
                ' highlighted icon.
                For Each ctlr In ctl.GetRecordControls()
                
                    ctlr.OrdersRowUpdatePanelsButton.ImageUrl = "../Images/icon_updatepanels.gif"
                Next ctlr
                OrdersRowUpdatePanelsButton.ImageUrl = "../Images/icon_updatepanels2.gif"

                Dim ctl0 As Order_DetailsTableControl
                ctl0 = CType(MiscUtils.FindControlRecursively(Me.Page, "Order_DetailsTableControl"), Order_DetailsTableControl)
                ' Setting DataChanged before ResetControl makes the details table treat its data
                ' as stale.
                ctl0.DataChanged = True
                ctl0.ResetControl()
                Page.CommitTransaction(sender)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
        End Sub
        ''' <summary>
        ''' Same redirect flow as the copy button, but to the order display page.
        ''' </summary>
        Public Overridable Sub OrdersRowViewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
            ' The redirect will occur after the event has completed.
        
            Dim url As String = "../Orders/ShowOrders.aspx?Orders={PK}"
            Dim shouldRedirect As Boolean = True
            Dim targetKey As String = Nothing
            
        
            Try
                DbUtils.StartTransaction()
                
                url = Me.ModifyRedirectUrl(url, "", False)
                url = Me.Page.ModifyRedirectUrl(url, "", False)
            
                Me.Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf Not targetKey Is Nothing AndAlso Not shouldRedirect Then ' this occurs in a popup window
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
  
        ''' <summary>
        ''' The brace token in this URL is replaced while ModifyRedirectUrl evaluates it against
        ''' this row's record. The rest of the flow is the same as the other redirect handlers.
        ''' </summary>
        Public Overridable Sub CustomerID_Click(ByVal sender As Object, ByVal args As EventArgs)
           
            ' The redirect will occur after the event has completed.
        
            Dim url As String = "../Customers/ShowCustomers.aspx?Customers={OrdersTableControlRow:FK:CustomersOrders}"
            Dim shouldRedirect As Boolean = True
            Dim targetKey As String = Nothing
            
        
            Try
                DbUtils.StartTransaction()
                
                url = Me.ModifyRedirectUrl(url, "", False)
                url = Me.Page.ModifyRedirectUrl(url, "", False)
            
                Me.Page.CommitTransaction(sender)
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            ElseIf Not targetKey Is Nothing AndAlso Not shouldRedirect Then ' this occurs in a popup window
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.CloseWindow(True)
            End If
        End Sub
  

        ''' <summary>
        ''' Exposes the Hashtable created with the field below; nothing in this class reads or
        ''' writes its contents.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable

            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
                    
         End Property
         Private _PreviousUIData As New Hashtable
        
        ''' <summary>
        ''' Defaults to True. DataBind recomputes it, LoadViewState restores it, and Delete uses it
        ''' to skip unsaved rows.
        ''' </summary>
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return Me._IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                Me._IsNewRecord = value
            End Set
        End Property
        Private _IsNewRecord As Boolean = True

        ''' <summary>
        ''' Kept in a plain field and not in view state, so it is False at the start of every
        ''' request until a handler sets it.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal value As Boolean)
                Me._DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False

        ''' <summary>
        ''' Also per-request only. Control_PreRender treats it like DataChanged when deciding
        ''' whether to reload.
        ''' </summary>
        Public Overridable Property ResetData() As Boolean
            Get
                Return Me._ResetData
            End Get
            Set(ByVal value As Boolean)
                Me._ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = False
        
        ''' <summary>
        ''' Backed by view state, so the key survives postbacks, while DataSource is empty again at
        ''' the start of each request.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseOrdersTableControlRow_Rec"), String)
            End Get
            Set(Value As String)
                ViewState("BaseOrdersTableControlRow_Rec") = Value
            End Set
        End Property

        ' Set this property in the LoadData method in the OrdersTableControlRow to use a DataSource
        ' other that BaseTable.GetRecord or BaseTable.GetRecordByDataIdentifier.
        Public Property DataSource() As OrdersRecord
                
            Get
                Return Me._DataSource
            End Get
            Set(Value As OrdersRecord)
                Me._DataSource = value
            End Set
                
        End Property
        ''' <summary>
        ''' Set by LoadData or by the caller. GetRecord prefers it over a lookup by key.
        ''' </summary>
        Private _DataSource As OrdersRecord

        ''' <summary>
        ''' Round-tripped through view state by SaveViewState and LoadViewState; this class never
        ''' compares it.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(Value As String)
                Me._checkSum = Value
            End Set
        End Property
        Private _checkSum As String

        '  Methods to provide access to the first and last record controls
        ' and their paging information
        
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(value As Integer)
                Me._TotalPages = Value
            End Set
        End Property
        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are plain per-request fields with no view
        ''' state backing; nothing in this class reads them.
        ''' </summary>
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

  
        ' Base Properties 

        
        Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.Literal
            Get
                ' Each control property searches this row's control tree on every access, with no
                ' caching. The ID must match the markup, and a control of another type makes CType
                ' throw InvalidCastException.
                Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
  
        Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property
  
        Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property
  
        Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.Literal)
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
  
        ''' <summary>
        ''' Row selection checkbox; no method in this class reads it.
        ''' </summary>
        Public ReadOnly Property OrdersRecordRowSelection() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordRowSelection"), System.Web.UI.WebControls.CheckBox)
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
  
        ''' <summary>
        ''' The image of this button is swapped by OrdersRowUpdatePanelsButton_Click to show which
        ''' row is selected.
        ''' </summary>
        Public ReadOnly Property OrdersRowUpdatePanelsButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRowUpdatePanelsButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
  
        Public ReadOnly Property OrdersRowViewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersRowViewButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
  
        Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

  
        Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
  
        Public ReadOnly Property ShipName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
  
        Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
  
        Public ReadOnly Property ShipVia() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipVia"), System.Web.UI.WebControls.Literal)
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
        ''' Passes this row to the page, so tokens such as {PK} can be resolved against this row's
        ''' record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
            
        End Function
 
        ''' <summary>
        ''' Errors from GetRecord are swallowed, so a missing record only matters when the URL has a
        ''' token. For example, "../Orders/ShowOrders.aspx?Orders={PK}" with no record throws a
        ''' localized error, which the click handlers turn into an alert with no redirect.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As OrdersRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
            End If
            ' Calls the overload that takes a record, passing rec, which may be Nothing when the
            ' URL contains no brace.
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
        

        ''' <summary>
        ''' Returns the loaded DataSource when there is one. Otherwise it fetches by RecordUniqueId;
        ''' unlike LoadData, a blank but non-Nothing key is still passed to the lookup. It throws a
        ''' localized error when neither is available.
        ''' </summary>
        Public Overridable Function GetRecord() As OrdersRecord
            
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseOrdersTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
            
        End Function

    ''' <summary>
    ''' Hides the base Page property with the application page type, so members such as ErrorOnPage
    ''' and GetResourceValue can be used. A hosting page of another type makes the CType throw.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As ValraNix.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, ValraNix.UI.BaseApplicationPage)
            End Get
        End Property

    End Class

    
End Namespace
