' Stand-in for the Telerik UI controls (the commercial controls are not served here): script manager,
' ajax wrappers (full postbacks), menu, combo box, tooltip and the skin resource, written from the page's calls.

<Assembly: WebResource("Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png", "image/png")>

Namespace Global.Telerik.Web
    Public Class SkinRegistrar
        Public Shared Function GetWebResourceUrl(page As Page, type As Type, name As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, name)
        End Function
    End Class
End Namespace

Public Class RadScriptManager
    Inherits ScriptManager
End Class

''' <summary>
''' This is a plain Panel, so postbacks from inside it reload the whole page. Telerik's RadAjaxPanel
''' turns them into ajax requests that update only the panel.
''' </summary>
Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class RadCodeBlock
    Inherits Control
End Class

' full postbacks stand in for ajax requests: its settings are dropped and nothing is rendered
Public Class RadAjaxManager
    Inherits Panel

    Protected Overrides Sub Render(writer As HtmlTextWriter)
    End Sub
End Class

' what the menu and the combo box share: a div with a list of items, whose clicks call the page's client handler
' with the item objects and arguments that it uses, then post back unless the handler cancels
Public MustInherit Class RadItemsControl
    Inherits WebControl
    Private Const Script As String = "function radClick(a,h,p){var li=a.parentNode,c=false,root=li.closest('div');" &
        "function it(n){return n&&{get_text:function(){return n.getAttribute('data-text')},get_value:function(){return n.getAttribute('data-value')}," &
        "close:function(){var u=n.getElementsByTagName('ul')[0];if(u)u.style.display='none'}}}" &
        "var s={findItemByValue:function(v){var l=root.getElementsByTagName('li');for(var i=0;i<l.length;i++)if(l[i].getAttribute('data-value')==v)return it(l[i]);return null}};" &
        "if(h)window[h](s,{get_item:function(){return it(li)},set_cancel:function(x){c=x}});if(!c)eval(p);return false}" &
        "function radToggle(a){var u=a.nextSibling;u.style.display=u.style.display?'':'none';return false}"

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        MyBase.AddAttributesToRender(writer)
        writer.AddAttribute(HtmlTextWriterAttribute.Class, [GetType]().Name)
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        Page.ClientScript.RegisterClientScriptBlock(GetType(RadItemsControl), "rad", Script, True)
        MyBase.OnPreRender(e)
    End Sub

    Protected Function ClickScript(handler As String, argument As String) As String
        Return "return radClick(this,'" & handler & "',""" & If(argument Is Nothing, "", Page.ClientScript.GetPostBackEventReference(Me, argument)) & """)"
    End Function

    Protected Sub RenderItem(writer As HtmlTextWriter, text As String, value As String, imageUrl As String, onclick As String, tooltip As String)
        writer.Write("<li data-text=""{0}"" data-value=""{1}""><a href=""#"" title=""{2}"" onclick=""{3}""{4}>",
            HttpUtility.HtmlAttributeEncode(text), HttpUtility.HtmlAttributeEncode(value), HttpUtility.HtmlAttributeEncode(tooltip),
            HttpUtility.HtmlAttributeEncode(If(onclick, "return false")), If(onclick Is Nothing, " style=""color:#aaa""", ""))
        If imageUrl <> "" Then writer.Write("<img src=""{0}"" alt="""" /> ", ResolveClientUrl(imageUrl))
        writer.Write(HttpUtility.HtmlEncode(text) & "</a>")
    End Sub
End Class

<ParseChildren(True)>
Public Class RadMenuItem
    Inherits WebControl
    Public Property Text As String = ""
    Public Property Value As String = ""
    Public Property ImageUrl As String
    Public ReadOnly Property Items As New List(Of RadMenuItem)
End Class

Public Class RadMenuEventArgs
    Inherits EventArgs
    Public ReadOnly Property Item As RadMenuItem

    Public Sub New(item As RadMenuItem)
        Me.Item = item
    End Sub
End Class

<ParseChildren(True)>
Public Class RadMenu
    Inherits RadItemsControl
    Implements IPostBackEventHandler

    Public Event ItemClick(sender As Object, e As RadMenuEventArgs)
    Public ReadOnly Property Items As New List(Of RadMenuItem)
    Public Property OnClientItemClicking As String

    Public Function FindItemByText(text As String, Optional items As List(Of RadMenuItem) = Nothing) As RadMenuItem
        For Each item In If(items, Me.Items)
            Dim found = If(item.Text = text, item, FindItemByText(text, item.Items))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        RenderItems(writer, Items, "", "")
    End Sub

    Private Sub RenderItems(writer As HtmlTextWriter, items As List(Of RadMenuItem), path As String, style As String)
        writer.Write("<ul" & style & ">")
        For i = 0 To items.Count - 1
            Dim item = items(i)
            Dim onclick = If(item.Items.Count > 0, "return radToggle(this)", If(item.Enabled, ClickScript(OnClientItemClicking, path & i), Nothing))
            RenderItem(writer, item.Text, item.Value, item.ImageUrl, onclick, item.ToolTip)
            If item.Items.Count > 0 Then RenderItems(writer, item.Items, path & i & ":", " style=""display:none""")
            writer.Write("</li>")
        Next
        writer.Write("</ul>")
    End Sub

    Public Sub RaisePostBackEvent(argument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim item As RadMenuItem = Nothing
        For Each index In argument.Split(":"c)
            item = If(item Is Nothing, Items, item.Items)(CInt(index))
        Next
        If item.Enabled Then RaiseEvent ItemClick(Me, New RadMenuEventArgs(item))
    End Sub
End Class

Public Class RadComboBoxItem
    Inherits RadMenuItem
End Class

Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
End Class

<ParseChildren(True)>
Public Class RadComboBox
    Inherits RadItemsControl
    Implements IPostBackEventHandler

    Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)
    Public ReadOnly Property Items As New List(Of RadComboBoxItem)
    Public Property AutoPostBack As Boolean
    Public Property OnClientSelectedIndexChanging As String

    Public Property SelectedValue As String
        Get
            Dim item = Items(If(ViewState("index"), 0))
            Return If(item.Value = "", item.Text, item.Value)
        End Get
        Set(value As String)
            ViewState("index") = Items.FindIndex(Function(i) i.Value = value OrElse i.Value = "" AndAlso i.Text = value)
        End Set
    End Property

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        Dim selected = Items(If(ViewState("index"), 0))
        writer.Write("<a href=""#"" onclick=""{0}""{1}>{2} &#9660;</a><ul style=""display:none"">", If(Enabled, "return radToggle(this)", "return false"),
            If(Enabled, "", " style=""color:#aaa"""), HttpUtility.HtmlEncode(selected.Text))
        For i = 0 To Items.Count - 1
            ' Without AutoPostBack, a click here posts nothing and changes no selection, so the
            ' server never sees the choice. Telerik's combo box keeps the choice on the client and
            ' reports it as SelectedValue on the next postback.
            RenderItem(writer, Items(i).Text, Items(i).Value, Items(i).ImageUrl, If(Enabled, ClickScript(OnClientSelectedIndexChanging, If(AutoPostBack, i.ToString(), Nothing)), Nothing), "")
            writer.Write("</li>")
        Next
        writer.Write("</ul>")
    End Sub

    Public Sub RaisePostBackEvent(argument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        If Not Enabled Then Return
        ViewState("index") = CInt(argument)
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs)
    End Sub
End Class

<ParseChildren(False)>
Public Class RadToolTip
    Inherits WebControl
    Public Property TargetControlID As String

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        MyBase.AddAttributesToRender(writer)
        writer.AddStyleAttribute("display", "none")
        writer.AddStyleAttribute("position", "absolute")
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        Dim target = NamingContainer.FindControl(TargetControlID)
        If target Is Nothing OrElse Not target.Visible Then Return
        MyBase.Render(writer)
        writer.Write("<script type=""text/javascript"">(function(t,d){{t.onmouseover=function(){{d.style.display='block'}};t.onmouseout=function(){{d.style.display='none'}}}})" &
            "(document.getElementById('{0}'),document.getElementById('{1}'))</script>", target.ClientID, ClientID)
    End Sub
End Class
