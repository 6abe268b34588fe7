<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="linkedpasswordlists.aspx.vb" Inherits="passwords_templates_linkedpasswordlists" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <title>Linked Password Lists</title>
</head>
<body>
    <form id="form1" runat="server">
    <div class="title">Linked Password Lists - <asp:Label ID="PasswordListLabel" runat="server" /></div>
    <br />
    <asp:GridView ID="LinkedPasswordListsGridView" runat="server" EmptyDataText="No Password Lists are linked to this Template." />
    <br />
    <a href="default.aspx">Back</a>
    </form>
</body>
</html>
