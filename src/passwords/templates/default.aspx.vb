Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Passwordstate

Partial Class passwords_templates_default
    Inherits System.Web.UI.Page

#Region "Page Load"
    ''' <summary>
    ''' Runs its setup only on the first request. It checks the session state for this path, writes
    ''' the CSS into litHead and restores the saved grid layout under the key
    ''' "PasswordListTemplates" for the session's screen resolution. It also clears
    ''' NavigatedFromAdministration. Postbacks skip all of this and rely on the event handlers
    ''' below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            GridSetting.LoadGridSettings("PasswordListTemplates", Session("ScreenResolution"), RadGrid1)

            Session("NavigatedFromAdministration") = ""

            ' On a passive node the Add button and the layout actions are switched off.
            ' OnClientClick is cleared as well, so the button's client script cannot still fire.
            If Session("PassiveNode") = True Then
                AddButton.Enabled = False
                AddButton.OnClientClick = Nothing
                AddButton.CssClass = "stLink_Disabled"

                GridActionsComboBox.Enabled = False
            End If
        End If
    End Sub
#End Region

#Region "Grid Actions"
    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)
        ' The value was built in RadGrid1_ItemDataBound as "ID¿PasswordList¿Description¿Inbuilt",
        ' and only the first two fields are read here. For example, "12¿Servers¿Web¿False" yields
        ' ID "12" and list "Servers".
        Dim PasswordListTemplateIDAndPasswordList As String = e.Item.Value
        Dim ArrayPasswordListTemplateIDAndPasswordList() As String = PasswordListTemplateIDAndPasswordList.Split("¿"c)
        ' Both values go into the session before the branch, so viewpermissions.aspx and
        ' linkedpasswordlists.aspx can find the chosen template after the redirect.
        Session("PasswordList") = ArrayPasswordListTemplateIDAndPasswordList(1)
        Session("PasswordListTemplateID") = ArrayPasswordListTemplateIDAndPasswordList(0)

        ' Dispatches on the item's display text, which must match the texts used with
        ' FindItemByText in RadGrid1_ItemDataBound. Any other text only updates the session.
        Select Case e.Item.Text
            Case "View Permissions"
                Response.Redirect("viewpermissions.aspx")
            Case "Linked Password Lists"
                Response.Redirect("linkedpasswordlists.aspx")
            Case "Delete Template"
                PasswordListTemplate.DeletePasswordListTemplate(ArrayPasswordListTemplateIDAndPasswordList(0), ArrayPasswordListTemplateIDAndPasswordList(1))
                ' Rebind raises NeedDataSource again, so the grid reloads without the deleted
                ' template.
                RadGrid1.Rebind()
        End Select

    End Sub
#End Region

#Region "RadGrid"
    ''' <summary>
    ''' Runs for every grid item but acts only on data rows. It copies the row's data keys into each
    ''' menu item's Value, then disables items based on the user's rights, the Inbuilt flag and the
    ''' passive-node setting.
    ''' </summary>
    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then

            ' Find the RadMenu in this row
            Dim RadMenu1 As Telerik.Web.UI.RadMenu = e.Item.FindControl("RadMenu1")
            Dim PasswordList As String
            Dim Description As String
            Dim Inbuilt As String

            ' Reads DataKeyValues at the row's ItemIndex, so the grid's data key names must
            ' include all five fields read here.
            Dim PasswordListTemplateID As String = DirectCast(e.Item, Telerik.Web.UI.GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PasswordListTemplateID").ToString()
            PasswordList = DirectCast(e.Item, Telerik.Web.UI.GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PasswordList").ToString()
            Description = DirectCast(e.Item, Telerik.Web.UI.GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Description").ToString()
            Dim Permissions As String = DirectCast(e.Item, Telerik.Web.UI.GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Permissions").ToString()
            Inbuilt = DirectCast(e.Item, Telerik.Web.UI.GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Inbuilt").ToString()

            ' RadMenu1_ItemClick splits this string on "¿" and reads fields by position. That
            ' relies on the ID and list name not containing the separator.
            Dim strValue As String = PasswordListTemplateID & "¿" & PasswordList & "¿" & Description & "¿" & Inbuilt
            RadMenu1.FindItemByText("View Permissions").Value = strValue
            RadMenu1.FindItemByText("Linked Password Lists").Value = strValue
            RadMenu1.FindItemByText("Delete Template").Value = strValue

            ' disable some menu options if not an Administrator
            If Permissions <> "A" Then
                RadMenu1.FindItemByText("View Permissions").Enabled = False
                RadMenu1.FindItemByText("Linked Password Lists").Enabled = False
                RadMenu1.FindItemByText("Delete Template").Enabled = False

                RadMenu1.FindItemByText("View Permissions").ToolTip = "You require Administrator rights to this Template to access this menu. Security Administrators can also access all Templates on the screen Administration -> Passwordstate Administration -> Password List Templates."
                RadMenu1.FindItemByText("Linked Password Lists").ToolTip = "You require Administrator rights to this Template to access this menu. Security Administrators can also access all Templates on the screen Administration -> Passwordstate Administration -> Password List Templates."
                RadMenu1.FindItemByText("Delete Template").ToolTip = "You require Administrator rights to this Template to access this menu. Security Administrators can also access all Templates on the screen Administration -> Passwordstate Administration -> Password List Templates."
            End If

            ' Compares the text form of the key, which is "True" for a Boolean true. This blocks
            ' deletion of inbuilt templates even for users with "A" rights.
            If Inbuilt = "True" Then
                RadMenu1.FindItemByText("Delete Template").Enabled = False
                RadMenu1.FindItemByText("Delete Template").ToolTip = "You cannot delete an Inbuilt Template."
            End If

            ' On a passive node only Delete is turned off, so the two viewing items keep whatever
            ' state the checks above left them in.
            If Session("PassiveNode") = "True" Then
                RadMenu1.FindItemByText("Delete Template").Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles only the "EditTemplate" command. Field 0 of the "¿"-separated argument is taken as
    ''' the template ID.
    ''' </summary>
    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand
        If e.CommandName = "EditTemplate" Then
            Dim strCommandArgument As String = e.CommandArgument.ToString()
            Dim ArrayCommandArgument() As String = strCommandArgument.Split("¿"c)

            ' take the rights for this Template from the grid's own data keys for the matching row
            Dim Permissions As String = Nothing
            ' Searches only the rows currently loaded in MasterTableView.Items. If the ID matches
            ' none of them, Permissions stays Nothing and the handler returns without redirecting.
            For Each dataItem As Telerik.Web.UI.GridDataItem In RadGrid1.MasterTableView.Items
                If Convert.ToString(dataItem.GetDataKeyValue("PasswordListTemplateID")) = ArrayCommandArgument(0) Then
                    Permissions = Convert.ToString(dataItem.GetDataKeyValue("Permissions"))
                    Exit For
                End If
            Next

            If Permissions Is Nothing Then
                Return
            End If

            ' Stores the active filter in the session before leaving the page.
            SaveGridFilterState()

            Session("PasswordListTemplateID") = ArrayCommandArgument(0)
            Session("Permissions") = Permissions
            Response.Redirect("edit.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Saves the filter expression under the key "GridFilter_Passwords".
    ''' </summary>
    Private Sub SaveGridFilterState()
        Session("GridFilter_Passwords") = RadGrid1.MasterTableView.FilterExpression
    End Sub

    ''' <summary>
    ''' The grid calls this whenever it needs data, including after each Rebind. The query takes an
    ''' empty first argument and the session's UserID. Each returned row must carry the data keys
    ''' read in RadGrid1_ItemDataBound.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        RadGrid1.DataSource = PasswordListTemplate.QueryPasswordListTemplates({"", Session("UserID")})
    End Sub

    ''' <summary>
    ''' Trims the filter menu to the listed operations. i advances only when an item is kept,
    ''' because RemoveAt shifts the next item into position i. For [Contains, Between, EqualTo]:
    ''' Contains is kept and i becomes 1; Between is removed, so EqualTo moves to index 1 and is
    ''' checked next; it is kept, i becomes 2 and the count is 2, so the loop ends.
    ''' </summary>
    Private Sub RadGrid1_Init(ByVal sender As Object, ByVal e As EventArgs) Handles RadGrid1.Init
        Dim GridFilterMenu1 As Telerik.Web.UI.GridFilterMenu = RadGrid1.FilterMenu
        Dim i As Integer = 0
        While i < GridFilterMenu1.Items.Count
            If GridFilterMenu1.Items(i).Text = "NoFilter" Or _
                GridFilterMenu1.Items(i).Text = "Contains" Or _
                GridFilterMenu1.Items(i).Text = "DoesNotContain" Or _
                GridFilterMenu1.Items(i).Text = "StartsWith" Or _
                GridFilterMenu1.Items(i).Text = "EndsWith" Or _
                GridFilterMenu1.Items(i).Text = "EqualTo" Or _
                GridFilterMenu1.Items(i).Text = "NotEqualTo" Or _
                GridFilterMenu1.Items(i).Text = "GreaterThan" Or _
                GridFilterMenu1.Items(i).Text = "LessThan" Or _
                GridFilterMenu1.Items(i).Text = "GreaterThanOrEqualTo" Or _
                GridFilterMenu1.Items(i).Text = "LessThanOrEqualTo" Then
                i = i + 1
            Else
                GridFilterMenu1.Items.RemoveAt(i)
            End If
        End While
    End Sub
#End Region

#Region "Grid Actions"
    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged
        ' The value is a page size, "0" for no paging, or "Save" to keep the current size.
        Dim strPageSize As String = GridActionsComboBox.SelectedValue

        If strPageSize = "0" Then
            RadGrid1.AllowPaging = False
        ElseIf strPageSize = "Save" Then
            ' "Save" replaces the text with the current PageSize so that CInt below gets a number;
            ' for example, PageSize 25 gives "25". For "0", a size of 0 is saved and paging is
            ' turned off.
            strPageSize = RadGrid1.PageSize
        Else
            RadGrid1.AllowPaging = True
            RadGrid1.PageSize = CInt(strPageSize)
        End If

        GridSetting.SaveGridSettings("PasswordListTemplates", Session("ScreenResolution"), RadGrid1, CInt(strPageSize))

        ' Returns to the first page so the grid is not left showing a page index beyond the last
        ' page under the new size.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' Puts the combo back on its prompt entry after the action.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim DisplayPopup As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ' Registers a startup script that shows the confirmation popup when the postback response
        ' loads.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", DisplayPopup, True)
    End Sub
#End Region

#Region "Button Click Events"
    Protected Sub AddButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddButton.Click
        Response.Redirect("add.aspx")
    End Sub

    ''' <summary>
    ''' Runs after binding, so it sees the final set of nested view rows.
    ''' </summary>
    Protected Sub RadGrid1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadGrid1.PreRender

        ' remove the expand/collapse control in the first column of rows that have no detail to show
        Dim groupItems() As Telerik.Web.UI.GridItem = RadGrid1.MasterTableView.GetItems(Telerik.Web.UI.GridItemType.NestedView)

        ' If a nested view's Label1 is empty, the parent row's ExpandColumn cell is emptied,
        ' removing its toggle.
        For Each groupItem As Telerik.Web.UI.GridNestedViewItem In groupItems
            Dim Label1 As Label = groupItem.FindControl("Label1")
            If Label1.Text = "" Then
                Dim dataItem As Telerik.Web.UI.GridDataItem = groupItem.ParentItem
                Dim cell As TableCell = dataItem("ExpandColumn")
                cell.Controls.Clear()
            End If
        Next

        ' The ID column's visibility is set on every render from the session flag. Doing it in
        ' PreRender means it still holds after any rebind.
        If Session("ShowPasswordListIDs") = True Then
            RadGrid1.MasterTableView.GetColumn("PasswordListTemplateID").Visible = True
        Else
            RadGrid1.MasterTableView.GetColumn("PasswordListTemplateID").Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Flips the session flag and rebinds. RadGrid1_PreRender then shows or hides the ID column
    ''' accordingly.
    ''' </summary>
    Protected Sub ToggleIDsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToggleIDsButton.Click
        If Session("ShowPasswordListIDs") = True Then
            Session("ShowPasswordListIDs") = False
            RadGrid1.Rebind()
        Else
            Session("ShowPasswordListIDs") = True
            RadGrid1.Rebind()
        End If
    End Sub
#End Region

End Class
