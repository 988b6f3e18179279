Partial Public Class PaginationShort

     

    '''<summary>
    '''CurrentPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    <Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property CurrentPage() As Global.System.Web.UI.WebControls.TextBox Implements IPaginationShort.CurrentPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_CurrentPage"), Global.System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    '''<summary>
    '''FirstPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    <Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property FirstPage() As Global.System.Web.UI.WebControls.ImageButton Implements IPaginationShort.FirstPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_FirstPage"), Global.System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    '''<summary>
    '''LastPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    <Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property LastPage() As Global.System.Web.UI.WebControls.ImageButton Implements IPaginationShort.LastPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_LastPage"), Global.System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    '''<summary>
    '''NextPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    <Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property NextPage() As Global.System.Web.UI.WebControls.ImageButton Implements IPaginationShort.NextPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_NextPage"), Global.System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    '''<summary>
    '''PageSizeButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    <Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property PageSizeButton() As Global.System.Web.UI.WebControls.LinkButton Implements IPaginationShort.PageSizeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeButton"), Global.System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    '''<summary>
    '''Visible property.
    '''</summary>
    '''<value>Boolean value.</value>
    <Global.System.ComponentModel.DesignerSerializationVisibility( _
        Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), _
     Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public Overrides Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    '''<summary>
    '''PreviousPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    <Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property PreviousPage() As Global.System.Web.UI.WebControls.ImageButton Implements IPaginationShort.PreviousPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PreviousPage"), Global.System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    '''<summary>
    '''TotalPages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    <Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Content), _
     Global.System.ComponentModel.Category("Behavior"), Global.System.ComponentModel.Bindable(True), _
     Global.System.ComponentModel.DefaultValue(""), _
     Global.System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property TotalPages() As Global.System.Web.UI.WebControls.Label Implements IPaginationShort.TotalPages
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_TotalPages"), Global.System.Web.UI.WebControls.Label)
        End Get
    End Property

    '''<summary>
    '''Page property.
    '''</summary>
    '''<value>Page object.</value>
    '''<remarks>
    '''Auto-generated property.
    '''To modify move property declaration from designer file to code-behind file.
    ''' </remarks>
    Public Shadows ReadOnly Property Page() As Global.ValraNix.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page, Global.ValraNix.UI.BaseApplicationPage)
        End Get
    End Property
End Class
