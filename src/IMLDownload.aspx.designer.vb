Option Strict On
Option Explicit On


Partial Public Class IMLDownload

    '''<summary>
    '''dgItemMaster control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgItemMaster As Global.System.Web.UI.WebControls.DataGrid
End Class
