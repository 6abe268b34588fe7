Option Strict On
Option Explicit On


Partial Public Class passwords_templates_viewpermissions
    Protected WithEvents PasswordListLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PermissionsGridView As Global.System.Web.UI.WebControls.GridView
End Class
