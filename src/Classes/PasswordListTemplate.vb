Namespace Passwordstate
    Public Class PasswordListTemplate

        ' Values: 0 = PasswordListTemplateID (empty for all), 1 = UserID; the templates on which that user has a right, with that right
        Public Shared Function QueryPasswordListTemplates(ByVal Values() As Object) As DataTable
            ' ToString is called on Values(0), so it must not be Nothing; an empty one selects
            ' every template. The inner join keeps only templates that have a permission row for
            ' user @p1, and Permissions is that row's code. LinkedPasswordLists counts each
            ' template's links, for example 3 for a template linked to three lists.
            Return Common.Query("SELECT t.PasswordListTemplateID, t.PasswordList, t.Description, p.Permissions, t.Inbuilt, t.ImageFileName, t.Guide, " &
                "(SELECT COUNT(*) FROM LinkedPasswordLists l WHERE l.PasswordListTemplateID = t.PasswordListTemplateID) AS LinkedPasswordLists, " &
                "t.AllowExport, t.TimeBasedAccessRequired, t.HandshakeApprovalRequired, t.PreventPasswordReuse " &
                "FROM PasswordListTemplates t INNER JOIN PasswordListTemplatePermissions p ON p.PasswordListTemplateID = t.PasswordListTemplateID " &
                "WHERE p.UserID = @p1 AND (@p0 = '' OR t.PasswordListTemplateID = @p0) ORDER BY t.PasswordList", Values(0).ToString(), Values(1))
        End Function

        ' the template goes with its rights and its links; the password lists stay
        Public Shared Sub DeletePasswordListTemplate(ByVal PasswordListTemplateID As String, ByVal PasswordList As String)
            ' Rows that refer to the template are deleted before the template row itself, all in
            ' one batch that uses the same @p0 three times.
            Common.Query("DELETE FROM PasswordListTemplatePermissions WHERE PasswordListTemplateID = @p0; " &
                "DELETE FROM LinkedPasswordLists WHERE PasswordListTemplateID = @p0; " &
                "DELETE FROM PasswordListTemplates WHERE PasswordListTemplateID = @p0", PasswordListTemplateID)
        End Sub

        ' the signed-in user who adds a Template is its Administrator
        Public Shared Sub AddPasswordListTemplate(ByVal PasswordList As String, ByVal Description As String, ByVal UserID As String)
            ' @@IDENTITY gives the identity value last created on this connection. That is the new
            ' template's ID, because both statements run in one batch. 'A' is the code that
            ' QueryPermissions shows as Administrator.
            Common.Query("INSERT INTO PasswordListTemplates (PasswordList, Description) VALUES (@p0, @p1); " &
                "INSERT INTO PasswordListTemplatePermissions (PasswordListTemplateID, UserID, Permissions) VALUES (@@IDENTITY, @p2, 'A')", PasswordList, Description, UserID)
        End Sub

        Public Shared Sub UpdatePasswordListTemplate(ByVal PasswordListTemplateID As String, ByVal PasswordList As String, ByVal Description As String)
            ' The ID is passed first as @p0, ahead of the new name and description.
            Common.Query("UPDATE PasswordListTemplates SET PasswordList = @p1, Description = @p2 WHERE PasswordListTemplateID = @p0", PasswordListTemplateID, PasswordList, Description)
        End Sub

        Public Shared Function QueryPermissions(ByVal PasswordListTemplateID As String) As DataTable
            ' The codes map 'A' to Administrator and 'M' to Modify; any other code, NULL included,
            ' maps to View.
            Return Common.Query("SELECT UserID AS [User], CASE Permissions WHEN 'A' THEN 'Administrator' WHEN 'M' THEN 'Modify' ELSE 'View' END AS Permissions " &
                "FROM PasswordListTemplatePermissions WHERE PasswordListTemplateID = @p0 ORDER BY UserID", PasswordListTemplateID)
        End Function

        Public Shared Function QueryLinkedPasswordLists(ByVal PasswordListTemplateID As String) As DataTable
            ' Only lists joined through LinkedPasswordLists to this template are returned, sorted
            ' by list name.
            Return Common.Query("SELECT p.PasswordList AS [Password List], p.TreePath AS [Tree Path] FROM PasswordLists p " &
                "INNER JOIN LinkedPasswordLists l ON l.PasswordListID = p.PasswordListID WHERE l.PasswordListTemplateID = @p0 ORDER BY p.PasswordList", PasswordListTemplateID)
        End Function

    End Class
End Namespace
