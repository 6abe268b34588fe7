Option Strict On
Option Explicit On


Partial Public Class passwords_templates_linkedpasswordlists
    Protected WithEvents PasswordListLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LinkedPasswordListsGridView As Global.System.Web.UI.WebControls.GridView
End Class
