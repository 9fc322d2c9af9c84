Option Strict On
Option Explicit On


Partial Public Class ItemMain

    '''<summary>
    '''txtSKU control.
    '''</summary>
    Protected WithEvents txtSKU As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDescription control.
    '''</summary>
    Protected WithEvents txtDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlType control.
    '''</summary>
    Protected WithEvents ddlType As Global.iControls.iDropDownList

    '''<summary>
    '''ddlFC control.
    '''</summary>
    Protected WithEvents ddlFC As Global.iControls.iDropDownList

    '''<summary>
    '''ddlUOM control.
    '''</summary>
    Protected WithEvents ddlUOM As Global.iControls.iDropDownList

    '''<summary>
    '''txtLPC control.
    '''</summary>
    Protected WithEvents txtLPC As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlStatus control.
    '''</summary>
    Protected WithEvents ddlStatus As Global.iControls.iDropDownList

    '''<summary>
    '''btnSave control.
    '''</summary>
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancel control.
    '''</summary>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblError control.
    '''</summary>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFC control.
    '''</summary>
    Protected WithEvents lblFC As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''vsThisPage control.
    '''</summary>
    Protected WithEvents vsThisPage As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''imgShow control.
    '''</summary>
    Protected WithEvents imgShow As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''tdImg control.
    '''</summary>
    Protected WithEvents tdImg As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txtRRP control.
    '''</summary>
    Protected WithEvents txtRRP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rbn control.
    '''</summary>
    Protected WithEvents rbn As Global.IGWebAppSecure.RedirectButton

    '''<summary>
    '''dgUDF control.
    '''</summary>
    Protected WithEvents dgUDF As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''iddlBaseCurrency control.
    '''</summary>
    Protected WithEvents iddlBaseCurrency As Global.iControls.iDropDownList

    '''<summary>
    '''LitCss control.
    '''</summary>
    Protected WithEvents LitCss As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''btnDelete control.
    '''</summary>
    Protected WithEvents btnDelete As Global.iControls.SingleClickConfirmationButton
End Class
