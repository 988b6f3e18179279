Option Strict Off
Option Explicit On

Imports ValraNix.UI.Controls.PrintCustomers

Partial Public Class PrintCustomers

    '''<summary>
    '''Address control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Address As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''AddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents AddressLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''AuditLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents AuditLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''City control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents City As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CityLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CityLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CompanyName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CompanyName As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CompanyNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CompanyNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ContactName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactName As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ContactNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ContactTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ContactTitleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactTitleLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Country control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Country As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CountryLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CountryLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomerID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomerID As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomerIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomerIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomersRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersRecordControl As Global.ValraNix.UI.Controls.PrintCustomers.CustomersRecordControl

    '''<summary>
    '''CustomersTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EmailAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmailAddress As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EmailAddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmailAddressLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EmployeeIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmployeeIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Fax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Fax As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''FaxLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents FaxLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''FreightLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents FreightLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''OrderDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrderDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''OrdersTableControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersTableControl As Global.ValraNix.UI.Controls.PrintCustomers.OrdersTableControl

    '''<summary>
    '''OrdersTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Phone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Phone As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PhoneLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PhoneLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PostalCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PostalCode As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PostalCodeLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PostalCodeLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Region control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Region As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RegionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RegionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RequiredDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RequiredDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipAddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipAddressLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipCityLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipCityLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipCountryLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipCountryLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShippedDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShippedDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipPostalCodeLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipPostalCodeLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipRegionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipRegionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipViaLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipViaLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
