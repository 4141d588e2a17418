' Page for switching a folder to inherited permissions: the first load checks the session and adds
' styling, Cancel returns to the folder editor, and Convert changes the folder whose ID is held in
' session.
Imports System.Web.UI
Imports Passwordstate

Partial Class passwords_shared_convertpermissionmodel2
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

        End If

    End Sub

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Response.Redirect("editfolder.aspx")
    End Sub


    Protected Sub ConvertPermissionsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConvertPermissionsButton.Click

        ' The folder ID is read from session, not from the request.
        PasswordList.SetFolderToInheritPermissions(CInt(Session("PasswordListID")))

        ' Calls the client-side SaveComplete function once the postback response loads.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CloseWindow", "SaveComplete();", True)

    End Sub


End Class
