Imports Passwordstate

Partial Class passwords_templates_viewpermissions
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then

            ' The session is checked only on the first load; later postbacks skip the check.
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            PasswordListLabel.Text = HttpUtility.HtmlEncode(Session("PasswordList"))
            ' Each row is one user's right on the session's template, with its code already turned
            ' into a word by QueryPermissions.
            PermissionsGridView.DataSource = PasswordListTemplate.QueryPermissions(Session("PasswordListTemplateID"))
            PermissionsGridView.DataBind()
        End If
    End Sub
#End Region

End Class
