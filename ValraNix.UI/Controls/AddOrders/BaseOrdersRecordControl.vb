#Region "Imports statements"

Imports BaseClasses.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI

Imports ValraNix.Business
Imports ValraNix.Data


#End Region

  
Namespace Controls.AddOrders

#Region "Section 1: RecordControl Class."

' Base class for the OrdersRecordControl control on the AddOrders page.
' Do not modify this class. Instead override any method in OrdersRecordControl.
Public Class BaseOrdersRecordControl
        Inherits BaseApplicationRecordControl

    ' To customize, override this method in OrdersRecordControl.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    ' To customize, override this method in OrdersRecordControl.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Setup the filter and events for the CustomerID dropdown
      AddHandler CustomerID.SelectedIndexChanged, AddressOf CustomerID_SelectedIndexChanged

        ' Setup the filter and events for the EmployeeID dropdown
      AddHandler EmployeeID.SelectedIndexChanged, AddressOf EmployeeID_SelectedIndexChanged

        ' Setup the filter and events for the ShipVia dropdown
      AddHandler ShipVia.SelectedIndexChanged, AddressOf ShipVia_SelectedIndexChanged

        ' Setup the events for the record fields
      AddHandler CreatedOn.TextChanged, AddressOf CreatedOn_TextChanged

      ' Control_Load runs on every request, so these handlers are attached again each time.
      ' Delegates are not kept between requests.
      AddHandler Freight.TextChanged, AddressOf Freight_TextChanged

      AddHandler OrderDate.TextChanged, AddressOf OrderDate_TextChanged

      AddHandler ShipAddress.TextChanged, AddressOf ShipAddress_TextChanged

      AddHandler ShipCity.TextChanged, AddressOf ShipCity_TextChanged

      AddHandler ShipCountry.TextChanged, AddressOf ShipCountry_TextChanged

      AddHandler ShipName.TextChanged, AddressOf ShipName_TextChanged

      AddHandler ShippedDate.TextChanged, AddressOf ShippedDate_TextChanged

      AddHandler ShipPostalCode.TextChanged, AddressOf ShipPostalCode_TextChanged

      AddHandler ShipRegion.TextChanged, AddressOf ShipRegion_TextChanged

      AddHandler RequiredDate.TextChanged, AddressOf RequiredDate_TextChanged    
    End Sub

    ' Load data from the database. 
    Public Overridable Sub LoadData()
      ' Load the Orders Record based on the record id if one is specified in the url.
    
      If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim <> "" Then Me.DataSource = OrdersTable.GetRecord(Me.RecordUniqueId, True) : Return 
      
      ' Otherwise, load from database based on the where clause created by CreateWhereClause method.

      Dim recList() As OrdersRecord
      ' CreateWhereClause returns Nothing when the address carries no "Orders" value, so the form
      ' opens on a new, empty record.
      Dim wc As WhereClause =  CreateWhereClause() 
      If wc Is Nothing OrElse Not wc.RunQuery Then
        Me.DataSource = New OrdersRecord()
        Return
      End If
    
      ' At most two rows are requested, and only the first is used.
      recList = OrdersTable.GetRecords(wc, Nothing, 0, 2)
      If recList.Length = 0 Then
        ' When no row matches, DataSource keeps whatever it held before. DataBind returns early if
        ' it is still Nothing.
        wc.RunQuery = False
        Return
      End If
      Me.DataSource = CType(OrdersRecord.Copy(recList(0), False), OrdersRecord)
    End Sub 

    Public Overrides Sub DataBind()
      ' The DataBind method binds all the TableControls, RecordControls, LookupControls, etc to the data in the database.
      ' This is done by calling the DataBind method of each of the individual control.

      MyBase.DataBind()

      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        Return
      End If

      ' setup the databinding events for the Created On record field.
      Call SetCreatedOn()
      Call SetCreatedOnLabel()

      ' setup the databinding events for the Customer ID foreign key field.
      Call SetCustomerID()
      Call SetCustomerIDLabel()

      ' setup the databinding events for the Employee ID foreign key field.
      Call SetEmployeeID()
      Call SetEmployeeIDLabel()

      ' setup the databinding events for the Freight record field.
      Call SetFreight()
      Call SetFreightLabel()

      ' setup the databinding events for the Order Date record field.
      Call SetOrderDate()
      Call SetOrderDateLabel()

      ' setup the databinding events for the Required Date record field.
      Call SetRequiredDateLabel()

      ' setup the databinding events for the Ship Address record field.
      Call SetShipAddress()
      Call SetShipAddressLabel()

      ' setup the databinding events for the Ship City record field.
      Call SetShipCity()
      Call SetShipCityLabel()

      ' setup the databinding events for the Ship Country record field.
      Call SetShipCountry()
      Call SetShipCountryLabel()

      ' setup the databinding events for the Ship Name record field.
      Call SetShipName()
      Call SetShipNameLabel()

      ' setup the databinding events for the Shipped Date record field.
      Call SetShippedDate()
      Call SetShippedDateLabel()

      ' setup the databinding events for the Ship Postal Code record field.
      Call SetShipPostalCode()
      Call SetShipPostalCodeLabel()

      ' setup the databinding events for the Ship Region record field.
      Call SetShipRegion()
      Call SetShipRegionLabel()

      ' setup the databinding events for the Ship Via foreign key field.
      Call SetShipVia()
      Call SetShipViaLabel()

      ' setup the databinding events for the Required Date record field.
      Call SetRequiredDate()

      ' Set IsNewRecord to false if datasource is created
       Me.IsNewRecord = true
      ' Only a stored record sets IsNewRecord to False and puts its key into RecordUniqueId, which
      ' lives in view state. The next LoadData then fetches by that key directly instead of
      ' reading the address.
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = false
        RecordUniqueId = DataSource.GetID.ToXmlString()
      End If
      Dim recCtl__OrderDetailsTableControl As Order_DetailsTableControl
      Dim instCtlHasResponse As Boolean = False
      recCtl__OrderDetailsTableControl = DirectCast(Utils.FindControlRecursively( Me.Page, "Order_DetailsTableControl"), Order_DetailsTableControl)
      ' instCtlHasResponse is never set to True in this method, so the details table is reset only
      ' on a page refresh.
      If instCtlHasResponse OrElse Page.IsPageRefresh Then
        recCtl__OrderDetailsTableControl.ResetControl()
      End If
      ' The line items are reloaded and rebound after the order fields on every DataBind.
      recCtl__OrderDetailsTableControl.LoadData()      
      recCtl__OrderDetailsTableControl.DataBind()
  
    End Sub 

#Region "Setting and Getting UI Values"

    Public Overridable Sub SetCreatedOn() 

      ' Format the Date according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
    
        ' "G" is the general date and long time pattern of the current culture. A new record shows
        ' the current moment through the same pattern.
        Me.CreatedOn.Text = Me.DataSource.Format(OrdersTable.CreatedOn, "G")

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.CreatedOn.Text = EvaluateFormula("TODAY()", Me.DataSource, "G")
      End If

    End Sub

    Public Overridable Sub SetCustomerID() 

      ' Populate the Customer editor 
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CustomerIDSpecified Then
        ' There are three cases. A stored CustomerID is preselected. A stored order without one
        ' gets the list with nothing preselected. A new order gets the column default. The 100
        ' caps the entries loaded from the table.
        PopulateCustomerIDDropDownList(Me.DataSource.CustomerID, 100)
      ElseIf Not Me.DataSource Is Nothing AndAlso DataSource.IsCreated Then
        PopulateCustomerIDDropDownList(Nothing, 100)
      Else      'New record mode
        PopulateCustomerIDDropDownList(OrdersTable.CustomerID.DefaultValue, 100)
      End If
    End Sub

    Public Overridable Sub SetEmployeeID() 

      ' Populate the Employee editor 
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployeeIDSpecified Then
        ' The numeric EmployeeID is turned into a string to match the list values.
        PopulateEmployeeIDDropDownList(Me.DataSource.EmployeeID.ToString, 100)
      ElseIf Not Me.DataSource Is Nothing AndAlso DataSource.IsCreated Then
        PopulateEmployeeIDDropDownList(Nothing, 100)
      Else      'New record mode
        PopulateEmployeeIDDropDownList(OrdersTable.EmployeeID.DefaultValue, 100)
      End If
    End Sub

    Public Overridable Sub SetFreight() 

      ' Format the Currency according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FreightSpecified Then
    
        ' With comma grouping and period decimals, 1234.5 shows as "$1,234.50" and -12 as
        ' "($12.00)", because the part after ";" formats negative values.
        Me.Freight.Text = Me.DataSource.Format(OrdersTable.Freight, "$#,##0.00;($#,##0.00)")

      ' Populate the Textbox with the default value for a new record.
      Else
        ' This branch also runs for a stored order whose Freight is empty, so the column default
        ' is shown there as well. The same holds for the other text fields below.
        Me.Freight.Text = OrdersTable.Freight.Format(OrdersTable.Freight.DefaultValue, "$#,##0.00;($#,##0.00)")
      End If

    End Sub

    Public Overridable Sub SetOrderDate() 
      ' The client script receives the current culture's short date pattern, lower-cased and with
      ' single quotes removed. For example, "M/d/yyyy" becomes "m/d/yyyy". The attribute is added
      ' again on each DataBind.
      Me.OrderDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")

      ' Format the Date according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
    
        Me.OrderDate.Text = Me.DataSource.Format(OrdersTable.OrderDate)

      ' Populate the Textbox with the default value for a new record.
      Else
        ' A new order starts with today's date in the short date pattern ("d").
        Me.OrderDate.Text = EvaluateFormula("FORMAT(Today(), ""d"")", Me.DataSource)
      End If

    End Sub

    Public Overridable Sub SetShipAddress() 

      ' Format the Text according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipAddressSpecified Then
    
        Me.ShipAddress.Text = Me.DataSource.Format(OrdersTable.ShipAddress)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.ShipAddress.Text = OrdersTable.ShipAddress.Format(OrdersTable.ShipAddress.DefaultValue)
      End If

    End Sub

    Public Overridable Sub SetShipCity() 

      ' Format the Text according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCitySpecified Then
    
        Me.ShipCity.Text = Me.DataSource.Format(OrdersTable.ShipCity)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.ShipCity.Text = OrdersTable.ShipCity.Format(OrdersTable.ShipCity.DefaultValue)
      End If

    End Sub

    Public Overridable Sub SetShipCountry() 

      ' Format the Text according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipCountrySpecified Then
    
        Me.ShipCountry.Text = Me.DataSource.Format(OrdersTable.ShipCountry)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.ShipCountry.Text = OrdersTable.ShipCountry.Format(OrdersTable.ShipCountry.DefaultValue)
      End If

    End Sub

    Public Overridable Sub SetShipName() 

      ' Format the Text according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipNameSpecified Then
    
        Me.ShipName.Text = Me.DataSource.Format(OrdersTable.ShipName)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.ShipName.Text = OrdersTable.ShipName.Format(OrdersTable.ShipName.DefaultValue)
      End If

    End Sub

    Public Overridable Sub SetShippedDate() 
      ' The date pattern is handed to the client script in the same way as for OrderDate.
      Me.ShippedDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")

      ' Format the Date according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShippedDateSpecified Then
    
        Me.ShippedDate.Text = Me.DataSource.Format(OrdersTable.ShippedDate)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.ShippedDate.Text = OrdersTable.ShippedDate.Format(OrdersTable.ShippedDate.DefaultValue)
      End If

    End Sub

    Public Overridable Sub SetShipPostalCode() 

      ' Format the Short Text according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipPostalCodeSpecified Then
    
        Me.ShipPostalCode.Text = Me.DataSource.Format(OrdersTable.ShipPostalCode)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.ShipPostalCode.Text = OrdersTable.ShipPostalCode.Format(OrdersTable.ShipPostalCode.DefaultValue)
      End If

    End Sub

    Public Overridable Sub SetShipRegion() 

      ' Format the Short Text according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipRegionSpecified Then
    
        Me.ShipRegion.Text = Me.DataSource.Format(OrdersTable.ShipRegion)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.ShipRegion.Text = OrdersTable.ShipRegion.Format(OrdersTable.ShipRegion.DefaultValue)
      End If

    End Sub

    Public Overridable Sub SetShipVia() 

      ' Populate the Ship editor 
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ShipViaSpecified Then
        PopulateShipViaDropDownList(DataSource.ShipVia.ToString, 100)
      ElseIf Not Me.DataSource Is Nothing AndAlso DataSource.IsCreated Then
        PopulateShipViaDropDownList(Nothing, 100)
      Else      'New record mode
        PopulateShipViaDropDownList(OrdersTable.ShipVia.DefaultValue, 100)
      End If
    End Sub

    Public Overridable Sub SetRequiredDate() 
      ' The date pattern is handed to the client script in the same way as for OrderDate.
      Me.RequiredDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")

      ' Format the Date according to the specified formatting rules
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RequiredDateSpecified Then
    
        Me.RequiredDate.Text = Me.DataSource.Format(OrdersTable.RequiredDate)

      ' Populate the Textbox with the default value for a new record.
      Else
        Me.RequiredDate.Text = OrdersTable.RequiredDate.Format(OrdersTable.RequiredDate.DefaultValue)
      End If

    End Sub


#End Region

#Region "Setting and Getting UI Display Properties for FieldLabels"

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetCreatedOnLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetCustomerIDLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetEmployeeIDLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetFreightLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetOrderDateLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetRequiredDateLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShipAddressLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShipCityLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShipCountryLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShipNameLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShippedDateLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShipPostalCodeLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShipRegionLabel()

    End Sub

    ' This function can be overridden to customize the display of the control 
    ' Alternatively, SecuritySettings dictionary can be used to 
    ' decide on the display of individual controls at runtime. 
    ' You can also hide an entire record control on the page by 
    ' calling ShowData(False) on the record control.
    Public Overridable Sub SetShipViaLabel()

    End Sub


#End Region

#Region "Section 1.4: Setting and Getting Control Values."

    ' To customize, override this method in OrdersRecordControl.
    Public Overridable Sub ResetControl() 
      
    End Sub

    ' Override this method to change the default evaluation of Formula fields.
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
      ' When no record is passed, the formula is evaluated against this control's DataSource.
      Dim ev As New FormulaEvaluator()

      If (dataSourceForEvaluate Is Nothing) Then
        ev.DataSource = DataSource
      Else
        ev.DataSource = dataSourceForEvaluate
      End If
      ev.CallingControl = Me
      Dim value As Object = ev.Evaluate(formula)
      ' A formula that yields Nothing becomes an empty string rather than Nothing.
      If (value Is Nothing) Then
        Return ""
      End If
      If (Not format Is Nothing) Then
        Return BaseFormulaUtils.Format(value, format)
      Else
        Return value.ToString()
      End If
     End Function

    ' Since the child table read data into the dataSource, their RegisterPostback should be
    ' be called before calling the ReadData on the child data tables.
    Public Overridable Sub RegisterPostback()
      
    End Sub

    ' SaveData commits the data and then the DataBind pattern is followed.
    Public Overridable Sub SaveData()
      ' LoadData runs first so DataSource holds the stored order for the key in the address, or a
      ' new OrdersRecord when there is none. The posted values are then applied onto that record.
      LoadData()
      Validate()
      GetUIData()
      
      ' The order is written only when a parsed value differs from what it held. The details table
      ' below is saved either way.
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
      End If

      ' after saving data, set the DataChanged flag on the page
      ' This flag can be used by other controls when they "PreRender"
      Me.DataChanged = True
      ' Setting DataChanged and ResetData makes Control_PreRender reload and rebind from the
      ' database after the save.
      Me.ResetData = True
      Dim recCtl__OrderDetailsTableControl As Order_DetailsTableControl

      ' The order is saved before its line items, so an order created in this call is already
      ' stored when the details table saves. The table is looked up from the whole page, not from
      ' this control. DirectCast throws InvalidCastException if a control with that id is of
      ' another type.
      recCtl__OrderDetailsTableControl = DirectCast(Utils.FindControlRecursively( Me.Page, "Order_DetailsTableControl"), Order_DetailsTableControl) 
      recCtl__OrderDetailsTableControl.SaveData()
    End Sub

    Public Overridable Sub GetUIData() 
      
      Dim isNewRec As Boolean = False
      Dim col As BaseColumn
      ' check if there are any calculated fields in the we should calculate those fields
      ' and update the record.
          For Each col In OrdersRecord.TableUtils.TableDefinition.Columns
              If col.ColumnType = BaseColumn.ColumnTypes.Calculated Then
                  isNewRec = True
              End If
          Next
      ' initialize rec if we have calculated values
      If isNewRec Then
        ' When the table defines any calculated column, the record loaded by LoadData is replaced
        ' here with a new, empty OrdersRecord. After that, only the fields read by the Get methods
        ' below carry values.
        Me.DataSource = New OrdersRecord()
       
      End If

      Call GetCreatedOn()
  
      Call GetCustomerID()
  
      Call GetEmployeeID()
  
      Call GetFreight()
  
      Call GetOrderDate()
  
      Call GetShipAddress()
  
      Call GetShipCity()
  
      Call GetShipCountry()
  
      Call GetShipName()
  
      Call GetShippedDate()
  
      Call GetShipPostalCode()
  
      Call GetShipRegion()
  
      Call GetShipVia()
  
      Call GetRequiredDate()
  
    End Sub

    Public Overridable Sub GetCreatedOn() 
      ' The CreatedOn textbox is not read. Every save parses today's value from the formula, and
      ' this includes edits of orders already stored.
      Me.DataSource.Parse(EvaluateFormula("TODAY()"), OrdersTable.CreatedOn)     
    End Sub
    
    Public Overridable Sub GetCustomerID() 
      Me.DataSource.Parse(GetValueSelectedPageRequest(Me.CustomerID), OrdersTable.CustomerID)     
    End Sub
    
    Public Overridable Sub GetEmployeeID() 
      Me.DataSource.Parse(GetValueSelectedPageRequest(Me.EmployeeID), OrdersTable.EmployeeID)     
    End Sub
    
    Public Overridable Sub GetFreight() 
      Me.DataSource.Parse(Me.Freight.Text, OrdersTable.Freight)     
    End Sub
    
    Public Overridable Sub GetOrderDate() 
      Me.DataSource.Parse(Me.OrderDate.Text, OrdersTable.OrderDate)     
    End Sub
    
    Public Overridable Sub GetShipAddress() 
      Me.DataSource.Parse(Me.ShipAddress.Text, OrdersTable.ShipAddress)     
    End Sub
    
    Public Overridable Sub GetShipCity() 
      Me.DataSource.Parse(Me.ShipCity.Text, OrdersTable.ShipCity)     
    End Sub
    
    Public Overridable Sub GetShipCountry() 
      Me.DataSource.Parse(Me.ShipCountry.Text, OrdersTable.ShipCountry)     
    End Sub
    
    Public Overridable Sub GetShipName() 
      Me.DataSource.Parse(Me.ShipName.Text, OrdersTable.ShipName)     
    End Sub
    
    Public Overridable Sub GetShippedDate() 
      Me.DataSource.Parse(Me.ShippedDate.Text, OrdersTable.ShippedDate)     
    End Sub
    
    Public Overridable Sub GetShipPostalCode() 
      Me.DataSource.Parse(Me.ShipPostalCode.Text, OrdersTable.ShipPostalCode)     
    End Sub
    
    Public Overridable Sub GetShipRegion() 
      Me.DataSource.Parse(Me.ShipRegion.Text, OrdersTable.ShipRegion)     
    End Sub
    
    Public Overridable Sub GetShipVia() 
      Me.DataSource.Parse(GetValueSelectedPageRequest(Me.ShipVia), OrdersTable.ShipVia)     
    End Sub
    
    Public Overridable Sub GetRequiredDate() 
      Me.DataSource.Parse(Me.RequiredDate.Text, OrdersTable.RequiredDate)     
    End Sub


#End Region

#Region "Section 1.6: Where Clause"
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
      ' The table's InnerFilter is cleared first, so a filter set earlier does not combine with
      ' this key lookup.
      OrdersTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause() 
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected tab.
      ' 4. Paging clause.
      ' 5. Sorting clause.
      ' 6. User selected search text. 

      ' 1. Static clause defined at design time.

      ' Get the PrimaryKeyValue for the record to be added in the DataBase
      Dim PrimaryKeyValue As String = Page.Request.QueryString("Orders")
      ' A missing or blank "Orders" value returns Nothing. LoadData treats that as a new record.
      If PrimaryKeyValue Is Nothing OrElse PrimaryKeyValue.Trim = "" Then Return Nothing
      ' The raw key from the address is kept in the session under "QueryString in AddOrders".
      HttpContext.Current.Session("QueryString in AddOrders") = PrimaryKeyValue 

      ' The key may arrive either as an XML key or as a plain OrderID. In XML form, only its
      ' OrderID column value is used.
      If KeyValue.IsXmlKey(PrimaryKeyValue ) Then
        Dim pkValue As KeyValue = KeyValue.XmlToKey(PrimaryKeyValue )
        wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(OrdersTable.OrderID).ToString())
      Else
        wc.iAND(OrdersTable.OrderID, BaseFilter.ComparisonOperator.EqualsTo, PrimaryKeyValue)
      End If
      Return wc      
    End Function


    ' returns the where clause based for Full Text Search components 
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
      ' This overload returns a clause with no conditions, so the search text and separators do
      ' not narrow the result.
      OrdersTable.Instance.InnerFilter = Nothing
      Dim appRelativeVirtualPath As String
      Dim wc As WhereClause = New WhereClause() 
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected tab.
      ' 4. Paging clause.
      ' 5. Sorting clause.
      ' 6. User selected search text. 

      ' 1. Static clause defined at design time.
      appRelativeVirtualPath = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
      Return wc     
    End Function

    ' This function customizes how matching text is formatted in an AutoType textbox.
    ' Given the prefixText and a result item, return True if resultitem should be added
    ' to the AutoType list.  Return the same or a different value for resultitem
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

      'starting index of the prefix text inside the result item
      Dim prefixTextIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim success As Boolean
      Dim result As String = ""
      Dim foundCheck As Boolean = False
      success = False

      'Will attempt to find the next word which starts with the prefixText and loop
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not prefixTextIndex = 0 Then

        'Matches anything following a word separator
        Dim specialStartRegEx As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

        'Checks for match
        If specialStartRegEx.IsMatch(resultItem) Then
          ' The match begins at the separator, not at the prefix, so the displayed text starts
          ' with the separator character.
          prefixTextIndex = specialStartRegEx.Match(resultItem).Index
          foundCheck = True
        End If

        If Not resultItem.Chars(prefixTextIndex).ToString = " " Then
          'Matches anything preceding when the character before the word is a special character
          Dim specialStartRegEx2 As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If (specialStartRegEx2.IsMatch(resultItem)) Then
            prefixTextIndex = specialStartRegEx2.Match(resultItem).Index
            foundCheck = True
          End If
        End If
      End If

      'MainText is the original String to be compared
      'Will run the following two conditions if the string starts with the text (checks for index position 0) OR
      'autoTypeAheadSearch option is set to anywhere in string which always adds to the autotype list
      If prefixTextIndex = 0 Or foundCheck Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

          'Checking if search option is anywherenotbeginning
          Dim anywhereStartWordRegEx As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

          'Check for match
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso anywhereStartWordRegEx.IsMatch(resultItem) Then
            prefixTextIndex = anywhereStartWordRegEx.Match(resultItem).Index
            foundCheck = True
          End If


          ' Each "..." costs three characters, so every branch keeps the result within
          ' columnLength. Example: columnLength 20 and a 30-character item. A match at 0 gives 17
          ' characters plus "...". A match at 5 gives "..." plus 14 characters plus "...". Both
          ' results are 20 long.
          If (Len(resultItem) - prefixTextIndex) <= columnLength Then
            If prefixTextIndex = 0 Then
              result = resultItem
            Else
              result = "..." & resultItem.Substring(prefixTextIndex, (Len(resultItem) - prefixTextIndex))
            End If
          Else
            If prefixTextIndex = 0 Then
              result = resultItem.Substring(prefixTextIndex, columnLength - 3) & "..."
            Else
              result = "..." & resultItem.Substring(prefixTextIndex, columnLength - 6) & "..."
            End If
          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

          ' CInt rounds halves to even, so columnLength 20 gives a cutoff of 10 and columnLength
          ' 15 gives 8.
          Dim Cutoff As Integer = CInt((columnLength) / 2)
          If Len(resultItem) <= columnLength Then
            result = resultItem
          ElseIf (prefixTextIndex + Len(prefixText)) = columnLength Then
            result = resultItem.Substring(0, columnLength) & "..."
          ElseIf Len(resultItem) - prefixTextIndex < Cutoff Then
            result = "..." & resultItem.Substring(Len(resultItem) - columnLength, columnLength)
          ElseIf prefixTextIndex <= Cutoff Then
            result = resultItem.Substring(0, columnLength) & "..."
          Else
            ' Otherwise a window columnLength wide starts Cutoff characters before the match.
            ' Example: a 40-character item, columnLength 20 and a match at 25. Characters 15 to 34
            ' are shown between two ellipses.
            result = "..." & resultItem.Substring(prefixTextIndex - Cutoff, columnLength) & "..."
          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          ' The index moves to the first whitespace after the match start, which is the end of the
          ' matched word, or to the end of the text. Example, in anywhereinstring mode: "Blue
          ' Ribbon Tape" with prefix "rib" matches at 5. The next space is at 11, so the result is
          ' "Blue Ribbon...".
          Dim expressionStartWordRegEx As New Regex("\s", RegexOptions.IgnoreCase)
          If expressionStartWordRegEx.IsMatch(resultItem, prefixTextIndex + 1) Then
            prefixTextIndex = expressionStartWordRegEx.Match(resultItem, prefixTextIndex + 1).Index
          Else
            prefixTextIndex = resultItem.Length
          End If

          If prefixTextIndex > Len(resultItem) Then
            prefixTextIndex = Len(resultItem)
          End If

          If prefixTextIndex <= columnLength Then
            If prefixTextIndex = Len(resultItem) Then
              result = resultItem.Substring(0, prefixTextIndex)
            Else
              result = resultItem.Substring(0, prefixTextIndex) & "..."
            End If
          Else
            ' When the text up to the word end is longer than columnLength, only the last
            ' columnLength-3 characters before the word end are kept, or columnLength-6 when a
            ' trailing "..." is also added. This keeps the end of the matched word visible.
            If prefixTextIndex = Len(resultItem) Then
              result = "..." & resultItem.Substring(prefixTextIndex - (columnLength - 3), columnLength - 3)
            Else
              result = "..." & resultItem.Substring(prefixTextIndex - (columnLength - 6), columnLength - 6) & "..."
            End If
          End If
        End If

        'Checks for first instance of a newline after the resulting substring and then truncates everything after it
        Dim matchAfterIndex As Integer
        ' This is the position of the prefix inside the shortened result, found ignoring case in
        ' the current culture. It anchors both line-break searches below.
        Dim prefixTextIndexResult As Integer = result.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

        'Determines the index of the newline character after the match
        Dim newlineAfterRegEx As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
        matchAfterIndex = -1
        If prefixTextIndexResult >= 0 AndAlso newlineAfterRegEx.IsMatch(result, prefixTextIndexResult) Then
          matchAfterIndex = newlineAfterRegEx.Match(result, prefixTextIndexResult).Index
        End If

        'If a newline is found then trim the text after the newline character and add an ellipsis if needed
        If matchAfterIndex > -1 Then
          If result.EndsWith("...") Then
            ' A trailing ellipsis that was already present is put back after the cut.
            result = result.Substring(0, matchAfterIndex) & "..."
          Else
            result = result.Substring(0, matchAfterIndex)
          End If
        End If

        'Determines the index of the newline character before the match
        Dim matchBeforeIndex As Integer
        ' RightToLeft scans backwards from the match and finds the last line break before it. The
        ' text up to and including that break is removed. The match length is added so a CRLF
        ' loses both characters.
        Dim newlineBeforeRegEx As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
        matchBeforeIndex = -1
        If prefixTextIndexResult >= 0 AndAlso newlineBeforeRegEx.IsMatch(result, prefixTextIndexResult) Then
          matchBeforeIndex = newlineBeforeRegEx.Match(result, prefixTextIndexResult).Index
        End If

        'If a newline is found then trim the text before the newline character and add an ellipsis if needed
        If matchBeforeIndex > -1 Then
          If result.StartsWith("...") Then
            result = "..." & result.Substring(matchBeforeIndex + newlineBeforeRegEx.Match(result, prefixTextIndexResult).Length)
          Else
            result = result.Substring(matchBeforeIndex + newlineBeforeRegEx.Match(result, prefixTextIndexResult).Length)
          End If
        End If

        ' Entries already in resultList are not added again. The function returns True only when
        ' this call added an entry.
        If Not result Is Nothing AndAlso Not resultList.Contains(result) Then
          resultList.Add(result)
          success = True
        End If

      End If
      Return success
    End Function

#End Region

#Region "Section 1.7: Validate Method"
    Public Overridable Sub Validate()

    End Sub
#End Region

#Region "Section 1.8: Delete Method"
    ' To customize, override this method in OrdersRecordControl.
    Public Overridable  Sub Delete()
      ' A new record has nothing stored, so Delete returns without touching the table.
      If Me.IsNewRecord Then
        Return
      End If
      ' RecordUniqueId holds the XML key that DataBind wrote with ToXmlString.
      Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
      OrdersTable.DeleteRecord(pk)      
    End Sub

#End Region

#Region "Section 1.10: Control Events"

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
        ' A transaction wraps RegisterPostback and the reload. EndTransaction in Finally runs on
        ' both success and failure.
        DbUtils.StartTransaction
        RegisterPostback()
        ' The reload happens only when the page shows no error. After a failed save, the posted
        ' input stays in the fields instead of being replaced by stored values.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Re-load the data so that if another control has updated this record then
          ' the update should be reflected in this control.
          ' If this control thinks that it is updating the record, SaveData should be used to update the record.
          LoadData()
          DataBind()
        End If

      Catch ex As Exception
        ' Any exception is shown as a browser alert under the key "BUTTON_CLICK_MESSAGE" and does
        ' not propagate.
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      ' Both flags are kept as strings. A missing or blank entry leaves the current value, and
      ' IsNewRecord starts as True. Boolean.Parse accepts the "True" or "False" that SaveViewState
      ' writes, and throws FormatException on any other text.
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
      ' The flags are written before MyBase.SaveViewState so they are part of the returned state.
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState
    End Function

#End Region  

#Region "Populating Dropdowns"

    ' WhereClause for CustomerIDDropDownList. To customize, override this method in OrdersRecordControl.
    Public Overridable Function CreateWhereClause_CustomerIDDropDownList() As WhereClause
      Dim wc As WhereClause = New WhereClause()

      ' Add additional where clauses as necessary.
      Return wc
    End Function
    
    ' WhereClause for EmployeeIDDropDownList. To customize, override this method in OrdersRecordControl.
    Public Overridable Function CreateWhereClause_EmployeeIDDropDownList() As WhereClause
      Dim wc As WhereClause = New WhereClause()

      ' Add additional where clauses as necessary.
      Return wc
    End Function
    
    ' WhereClause for ShipViaDropDownList. To customize, override this method in OrdersRecordControl.
    Public Overridable Function CreateWhereClause_ShipViaDropDownList() As WhereClause
      Dim wc As WhereClause = New WhereClause()

      ' Add additional where clauses as necessary.
      Return wc
    End Function
    
    ' Fill the CustomerID list.
    Protected Overridable Sub PopulateCustomerIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
      ' The list is rebuilt from scratch. Its first entry is always the placeholder, with value
      ' "--PLEASE_SELECT--".
      Me.CustomerID.Items.Clear()
      ' Add the item
      Me.CustomerID.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

    Dim itemValue As String      
    Dim itemText As String      

      Dim wc As WhereClause = CreateWhereClause_CustomerIDDropDownList()
      Dim orderBy As OrderBy = new OrderBy(false, true)
      
      orderBy.Add(CustomersTable.CompanyName, OrderByItem.OrderDir.Asc)      
    
      Dim itemList As CustomersRecord() = Nothing
          ' When the clause has RunQuery set to False, no rows are loaded, and only the
          ' placeholder plus any selected value added below remain.
          If wc.RunQuery Then
              Dim itemCount As Integer = 0
              Dim pageCount As Integer = 0
              ' Pages of maxItems rows are read in CompanyName order. Reading stops at a short
              ' page or once maxItems entries are added. Example: with maxItems 100 and 250
              ' distinct customers, page 0 adds 100 entries and the loop ends, so only the first
              ' 100 names are listed.
              Do 
                  itemList = CustomersTable.GetRecords(wc, orderBy, pageCount, maxItems)
                  For Each itemRecord As CustomersRecord In itemList
                      itemValue = Nothing
                         itemText = Nothing
    
                    If itemRecord.CustomerIDSpecified Then
                      itemValue = itemRecord.CustomerID
                        itemText = itemRecord.Format(CustomersTable.CompanyName)
                          ' A blank company name falls back to the key as display text.
                          If itemText Is Nothing OrElse itemText.Trim = "" Then
                              itemText = itemValue
                          End If

                        Dim listItem As New ListItem(itemText, itemValue)
                          ' ListItem equality compares both text and value, so exact duplicates
                          ' are skipped and do not count toward maxItems.
                          If itemCount < maxItems AndAlso Not Me.CustomerID.Items.Contains(listItem) Then
                              Me.CustomerID.Items.Add(listItem)
                              itemCount += 1
                          End If
                    End If
                  Next
                  pageCount += 1
                  Loop While itemList.Length = maxItems AndAlso itemCount < maxItems
              End If
    
          ' A value that is not among the loaded entries is first tried as a value, then as
          ' display text. SetSelectedValue selects on success, so the second call is not made. If
          ' neither selects it, the customer is looked up by CustomerID and appended as the
          ' selected entry.
          If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not SetSelectedValue(Me.CustomerID, selectedValue) AndAlso Not SetSelectedDisplayText(Me.CustomerID, selectedValue) Then

              Dim filterSelectedValuefilter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing )
              Dim selectedValueWc As WhereClause = New WhereClause()
              filterSelectedValuefilter2.AddFilter(New ColumnValueFilter(CustomersTable.CustomerID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              selectedValueWc.AddFilter(filterSelectedValuefilter2, CompoundFilter.CompoundingOperators.And_Operator)

              ' Errors from this lookup are ignored, and the list stays as built without the extra
              ' entry.
              Try
                  Dim selectedValueRecord As CustomersRecord() = CustomersTable.GetRecords(selectedValueWc, New OrderBy(False, False), 0, 1)
                  If selectedValueRecord IsNot Nothing AndAlso selectedValueRecord.Length = 1 Then 
                      ' The text here comes from formatting the key through
                      ' OrdersTable.CustomerID, not from CompanyName as in the list above.
                      itemText = OrdersTable.CustomerID.Format(selectedValue)
                      If itemText Is Nothing OrElse itemText.Trim = "" Then
                          itemText = selectedValue
                      End If
                      Dim listItem As New ListItem(itemText, selectedValue)
                      listItem.Selected = True
                      Me.CustomerID.Items.Add(listItem)
                    End If
              Catch
              End Try
          End If
    
    End Sub

    ' Fill the EmployeeID list.
    Protected Overridable Sub PopulateEmployeeIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
      Me.EmployeeID.Items.Clear()
      ' Add the item
      Me.EmployeeID.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

    Dim itemValue As String      
    Dim itemText As String      

      Dim wc As WhereClause = CreateWhereClause_EmployeeIDDropDownList()
      Dim orderBy As OrderBy = new OrderBy(false, true)
      
      orderBy.Add(EmployeesTable.LastName, OrderByItem.OrderDir.Asc)      
    
      Dim itemList As EmployeesRecord() = Nothing
          If wc.RunQuery Then
              Dim itemCount As Integer = 0
              Dim pageCount As Integer = 0
              Do 
                  itemList = EmployeesTable.GetRecords(wc, orderBy, pageCount, maxItems)
                  For Each itemRecord As EmployeesRecord In itemList
                      itemValue = Nothing
                         itemText = Nothing
    
                    If itemRecord.EmployeeIDSpecified Then
                      itemValue = itemRecord.EmployeeID.ToString()
                        ' The display text joins LastName, ", " and FirstName. A blank result
                        ' falls back to the EmployeeID.
                        itemText = EvaluateFormula("LastName + "", "" + FirstName", itemRecord)
                          If itemText Is Nothing OrElse itemText.Trim = "" Then
                              itemText = itemValue
                          End If

                        Dim listItem As New ListItem(itemText, itemValue)
                          If itemCount < maxItems AndAlso Not Me.EmployeeID.Items.Contains(listItem) Then
                              Me.EmployeeID.Items.Add(listItem)
                              itemCount += 1
                          End If
                    End If
                  Next
                  pageCount += 1
                  Loop While itemList.Length = maxItems AndAlso itemCount < maxItems
              End If
    
          ' The fallback lookup for a missing selection works the same way as for CustomerID, but
          ' matches on EmployeeID.
          If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not SetSelectedValue(Me.EmployeeID, selectedValue) AndAlso Not SetSelectedDisplayText(Me.EmployeeID, selectedValue) Then

              Dim filterSelectedValuefilter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing )
              Dim selectedValueWc As WhereClause = New WhereClause()
              filterSelectedValuefilter2.AddFilter(New ColumnValueFilter(EmployeesTable.EmployeeID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              selectedValueWc.AddFilter(filterSelectedValuefilter2, CompoundFilter.CompoundingOperators.And_Operator)

              Try
                  Dim selectedValueRecord As EmployeesRecord() = EmployeesTable.GetRecords(selectedValueWc, New OrderBy(False, False), 0, 1)
                  If selectedValueRecord IsNot Nothing AndAlso selectedValueRecord.Length = 1 Then 
                      itemText = EvaluateFormula("LastName + "", "" + FirstName", selectedValueRecord(0))
                      If itemText Is Nothing OrElse itemText.Trim = "" Then
                          itemText = selectedValue
                      End If
                      Dim listItem As New ListItem(itemText, selectedValue)
                      listItem.Selected = True
                      Me.EmployeeID.Items.Add(listItem)
                    End If
              Catch
              End Try
          End If
    
    End Sub

    ' Fill the ShipVia list.
    Protected Overridable Sub PopulateShipViaDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
      Me.ShipVia.Items.Clear()
      ' Add the item
      Me.ShipVia.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

    Dim itemValue As String      
    Dim itemText As String      

      Dim wc As WhereClause = CreateWhereClause_ShipViaDropDownList()
      Dim orderBy As OrderBy = new OrderBy(false, true)
      
      orderBy.Add(ShippersTable.CompanyName, OrderByItem.OrderDir.Asc)      
    
      Dim itemList As ShippersRecord() = Nothing
          If wc.RunQuery Then
              Dim itemCount As Integer = 0
              Dim pageCount As Integer = 0
              Do 
                  itemList = ShippersTable.GetRecords(wc, orderBy, pageCount, maxItems)
                  For Each itemRecord As ShippersRecord In itemList
                      itemValue = Nothing
                         itemText = Nothing
    
                    If itemRecord.ShipperIDSpecified Then
                      itemValue = itemRecord.ShipperID.ToString()
                        itemText = itemRecord.Format(ShippersTable.CompanyName)
                          If itemText Is Nothing OrElse itemText.Trim = "" Then
                              itemText = itemValue
                          End If

                        Dim listItem As New ListItem(itemText, itemValue)
                          If itemCount < maxItems AndAlso Not Me.ShipVia.Items.Contains(listItem) Then
                              Me.ShipVia.Items.Add(listItem)
                              itemCount += 1
                          End If
                    End If
                  Next
                  pageCount += 1
                  Loop While itemList.Length = maxItems AndAlso itemCount < maxItems
              End If
    
          ' The fallback lookup for a missing selection works the same way as for CustomerID, but
          ' matches on ShipperID.
          If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not SetSelectedValue(Me.ShipVia, selectedValue) AndAlso Not SetSelectedDisplayText(Me.ShipVia, selectedValue) Then

              Dim filterSelectedValuefilter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing )
              Dim selectedValueWc As WhereClause = New WhereClause()
              filterSelectedValuefilter2.AddFilter(New ColumnValueFilter(ShippersTable.ShipperID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              selectedValueWc.AddFilter(filterSelectedValuefilter2, CompoundFilter.CompoundingOperators.And_Operator)

              Try
                  Dim selectedValueRecord As ShippersRecord() = ShippersTable.GetRecords(selectedValueWc, New OrderBy(False, False), 0, 1)
                  If selectedValueRecord IsNot Nothing AndAlso selectedValueRecord.Length = 1 Then 
                      ' The text here comes from formatting the key through OrdersTable.ShipVia,
                      ' not from the shipper's CompanyName.
                      itemText = OrdersTable.ShipVia.Format(selectedValue)
                      If itemText Is Nothing OrElse itemText.Trim = "" Then
                          itemText = selectedValue
                      End If
                      Dim listItem As New ListItem(itemText, selectedValue)
                      listItem.Selected = True
                      Me.ShipVia.Items.Add(listItem)
                    End If
              Catch
              End Try
          End If
    
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the drop down.
    Protected Overridable Sub CustomerID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
      ' This acts only when the list holds more than the placeholder. A posted value that is not
      ' in the list is looked up and appended as selected, with lookup errors ignored.
      If Me.CustomerID.Items.Count > 1 Then
          Dim itemValue As String = GetValueSelectedPageRequest(Me.CustomerID)
       
        If itemValue IsNot Nothing AndAlso itemValue.Trim <> "" AndAlso Not SetSelectedValue(Me.CustomerID, itemValue) AndAlso Not SetSelectedDisplayText(Me.CustomerID, itemValue) Then

              Dim filterSelectedValuefilter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing )
              Dim selectedValueWc As WhereClause = New WhereClause()
              filterSelectedValuefilter2.AddFilter(New ColumnValueFilter(CustomersTable.CustomerID, itemValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              selectedValueWc.AddFilter(filterSelectedValuefilter2, CompoundFilter.CompoundingOperators.And_Operator)

          Try
              Dim selectedValueRecord As CustomersRecord() = CustomersTable.GetRecords(selectedValueWc, New OrderBy(False, False), 0, 1)
              If selectedValueRecord IsNot Nothing AndAlso selectedValueRecord.Length = 1 Then 
                  Dim itemText As String = OrdersTable.CustomerID.Format(itemValue)
                  If itemText Is Nothing OrElse itemText.Trim = "" Then
                      itemText = itemValue
                  End If
                  Dim listItem As New ListItem(itemText, itemValue)
                  listItem.Selected = True
                  Me.CustomerID.Items.Add(listItem)
                End If
          Catch
          End Try
          End If
    End If
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the drop down.
    Protected Overridable Sub EmployeeID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
      ' This acts only when the list holds more than the placeholder. A posted EmployeeID that is
      ' not in the list is appended with "LastName, FirstName" text.
      If Me.EmployeeID.Items.Count > 1 Then
          Dim itemValue As String = GetValueSelectedPageRequest(Me.EmployeeID)
       
        If itemValue IsNot Nothing AndAlso itemValue.Trim <> "" AndAlso Not SetSelectedValue(Me.EmployeeID, itemValue) AndAlso Not SetSelectedDisplayText(Me.EmployeeID, itemValue) Then

              Dim filterSelectedValuefilter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing )
              Dim selectedValueWc As WhereClause = New WhereClause()
              filterSelectedValuefilter2.AddFilter(New ColumnValueFilter(EmployeesTable.EmployeeID, itemValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              selectedValueWc.AddFilter(filterSelectedValuefilter2, CompoundFilter.CompoundingOperators.And_Operator)

          Try
              Dim selectedValueRecord As EmployeesRecord() = EmployeesTable.GetRecords(selectedValueWc, New OrderBy(False, False), 0, 1)
              If selectedValueRecord IsNot Nothing AndAlso selectedValueRecord.Length = 1 Then 
                  Dim itemText As String = EvaluateFormula("LastName + "", "" + FirstName", selectedValueRecord(0))
                  If itemText Is Nothing OrElse itemText.Trim = "" Then
                      itemText = itemValue
                  End If
                  Dim listItem As New ListItem(itemText, itemValue)
                  listItem.Selected = True
                  Me.EmployeeID.Items.Add(listItem)
                End If
          Catch
          End Try
          End If
    End If
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the drop down.
    Protected Overridable Sub ShipVia_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
      ' This acts only when the list holds more than the placeholder. A posted ShipperID that is
      ' not in the list is appended as selected.
      If Me.ShipVia.Items.Count > 1 Then
          Dim itemValue As String = GetValueSelectedPageRequest(Me.ShipVia)
       
        If itemValue IsNot Nothing AndAlso itemValue.Trim <> "" AndAlso Not SetSelectedValue(Me.ShipVia, itemValue) AndAlso Not SetSelectedDisplayText(Me.ShipVia, itemValue) Then

              Dim filterSelectedValuefilter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing )
              Dim selectedValueWc As WhereClause = New WhereClause()
              filterSelectedValuefilter2.AddFilter(New ColumnValueFilter(ShippersTable.ShipperID, itemValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              selectedValueWc.AddFilter(filterSelectedValuefilter2, CompoundFilter.CompoundingOperators.And_Operator)

          Try
              Dim selectedValueRecord As ShippersRecord() = ShippersTable.GetRecords(selectedValueWc, New OrderBy(False, False), 0, 1)
              If selectedValueRecord IsNot Nothing AndAlso selectedValueRecord.Length = 1 Then 
                  Dim itemText As String = OrdersTable.ShipVia.Format(itemValue)
                  If itemText Is Nothing OrElse itemText.Trim = "" Then
                      itemText = itemValue
                  End If
                  Dim listItem As New ListItem(itemText, itemValue)
                  listItem.Selected = True
                  Me.ShipVia.Items.Add(listItem)
                End If
          Catch
          End Try
          End If
    End If
    End Sub
    
#End Region

#Region "Section 1.11: Event Handlers for the Record."

    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub CreatedOn_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub Freight_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub OrderDate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub ShipAddress_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub ShipCity_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub ShipCountry_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub ShipName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub ShippedDate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub ShipPostalCode_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub ShipRegion_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    
    ' The following event handler is necessary if you have disabled view state for the field.
    Protected Overridable Sub RequiredDate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub
    

#End Region


#Region "Section 2: Properties and Enums"

    'Holds the value of the previous UI data
    Public Overridable Property PreviousUIData() As Hashtable
       Get
           Return _PreviousUIData
       End Get
       Set(ByVal value As Hashtable)
           _PreviousUIData = value
       End Set
    End Property
    Private _PreviousUIData As New Hashtable

    ' indicate whether the record is a new record
    Public Overridable Property IsNewRecord() As Boolean
      get
        Return _IsNewRecord
      End Get
      set(ByVal value As Boolean)
        _IsNewRecord = value
      End Set
    End Property
    Private _IsNewRecord As Boolean = True
 
    ' indicate whether the data has changed on the client
    Public Overridable Property DataChanged() As Boolean
      get
        Return _DataChanged
      End Get
      set(ByVal value As Boolean)
        _DataChanged = value
      End Set
    End Property
    Private _DataChanged As Boolean = False

    ' indicate whther the data be reset on the client based on a change
    Public Overridable Property ResetData() As Boolean
      get
        Return _ResetData
      End Get
      set(ByVal value As Boolean)
        _ResetData = value
      End Set
    End Property
    Private _ResetData As Boolean = False

    Public Property RecordUniqueId() As String
      Get
        ' The key is kept in view state so it survives postbacks. Nothing or blank means no stored
        ' record is known, and LoadData falls back to the address.
        Return CType(ViewState("BaseOrdersRecordControl_Rec"), String)
      End Get
      Set(ByVal value As String)
        ViewState("BaseOrdersRecordControl_Rec") = value
      End Set
    End Property


  Public Property DataSource() As OrdersRecord
    Get
      Return Me._DataSource
    End Get
    Set(ByVal value As OrdersRecord)
      Me._DataSource = value
    End Set
  End Property
  Dim _DataSource As OrdersRecord




    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal Value As String)
            Me._checkSum = value
        End Set
    End Property
    Private _checkSum As String

    ' Total no. of pages in the query
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    Private _TotalPages As Integer

    ' Current Page Number
    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = value
        End Set
    End Property
    Private _PageIndex As Integer

    ' Current Page Size
    Public Property PageSize() As Integer
        Get
            Return Me._PageSize
        End Get
        Set(ByVal value As Integer)
            Me._PageSize = value
        End Set
    End Property
    Private _PageSize As Integer

    ' Total no. of records in the query
    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' TotalPages is updated only when PageSize is above 0, so PageSize must be set first.
            ' Example: 45 records with PageSize 10 gives Ceiling(4.5), which is 5 pages.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property
    Private _TotalRecords As Integer

    ' set DisplayLastPage to true if the last page of the data should be displayed.
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean


    Public ReadOnly Property CreatedOn() As System.Web.UI.WebControls.TextBox
      Get
        ' Each access searches the control tree again. Keep the result in a local when it is used
        ' several times.
        Return CType(Utils.FindControlRecursively(Me, "CreatedOn"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property CreatedOnLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "CreatedOnLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property CustomerID() As System.Web.UI.WebControls.DropDownList
      Get
        Return CType(Utils.FindControlRecursively(Me, "CustomerID"), System.Web.UI.WebControls.DropDownList) 
      End Get
    End Property
    
    Public ReadOnly Property CustomerIDLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "CustomerIDLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property EmployeeID() As System.Web.UI.WebControls.DropDownList
      Get
        Return CType(Utils.FindControlRecursively(Me, "EmployeeID"), System.Web.UI.WebControls.DropDownList) 
      End Get
    End Property
    
    Public ReadOnly Property EmployeeIDLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "EmployeeIDLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property Freight() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "Freight"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property FreightLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "FreightLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property OrderDate() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "OrderDate"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property OrderDateLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "OrderDateLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property OrdersTitle() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "OrdersTitle"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property RequiredDateLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "RequiredDateLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShipAddress() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipAddress"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property ShipAddressLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipAddressLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShipCity() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipCity"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property ShipCityLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipCityLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShipCountry() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipCountry"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property ShipCountryLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipCountryLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShipName() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipName"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property ShipNameLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipNameLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShippedDate() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShippedDate"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property ShippedDateLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShippedDateLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShipPostalCode() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipPostalCode"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property ShipPostalCodeLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipPostalCodeLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShipRegion() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipRegion"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
    Public ReadOnly Property ShipRegionLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipRegionLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property ShipVia() As System.Web.UI.WebControls.DropDownList
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipVia"), System.Web.UI.WebControls.DropDownList) 
      End Get
    End Property
    
    Public ReadOnly Property ShipViaLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.FindControlRecursively(Me, "ShipViaLabel"), System.Web.UI.WebControls.Literal) 
      End Get
    End Property
    
    Public ReadOnly Property RequiredDate() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(Utils.FindControlRecursively(Me, "RequiredDate"), System.Web.UI.WebControls.TextBox) 
      End Get
    End Property
    
#End Region

#Region "Section 3: Helper Methods"

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    ' Expression evaluation is delegated to the page, with this control as the record source.
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    Dim rec As OrdersRecord = Nothing
    ' Errors from GetRecord are swallowed, which leaves rec as Nothing. That only matters when the
    ' url holds "{" expressions that need a record.
    Try
      rec = Me.GetRecord()
    Catch
    End Try
    If (rec Is Nothing AndAlso url.IndexOf("{") >= 0) Then
      ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "ValraNix"))
    End If
    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  Public Overridable Function GetRecord() As OrdersRecord
      If Not Me.DataSource Is Nothing Then
        Return Me.DataSource
      End If
      ' This never returns Nothing. An unbound control yields a new, empty OrdersRecord.
      Return New OrdersRecord()
  End Function

  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      ' DirectCast throws InvalidCastException if the hosting page does not derive from
      ' BaseApplicationPage.
      Return DirectCast(MyBase.Page, BaseApplicationPage)
    End Get
  End Property

#End Region

End Class

#End Region

End Namespace
