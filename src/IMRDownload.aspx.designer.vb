Option Strict On
Option Explicit On


Partial Public Class IMRDownload

    '''<summary>
    '''rptInventory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptInventory As Global.System.Web.UI.WebControls.Repeater
End Class
