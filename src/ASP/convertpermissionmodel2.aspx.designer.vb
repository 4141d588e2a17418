Option Strict On
Option Explicit On


Namespace ASP
Partial Public Class passwords_shared_convertpermissionmodel2_aspx

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Image2 control.
    '''</summary>
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''ConvertPermissionsButton control.
    '''</summary>
    Protected WithEvents ConvertPermissionsButton As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''StatusLabel control.
    '''</summary>
    Protected WithEvents StatusLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''loadingImage control.
    '''</summary>
    Protected WithEvents loadingImage As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''CancelButton control.
    '''</summary>
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''litHead control.
    '''</summary>
    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
End Class
End Namespace
