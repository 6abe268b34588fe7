Imports Passwordstate

Partial Class passwords_templates_edit
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            ' The session's template ID and user pick the one row to show. When the user has no
            ' right on that template, the table is empty and Rows(0) raises an
            ' IndexOutOfRangeException.
            Dim Template As DataTable = PasswordListTemplate.QueryPasswordListTemplates({Session("PasswordListTemplateID"), Session("UserID")})
            PasswordListTextBox.Text = Template.Rows(0)("PasswordList")
            DescriptionTextBox.Text = Template.Rows(0)("Description")
        End If

        ' only Administrator or Modify rights to this Template may change it
        If Session("Permissions") <> "A" And Session("Permissions") <> "M" Then
            ' This check sits outside the first-load block, so it runs on postbacks too. A missing
            ' Permissions entry compares as unequal to both codes and gives read-only fields.
            PasswordListTextBox.ReadOnly = True
            DescriptionTextBox.ReadOnly = True
            SaveButton.Visible = False
        End If
    End Sub
#End Region

#Region "Button Click Events"
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
        If Not Page.IsValid Then Return

        PasswordListTemplate.UpdatePasswordListTemplate(Session("PasswordListTemplateID"), PasswordListTextBox.Text, DescriptionTextBox.Text)
        Response.Redirect("default.aspx")
    End Sub
#End Region

End Class
