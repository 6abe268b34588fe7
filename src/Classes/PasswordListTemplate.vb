Namespace Passwordstate
    Public Class PasswordListTemplate

        ' Values: 0 = PasswordListTemplateID (empty for all), 1 = UserID; the templates on which that user has a right, with that right
        Public Shared Function QueryPasswordListTemplates(ByVal Values() As Object) As DataTable
            Return Common.Query("SELECT t.PasswordListTemplateID, t.PasswordList, t.Description, p.Permissions, t.Inbuilt, t.ImageFileName, t.Guide, " &
                "(SELECT COUNT(*) FROM LinkedPasswordLists l WHERE l.PasswordListTemplateID = t.PasswordListTemplateID) AS LinkedPasswordLists, " &
                "t.AllowExport, t.TimeBasedAccessRequired, t.HandshakeApprovalRequired, t.PreventPasswordReuse " &
                "FROM PasswordListTemplates t INNER JOIN PasswordListTemplatePermissions p ON p.PasswordListTemplateID = t.PasswordListTemplateID " &
                "WHERE p.UserID = @p1 AND (@p0 = '' OR t.PasswordListTemplateID = @p0) ORDER BY t.PasswordList", Values(0).ToString(), Values(1))
        End Function

        ' the template goes with its rights and its links; the password lists stay
        Public Shared Sub DeletePasswordListTemplate(ByVal PasswordListTemplateID As String, ByVal PasswordList As String)
            Common.Query("DELETE FROM PasswordListTemplatePermissions WHERE PasswordListTemplateID = @p0; " &
                "DELETE FROM LinkedPasswordLists WHERE PasswordListTemplateID = @p0; " &
                "DELETE FROM PasswordListTemplates WHERE PasswordListTemplateID = @p0", PasswordListTemplateID)
        End Sub

    End Class
End Namespace
