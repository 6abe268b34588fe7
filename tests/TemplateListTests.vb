Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' The template list's jobs through the running site, as the sample user alice of db/schema.sql
Public Class TemplateListTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test has its own session.
    ''' </summary>
    Private ReadOnly Page As New Site

    Public Sub New()
        ' Saved layouts are cleared before the first page loads, so the sort and page size saved
        ' in GridLayoutIsSavedForTheUsersNextSession reach no other test.
        Site.Sql("DELETE FROM GridSettings")
        Page.Get("default.aspx")
    End Sub

    <Fact>
    Public Sub SessionWithoutUserIsSentToSignIn()
        ' A bare request has no cookie container and therefore no session. With redirects off, the
        ' Location header can be read directly.
        Dim request As HttpWebRequest = WebRequest.Create(Site.Url & "default.aspx")
        request.AllowAutoRedirect = False
        Assert.Equal("/signin.aspx?ReturnUrl=%2fpasswords%2ftemplates%2fdefault.aspx", request.GetResponse().Headers("Location"))
        Assert.Equal(Site.Url & "default.aspx", Page.Address)
    End Sub

    <Fact>
    Public Sub ListsExactlyTheUsersTemplatesWithTheirRights()
        ' Ten rows in name order fill the first page. With the two on page$1 that makes twelve, as
        ' the nextSession check also expects.
        Assert.Equal({"Active Directory Accounts", "Cloud Accounts", "Databases", "Email Accounts", "Firewalls", "Linux Servers",
                     "Network Devices", "Printers", "Service Accounts", "Standard Template"}, Page.Rows)
        ' Cloud Accounts and Network Devices: modify rights; Standard Template: inbuilt
        Assert.Equal(6, Regex.Matches(Page.Html, "title=""You require Administrator rights").Count)
        Assert.Contains("title=""You cannot delete an Inbuilt Template.""", Page.Html)
        Page.PostBack("RadGrid1", "page$1")
        Assert.Equal({"Web Sites", "Wireless"}, Page.Rows)
        Assert.Equal(6, Regex.Matches(Page.Html, "title=""You require Administrator rights").Count)
    End Sub

    <Fact>
    Public Sub FilterNarrowsTheListWithTheKeptFunctions()
        ' IsEmpty must not appear among the filter functions offered.
        Assert.DoesNotContain("<option>IsEmpty</option>", Page.Html)
        ' "NET" matches "Network Devices", so the filter ignores case.
        Page.PostBack("RadGrid1", "filter", "RadGrid1$fPasswordList", "NET")
        Assert.Equal({"Network Devices"}, Page.Rows)
        ' The explicit fnPasswordList value overrides the option scraped as selected. StartsWith
        ' "s" leaves out names that only contain an s, such as Cloud Accounts.
        Page.PostBack("RadGrid1", "filter", "RadGrid1$fPasswordList", "s", "RadGrid1$fnPasswordList", "StartsWith")
        Assert.Equal({"Service Accounts", "Standard Template"}, Page.Rows)
    End Sub

    <Fact>
    Public Sub NestedViewListsExactlyTheRowsLinkedPasswordLists()
        ' Collapsing whitespace lets multi-line markup be matched as one line. The nested rows are
        ' taken in page order.
        Dim nested = Regex.Matches(Page.Html, "<tr id=""RadGrid1_n\d+""[\s\S]*?</tr>").Cast(Of Match)().Select(Function(m) Regex.Replace(m.Value, "\s+", " ")).ToArray()
        Assert.Contains("Domain Admins (Tree Path = \Infrastructure\Windows)", nested(0))
        Assert.Contains("Helpdesk Accounts", nested(0))
        Assert.DoesNotContain("Tree Path", nested(1))
        Assert.Contains("Production SQL", nested(2))
        ' Active Directory Accounts, Databases and Network Devices
        Assert.Equal(3, Regex.Matches(Page.Html, "class=""rgExpand""").Count)
    End Sub

    <Fact>
    Public Sub ToggleShowsAndHidesTheTemplateIDColumn()
        Assert.DoesNotContain(">TemplateID<", Page.Html)
        ' Each postback flips the column, so a second one hides it again.
        Assert.Contains(">TemplateID<", Page.PostBack("ToggleIDsButton", ""))
        Assert.DoesNotContain(">TemplateID<", Page.PostBack("ToggleIDsButton", ""))
    End Sub

    <Fact>
    Public Sub GridLayoutIsSavedForTheUsersNextSession()
        ' Two sorts on the same column end in descending order, which the saved row records as
        ' PasswordList DESC.
        Page.PostBack("RadGrid1", "sort$PasswordList")
        Page.PostBack("RadGrid1", "sort$PasswordList")
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.')", Page.PostBack("GridActionsComboBox", "3"))
        ' Columns: user, grid, resolution, page size, sort expression.
        Assert.Equal(String.Join(vbTab, "alice", "PasswordListTemplates", "1920x1080", "20", "PasswordList DESC"), Site.Sql("SELECT * FROM GridSettings"))
        Dim nextSession As New Site
        nextSession.Get("default.aspx")
        ' A new Site is a new cookie session, yet it gets the saved descending sort and page size
        ' 20. So Wireless comes first and all twelve rows show.
        Assert.Equal("Wireless", nextSession.Rows(0))
        Assert.Equal(12, nextSession.Rows.Length)
        ' all records
        Page.PostBack("GridActionsComboBox", "7")
        Assert.Equal("0", Site.Sql("SELECT PageSize FROM GridSettings"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheTemplateWithItsRightsAndLinks()
        ' Template 90 is given rights for two users and a link to password list 1, so the delete
        ' has each kind of row to remove.
        Site.Sql("INSERT INTO PasswordListTemplates (PasswordListTemplateID, PasswordList) VALUES (90, 'AAA'); " &
                 "INSERT INTO PasswordListTemplatePermissions VALUES (90, 'alice', 'A'), (90, 'bob', 'V'); INSERT INTO LinkedPasswordLists VALUES (1, 90)")
        ' Reloading lists AAA, which Control needs in Rows. The menu argument 0:2 deletes.
        Page.Get("default.aspx")
        Page.PostBack(Page.Control("AAA", "RadMenu1"), "0:2")
        Assert.DoesNotContain("AAA", Page.Rows)
        ' The template, its rights and its link are all gone, while password list 1 itself stays.
        Assert.Equal(String.Join(vbTab, 0, 0, 0, 1), Site.Sql("SELECT (SELECT COUNT(*) FROM PasswordListTemplates WHERE PasswordListTemplateID = 90), " &
            "(SELECT COUNT(*) FROM PasswordListTemplatePermissions WHERE PasswordListTemplateID = 90), " &
            "(SELECT COUNT(*) FROM LinkedPasswordLists WHERE PasswordListTemplateID = 90), (SELECT COUNT(*) FROM PasswordLists WHERE PasswordListID = 1)"))
    End Sub

    <Fact>
    Public Sub MenuOpensPermissionsAndLinkedPasswordLists()
        Page.PostBack(Page.Control("Active Directory Accounts", "RadMenu1"), "0:0")
        Assert.Contains("<td>alice</td><td>Administrator</td>", Page.Html)
        Assert.Contains("<td>bob</td><td>View</td>", Page.Html)
        ' The permissions postback left the list page. Control reads the row index from the
        ' current Html, so the list is loaded again.
        Page.Get("default.aspx")
        Page.PostBack(Page.Control("Active Directory Accounts", "RadMenu1"), "0:1")
        Assert.Contains("<td>Domain Admins</td><td>\Infrastructure\Windows</td>", Page.Html)
    End Sub

    <Fact>
    Public Sub AddNeedsANameAndMakesTheUserAdministrator()
        Page.PostBack("AddButton", "")
        ' An empty name must keep the user on add.aspx.
        Page.PostBack("", "", "PasswordListTextBox", "", "SaveButton", "Save")
        Assert.EndsWith("add.aspx", Page.Address)
        Page.PostBack("", "", "PasswordListTextBox", "AAA", "DescriptionTextBox", "", "SaveButton", "Save")
        Assert.Equal("AAA", Page.Rows(0))
        ' Including '' in the IN list means a template saved by the empty-name attempt adds a
        ' second row and fails this equality.
        Assert.Equal("alice" & vbTab & "A", Site.Sql("SELECT UserID, Permissions FROM PasswordListTemplatePermissions p, PasswordListTemplates t " &
            "WHERE t.PasswordListTemplateID = p.PasswordListTemplateID AND t.PasswordList IN ('AAA', '')"))
        ' Deleting AAA leaves the data as the test found it.
        Page.PostBack(Page.Control("AAA", "RadMenu1"), "0:2")
    End Sub

    <Fact>
    Public Sub EditSavesOnlyWhereTheRightAllowsChange()
        Page.PostBack(Page.Control("Cloud Accounts", "EditTemplateButton"), "")
        Dim description = Guid.NewGuid().ToString()
        ' A fresh GUID shows up only if this save took effect.
        Page.PostBack("", "", "PasswordListTextBox", "Cloud Accounts", "DescriptionTextBox", description, "SaveButton", "Save")
        Assert.Contains(description, Page.Html)
        ' Web Sites is on the second page. The user may only view it, so the form is read-only and
        ' has no save button.
        Page.PostBack("RadGrid1", "page$1")
        Page.PostBack(Page.Control("Web Sites", "EditTemplateButton"), "")
        Assert.Contains("readonly", Page.Html)
        Assert.DoesNotContain("SaveButton", Page.Html)
    End Sub
End Class
