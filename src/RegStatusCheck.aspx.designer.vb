Option Strict On
Option Explicit On

Partial Public Class RegStatusCheck

    '''<summary>
    '''headjs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents headjs As Global.System.Web.UI.WebControls.Literal
End Class
