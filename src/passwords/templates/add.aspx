<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="add.aspx.vb" Inherits="passwords_templates_add" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <title>Add Password List Template</title>
</head>
<body>
    <form id="form1" runat="server">
    <div class="title">Add Password List Template</div>
    Password List:<br />
    <asp:TextBox ID="PasswordListTextBox" runat="server" Width="300px" />
    <asp:RequiredFieldValidator ID="PasswordListValidator" runat="server" ControlToValidate="PasswordListTextBox" Display="Dynamic" ErrorMessage="Please specify a name for the Password List Template." />
    <br />Description:<br />
    <asp:TextBox ID="DescriptionTextBox" runat="server" Width="300px" />
    <br /><br />
    <asp:Button ID="SaveButton" runat="server" Text="Save" />
    <a href="default.aspx">Cancel</a>
    </form>
</body>
</html>
