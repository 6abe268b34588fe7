<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="viewpermissions.aspx.vb" Inherits="passwords_templates_viewpermissions" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <title>Template Permissions</title>
</head>
<body>
    <form id="form1" runat="server">
    <div class="title">Template Permissions - <asp:Label ID="PasswordListLabel" runat="server" /></div>
    <br />
    <asp:GridView ID="PermissionsGridView" runat="server" EmptyDataText="No users have rights to this Template." />
    <br />
    <a href="default.aspx">Back</a>
    </form>
</body>
</html>
