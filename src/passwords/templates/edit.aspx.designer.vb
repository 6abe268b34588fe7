Option Strict On
Option Explicit On


Partial Public Class passwords_templates_edit
    Protected WithEvents PasswordListTextBox As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DescriptionTextBox As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button
End Class
