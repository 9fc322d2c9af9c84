Option Strict On
Option Explicit On

Partial Public Class Search

    '''<summary>
    '''frmTop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected frmTop As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''frmBottom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected frmBottom As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
