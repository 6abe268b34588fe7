Imports Passwordstate

Partial Class passwords_templates_add
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' Only the first request checks the session. A request without a signed-in user is
            ' sent to sign-in and comes back here afterwards.
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
        End If
    End Sub
#End Region

#Region "Button Click Events"
    ' the signed-in user becomes the new Template's Administrator
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
        ' A failed validator stops the save, and the page is shown again without writing anything.
        If Not Page.IsValid Then Return

        PasswordListTemplate.AddPasswordListTemplate(PasswordListTextBox.Text, DescriptionTextBox.Text, Session("UserID"))
        Response.Redirect("default.aspx")
    End Sub
#End Region

End Class
