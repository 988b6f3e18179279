Option Strict On
Option Explicit On

Partial Public Class ShowOrders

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
    '''CustomerID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomerID As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''CustomerIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CustomerIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DiscountLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents DiscountLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''EditButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EditButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''EmployeeID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmployeeID As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EmployeeIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EmployeeIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ExtendedPriceLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ExtendedPriceLabel As Global.System.Web.UI.WebControls.Label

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
    '''OKButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OKButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''Order_DetailsDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsDeleteButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Order_DetailsExportCSVButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsExportCSVButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Order_DetailsExportExcelButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsExportExcelButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Order_DetailsImportButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsImportButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Order_DetailsPagination control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsPagination As Global.ValraNix.UI.Pagination

    '''<summary>
    '''Order_DetailsPDFButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsPDFButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Order_DetailsRefreshButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsRefreshButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Order_DetailsResetButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsResetButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Order_DetailsTableControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsTableControl As Global.ValraNix.UI.Controls.ShowOrders.Order_DetailsTableControl

    '''<summary>
    '''Order_DetailsToggleAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsToggleAll As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Order_DetailsWordButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Order_DetailsWordButton As Global.System.Web.UI.WebControls.ImageButton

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
    '''OrdersDialogEditButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersDialogEditButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''OrdersRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OrdersRecordControl As Global.ValraNix.UI.Controls.ShowOrders.OrdersRecordControl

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
    '''ProductIDLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ProductIDLabel1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''QuantityLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents QuantityLabel As Global.System.Web.UI.WebControls.LinkButton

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
    '''ShipVia control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipVia As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ShipViaLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ShipViaLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''TotalLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents TotalLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TotalQuantity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents TotalQuantity As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UnitPriceLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UnitPriceLabel1 As Global.System.Web.UI.WebControls.LinkButton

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
    '''TotalExtendedPrice control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents TotalExtendedPrice As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
