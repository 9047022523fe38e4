Partial Public Class HouseIndex

    '''<summary>
    '''litIndex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litIndex As Global.System.Web.UI.WebControls.Literal
End Class
