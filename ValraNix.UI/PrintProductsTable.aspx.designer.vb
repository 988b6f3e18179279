Partial Public Class PrintProductsTable

    '''<summary>
    '''CategoryIDLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoryIDLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DiscontinuedLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents DiscontinuedLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ProductNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ProductNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ProductsTableControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ProductsTableControl As Global.ValraNix.UI.Controls.PrintProductsTable.ProductsTableControl

    '''<summary>
    '''ProductsTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ProductsTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''QuantityPerUnitLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents QuantityPerUnitLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ReorderLevelLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ReorderLevelLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''SupplierIDLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents SupplierIDLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UnitPriceLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UnitPriceLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UnitsInStockLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UnitsInStockLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UnitsOnOrderLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UnitsOnOrderLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
