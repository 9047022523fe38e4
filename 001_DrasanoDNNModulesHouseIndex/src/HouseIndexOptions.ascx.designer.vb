Partial Public Class HouseIndexOptions

    '''<summary>
    '''chkShowHidden control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowHidden As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkShowAdmin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowAdmin As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkDescriptionsVisible control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkDescriptionsVisible As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtCssClassPrefix control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCssClassPrefix As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkKeywordsVisible control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkKeywordsVisible As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkSortByTabName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSortByTabName As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkModulesVisible control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkModulesVisible As Global.System.Web.UI.WebControls.CheckBox
End Class
