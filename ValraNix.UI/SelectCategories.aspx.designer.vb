Option Strict Off
Option Explicit On

Partial Public Class SelectCategories

    '''<summary>
    '''ArticleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ArticleLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CategoriesDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesDeleteButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CategoriesFilterButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesFilterButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''CategoriesPagination control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesPagination As Global.ValraNix.UI.PaginationShort

    '''<summary>
    '''CategoriesRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesRecordControl As Global.ValraNix.UI.Controls.SelectCategories.CategoriesRecordControl

    '''<summary>
    '''CategoriesRefreshButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesRefreshButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CategoriesResetButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesResetButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CategoriesSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesSearch As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CategoriesSearchButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesSearchButton As Global.ValraNix.UI.ThemeButton

    '''<summary>
    '''CategoriesTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoriesTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CategoryName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoryName As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CategoryNameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoryNameLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CategoryNameLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CategoryNameLabel1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Description As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DescriptionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents DescriptionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Picture control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Picture As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''PictureLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PictureLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
