Imports System.Configuration
Imports System.Data.Common
Imports System.Web.Security

Namespace Passwordstate
    Public Class Common

#Region "Session"
        ' sends a request whose session has no signed-in user to the sign-in, which comes back to Path
        Public Shared Sub QuerySessionStatus(ByVal Path As String)
            ' A session counts as signed in only while its "UserID" entry holds a value; the pages
            ' call this on their first load only, not on postbacks.
            If HttpContext.Current.Session("UserID") Is Nothing Then
                ' ReturnUrl is URL-encoded, so a path that holds "?" or "&" arrives as one query
                ' value. Redirect with one argument ends the response, so the caller's later code
                ' does not run for this request.
                HttpContext.Current.Response.Redirect(FormsAuthentication.LoginUrl & "?ReturnUrl=" & HttpUtility.UrlEncode(Path))
            End If
        End Sub
#End Region

#Region "Styling"
        Public Shared Function ReturnCSSStyling() As String
            ' A missing BaseColor key gives Nothing, which the concatenation below turns into an
            ' empty colour value.
            Dim BaseColor As String = ConfigurationManager.AppSettings("BaseColor")
            Return "<style type=""text/css"">" &
                ".BaseColor { background-color: " & BaseColor & "; color: #FFFFFF; } " &
                ".stLink, .GridHyperlink { color: " & BaseColor & "; text-decoration: none; } " &
                ".stLink_Disabled { color: #A0A0A0; cursor: default; text-decoration: none; }" &
                "</style>"
        End Function
#End Region

#Region "Database"
        ' runs SQL whose values are the parameters @p0, @p1 ... through the provider that the connection string names
        Friend Shared Function Query(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
            Dim ConnectionString As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("PasswordstateConnectionString")
            Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(ConnectionString.ProviderName)
            Using Connection As DbConnection = Factory.CreateConnection()
                Connection.ConnectionString = ConnectionString.ConnectionString
                Dim Command As DbCommand = Connection.CreateCommand()
                Command.CommandText = SQL
                ' Each value is named by its position, so Query("... WHERE A = @p0 AND B = @p1",
                ' 5, "x") binds 5 to @p0 and "x" to @p1. With no values, the command has no
                ' parameters.
                For i As Integer = 0 To Values.Length - 1
                    Dim Parameter As DbParameter = Command.CreateParameter()
                    Parameter.ParameterName = "@p" & i
                    Parameter.Value = Values(i)
                    Command.Parameters.Add(Parameter)
                Next
                ' Fill opens and closes the connection itself. It also runs batches that return no
                ' rows, such as the DELETE and INSERT batches elsewhere, and these give back an
                ' empty table.
                Dim Adapter As DbDataAdapter = Factory.CreateDataAdapter()
                Adapter.SelectCommand = Command
                Dim Table As New DataTable
                Adapter.Fill(Table)
                Return Table
            End Using
        End Function
#End Region

    End Class
End Namespace
