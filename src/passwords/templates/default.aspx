<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="default.aspx.vb" Inherits="passwords_templates_default" ValidateRequest="true" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <link href="~/App_Themes/Menu.Metro.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.12.4.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8397.min.js"></script>
<title></title>
    <asp:Literal ID="litHead" runat="server" />
    <telerik:RadCodeBlock runat="server">
    <link rel="stylesheet" type="text/css"  href="<%=Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png") %>"/>
<style type="text/css">

    /*scrollbars on tables*/
    .RadGrid .rgDataDiv 
    {
        overflow-y: scroll !important; 
        overflow-x: hidden !important
    }
    
    /*scrollbars on pager at bottom of tables*/
    .Rgi
    {
        margin-right:0px !important
    }
</style>      
    </telerik:RadCodeBlock>
    <telerik:RadCodeBlock runat="server" ID="RadCodeBlock1">
<script type="text/javascript">


    function onGridMenuClicked(sender, eventArgs) {
        var item = eventArgs.get_item();

        // CommandArgs = 
        // 0 = PasswordListTemplateID
        // 1 = PasswordList
        // 2 = Description

        if (item.get_text() == 'Delete Template') {
            var alertMessage = "Are you sure you want to delete the selected Password List Template?";
            var proceed = confirm(alertMessage);
            if (!proceed) {
                eventArgs.set_cancel(true);
                sender.findItemByValue("RootMenu").close();
            }
            else
                displayPopupMessage('Password List Template Successfully Deleted');
        }
    }
</script>
</telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600"></telerik:RadScriptManager>
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
            <AjaxSettings>
                <telerik:AjaxSetting AjaxControlID="RadGrid1">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
            </AjaxSettings>
        </telerik:RadAjaxManager>
    <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">
         <div class="title"><asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-password-list-templates-16.png" ImageAlign="Baseline" />&nbsp;Password List Templates</div> 
    <div class="line" style="width: 230px;"></div> 
    Listed below are all the Password List Templates you have created, or been given access to.
    <br /><br /><br />

     <telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="True" AllowSorting="True" Skin="Metro" AutoGenerateColumns="False" AllowColumnResize="True" PageSize="10" EnableLinqExpressions="False" AllowFilteringByColumn="True">
        <MasterTableView DataKeyNames="PasswordListTemplateID, PasswordList, Description, Permissions, Inbuilt" 
            ClientDataKeyNames="PasswordListTemplateID, PasswordList, Description, Permissions, Inbuilt"  
            PagerStyle-Mode="NextPrevAndNumeric" HierarchyLoadMode="ServerBind">
            <Columns>
                <telerik:GridTemplateColumn UniqueName="ActionsColumn" HeaderText="Actions" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="60px">
                    <ItemTemplate>
        <telerik:RadMenu ID="RadMenu1" runat="server" Skin="Metro" style="padding-left: 15px; z-index: 10;" OnClientItemClicking="onGridMenuClicked" BorderColor="Transparent" BackColor="Transparent" ForeColor="Transparent" ClickToOpen="true" ExpandAnimation-Duration="1" CollapseAnimation-Duration="1" OnItemClick="RadMenu1_ItemClick">
            <Items>
                <telerik:RadMenuItem Value="RootMenu" GroupSettings-OffsetY="2" GroupSettings-OffsetX="1" PostBack="false" style="height:18px; margin-top: -2px; cursor: pointer;" ImageUrl="~/images/action3.png" HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png">
                    <Items>
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="View Permissions" ImageUrl="~/images/black-user-accounts-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Linked Password Lists" ImageUrl="~/images/black-link-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Delete Template" ImageUrl="~/images/black-delete-16.png" style="cursor: pointer;" />
                    </Items>
                </telerik:RadMenuItem>
            </Items>
        </telerik:RadMenu>
                    </ItemTemplate>
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="PasswordListTemplateID" UniqueName="PasswordListTemplateID" SortExpression="PasswordListTemplateID" HeaderText="TemplateID" DataType="System.Int32" HeaderStyle-Width="50px" ItemStyle-Width="50px" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-ForeColor="#FF3333" ItemStyle-ForeColor="#FF3333" Visible="false">
                    <ItemTemplate><%#Eval("PasswordListTemplateID")%></ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn UniqueName="PasswordList" DataField="PasswordList" SortExpression="PasswordList" HeaderText="Password List" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                    <ItemTemplate>
            <asp:Image ID="PasswordListImage" BorderWidth="0" runat="server" Style="margin-bottom: -1px;" ImageUrl='<%# IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()) <> "", "~/images/lookupimages/" & HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()), "~/images/bullet_key.png") %>' />
            <asp:LinkButton ID="EditTemplateButton" runat="server" CssClass="GridHyperlink" CommandName="EditTemplate" CommandArgument='<%# String.Format("{0}¿{1}", Eval("PasswordListTemplateID"), Eval("Permissions")) %>'><%# HttpUtility.HtmlEncode(Eval("PasswordList"))%></asp:LinkButton>
            <asp:Image ID="NotesImage" BorderWidth="0" runat="server" Style="vertical-align: middle;" ImageUrl='<%# IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Guide").ToString()) Is DBNull.Value Or HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Guide").ToString()) = "", "~/images/spacer.gif", "~/images/black-alert-16.png") %>' Visible='<%# IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Guide").ToString()) Is DBNull.Value Or HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Guide").ToString()) = "", "false", "true") %>' />
             <telerik:RadToolTip ID="RadToolTip1" runat="server" TargetControlID="NotesImage" RelativeTo="Element" Position="BottomCenter" Skin="Silk" AutoCloseDelay="60000">
             <%# Eval("Guide") %>
             </telerik:RadToolTip>
            </ItemTemplate>
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="Description" UniqueName="Description" SortExpression="Description" HeaderText="Description" DataType="System.String" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Description"))%></ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="LinkedPasswordLists" UniqueName="LinkedPasswordLists" SortExpression="LinkedPasswordLists" HeaderText="Linked Password Lists" DataType="System.String" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="150px">
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("LinkedPasswordLists"))%></ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="AllowExport" UniqueName="AllowExport" SortExpression="AllowExport" HeaderText="Deny Export" DataType="System.String" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="90px">
                    <ItemTemplate><asp:Image ID="AllowExportImage" BorderWidth="0" runat="server" Style="vertical-align: middle;" ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "AllowExport") = "False", "/images/yes.png", "~/images/spacer.gif") %>' AlternateText='<%# IIf(DataBinder.Eval(Container.DataItem, "AllowExport") = "False", "List Administrators have chosen to deny exporting of this Password List", "") %>' /></ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="TimeBasedAccessRequired" UniqueName="TimeBasedAccessRequired" SortExpression="TimeBasedAccessRequired" HeaderText="Time Based Access" DataType="System.String" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="120px">
                    <ItemTemplate><asp:Image ID="TimeBasedAccessRequiredImage" BorderWidth="0" runat="server" Style="vertical-align: middle;" ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "TimeBasedAccessRequired") = "True", "/images/yes.png", "~/images/spacer.gif") %>' AlternateText='<%# IIf(DataBinder.Eval(Container.DataItem, "TimeBasedAccessRequired") = "True", "Time Based Access is mandatory for this Password List", "") %>' /></ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="HandshakeApprovalRequired" UniqueName="HandshakeApprovalRequired" SortExpression="HandshakeApprovalRequired" HeaderText="Handshake Approval" DataType="System.String" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="130px">
                    <ItemTemplate><asp:Image ID="HandshakeApprovalRequiredImage" BorderWidth="0" runat="server" Style="vertical-align: middle;" ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "HandshakeApprovalRequired") = "True", "/images/yes.png", "~/images/spacer.gif") %>' AlternateText='<%# IIf(DataBinder.Eval(Container.DataItem, "HandshakeApprovalRequired") = "True", "Handshake Approval is mandatory for this Password List", "") %>' /></ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="PreventPasswordReuse" UniqueName="PreventPasswordReuse" SortExpression="PreventPasswordReuse" HeaderText="Prevent Password Reuse" DataType="System.String" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="145px">
                    <ItemTemplate><asp:Image ID="PreventPasswordReuseImage" BorderWidth="0" runat="server" Style="vertical-align: middle;" ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "PreventPasswordReuse") <> "0", "/images/yes.png", "~/images/spacer.gif") %>' /></ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn DataField="Inbuilt" UniqueName="Inbuilt" SortExpression="Inbuilt" HeaderText="In-Built Template" DataType="System.String" HeaderStyle-Width="110px" ItemStyle-Width="110px" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                    <ItemTemplate><asp:Image ID="EnabledImage" BorderWidth="0" runat="server" Style="vertical-align: middle;" ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "Inbuilt") = "True", "/images/yes.png", "/images/no.png") %>' />
        </ItemTemplate>
                    <ItemStyle />
                </telerik:GridTemplateColumn>
            </Columns>

            <NestedViewSettings DataSourceID="SqlDataSource2">
                <ParentTableRelation>
                    <telerik:GridRelationFields DetailKeyField="PasswordListTemplateID" MasterKeyField="PasswordListTemplateID" />
                </ParentTableRelation>
            </NestedViewSettings>

            <NestedViewTemplate>
        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->
        <asp:Label ID="Label1" runat="server" Text='<%# Bind("PasswordListID") %>' visible="false" />
        
        <asp:Repeater ID="Repeater1" runat="server" DataSourceID="SqlDataSource2">
            <ItemTemplate>
             
                 <div style="padding-left: 83px; padding-bottom: 5px;">
                     <asp:Image ID="PasswordListImage" BorderWidth="0" runat="server" Style="vertical-align: middle; width: 12px; height: 12px;" ImageUrl='<%# IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()) <> "", "~/images/lookupimages/" & HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()), "~/images/bullet_key.png") %>' />
                     <%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "PasswordList")) %> 
                     (Tree Path = <%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "TreePath")) %>) 
                     <br />
                </div>

          </ItemTemplate>
        </asp:Repeater>
    </NestedViewTemplate>
        </MasterTableView>

        <GroupingSettings CaseSensitive="false" />

        <ClientSettings AllowColumnsReorder="true" ReorderColumnsOnClient="false" ColumnsReorderMethod="Reorder" EnableRowHoverStyle="true">
            <Selecting AllowRowSelect="false" />
            <Resizing AllowResizeToFit="true" AllowColumnResize="true" AllowRowResize="false" ResizeGridOnColumnResize="false" ClipCellContentOnResize="false" EnableRealTimeResize="false" />
        </ClientSettings>

        <FilterMenu Skin="Metro" EnableTheming="true">
            <CollapseAnimation Type="OutQuint" Duration="200" />
        </FilterMenu>
    </telerik:RadGrid>
        <asp:SqlDataSource ID="SqlDataSource2" runat="server" 
            ProviderName="<%$ ConnectionStrings:PasswordstateConnectionString.ProviderName %>" 
            SelectCommand="SELECT PasswordLists.PasswordListID, PasswordLists.PasswordList, PasswordLists.Description, PasswordLists.ImageFileName, PasswordLists.TreePath FROM [PasswordLists] INNER JOIN LinkedPasswordLists ON LinkedPasswordLists.PasswordListID = PasswordLists.PasswordListID INNER JOIN PasswordListTemplates ON PasswordListTemplates.PasswordListTemplateID = LinkedPasswordLists.PasswordListTemplateID WHERE (PasswordListTemplates.PasswordListTemplateID = @PasswordListTemplateID) ORDER BY PasswordList"
            ConnectionString="<%$ ConnectionStrings:PasswordstateConnectionString %>" >
            <SelectParameters>
                <asp:Parameter Name="PasswordListTemplateID" />
            </SelectParameters>
        </asp:SqlDataSource>
    <div style="margin-top: 8px;">
        <div id="GridActions" runat="server" style="display:inline;">
            <asp:LinkButton ID="AddButton" runat="server" CssClass="stLink" CausesValidation="False" ToolTip="Add a new Password List Template">Add New Template</asp:LinkButton>&nbsp;|&nbsp;
            <asp:LinkButton ID="ToggleIDsButton" runat="server" CssClass="stLink" CausesValidation="False" ToolTip="Show/Hide the TemplateID values for each of the Templates">Toggle ID Column Visibility</asp:LinkButton>&nbsp;|&nbsp;
            <telerik:RadComboBox ID="GridActionsComboBox" Runat="server" Skin="Metro" Width="160px" AutoPostBack="True" OnClientSelectedIndexChanging="GridActionsIndexChanging">
                <Items>
                    <telerik:RadComboBoxItem Text="Grid Layout Actions..." Font-Italic="true" />
                    <telerik:RadComboBoxItem Text="Save Grid Layout" Value="Save" ImageUrl="/images/black-save-16.png" />
                    <telerik:RadComboBoxItem Text="Reset to 10 Records" Value="10" ImageUrl="/images/black-bars-10-16.png" />
                    <telerik:RadComboBoxItem Text="Reset to 20 Records" Value="20" ImageUrl="/images/black-bars-20-16.png" />
                    <telerik:RadComboBoxItem Text="Reset to 30 Records" Value="30" ImageUrl="/images/black-bars-30-16.png" />
                    <telerik:RadComboBoxItem Text="Reset to 40 Records" Value="40" ImageUrl="/images/black-bars-40-16.png" />
                    <telerik:RadComboBoxItem Text="Reset to 50 Records" Value="50" ImageUrl="/images/black-bars-50-16.png" />
                    <telerik:RadComboBoxItem Text="Reset to All Records" Value="0" ImageUrl="/images/black-bars-all-16.png" />
                </Items>
            </telerik:RadComboBox>
        </div>
    </div>
    </div>
            </div>
    </telerik:RadAjaxPanel>
    </div>

    
    </form>
</body>
</html>
