Option Strict On
Option Explicit On


Partial Public Class ShowProductsTable

    '''<summary>
    '''CategoryIDLabel control.
    '''</summary>
    Public WithEvents CategoryIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CategoryIDLabel1 control.
    '''</summary>
    Public WithEvents CategoryIDLabel1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''DiscontinuedLabel control.
    '''</summary>
    Public WithEvents DiscontinuedLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''PageTitle control.
    '''</summary>
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ProductNameLabel control.
    '''</summary>
    Public WithEvents ProductNameLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ProductNameLabel1 control.
    '''</summary>
    Public WithEvents ProductNameLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ProductsCopyButton control.
    '''</summary>
    Public WithEvents ProductsCopyButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsDeleteButton control.
    '''</summary>
    Public WithEvents ProductsDeleteButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsEditButton control.
    '''</summary>
    Public WithEvents ProductsEditButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsExportCSVButton control.
    '''</summary>
    Public WithEvents ProductsExportCSVButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsExportExcelButton control.
    '''</summary>
    Public WithEvents ProductsExportExcelButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsImportButton control.
    '''</summary>
    Public WithEvents ProductsImportButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsNewButton control.
    '''</summary>
    Public WithEvents ProductsNewButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsPagination control.
    '''</summary>
    Public WithEvents ProductsPagination As Global.ValraNix.UI.Pagination

    '''<summary>
    '''ProductsPDFButton control.
    '''</summary>
    Public WithEvents ProductsPDFButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsRefreshButton control.
    '''</summary>
    Public WithEvents ProductsRefreshButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsResetButton control.
    '''</summary>
    Public WithEvents ProductsResetButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ProductsSearch control.
    '''</summary>
    Public WithEvents ProductsSearch As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ProductsSearchButton control.
    '''</summary>
    Public WithEvents ProductsSearchButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''ProductsTableControl control.
    '''</summary>
    Public WithEvents ProductsTableControl As Global.ValraNix.UI.Controls.ShowProductsTable.ProductsTableControl

    '''<summary>
    '''ProductsTitle control.
    '''</summary>
    Public WithEvents ProductsTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ProductsToggleAll control.
    '''</summary>
    Public WithEvents ProductsToggleAll As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ProductsWordButton control.
    '''</summary>
    Public WithEvents ProductsWordButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''QuantityPerUnitLabel control.
    '''</summary>
    Public WithEvents QuantityPerUnitLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ReorderLevelLabel control.
    '''</summary>
    Public WithEvents ReorderLevelLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''SupplierIDLabel1 control.
    '''</summary>
    Public WithEvents SupplierIDLabel1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''UnitPriceLabel control.
    '''</summary>
    Public WithEvents UnitPriceLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''UnitsInStockLabel control.
    '''</summary>
    Public WithEvents UnitsInStockLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''UnitsOnOrderLabel control.
    '''</summary>
    Public WithEvents UnitsOnOrderLabel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
