Option Strict On
Option Explicit On


Partial Public Class EditCustomersTable

    '''<summary>
    '''AddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents AddressLabel As Global.System.Web.UI.WebControls.LinkButton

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
    Public WithEvents CityLabel1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''CompanyNameLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CompanyNameLabel1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ContactNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactNameLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ContactTitleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ContactTitleLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''CountryLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CountryLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''CountryLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CountryLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomerIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomerIDLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''CustomersAddButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersAddButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CustomersDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersDeleteButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CustomersPagination control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersPagination As Global.ValraNix.UI.Pagination

    '''<summary>
    '''CustomersRefreshButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersRefreshButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CustomersResetButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersResetButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CustomersSaveButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersSaveButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CustomersSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersSearch As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CustomersSearchButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersSearchButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''CustomersTableControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersTableControl As Global.ValraNix.UI.Controls.EditCustomersTable.CustomersTableControl

    '''<summary>
    '''CustomersTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CustomersToggleAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomersToggleAll As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''EmailAddressLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmailAddressLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''FaxLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents FaxLabel As Global.System.Web.UI.WebControls.LinkButton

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
    Public WithEvents PhoneLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''PostalCodeLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PostalCodeLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''RegionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RegionLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
