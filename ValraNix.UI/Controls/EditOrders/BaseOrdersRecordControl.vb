' Edits one order on a web page. LoadData fetches the order by the key held in view state or by
' the Orders query-string value. DataBind copies its fields into text boxes and three drop-down
' lists, then loads and binds the nested order-details table. SaveData parses the controls back
' into the record, saves it, then saves the details table. Control_PreRender reloads and rebinds
' inside a database transaction after a save or on a page refresh, and because only the key and
' new-record flag survive postbacks in view state, LoadData must set DataSource again each
' request.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Caching
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports ValraNix.Business
Imports ValraNix.Data

Imports BaseClasses.Utils
#End Region


Namespace Controls.EditOrders

#Region "Section 1: Do not modify this section."

Public Class BaseOrdersRecordControl
        Inherits ValraNix.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Handles the base Init event but does nothing here; derived controls can override it.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        ''' <summary>
        ''' Attaches the change handlers on every Load, because delegates added with AddHandler are
        ''' not kept between requests. Each target is found by ID through the control properties, so
        ''' every one of these controls must exist in the tree by now, or AddHandler on Nothing
        ''' throws a NullReferenceException.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            AddHandler Me.CustomerID.SelectedIndexChanged, AddressOf CustomerID_SelectedIndexChanged
            AddHandler Me.EmployeeID.SelectedIndexChanged, AddressOf EmployeeID_SelectedIndexChanged
            AddHandler Me.ShipVia.SelectedIndexChanged, AddressOf ShipVia_SelectedIndexChanged
            AddHandler Me.Freight.TextChanged, AddressOf Freight_TextChanged
            AddHandler Me.OrderDate.TextChanged, AddressOf OrderDate_TextChanged
            AddHandler Me.RequiredDate.TextChanged, AddressOf RequiredDate_TextChanged
            AddHandler Me.ShipAddress.TextChanged, AddressOf ShipAddress_TextChanged
            AddHandler Me.ShipCity.TextChanged, AddressOf ShipCity_TextChanged
            AddHandler Me.ShipCountry.TextChanged, AddressOf ShipCountry_TextChanged
            AddHandler Me.ShipName.TextChanged, AddressOf ShipName_TextChanged
            AddHandler Me.ShippedDate.TextChanged, AddressOf ShippedDate_TextChanged
            AddHandler Me.ShipPostalCode.TextChanged, AddressOf ShipPostalCode_TextChanged
            AddHandler Me.ShipRegion.TextChanged, AddressOf ShipRegion_TextChanged
            AddHandler Me.UpdatedOn.TextChanged, AddressOf UpdatedOn_TextChanged

        End Sub
        
        ''' <summary>
        ''' Sets DataSource by one of three routes: the key already held in RecordUniqueId, a query
        ''' built from the URL by CreateWhereClause, or a blank OrdersRecord when no query should
        ''' run. Along the way it shows or hides the panel with ID OrdersRecordControlPanel to match
        ''' whether a record is available.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into the DataSource object
            
            If Not (RecordUniqueId Is Nothing) AndAlso RecordUniqueId.Trim <> "" Then
              ' A stored key wins over the URL. Once DataBind has recorded the key of a created
              ' record, later postbacks reload from it here and never read the query string again.
              Me.DataSource = OrdersTable.GetRecord(RecordUniqueId, True)
              Return
            End If
                   
            ' CreateWhereClause throws when the Orders query-string value is missing or blank, so
            ' a page opened without it fails here rather than showing an empty form.
            Dim wc As WhereClause = CreateWhereClause()
            
            ' The panel is searched for anywhere below this control. It is made visible first and
            ' hidden again only on the no-query and no-row paths below.
            Dim wcPanel As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"),System.Web.UI.WebControls.Panel)
            If wcPanel IsNot Nothing Then
                wcPanel.Visible = True
            End If
            
            ' A Nothing clause, or one with RunQuery off, means no lookup. The control then holds
            ' an unsaved OrdersRecord, so the Set and Get methods still have a record to work
            ' with.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' Initialize an empty instance 
                Me.DataSource = new OrdersRecord()
                  
                If wcPanel IsNot Nothing Then
                  wcPanel.Visible = False
                End If
                Return
            End If
                   
            ' Load the data from the database               
            Dim recList() As OrdersRecord = OrdersTable.GetRecords(wc, Nothing, 0, 2)
            
            ' If no records, Set the DataSource to the new record details panel and exit
            If recList.Length = 0 Then
              ' GetRecords above asks for page 0 with at most two rows, and only the first row is
              ' ever used. With no rows, RunQuery is cleared on the clause, and DataSource keeps
              ' whatever value it had before this call.
              wc.RunQuery = False
              If wcPanel IsNot Nothing Then
                    ' Hiding the panel here also makes SaveData return early, so nothing is saved
                    ' for an order the URL did not find.
                    wcPanel.Visible = False
                    Return
              End If
            Else
              ' Initialize the page's current record
              Me.DataSource = OrdersTable.GetRecord(recList(0).GetID().ToXmlString(), true)
            End If
            
        End Sub
        
        ''' <summary>
        ''' Copies DataSource into the UI. The base binding runs first, then every field setter with
        ''' its label hook in a fixed order, then the new-record flag and stored key are updated.
        ''' The order-details table control is loaded and bound last. With no DataSource it stops
        ''' after the base binding, leaving the fields and details table untouched.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the current record
            ' so that they may be displayed on the page for the user to see.
            
            MyBase.DataBind()
            
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Exit Sub
            End If
            
            ' Call the Set methods for each controls on the panel
            Me.SetCustomerID()
            ' Each field setter is paired with a label hook that is empty in this class and may be
            ' overridden by a derived control.
            Me.SetCustomerIDLabel()
            Me.SetEmployeeID()
            Me.SetEmployeeIDLabel()
            Me.SetFreight()
            Me.SetFreightLabel()
            Me.SetOrderDate()
            Me.SetOrderDateLabel()
            Me.SetRequiredDate()
            Me.SetRequiredDateLabel()
            Me.SetShipAddress()
            Me.SetShipAddressLabel()
            Me.SetShipCity()
            Me.SetShipCityLabel()
            Me.SetShipCountry()
            Me.SetShipCountryLabel()
            Me.SetShipName()
            Me.SetShipNameLabel()
            Me.SetShippedDate()
            Me.SetShippedDateLabel()
            Me.SetShipPostalCode()
            Me.SetShipPostalCodeLabel()
            Me.SetShipRegion()
            Me.SetShipRegionLabel()
            Me.SetShipVia()
            Me.SetShipViaLabel()
            Me.SetUpdatedOn()
            Me.SetUpdatedOnLabel()
            
      ' IsNewRecord is reset to True on every bind and cleared only when DataSource.IsCreated is
      ' true. A blank record from LoadData therefore keeps it True, and Delete then does nothing.
      Me.IsNewRecord = True
      
      If Me.DataSource.IsCreated Then
          Me.IsNewRecord = False
          ' Storing the key in view state makes the next postback's LoadData reload this same
          ' record through RecordUniqueId instead of re-reading the URL.
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
      End If

        ' Load data for each record and table UI control.
        ' Ordering is important because child controls get 
        ' their parent ids from their parent UI controls.
        
            
        Dim Order_DetailsTableControlControl As Order_DetailsTableControl = DirectCast(MiscUtils.FindControlRecursively(Page, "Order_DetailsTableControl"), Order_DetailsTableControl)
        
        ' hasSearchParams is fixed at False, so the details table is reset below only when
        ' Page.IsPageRefresh is true.
        Dim hasSearchParams As Boolean = False
        
      If hasSearchParams OrElse Page.IsPageRefresh Then
      ' put code to reset/ intialize any grid search params if present.
            
            Order_DetailsTableControlControl.ResetControl()
      End If
      ' Tell the Order_Details record list user control to load its own data.
        
          Order_DetailsTableControlControl.LoadData()
      ' Now tell the Order_Details record list user control to databind.
        
          Order_DetailsTableControlControl.DataBind()
          
        End Sub
        
        ''' <summary>
        ''' Chooses what the customer list selects: the record's own CustomerID when it has one,
        ''' nothing for a created record whose CustomerID is not set, and the column default for a
        ''' record not yet created. Every branch rebuilds the whole list with up to 100 customer
        ''' rows.
        ''' </summary>
        Public Overridable Sub SetCustomerID()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CustomerIDSpecified Then
                
                Me.PopulateCustomerIDDropDownList(Me.DataSource.CustomerID, 100)
        
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
            
                ' Select the default value
                
                Me.PopulateCustomerIDDropDownList(Nothing, 100)
        
            Else
                
                ' Only a record that is not yet created reaches this branch, so a blank new order
                ' opens with the column's default customer selected when that default matches an
                ' entry or an existing customer key.
                Me.PopulateCustomerIDDropDownList(OrdersTable.CustomerID.DefaultValue, 100)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Works like SetCustomerID, except the numeric EmployeeID is converted with ToString so it
        ''' can match the list item values, which PopulateEmployeeIDDropDownList also builds with
        ''' ToString.
        ''' </summary>
        Public Overridable Sub SetEmployeeID()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployeeIDSpecified Then
                
                Me.PopulateEmployeeIDDropDownList(Me.DataSource.EmployeeID.ToString(), 100)
        
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
            
                ' Select the default value
                
                Me.PopulateEmployeeIDDropDownList(Nothing, 100)
        
            Else
                
                Me.PopulateEmployeeIDDropDownList(OrdersTable.EmployeeID.DefaultValue, 100)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Shows freight as currency text. Under .NET custom numeric format rules, this two-section
        ''' pattern renders 1234.5 as $1,234.50 and -12 as ($12.00). The same pattern is applied to
        ''' the column default when the record has no freight value.
        ''' </summary>
        Public Overridable Sub SetFreight()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FreightSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.Freight, "$#,##0.00;($#,##0.00)")
                ' Format the currency value using a currency code.
                Me.Freight.Text = formattedValue
            
            Else
              
                Me.Freight.Text = OrdersTable.Freight.Format(OrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
        
            End If
            
        End Sub
        ''' <summary>
        ''' Fills the order date box with the record's date in the column's format, or with the
        ''' column default when no date is set.
        ''' </summary>
        Public Overridable Sub SetOrderDate()
            
            ' Adds a keyup handler calling a DateFormat script with the current culture's short
            ' date pattern. Single quotes are stripped because the pattern sits inside a
            ' single-quoted script argument, and it is lower-cased; for an en-US culture, M/d/yyyy
            ' becomes m/d/yyyy.
            Me.OrderDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.OrderDateSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.OrderDate)
                ' Format the date
                Me.OrderDate.Text = formattedValue
            
            Else
              
                Me.OrderDate.Text = OrdersTable.OrderDate.Format(OrdersTable.OrderDate.DefaultValue)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Uses the same keyup date helper and the same two-case fill as SetOrderDate, here for the
        ''' required date.
        ''' </summary>
        Public Overridable Sub SetRequiredDate()
            
            Me.RequiredDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RequiredDateSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.RequiredDate)
                ' Format the date
                Me.RequiredDate.Text = formattedValue
            
            Else
              
                Me.RequiredDate.Text = OrdersTable.RequiredDate.Format(OrdersTable.RequiredDate.DefaultValue)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Text fields use only two cases. A record without the value, whether new or already
        ''' created, shows the formatted column default rather than an empty box. The other ship
        ''' text setters below follow the same pattern.
        ''' </summary>
        Public Overridable Sub SetShipAddress()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipAddressSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipAddress)
                Me.ShipAddress.Text = formattedValue
            
            Else
              
                Me.ShipAddress.Text = OrdersTable.ShipAddress.Format(OrdersTable.ShipAddress.DefaultValue)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Same two-case fill as SetShipAddress, for the ship city.
        ''' </summary>
        Public Overridable Sub SetShipCity()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCitySpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCity)
                Me.ShipCity.Text = formattedValue
            
            Else
              
                Me.ShipCity.Text = OrdersTable.ShipCity.Format(OrdersTable.ShipCity.DefaultValue)
        
            End If
            
        End Sub
        Public Overridable Sub SetShipCountry()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCountrySpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipCountry)
                Me.ShipCountry.Text = formattedValue
            
            Else
              
                Me.ShipCountry.Text = OrdersTable.ShipCountry.Format(OrdersTable.ShipCountry.DefaultValue)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Same two-case fill as SetShipAddress, for the ship name.
        ''' </summary>
        Public Overridable Sub SetShipName()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipNameSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipName)
                Me.ShipName.Text = formattedValue
            
            Else
              
                Me.ShipName.Text = OrdersTable.ShipName.Format(OrdersTable.ShipName.DefaultValue)
        
            End If
            
        End Sub
        ''' <summary>
        ''' The shipped date gets the same keyup date helper and two-case fill as the order and
        ''' required dates.
        ''' </summary>
        Public Overridable Sub SetShippedDate()
            
            Me.ShippedDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShippedDateSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShippedDate)
                ' Format the date
                Me.ShippedDate.Text = formattedValue
            
            Else
              
                Me.ShippedDate.Text = OrdersTable.ShippedDate.Format(OrdersTable.ShippedDate.DefaultValue)
        
            End If
            
        End Sub
        Public Overridable Sub SetShipPostalCode()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipPostalCodeSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipPostalCode)
                Me.ShipPostalCode.Text = formattedValue
            
            Else
              
                Me.ShipPostalCode.Text = OrdersTable.ShipPostalCode.Format(OrdersTable.ShipPostalCode.DefaultValue)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Same two-case fill as SetShipAddress, for the ship region.
        ''' </summary>
        Public Overridable Sub SetShipRegion()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipRegionSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.ShipRegion)
                Me.ShipRegion.Text = formattedValue
            
            Else
              
                Me.ShipRegion.Text = OrdersTable.ShipRegion.Format(OrdersTable.ShipRegion.DefaultValue)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Mirrors SetEmployeeID. ShipVia is numeric and is converted with ToString so it can match
        ''' the ShipperID strings used as list values.
        ''' </summary>
        Public Overridable Sub SetShipVia()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipViaSpecified Then
                
                Me.PopulateShipViaDropDownList(Me.DataSource.ShipVia.ToString(), 100)
        
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
            
                ' Select the default value
                
                Me.PopulateShipViaDropDownList(Nothing, 100)
        
            Else
                
                Me.PopulateShipViaDropDownList(OrdersTable.ShipVia.DefaultValue, 100)
        
            End If
            
        End Sub
        ''' <summary>
        ''' Uses the standard G format, which is the current culture's short date plus long time.
        ''' The box is for display only, because GetUpdatedOn ignores it when saving.
        ''' </summary>
        Public Overridable Sub SetUpdatedOn()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UpdatedOnSpecified Then
              
                Dim formattedValue As String = Me.DataSource.Format(OrdersTable.UpdatedOn, "G")
                ' Format the date
                Me.UpdatedOn.Text = formattedValue
            
            Else
              
                Me.UpdatedOn.Text = OrdersTable.UpdatedOn.Format(OrdersTable.UpdatedOn.DefaultValue, "G")
        
            End If
            
        End Sub
        
        ''' <summary>
        ''' Label hooks, one per field, called by DataBind right after each field setter. Overriding
        ''' one lets a derived control fill that field's Literal caption.
        ''' </summary>
        Public Overridable Sub SetCustomerIDLabel()
            
        End Sub
        Public Overridable Sub SetEmployeeIDLabel()
            
        End Sub
        Public Overridable Sub SetFreightLabel()
            
        End Sub
        Public Overridable Sub SetOrderDateLabel()
            
        End Sub
        Public Overridable Sub SetRequiredDateLabel()
            
        End Sub
        Public Overridable Sub SetShipAddressLabel()
            
        End Sub
        Public Overridable Sub SetShipCityLabel()
            
        End Sub
        Public Overridable Sub SetShipCountryLabel()
            
        End Sub
        Public Overridable Sub SetShipNameLabel()
            
        End Sub
        Public Overridable Sub SetShippedDateLabel()
            
        End Sub
        Public Overridable Sub SetShipPostalCodeLabel()
            
        End Sub
        Public Overridable Sub SetShipRegionLabel()
            
        End Sub
        Public Overridable Sub SetShipViaLabel()
            
        End Sub
        Public Overridable Sub SetUpdatedOnLabel()
            
        End Sub
      
    
        ''' <summary>
        ''' Empty here; a derived control may override it. DataBind calls the method of the same
        ''' name on the details table control on a page refresh.
        ''' </summary>
        Public Overridable Sub ResetControl()
              
        End Sub
        
        ''' <summary>
        ''' Evaluates a formula with FormulaEvaluator against the given record, or against this
        ''' control's DataSource when none is passed, with this control set as the calling control.
        ''' A Nothing result becomes an empty string. Otherwise the result goes through
        ''' BaseFormulaUtils.Format when a format is given, or through ToString. The employee list,
        ''' for example, passes an employee record to get last name, comma and space, then first
        ''' name.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional format As String = Nothing) As String
            
            Dim oFE As New FormulaEvaluator()
            If dataSourceForEvaluate Is Nothing Then
              oFE.DataSource = CType(Me.DataSource, BaseClasses.Data.BaseRecord)
            Else
              oFE.DataSource = CType(dataSourceForEvaluate, BaseClasses.Data.BaseRecord)
            End If
            oFE.CallingControl = Me
            Dim o As Object = oFE.Evaluate(formula)
            
            If o Is Nothing Then
              Return ""
            End If
            
            If format IsNot Nothing Then
              Return ValraNix.Data.BaseFormulaUtils.Format(o, format)
            Else
              Return o.ToString()
            End If
            
        End Function
        
        ''' <summary>
        ''' Empty hook. Control_PreRender calls it inside the transaction before any reload, so an
        ''' override runs at that point.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
                       
        End Sub
        
        ''' <summary>
        ''' Rebuilds DataSource with LoadData, applies the posted control values onto it, writes it
        ''' only when a value changed, then saves the details table. LoadData must come first,
        ''' because DataSource is not kept across postbacks and the Get methods would otherwise have
        ''' no record to parse into.
        ''' </summary>
        Public Overridable Sub SaveData()
                   
            Me.LoadData()
            
            Dim selectedPanel as System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "OrdersRecordControlPanel"),System.Web.UI.WebControls.Panel)
            
            ' A missing panel counts as visible. A hidden panel, as left by LoadData when no row
            ' was found, makes the method return without saving this record or the details table.
            If IsNothing(selectedPanel) OrElse selectedPanel.Visible Then
              
                If IsNothing(Me.DataSource) Then
                  Return
                End If
              
                ' Validate runs before GetUIData, so an override can inspect the controls before
                ' any posted value reaches the record. Here it does nothing.
                Me.Validate()
                
                Me.GetUIData()
                
                ' Save is skipped when parsing left every value unchanged. The flags below are set
                ' either way, so Control_PreRender reloads and rebinds.
                If Me.DataSource.IsAnyValueChanged Then
                    Me.DataSource.Save()
                End If
                
                Me.DataChanged = True
                Me.ResetData = True
                          
            Else
                Return
            End If
            
                   
        Dim Order_DetailsTableControlControl As Order_DetailsTableControl = DirectCast(MiscUtils.FindControlRecursively(Page, "Order_DetailsTableControl"), Order_DetailsTableControl)
    
          ' The details table is saved only after this record's Save call has run, and only on the
          ' visible-panel path above.
          Order_DetailsTableControlControl.SaveData()

            
        End Sub
        
        ''' <summary>
        ''' Pulls each control's posted value into DataSource through the record's Parse method, one
        ''' field at a time in a fixed order. DataSource must already be set, as SaveData ensures,
        ''' because each Get method uses it without a check.
        ''' </summary>
        Public Overridable Sub GetUIData()
        
            Me.GetCustomerID()
            Me.GetEmployeeID()
            Me.GetFreight()
            Me.GetOrderDate()
            Me.GetRequiredDate()
            Me.GetShipAddress()
            Me.GetShipCity()
            Me.GetShipCountry()
            Me.GetShipName()
            Me.GetShippedDate()
            Me.GetShipPostalCode()
            Me.GetShipRegion()
            Me.GetShipVia()
            Me.GetUpdatedOn()
          
        End Sub
        
        Public Overridable Sub GetCustomerID()
            
            ' Drop-down fields read the posted selection through
            ' MiscUtils.GetValueSelectedPageRequest rather than the control's SelectedValue. The
            ' placeholder entry carries the value --PLEASE_SELECT--.
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.CustomerID), OrdersTable.CustomerID)
          
        End Sub
        Public Overridable Sub GetEmployeeID()
            
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.EmployeeID), OrdersTable.EmployeeID)
          
        End Sub
        Public Overridable Sub GetFreight()
            
                    ' Text fields are parsed from the box text as posted. The freight box can
                    ' therefore hold currency text such as $1,234.50, as written by SetFreight,
                    ' and Parse receives it together with the Freight column.
                    Me.DataSource.Parse(CType(Me.Freight.Text, String), OrdersTable.Freight)
                  
        End Sub
        Public Overridable Sub GetOrderDate()
            
                    ' The date text is parsed as typed, after the client-side DateFormat helper
                    ' added in SetOrderDate has acted on it.
                    Me.DataSource.Parse(CType(Me.OrderDate.Text, String), OrdersTable.OrderDate)
                  
        End Sub
        Public Overridable Sub GetRequiredDate()
            
                    Me.DataSource.Parse(CType(Me.RequiredDate.Text, String), OrdersTable.RequiredDate)
                  
        End Sub
        Public Overridable Sub GetShipAddress()
            
                    Me.DataSource.Parse(CType(Me.ShipAddress.Text, String), OrdersTable.ShipAddress)
                  
        End Sub
        Public Overridable Sub GetShipCity()
            
                    Me.DataSource.Parse(CType(Me.ShipCity.Text, String), OrdersTable.ShipCity)
                  
        End Sub
        Public Overridable Sub GetShipCountry()
            
                    Me.DataSource.Parse(CType(Me.ShipCountry.Text, String), OrdersTable.ShipCountry)
                  
        End Sub
        Public Overridable Sub GetShipName()
            
                    Me.DataSource.Parse(CType(Me.ShipName.Text, String), OrdersTable.ShipName)
                  
        End Sub
        Public Overridable Sub GetShippedDate()
            
                    Me.DataSource.Parse(CType(Me.ShippedDate.Text, String), OrdersTable.ShippedDate)
                  
        End Sub
        Public Overridable Sub GetShipPostalCode()
            
                    Me.DataSource.Parse(CType(Me.ShipPostalCode.Text, String), OrdersTable.ShipPostalCode)
                  
        End Sub
        Public Overridable Sub GetShipRegion()
            
                    Me.DataSource.Parse(CType(Me.ShipRegion.Text, String), OrdersTable.ShipRegion)
                  
        End Sub
        Public Overridable Sub GetShipVia()
            
            ' ShipVia is read the same way as the other drop-downs; its posted value is a
            ' ShipperID string.
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ShipVia), OrdersTable.ShipVia)
          
        End Sub
        Public Overridable Sub GetUpdatedOn()
            
                    ' Ignores the UpdatedOn box and parses the value of the TODAY() formula
                    ' instead. Every GetUIData call therefore sets this field from the formula,
                    ' whatever is shown in the box.
                    Me.DataSource.Parse(CType(EvaluateFormula("TODAY()", Nothing, Nothing), String), OrdersTable.UpdatedOn)
                  
        End Sub
        
        ''' <summary>
        ''' Builds the lookup for the order named in the URL. The Orders query-string value is
        ''' either an XML-encoded key, from which the OrderID column value is taken, or a bare value
        ''' compared to OrderID as is. For example, a value of 10248 that is not XML gives OrderID
        ''' equal to 10248.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        
            ' Clear any previous filters on the table.
            OrdersTable.Instance.InnerFilter = Nothing
            Dim recId As String
            ' InnerFilter was cleared on the shared OrdersTable.Instance just above, so a filter
            ' left on it elsewhere does not narrow this lookup.
            Dim wc As WhereClause = New WhereClause()
            
            ' Retrieve the record id from the URL parameter.
            recId = Me.Page.Request.QueryString("Orders")
            ' A missing or blank value stops with a localized message whose {URL} placeholder is
            ' replaced by Orders.
            If recId Is Nothing OrElse recId.Trim = "" Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "ValraNix").Replace("{URL}", "Orders"))
            End If
            ' The raw value is kept in session under a fixed key on every call, replacing any
            ' earlier value.
            HttpContext.Current.Session("QueryString in EditOrders") = recId
            
            If KeyValue.IsXmlKey(recId) Then
                ' Keys are typically passed as XML structures to handle composite keys.
                Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
                ' GetColumnValue takes just the OrderID part of the key, and ToString gives the
                ' same string form the else branch compares.
                wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(OrdersTable.OrderID).ToString())
            Else
                wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, recId)
            End If
            
            Return wc
            
        End Function
        
        ''' <summary>
        ''' This search overload clears the table filter, reads AppRelativeVirtualPath from session,
        ''' then returns a WhereClause with no conditions added; none of its four parameters change
        ''' the result.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        
            ' Clear any previous filters on the table.
            OrdersTable.Instance.InnerFilter = Nothing
            Dim appRelativeVirtualPath As String
            Dim wc As WhereClause = New WhereClause()
            
            appRelativeVirtualPath = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
            Return wc
            
        End Function
        
        ' Formats a suggestion for the type-ahead list and adds it to resultList.
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                      ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                      ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                      ByVal resultList As ArrayList) As Boolean
        
            ' index is the prefix's case-insensitive position under the current culture: 0 when
            ' resultItem starts with it, and -1 when it is absent. The steps below may move index
            ' to the start of a matching word, then cut resultItem to roughly columnLength
            ' characters with ellipses.
            Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim itemToAdd As String = ""
            Dim isFound As Boolean = False
            Dim isAdded As Boolean = False
            
            ' Find the first word that starts with the prefix.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not index = 0 Then
                ' AutoTypeAheadWordSeparators is used as pattern text, while the typed prefix is
                ' escaped so that each of its characters matches literally.
                Dim separatorRegex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' The first match moves index to the separator in front of the matching word. With
                ' a single space as the separator pattern and prefix fre, in North Harbor Freight
                ' index moves to 12, the space before Freight.
                If separatorRegex.IsMatch(resultItem) Then
                    index = separatorRegex.Match(resultItem).Index
                    isFound = True
                End If
                ' If the separator is not a space, look for the word that contains it.
                If resultItem(index).ToString() <> " " Then
                    ' When index is not on a space, the leading \S* extends the match left over
                    ' the whole non-space run. With separator - and prefix fre, in Pre-freight the
                    ' match Pre-fre starts at 0, so index becomes 0.
                    Dim wordRegex As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordRegex.IsMatch(resultItem) Then
                        index = wordRegex.Match(resultItem).Index
                        isFound = True
                    End If
                End If
            End If
            
            ' The item passes if the prefix starts it, if word mode located it, or whenever
            ' anywhere mode is selected. Anything else returns False with resultList unchanged.
            If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' Show the suggestion from the beginning of the matched word.
                    Dim anywhereRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    ' In anywhere mode, \S* moves index back to the start of the word containing
                    ' the prefix. For prefix arb in North Harbor Freight, the match Harb starts at
                    ' 6.
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso anywhereRegex.IsMatch(resultItem) Then
                        index = anywhereRegex.Match(resultItem).Index
                        isFound = True
                    End If
                    ' If the rest from index fits, it is kept whole, with a leading ... when it
                    ' starts past 0; with columnLength 30 that gives ...Harbor Freight. A long
                    ' item from 0 keeps columnLength minus 3 characters plus a trailing ..., and a
                    ' long item from later keeps columnLength minus 6 between two ..., so both
                    ' total columnLength.
                    If Len(resultItem) - index <= columnLength Then
                        If index = 0 Then
                            itemToAdd = resultItem
                        Else
                            itemToAdd = "..." & resultItem.Substring(index, Len(resultItem) - index)
                        End If
                    ElseIf index = 0 Then
                        itemToAdd = resultItem.Substring(index, columnLength - 3) & "..."
                    Else
                        itemToAdd = "..." & resultItem.Substring(index, columnLength - 6) & "..."
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Show the suggestion with the match in the middle.
                    Dim halfColumnLength As Integer = CInt(columnLength / 2)
                    ' halfColumnLength comes from CInt, which rounds halves to even: columnLength
                    ' 15 gives 7.5 and then 8, while 13 gives 6.5 and then 6. Items no longer than
                    ' columnLength are kept whole. Otherwise a window of columnLength characters
                    ' is taken from the start, from the end, or around index, depending on where
                    ' the match lies.
                    If Len(resultItem) <= columnLength Then
                        itemToAdd = resultItem
                    ElseIf index + Len(prefixText) = columnLength Then
                        ' A match ending exactly at columnLength still fits in the first window,
                        ' so the start is kept with a trailing ....
                        itemToAdd = resultItem.Substring(0, columnLength) & "..."
                    ElseIf Len(resultItem) - index < halfColumnLength Then
                        ' With less than half a column left after index, the last columnLength
                        ' characters are shown. A 40-character item with columnLength 20 and index
                        ' 32 keeps characters 20 to 39 after a leading ....
                        itemToAdd = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
                    ElseIf index <= halfColumnLength Then
                        itemToAdd = resultItem.Substring(0, columnLength) & "..."
                    Else
                        ' Otherwise the window starts halfColumnLength before index, placing the
                        ' match near the middle. For index 25 and columnLength 20, characters 15
                        ' to 34 are kept between two ....
                        itemToAdd = "..." & resultItem.Substring(index - halfColumnLength, columnLength) & "..."
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' Show the suggestion up to the end of the matched word.
                    Dim whitespaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The scan for whitespace starts one past index, so the match's first
                    ' character is never taken as its end. In North Harbor Freight with index 6,
                    ' the next whitespace is at 12, so index becomes 12; with none found, index
                    ' becomes the item length.
                    If whitespaceRegex.IsMatch(resultItem, index + 1) Then
                        index = whitespaceRegex.Match(resultItem, index + 1).Index
                    Else
                        index = resultItem.Length
                    End If
                    If index > Len(resultItem) Then
                        index = Len(resultItem)
                    End If
                    ' When the word end lies within columnLength, the item is kept from its start
                    ' up to there, with ... if more follows; columnLength 30 and index 12 give
                    ' North Harbor.... Beyond columnLength, only a tail ending at the word end is
                    ' kept, columnLength minus 3 or minus 6 characters long.
                    If index <= columnLength Then
                        If index = Len(resultItem) Then
                            itemToAdd = resultItem.Substring(0, index)
                        Else
                            itemToAdd = resultItem.Substring(0, index) & "..."
                        End If
                    ElseIf index = Len(resultItem) Then
                        itemToAdd = "..." & resultItem.Substring(index - (columnLength - 3), columnLength - 3)
                    Else
                        itemToAdd = "..." & resultItem.Substring(index - (columnLength - 6), columnLength - 6) & "..."
                    End If
                End If
                
                ' Cut the suggestion at the first line break after the match.
                Dim matchIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' Both cuts find the prefix again in the shortened text, case-insensitively under
                ' the current culture. The first CR LF pair or lone LF at or after it ends the
                ' suggestion, and a trailing ... is kept. When the prefix is not found in the
                ' text, matchIndex is -1 and neither cut applies.
                Dim newLineAfterRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim newLineAfterIndex As Integer = -1
                If matchIndex >= 0 AndAlso newLineAfterRegex.IsMatch(itemToAdd, matchIndex) Then
                    newLineAfterIndex = newLineAfterRegex.Match(itemToAdd, matchIndex).Index
                End If
                If newLineAfterIndex > -1 Then
                    If itemToAdd.EndsWith("...") Then
                        itemToAdd = itemToAdd.Substring(0, newLineAfterIndex) & "..."
                    Else
                        itemToAdd = itemToAdd.Substring(0, newLineAfterIndex)
                    End If
                End If
                
                ' Cut the suggestion at the last line break before the match.
                Dim newLineBeforeRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                ' RightToLeft makes the match scan leftward from matchIndex, so it finds the last
                ' line break before the prefix. Everything up to and including that break, one or
                ' two characters, is dropped, and a leading ... is kept.
                Dim newLineBeforeIndex As Integer = -1
                If matchIndex >= 0 AndAlso newLineBeforeRegex.IsMatch(itemToAdd, matchIndex) Then
                    newLineBeforeIndex = newLineBeforeRegex.Match(itemToAdd, matchIndex).Index
                End If
                If newLineBeforeIndex > -1 Then
                    If itemToAdd.StartsWith("...") Then
                        itemToAdd = "..." & itemToAdd.Substring(newLineBeforeIndex + newLineBeforeRegex.Match(itemToAdd, matchIndex).Length)
                    Else
                        itemToAdd = itemToAdd.Substring(newLineBeforeIndex + newLineBeforeRegex.Match(itemToAdd, matchIndex).Length)
                    End If
                End If
                
                ' Only strings not already present are added, compared by string equality. The
                ' return value tells whether this call added one.
                If itemToAdd IsNot Nothing AndAlso Not resultList.Contains(itemToAdd) Then
                    resultList.Add(itemToAdd)
                    isAdded = True
                End If
            End If
            
            Return isAdded
            
        End Function
        
        ''' <summary>
        ''' Empty here; SaveData calls it just before GetUIData.
        ''' </summary>
        Public Overridable Sub Validate()
            
        End Sub
        
        ''' <summary>
        ''' Deletes the stored order by key. Nothing happens while IsNewRecord is True. Otherwise
        ''' RecordUniqueId, the XML key written by DataBind, is turned back into a KeyValue and
        ''' passed to OrdersTable.DeleteRecord. This method makes no call on the details table
        ''' control.
        ''' </summary>
        Public Overridable Sub Delete()
            
            ' Insure that the DataSource record has been initialized.
            If IsNewRecord() Then
              Return
            End If
            
            Dim pkVal As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            
            OrdersTable.DeleteRecord(pkVal)
     
        End Sub
      
        ''' <summary>
        ''' Runs late in the page cycle, after postback events such as a save have set DataChanged
        ''' or ResetData, and rebinds so the page shows what is stored. The work runs inside a
        ''' transaction that the Finally block always ends, and any exception is shown to the user
        ''' as a script alert instead of failing the request.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    
            Try
                DbUtils.StartTransaction
    
                Me.RegisterPostBack()
                
                ' The reload is skipped when the page already has an error, so the posted values
                ' stay on screen instead of being replaced by stored data.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update data source - a super-set of actions required
                    ' to handle changes to other controls as well.
                    
                    Me.LoadData()
                    Me.DataBind()
                End If
              
            Catch ex As Exception
                ' The alert is registered under the fixed key BUTTON_CLICK_MESSAGE and shows the
                ' exception's message text.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
          
        End Sub

        
        ''' <summary>
        ''' Restores IsNewRecord and CheckSum from the strings SaveViewState wrote. Missing or blank
        ''' entries leave the current values, so IsNewRecord stays at its default True.
        ''' Boolean.Parse accepts the True and False strings that Boolean.ToString produces.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
                
            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                    Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                    Me.CheckSum = myCheckSum
            End If
        End Sub
       
        ''' <summary>
        ''' Both values are written into ViewState before the base method runs, so they are included
        ''' in the state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()
        End Function
    
        ''' <summary>
        ''' Each list's WhereClause starts empty and adds no filter. The matching Populate method
        ''' queries only when RunQuery on it is true; overriding one narrows the choices shown.
        ''' </summary>
        Public Overridable Function CreateWhereClause_CustomerIDDropDownList() As WhereClause
    
            Dim wc As WhereClause = New WhereClause()
            
            Return wc
        End Function
        
        Public Overridable Function CreateWhereClause_EmployeeIDDropDownList() As WhereClause
    
            Dim wc As WhereClause = New WhereClause()
            
            Return wc
        End Function
        
        Public Overridable Function CreateWhereClause_ShipViaDropDownList() As WhereClause
    
            Dim wc As WhereClause = New WhereClause()
            
            Return wc
        End Function
        
        ''' <summary>
        ''' Rebuilds the customer list. A localized Please Select entry with value --PLEASE_SELECT--
        ''' comes first, then up to maxItems customers ordered by company name, each shown by its
        ''' formatted company name or, when that is blank, by its CustomerID. It then selects
        ''' selectedValue, adding an entry when that value is not among the loaded rows.
        ''' </summary>
        Protected Overridable Sub PopulateCustomerIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
    
            ' Setup the WHERE and ORDER BY clauses by calling the CreateWhereClause and CreateOrderByClause methods defined earlier.
            ' You can modify the CreateWhereCluase_CustomerIDDropDownList method to customize the WHERE clause
            ' for this DropDownList
            CustomerID.Items.Clear()
            CustomerID.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        
            Dim wc As WhereClause = CreateWhereClause_CustomerIDDropDownList()
            Dim orderBy As OrderBy = New OrderBy(False, True)
            
        
            orderBy.Add(BaseCustomersTable.CompanyName, OrderByItem.OrderDir.Asc)
            
            Dim _values As CustomersRecord() = Nothing
              
            If wc.RunQuery Then
                
                Dim itemCount As Integer = 0
                Dim pageNum As Integer = 0
                
                ' Iterate through all the page numbers until we get the number of records requested or until
                ' we reach the end.
                While True
                    
                    ' With maxItems 100, a page of 37 rows ends the loop because it is short. A
                    ' full page of 100 also ends it, unless some rows were skipped; then page 1 is
                    ' read to fill the gap.
                    _values = BaseCustomersTable.GetRecords(wc, orderBy, pageNum, maxItems)
                    Dim value As CustomersRecord
                    For Each value In _values
            
                        Dim valueString As String = Nothing
                        Dim formattedValueString As String = Nothing
                        Dim listItem as ListItem
                        
                            ' Rows without a CustomerID are skipped and not counted. itemCount
                            ' leaves out the Please Select entry, so the list can hold maxItems
                            ' plus one items.
                            If value.CustomerIDSpecified Then
                                valueString = value.CustomerID
                                formattedValueString = value.Format(BaseCustomersTable.CompanyName)
                                If formattedValueString is Nothing OrElse formattedValueString.Trim() = "" Then
                                  formattedValueString = valueString
                                End If
                                
                                listItem = New ListItem(formattedValueString, valueString)
                                ' ListItem equality compares both text and value, so only an entry
                                ' identical in both counts as a duplicate.
                                If itemCount < maxItems AndAlso Not Me.CustomerID.Items.Contains(listItem) Then
                                  Me.CustomerID.Items.Add(listItem)
                                  itemCount = itemCount + 1
                                End If
                            End If
                                                
                    Next
                    
                    pageNum = pageNum + 1
                    
                    If (_values.Length <> maxItems OrElse itemCount >= maxItems) Then
                      Exit While
                    End If
                    
                End While
                
            End If
            
            ' Selection tries the value first, then the display text. If neither matches, for
            ' example when the customer lies beyond the maxItems rows loaded, the customer is
            ' looked up by key and, if found, appended as an already selected entry. Any exception
            ' from that lookup is caught, and the list stays as built.
            If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
               If Not MiscUtils.SetSelectedValue(Me.CustomerID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.CustomerID, selectedValue) Then
                  Dim recordFilter As CompoundFilter = new CompoundFilter()
                  Dim selectedWc As WhereClause = new WhereClause()
                  recordFilter.AddFilter(New ColumnValueFilter(BaseCustomersTable.CustomerID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
                  selectedWc.AddFilter(recordFilter, CompoundFilter.CompoundingOperators.And_Operator)
                  
                  Try
                      Dim recordArray As CustomersRecord() = BaseCustomersTable.GetRecords(selectedWc, New OrderBy(False,False), 0, 1)
                        
                      If recordArray IsNot Nothing AndAlso recordArray.Length = 1 Then
                          ' The entry's text comes from formatting selectedValue with the Orders
                          ' CustomerID column, not from the customer's company name. Blank
                          ' formatting falls back to the raw value.
                          Dim value As String = BaseOrdersTable.CustomerID.Format(selectedValue)
                          If value Is Nothing OrElse value.Trim() = "" Then
                              value = selectedValue
                          End If
                          Dim newlistItem As New ListItem(value, selectedValue)
                          newlistItem.Selected = true
                          Me.CustomerID.Items.Add(newlistItem)
                            
                      End If
                  Catch
                  End Try
              End If
            End If
            
        End Sub
        
        ''' <summary>
        ''' Built the same way as the customer list, but ordered by last name. Each entry's text is
        ''' last name, comma and space, then first name, evaluated against that employee's record; a
        ''' blank result falls back to the EmployeeID string.
        ''' </summary>
        Protected Overridable Sub PopulateEmployeeIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
    
            ' Setup the WHERE and ORDER BY clauses by calling the CreateWhereClause and CreateOrderByClause methods defined earlier.
            ' You can modify the CreateWhereCluase_EmployeeIDDropDownList method to customize the WHERE clause
            ' for this DropDownList
            EmployeeID.Items.Clear()
            EmployeeID.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        
            Dim wc As WhereClause = CreateWhereClause_EmployeeIDDropDownList()
            Dim orderBy As OrderBy = New OrderBy(False, True)
            
        
            orderBy.Add(BaseEmployeesTable.LastName, OrderByItem.OrderDir.Asc)
            
            Dim _values As EmployeesRecord() = Nothing
              
            If wc.RunQuery Then
                
                Dim itemCount As Integer = 0
                Dim pageNum As Integer = 0
                
                ' Iterate through all the page numbers until we get the number of records requested or until
                ' we reach the end.
                While True
                    
                    _values = BaseEmployeesTable.GetRecords(wc, orderBy, pageNum, maxItems)
                    Dim value As EmployeesRecord
                    For Each value In _values
            
                        Dim valueString As String = Nothing
                        Dim formattedValueString As String = Nothing
                        Dim listItem as ListItem
                        
                            If value.EmployeeIDSpecified Then
                                valueString = value.EmployeeID.ToString()
                                ' The row record is passed in explicitly, so the formula reads
                                ' this employee's fields rather than the order held in DataSource.
                                formattedValueString = CType(Me.EvaluateFormula("LastName + "", "" + FirstName", value, Nothing), String)
                                If formattedValueString is Nothing OrElse formattedValueString.Trim() = "" Then
                                  formattedValueString = valueString
                                End If
                                
                                listItem = New ListItem(formattedValueString, valueString)
                                If itemCount < maxItems AndAlso Not Me.EmployeeID.Items.Contains(listItem) Then
                                  Me.EmployeeID.Items.Add(listItem)
                                  itemCount = itemCount + 1
                                End If
                            End If
                                                
                    Next
                    
                    pageNum = pageNum + 1
                    
                    If (_values.Length <> maxItems OrElse itemCount >= maxItems) Then
                      Exit While
                    End If
                    
                End While
                
            End If
            
            If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
               If Not MiscUtils.SetSelectedValue(Me.EmployeeID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.EmployeeID, selectedValue) Then
                  Dim recordFilter As CompoundFilter = new CompoundFilter()
                  Dim selectedWc As WhereClause = new WhereClause()
                  recordFilter.AddFilter(New ColumnValueFilter(BaseEmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
                  selectedWc.AddFilter(recordFilter, CompoundFilter.CompoundingOperators.And_Operator)
                  
                  Try
                      Dim recordArray As EmployeesRecord() = BaseEmployeesTable.GetRecords(selectedWc, New OrderBy(False,False), 0, 1)
                        
                      If recordArray IsNot Nothing AndAlso recordArray.Length = 1 Then
                          ' Unlike the customer and shipper lists, this fallback entry gets the
                          ' same formula text as the loaded entries, evaluated on the record just
                          ' found.
                          Dim value As String = CType(Me.EvaluateFormula("LastName + "", "" + FirstName", recordArray(0), Nothing), String)
                          If value Is Nothing OrElse value.Trim() = "" Then
                              value = selectedValue
                          End If
                          Dim newlistItem As New ListItem(value, selectedValue)
                          newlistItem.Selected = true
                          Me.EmployeeID.Items.Add(newlistItem)
                            
                      End If
                  Catch
                  End Try
              End If
            End If
            
        End Sub
        
        ''' <summary>
        ''' Built the same way for shippers ordered by company name, using ShipperID strings as item
        ''' values to match the string SetShipVia passes in.
        ''' </summary>
        Protected Overridable Sub PopulateShipViaDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
    
            ' Setup the WHERE and ORDER BY clauses by calling the CreateWhereClause and CreateOrderByClause methods defined earlier.
            ' You can modify the CreateWhereCluase_ShipViaDropDownList method to customize the WHERE clause
            ' for this DropDownList
            ShipVia.Items.Clear()
            ShipVia.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        
            Dim wc As WhereClause = CreateWhereClause_ShipViaDropDownList()
            Dim orderBy As OrderBy = New OrderBy(False, True)
            
        
            orderBy.Add(BaseShippersTable.CompanyName, OrderByItem.OrderDir.Asc)
            
            Dim _values As ShippersRecord() = Nothing
              
            If wc.RunQuery Then
                
                Dim itemCount As Integer = 0
                Dim pageNum As Integer = 0
                
                ' Iterate through all the page numbers until we get the number of records requested or until
                ' we reach the end.
                While True
                    
                    _values = BaseShippersTable.GetRecords(wc, orderBy, pageNum, maxItems)
                    Dim value As ShippersRecord
                    For Each value In _values
            
                        Dim valueString As String = Nothing
                        Dim formattedValueString As String = Nothing
                        Dim listItem as ListItem
                        
                            If value.ShipperIDSpecified Then
                                valueString = value.ShipperID.ToString()
                                formattedValueString = value.Format(BaseShippersTable.CompanyName)
                                If formattedValueString is Nothing OrElse formattedValueString.Trim() = "" Then
                                  formattedValueString = valueString
                                End If
                                
                                listItem = New ListItem(formattedValueString, valueString)
                                If itemCount < maxItems AndAlso Not Me.ShipVia.Items.Contains(listItem) Then
                                  Me.ShipVia.Items.Add(listItem)
                                  itemCount = itemCount + 1
                                End If
                            End If
                                                
                    Next
                    
                    pageNum = pageNum + 1
                    
                    If (_values.Length <> maxItems OrElse itemCount >= maxItems) Then
                      Exit While
                    End If
                    
                End While
                
            End If
            
            If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
               If Not MiscUtils.SetSelectedValue(Me.ShipVia, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ShipVia, selectedValue) Then
                  Dim recordFilter As CompoundFilter = new CompoundFilter()
                  Dim selectedWc As WhereClause = new WhereClause()
                  recordFilter.AddFilter(New ColumnValueFilter(BaseShippersTable.ShipperID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
                  selectedWc.AddFilter(recordFilter, CompoundFilter.CompoundingOperators.And_Operator)
                  
                  Try
                      Dim recordArray As ShippersRecord() = BaseShippersTable.GetRecords(selectedWc, New OrderBy(False,False), 0, 1)
                        
                      If recordArray IsNot Nothing AndAlso recordArray.Length = 1 Then
                          ' As with customers, the fallback text formats selectedValue with the
                          ' Orders ShipVia column rather than reading the shipper's company name.
                          Dim value As String = BaseOrdersTable.ShipVia.Format(selectedValue)
                          If value Is Nothing OrElse value.Trim() = "" Then
                              value = selectedValue
                          End If
                          Dim newlistItem As New ListItem(value, selectedValue)
                          newlistItem.Selected = true
                          Me.ShipVia.Items.Add(newlistItem)
                            
                      End If
                  Catch
                  End Try
              End If
            End If
            
        End Sub
        
    
        ' Event Handlers
        ' Override these methods if you want to define further
        ' customized logic for the following events.
        
        
        Protected Overridable Sub CustomerID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
                
        ' A count above 1 means the list holds more than the Please Select entry. The posted
        ' selection is re-applied with the same fallbacks as the populate method: value, then
        ' text, then a database lookup that adds a selected entry when the key exists but is not
        ' listed.
        If Me.CustomerID.Items.Count > 1 Then
           
                ' Get the PK value of the record selected
                Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(Me.CustomerID)
                
                If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
                   If Not MiscUtils.SetSelectedValue(Me.CustomerID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.CustomerID, selectedValue) Then
                      Dim recordFilter As CompoundFilter = new CompoundFilter()
                      Dim selectedWc As WhereClause = new WhereClause()
                      recordFilter.AddFilter(New ColumnValueFilter(BaseCustomersTable.CustomerID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
                      selectedWc.AddFilter(recordFilter, CompoundFilter.CompoundingOperators.And_Operator)
                      
                      Try
                          Dim recordArray As CustomersRecord() = BaseCustomersTable.GetRecords(selectedWc, New OrderBy(False,False), 0, 1)
                            
                          If recordArray IsNot Nothing AndAlso recordArray.Length = 1 Then
                              Dim value As String = BaseOrdersTable.CustomerID.Format(selectedValue)
                              If value Is Nothing OrElse value.Trim() = "" Then
                                  value = selectedValue
                              End If
                              Dim newlistItem As New ListItem(value, selectedValue)
                              newlistItem.Selected = true
                              Me.CustomerID.Items.Add(newlistItem)
                                
                          End If
                      Catch
                      End Try
                  End If
               End If
                
        End If
        
        End Sub
            
        ''' <summary>
        ''' Same re-selection as the customer handler. The fallback entry's text is the last name
        ''' and first name formula for the employee found.
        ''' </summary>
        Protected Overridable Sub EmployeeID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
                
        If Me.EmployeeID.Items.Count > 1 Then
           
                ' Get the PK value of the record selected
                Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(Me.EmployeeID)
                
                If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
                   If Not MiscUtils.SetSelectedValue(Me.EmployeeID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.EmployeeID, selectedValue) Then
                      Dim recordFilter As CompoundFilter = new CompoundFilter()
                      Dim selectedWc As WhereClause = new WhereClause()
                      recordFilter.AddFilter(New ColumnValueFilter(BaseEmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
                      selectedWc.AddFilter(recordFilter, CompoundFilter.CompoundingOperators.And_Operator)
                      
                      Try
                          Dim recordArray As EmployeesRecord() = BaseEmployeesTable.GetRecords(selectedWc, New OrderBy(False,False), 0, 1)
                            
                          If recordArray IsNot Nothing AndAlso recordArray.Length = 1 Then
                              Dim value As String = CType(Me.EvaluateFormula("LastName + "", "" + FirstName", recordArray(0), Nothing), String)
                              If value Is Nothing OrElse value.Trim() = "" Then
                                  value = selectedValue
                              End If
                              Dim newlistItem As New ListItem(value, selectedValue)
                              newlistItem.Selected = true
                              Me.EmployeeID.Items.Add(newlistItem)
                                
                          End If
                      Catch
                      End Try
                  End If
               End If
                
        End If
        
        End Sub
            
        ''' <summary>
        ''' Same re-selection for shippers; the fallback text formats the key with the Orders
        ''' ShipVia column.
        ''' </summary>
        Protected Overridable Sub ShipVia_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
                
        If Me.ShipVia.Items.Count > 1 Then
           
                ' Get the PK value of the record selected
                Dim selectedValue As String = MiscUtils.GetValueSelectedPageRequest(Me.ShipVia)
                
                If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
                   If Not MiscUtils.SetSelectedValue(Me.ShipVia, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ShipVia, selectedValue) Then
                      Dim recordFilter As CompoundFilter = new CompoundFilter()
                      Dim selectedWc As WhereClause = new WhereClause()
                      recordFilter.AddFilter(New ColumnValueFilter(BaseShippersTable.ShipperID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo))
                      selectedWc.AddFilter(recordFilter, CompoundFilter.CompoundingOperators.And_Operator)
                      
                      Try
                          Dim recordArray As ShippersRecord() = BaseShippersTable.GetRecords(selectedWc, New OrderBy(False,False), 0, 1)
                            
                          If recordArray IsNot Nothing AndAlso recordArray.Length = 1 Then
                              Dim value As String = BaseOrdersTable.ShipVia.Format(selectedValue)
                              If value Is Nothing OrElse value.Trim() = "" Then
                                  value = selectedValue
                              End If
                              Dim newlistItem As New ListItem(value, selectedValue)
                              newlistItem.Selected = true
                              Me.ShipVia.Items.Add(newlistItem)
                                
                          End If
                      Catch
                      End Try
                  End If
               End If
                
        End If
        
        End Sub
            
        ''' <summary>
        ''' Text-change hooks, one per text box and attached in Control_Load, are empty here. An
        ''' override runs during postback event handling, before Control_PreRender reloads the
        ''' record.
        ''' </summary>
        Protected Overridable Sub Freight_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub OrderDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub RequiredDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub ShipAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub ShipCity_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub ShipCountry_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub ShipName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub ShippedDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub ShipPostalCode_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        Protected Overridable Sub ShipRegion_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub
        
            
        ''' <summary>
        ''' UpdatedOn has a hook as well, although GetUpdatedOn never reads its box.
        ''' </summary>
        Protected Overridable Sub UpdatedOn_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            
                              
        End Sub


#Region "Section 2: The following properties and methods expose the UI contained in this User Control to User Control consumers like Pages or other User Controls."

        
        ' Used to hold previous values. Used to display Audit History.
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty Hashtable, so readers get an empty table unless a caller assigns
        ''' another.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()
        
                
        ' Indicates whether the current record is new
        Public Overridable Property IsNewRecord() As Boolean
            Get
                Return _IsNewRecord
            End Get
            Set(ByVal value As Boolean)
                _IsNewRecord = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to True and is carried across postbacks by SaveViewState and LoadViewState.
        ''' DataBind sets it from DataSource.IsCreated, and Delete returns early while it is True.
        ''' </summary>
        Private _IsNewRecord As Boolean = True
        
        ''' <summary>
        ''' DataChanged and ResetData are plain fields, not view state, so each request starts with
        ''' both False. SaveData sets them, and Control_PreRender reads them to decide on a reload.
        ''' </summary>
        Public Overridable Property DataChanged() As Boolean
            Get
                Return _DataChanged
            End Get
            Set(ByVal value As Boolean)
                _DataChanged = value
            End Set
        End Property
        Private _DataChanged As Boolean = False
        
        ' This flag is used to reload data the data to display the next available record.
        Public Overridable Property ResetData() As Boolean
            Get
                Return _ResetData
            End Get
            Set(ByVal value As Boolean)
                _ResetData = value
            End Set
        End Property
        Private _ResetData As Boolean = False

  
        ''' <summary>
        ''' Kept in ViewState under a fixed key, so the XML key set in DataBind survives postbacks.
        ''' LoadData, Delete and GetRecord all read it.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseOrdersRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseOrdersRecordControl_Rec") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Held only in a private field for the current request. LoadData must set it again on each
        ''' postback before the Get or Set methods use it.
        ''' </summary>
        Public Property DataSource() As ValraNix.Business.OrdersRecord
            Get
                Return _DataSource
            End Get
            Set(ByVal value As ValraNix.Business.OrdersRecord)
                _DataSource = value
            End Set
        End Property
        Private _DataSource As ValraNix.Business.OrdersRecord
          ''' <summary>
          ''' Carried across postbacks by SaveViewState and LoadViewState; no other method in this
          ''' class reads it.
          ''' </summary>
          Public Overridable Property CheckSum() As String
            Get
              Return _checkSum
            End Get
            Set(ByVal value As String)
              _checkSum = value
            End Set
          End Property
      Private _checkSum As String 
      
  
  
       
        'pagination properties
    
        Public Property TotalPages() As Integer
            Get 
                Return _TotalPages
            End Get
            Set (ByVal Value As Integer)
                _TotalPages = Value
            End Set
        End Property
        Private _TotalPages As Integer

        ''' <summary>
        ''' PageIndex, PageSize and DisplayLastPage are plain per-request fields with no logic of
        ''' their own.
        ''' </summary>
        Public Property PageIndex() As Integer
            Get 
                Return _PageIndex
            End Get
            Set (ByVal Value As Integer)
                _PageIndex = Value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property PageSize() As Integer
            Get 
                Return _PageSize
            End Get
            Set (ByVal Value As Integer)
                _PageSize = Value
            End Set
        End Property
        Private _PageSize As Integer

        Public Property TotalRecords() As Integer
            Get 
                Return _TotalRecords
            End Get
            Set (ByVal Value As Integer)
                ' Compute the total number of pages given the record count.
                If PageSize > 0 Then 
                    ' PageSize must be set before TotalRecords for this to apply. For 45 records
                    ' with PageSize 20, Ceiling(2.25) gives 3 pages; with PageSize 0, TotalPages
                    ' keeps its previous value.
                    TotalPages = CInt(Math.Ceiling(CDbl(Value) / CDbl(PageSize))) 
                End If
                _TotalRecords = Value  
            End Set
        End Property
        Private _TotalRecords As Integer
        Public Property DisplayLastPage() As Boolean
            Get 
                Return _DisplayLastPage
            End Get
            Set (ByVal Value As Boolean)
                _DisplayLastPage = Value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

#End Region

#Region "Section 3: Do not modify this section."

      
        ''' <summary>
        ''' Each control property runs a fresh recursive search of this control's subtree by ID on
        ''' every access, with no caching, and casts the result to the expected control type. The
        ''' Set, Get and Populate methods reach these properties repeatedly within one request.
        ''' </summary>
        Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
          
        Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
          
        Public ReadOnly Property EmployeeIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EmployeeIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property Freight() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        ''' <summary>
        ''' The title Literal is exposed here, but no method in this class sets it.
        ''' </summary>
        Public ReadOnly Property OrdersTitle() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrdersTitle"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShipCity() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCity"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShipCountry() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountry"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShipName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShipPostalCode() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCode"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShipRegion() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegion"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property ShipVia() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipVia"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
          
        Public ReadOnly Property ShipViaLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ShipViaLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property UpdatedOn() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOn"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property UpdatedOnLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UpdatedOnLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
      
               
      Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        ' Hands the work to the page's EvaluateExpressions, passing this control as the last
        ' argument.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
      End Function
       
      ''' <summary>
      ''' Resolves URL expressions against this control's order. Any exception from GetRecord is
      ''' swallowed. A URL containing { then needs a record and raises a localized error, while a
      ''' URL without braces continues with a Nothing record.
      ''' </summary>
      Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
          Dim rec As ValraNix.Business.OrdersRecord = Nothing
          
              Try
                  rec = Me.GetRecord()
              Catch ex As Exception
              End Try          
              If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                  ' Localization.
                  Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
              End If
             
          ' Calls the base overload that takes an IRecord, with the order cast to that interface.
          Return EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
      End Function

      ''' <summary>
      ''' Returns DataSource when it is set; otherwise reloads by RecordUniqueId. With neither
      ''' available it throws a localized error, which EvaluateExpressions catches before deciding
      ''' from the URL whether a record is needed.
      ''' </summary>
      Public Overridable Function GetRecord() As ValraNix.Business.OrdersRecord
      
          ' Return the data source if already set.
          If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
          End If 

          ' return the record corresponding to the UniqueId from the DB or if not exists
          ' from the EditRecordsCache.
          If Not Me.RecordUniqueId Is Nothing Then
            Return OrdersTable.GetRecord(Me.RecordUniqueId, True)
          End If
          
          Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "ValraNix"))
        
      End Function

     
      ''' <summary>
      ''' Shadows the base Page property with a cast to BaseApplicationPage, giving typed access to
      ''' GetResourceValue, ErrorOnPage, IsPageRefresh and EvaluateExpressions. The cast throws an
      ''' InvalidCastException if the hosting page is another type.
      ''' </summary>
      Public Shadows ReadOnly Property Page() As BaseApplicationPage
          Get
              Return CType(MyBase.Page, BaseApplicationPage)
          End Get
      End Property

#End Region

End Class

#End Region
    
  
End Namespace
