Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

' A browser session on the site that ../start brings up: GET, and the postbacks that the page's HTML sends
' with its hidden fields, filter boxes and filter choices.
Public Class Site
    Public Const Url As String = "http://127.0.0.1:8080/passwords/templates/"
    Private ReadOnly Cookies As New CookieContainer
    Public Html, Address As String

    ''' <summary>
    ''' Runs once, before the first use of Site. It tries up to 120 GETs one second apart. On the
    ''' first failure it runs bash start from the working directory that Run uses. The When filter
    ''' lets the 120th WebException through, so the type fails to initialise instead of waiting
    ''' forever.
    ''' </summary>
    Shared Sub New()
        For i = 1 To 120
            Try
                Call New Site().Get("default.aspx")
                Return
            Catch ex As WebException When i < 120
                If i = 1 Then Run("bash", "start")
                Threading.Thread.Sleep(1000)
            End Try
        Next
    End Sub

    Public Shared Function Run(program As String, arguments As String) As String
        ' The working directory is four levels above the build output, so the relative paths
        ' "start" and .run/db.sock resolve there. Reading the output to the end before WaitForExit
        ' keeps a full output pipe from blocking the child.
        Dim info As New ProcessStartInfo(program, arguments) With {.WorkingDirectory = Path.Combine(AppContext.BaseDirectory, "../../../.."), .UseShellExecute = False, .RedirectStandardOutput = True}
        Using process = System.Diagnostics.Process.Start(info)
            Dim output = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ' the rows that the query gives on the site's database, tab-separated
    Public Shared Function Sql(query As String) As String
        ' -N drops the column-name line and -B gives tab-separated rows. The query sits inside
        ' double quotes, so it must not contain any itself.
        Return Run("mariadb", "--socket=.run/db.sock -N -B templates -e """ & query & """")
    End Function

    Public Function [Get](page As String) As String
        Return Send(WebRequest.Create(Url & page), Nothing)
    End Function

    ' fields: name, value, name, value ...
    Public Function PostBack(target As String, argument As String, ParamArray fields() As String) As String
        ' The event fields and the explicit name/value pairs go in first. Values scraped from the
        ' page never overwrite them.
        Dim form As New Dictionary(Of String, String) From {{"__EVENTTARGET", target}, {"__EVENTARGUMENT", argument}}
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' The first alternative takes hidden and text inputs (groups 1 and 2). The second takes
        ' each select with the text of its first selected option (groups 3 and 4). Only one pair
        ' matches at a time, so concatenating the groups picks whichever did.
        For Each m As Match In Regex.Matches(Html, "<input type=""(?:hidden|text)"" name=""([^""]+)""(?: id=""[^""]*"")? value=""([^""]*)""|<select name=""([^""]+)""[\s\S]*?<option selected>([^<]*)<")
            Dim name = m.Groups(1).Value & m.Groups(3).Value
            If Not form.ContainsKey(name) Then form(name) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(4).Value)
        Next
        ' The form posts back to Address, the URL of the last response after any redirects, as a
        ' browser posts a form to its own page.
        Return Send(WebRequest.Create(Address), String.Join("&", form.Select(Function(f) f.Key & "=" & Uri.EscapeDataString(f.Value))))
    End Function

    Private Function Send(request As HttpWebRequest, body As String) As String
        ' One container per instance, so each Site keeps its own session cookies across requests.
        request.CookieContainer = Cookies
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            ' If GetResponse throws on an error status, Address and Html keep the previous page.
            Address = response.ResponseUri.ToString()
            Html = reader.ReadToEnd()
            Return Html
        End Using
    End Function

    ' the names of the templates listed
    Public ReadOnly Property Rows As String()
        Get
            Return Regex.Matches(Html, "class=""GridHyperlink""[^>]*>([^<]*)<").Cast(Of Match)().Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
        End Get
    End Property

    ' the UniqueID of a control in the row of the named template
    Public Function Control(template As String, id As String) As String
        ' Example: a template at index 2 of Rows gives RadGrid1$i2$RadMenu1. A name not listed
        ' gives index -1.
        Return "RadGrid1$i" & Array.IndexOf(Rows, template) & "$" & id
    End Function
End Class
