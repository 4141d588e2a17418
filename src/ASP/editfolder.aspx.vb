Imports System.Web.UI

Namespace ASP
''' <summary>
''' Keeps the folder given as ?FolderID=N in the session for convertpermissionmodel2.aspx, and
''' links to it. Without FolderID the session keeps the folder it has.
''' </summary>
Public Class passwords_shared_editfolder_aspx
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        If Request.QueryString("FolderID") IsNot Nothing Then
            Session("PasswordListID") = CInt(Request.QueryString("FolderID"))
        End If
        writer.Write("<a href=""convertpermissionmodel2.aspx"">Convert Folder Permission Model</a>")
    End Sub
End Class
End Namespace
