Imports Passwordstate

Partial Class passwords_templates_linkedpasswordlists
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            ' The list name is HTML-encoded because a label writes its Text into the page as it
            ' stands.
            PasswordListLabel.Text = HttpUtility.HtmlEncode(Session("PasswordList"))
            ' The rows are fetched only on the first load, for the template whose ID the session
            ' holds.
            LinkedPasswordListsGridView.DataSource = PasswordListTemplate.QueryLinkedPasswordLists(Session("PasswordListTemplateID"))
            LinkedPasswordListsGridView.DataBind()
        End If
    End Sub
#End Region

End Class
