Option Strict On
Option Explicit On


Partial Public Class SelectEditOrders

    '''<summary>
    '''AddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents AddressLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''AddressLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents AddressLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''BirthDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents BirthDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CancelButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CancelButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''CityLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CityLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CityLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CityLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CompanyNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CompanyNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CompanyNameLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CompanyNameLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ContactNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ContactTitleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactTitleLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CountryLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CountryLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CountryLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CountryLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CreatedOn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CreatedOn As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CreatedOnLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CreatedOnLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomerIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomerIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomerIDLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomerIDLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomersRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersRecordControl As Global.ValraNix.UI.Controls.SelectEditOrders.CustomersRecordControl

    '''<summary>
    '''EmailAddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmailAddressLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EmailAddressLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmailAddressLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EmployeeIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmployeeIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EmployeesRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmployeesRecordControl As Global.ValraNix.UI.Controls.SelectEditOrders.EmployeesRecordControl

    '''<summary>
    '''ExtensionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ExtensionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''FaxLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents FaxLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''FirstNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents FirstNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Freight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Freight As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''FreightLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents FreightLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''HireDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents HireDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''HomePhoneLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents HomePhoneLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''LastNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents LastNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''NotesLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents NotesLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''OrderDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrderDate As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''OrderDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrderDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''OrdersCopyButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersCopyButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OrdersDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersDeleteButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OrdersEditButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersEditButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OrdersFilterButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersFilterButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''OrdersNewButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersNewButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OrdersPagination control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersPagination As Global.ValraNix.UI.PaginationShort

    '''<summary>
    '''OrdersRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersRecordControl As Global.ValraNix.UI.Controls.SelectEditOrders.OrdersRecordControl

    '''<summary>
    '''OrdersRefreshButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersRefreshButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OrdersResetButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersResetButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OrdersSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersSearch As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''OrdersSearchButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersSearchButton As Global.ValraNix.UI.ThemeButton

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
    '''PhoneLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PhoneLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PhoneLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PhoneLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Photo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Photo As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''PhotoImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PhotoImage As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''PhotoLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PhotoLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PostalCodeLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PostalCodeLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PostalCodeLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PostalCodeLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RegionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RegionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RegionLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RegionLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RequiredDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RequiredDate As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RequiredDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RequiredDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''SaveButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents SaveButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''ShipAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipAddress As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipAddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipAddressLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipCity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipCity As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipCityLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipCityLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipCountry control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipCountry As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipCountryLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipCountryLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipName As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShippedDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShippedDate As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShippedDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShippedDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShippedDateLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShippedDateLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShippersRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShippersRecordControl As Global.ValraNix.UI.Controls.SelectEditOrders.ShippersRecordControl

    '''<summary>
    '''ShipPostalCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipPostalCode As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipPostalCodeLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipPostalCodeLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipRegion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipRegion As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipRegionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipRegionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''TitleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents TitleLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''TitleOfCourtesy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents TitleOfCourtesy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TitleOfCourtesyLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents TitleOfCourtesyLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UpdatedOn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UpdatedOn As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UpdatedOnLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UpdatedOnLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
