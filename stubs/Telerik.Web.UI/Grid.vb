' Stand-in for the Telerik RadGrid (the commercial control is not served here): binding through
' NeedDataSource, sorting, filtering and paging with DataView and PagedDataSource, nested views.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace Telerik.Web.UI
    Public Enum GridItemType
        Header
        FilteringItem
        Item
        NestedView
        Pager
    End Enum

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
        Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)

        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property MasterTableView As New GridTableView(Me)
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property GroupingSettings As New GridGroupingSettings
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property ClientSettings As New GridSettingsElement
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property FilterMenu As New GridFilterMenu
        Public Property DataSource As Object
        Public Property AllowSorting As Boolean
        Public Property AllowFilteringByColumn As Boolean
        Private bound As Boolean

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Public Property AllowPaging As Boolean
            Get
                Return If(ViewState("paging"), False)
            End Get
            Set(value As Boolean)
                ViewState("paging") = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return If(ViewState("size"), 10)
            End Get
            Set(value As Integer)
                ViewState("size") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return If(ViewState("page"), 0)
            End Get
            Set(value As Integer)
                ViewState("page") = value
            End Set
        End Property

        Friend Property State(name As String) As String
            Get
                Return If(ViewState(name), "")
            End Get
            Set(value As String)
                ViewState(name) = value
            End Set
        End Property

        Protected Overrides Sub OnInit(e As EventArgs)
            MasterTableView.ID = "mt"
            MasterTableView.EnableViewState = False
            Controls.Add(MasterTableView)
            MyBase.OnInit(e)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Not Page.IsPostBack Then Return
            For Each c In MasterTableView.Columns
                Dim v = Page.Request.Form(UniqueID & "$f" & c.UniqueName)
                Dim fn = Page.Request.Form(UniqueID & "$fn" & c.UniqueName)
                If v IsNot Nothing AndAlso (v <> State("f" & c.UniqueName) OrElse fn <> c.FilterFunction) Then
                    State("f" & c.UniqueName) = v
                    State("fn" & c.UniqueName) = fn
                    CurrentPageIndex = 0
                End If
            Next
            Rebind()
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            If Not bound Then Rebind()
            MyBase.OnPreRender(e)
        End Sub

        Public Sub RaisePostBackEvent(argument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim a = argument.Split("$"c)
            If a(0) = "page" Then
                CurrentPageIndex = CInt(a(1))
            ElseIf a(0) = "sort" Then
                Dim current = MasterTableView.SortExpression
                MasterTableView.SortExpression = If(current = a(1) & " ASC", a(1) & " DESC", If(current = a(1) & " DESC", "", a(1) & " ASC"))
            End If
            Rebind()
        End Sub

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            If TypeOf args Is CommandEventArgs Then
                RaiseEvent ItemCommand(Me, New GridCommandEventArgs(DirectCast(args, CommandEventArgs)))
                Return True
            End If
            Return False
        End Function

        Public Sub Rebind()
            bound = True
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
            Dim table As DataTable = DataSource
            table.CaseSensitive = GroupingSettings.CaseSensitive
            Dim view As New DataView(table, MasterTableView.FilterExpression, MasterTableView.SortExpression, DataViewRowState.CurrentRows)
            Dim paged As New PagedDataSource With {.DataSource = view, .AllowPaging = AllowPaging, .PageSize = PageSize}
            CurrentPageIndex = Math.Max(0, Math.Min(CurrentPageIndex, paged.PageCount - 1))
            paged.CurrentPageIndex = CurrentPageIndex
            MasterTableView.Build(paged)
        End Sub

        Friend Sub OnItemDataBound(item As GridItem)
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
        End Sub

        Friend Function PostBack(argument As String) As String
            Return "javascript:" & Page.ClientScript.GetPostBackEventReference(Me, argument)
        End Function
    End Class

    <ParseChildren(True)>
    Public Class GridTableView
        Inherits Table

        Private ReadOnly grid As RadGrid
        Public ReadOnly Property Columns As New List(Of GridTemplateColumn)
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property NestedViewSettings As New GridNestedViewSettings
        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridNestedViewItem))> Public Property NestedViewTemplate As ITemplate
        Public Property DataKeyNames As String
        Public ReadOnly Property DataKeyValues As New List(Of Hashtable)
        Public ReadOnly Property Items As New List(Of GridDataItem)
        Private nestedKey As Object
        Private hooked As Boolean

        Public Sub New(owner As RadGrid)
            grid = owner
        End Sub

        Public Property SortExpression As String
            Get
                Return grid.State("sort")
            End Get
            Set(value As String)
                grid.State("sort") = value
            End Set
        End Property

        ' the filter in use, in DataView RowFilter syntax
        Public ReadOnly Property FilterExpression As String
            Get
                Dim parts As New List(Of String)
                For Each c In Columns
                    Dim v = Regex.Replace(grid.State("f" & c.UniqueName).Replace("'", "''"), "[\[\]%*]", "[$0]")
                    Dim field = "[" & c.DataField & "]"
                    Dim text = If(c.DataType = "System.Int32", "Convert(" & field & ", 'System.String')", field)
                    Dim value = If(c.DataType = "System.Int32" AndAlso IsNumeric(v), v, "'" & v & "'")
                    Dim ops = New Dictionary(Of String, String) From {
                        {"Contains", text & " LIKE '%" & v & "%'"}, {"DoesNotContain", text & " NOT LIKE '%" & v & "%'"},
                        {"StartsWith", text & " LIKE '" & v & "%'"}, {"EndsWith", text & " LIKE '%" & v & "'"},
                        {"EqualTo", field & " = " & value}, {"NotEqualTo", field & " <> " & value},
                        {"GreaterThan", field & " > " & value}, {"LessThan", field & " < " & value},
                        {"GreaterThanOrEqualTo", field & " >= " & value}, {"LessThanOrEqualTo", field & " <= " & value}}
                    If v <> "" AndAlso ops.ContainsKey(c.FilterFunction) Then parts.Add("(" & ops(c.FilterFunction) & ")")
                Next
                Return String.Join(" AND ", parts)
            End Get
        End Property

        Public Function GetColumn(uniqueName As String) As GridTemplateColumn
            Return Columns.Find(Function(c) c.UniqueName = uniqueName)
        End Function

        Public Function GetItems(itemType As GridItemType) As GridItem()
            Return Rows.OfType(Of GridItem)().Where(Function(i) i.ItemType = itemType).ToArray()
        End Function

        Friend Sub Build(paged As PagedDataSource)
            Rows.Clear()
            Items.Clear()
            DataKeyValues.Clear()
            For Each c In Columns
                c.Grid = grid
            Next
            AddRow(New GridItem(GridItemType.Header, "h"), Function(c) c.Header())
            If grid.AllowFilteringByColumn Then AddRow(New GridItem(GridItemType.FilteringItem, "f"), Function(c) c.Filter())
            Dim source As Control = If(NestedViewTemplate Is Nothing, Nothing, grid.NamingContainer.FindControl(NestedViewSettings.DataSourceID))
            Dim relation = NestedViewSettings.ParentTableRelation.FirstOrDefault()
            If source IsNot Nothing AndAlso Not hooked Then
                hooked = True
                AddHandler DirectCast(source, SqlDataSource).Selecting, Sub(s, e) e.Command.Parameters("@" & relation.DetailKeyField).Value = nestedKey
            End If
            Dim index = 0
            For Each row As DataRowView In paged
                Dim keys As New Hashtable
                For Each name In DataKeyNames.Split(","c)
                    keys(name.Trim()) = row(name.Trim())
                Next
                DataKeyValues.Add(keys)
                Dim item As New GridDataItem(Me, index, row)
                AddRow(item, Function(c) New TableCell)
                If source IsNot Nothing Then item.Cells(0).Controls.Add(New LiteralControl("<a href=""#"" class=""rgExpand"" onclick=""var r=this.parentNode.parentNode.nextElementSibling;r.style.display=r.style.display?'':'none';return false"">&#9658;</a>"))
                For Each c In Columns
                    c.ItemTemplate.InstantiateIn(item(c.UniqueName))
                    item(c.UniqueName).ApplyStyle(c.ItemStyle)
                Next
                Items.Add(item)
                item.DataBind()
                grid.OnItemDataBound(item)
                If source IsNot Nothing Then
                    nestedKey = row(relation.MasterKeyField)
                    Dim details As DataView = DirectCast(source, SqlDataSource).Select(DataSourceSelectArguments.Empty)
                    Dim nested As New GridNestedViewItem(item, If(details.Count > 0, details(0), details.AddNew()))
                    Rows.Add(nested)
                    nested.Style("display") = "none"
                    nested.Cells.Add(New TableCell)
                    nested.Cells.Add(New TableCell)
                    NestedViewTemplate.InstantiateIn(nested.Cells(1))
                    nested.DataBind()
                End If
                index += 1
            Next
            If paged.IsPagingEnabled AndAlso paged.PageCount > 1 Then
                Dim pager As New GridItem(GridItemType.Pager, "p")
                Rows.Add(pager)
                pager.Cells.Add(New TableCell)
                Dim links = New List(Of String)
                If Not paged.IsFirstPage Then links.Add(Link("&lt; Prev", "page$" & (paged.CurrentPageIndex - 1)))
                For p = 0 To paged.PageCount - 1
                    links.Add(If(p = paged.CurrentPageIndex, "<b>" & (p + 1) & "</b>", Link((p + 1).ToString(), "page$" & p)))
                Next
                If Not paged.IsLastPage Then links.Add(Link("Next &gt;", "page$" & (paged.CurrentPageIndex + 1)))
                pager.Cells(0).Text = String.Join(" ", links)
            End If
        End Sub

        Private Sub AddRow(item As GridItem, cell As Func(Of GridTemplateColumn, TableCell))
            Rows.Add(item)
            item.Cells.Add(New TableCell)
            For Each c In Columns
                item.Cells.Add(cell(c))
            Next
        End Sub

        Friend Function Link(text As String, argument As String) As String
            Return "<a href=""" & HttpUtility.HtmlAttributeEncode(grid.PostBack(argument)) & """>" & text & "</a>"
        End Function

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            Dim visible = Columns.Where(Function(c) c.Visible).Count() + 1
            For Each item As GridItem In Rows
                If item.Cells.Count = Columns.Count + 1 Then
                    For i = 0 To Columns.Count - 1
                        item.Cells(i + 1).Visible = Columns(i).Visible
                    Next
                Else
                    item.Cells(item.Cells.Count - 1).ColumnSpan = visible - item.Cells.Count + 1
                End If
            Next
            MyBase.Render(writer)
        End Sub
    End Class

    Public Class GridTemplateColumn
        Public Property UniqueName As String
        Public Property HeaderText As String
        Public Property DataField As String
        Public Property SortExpression As String
        Public Property DataType As String
        Public Property Visible As Boolean = True
        Public Property AllowFiltering As Boolean = True
        Public Property AutoPostBackOnFilter As Boolean
        Public Property CurrentFilterFunction As String = "NoFilter"
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridDataItem))> Public Property ItemTemplate As ITemplate
        Friend Grid As RadGrid

        Friend ReadOnly Property FilterFunction As String
            Get
                Return If(Grid.State("fn" & UniqueName) = "", CurrentFilterFunction, Grid.State("fn" & UniqueName))
            End Get
        End Property

        Friend Function Header() As TableCell
            Dim cell As New TableHeaderCell With {.Text = HttpUtility.HtmlEncode(HeaderText)}
            cell.ApplyStyle(HeaderStyle)
            Dim sort = Grid.MasterTableView.SortExpression
            If Grid.AllowSorting AndAlso SortExpression <> "" Then
                cell.Text = Grid.MasterTableView.Link(cell.Text, "sort$" & SortExpression) &
                    If(sort = SortExpression & " ASC", " &#9650;", If(sort = SortExpression & " DESC", " &#9660;", ""))
            End If
            Return cell
        End Function

        Friend Function Filter() As TableCell
            Dim cell As New TableCell
            If Not AllowFiltering Then Return cell
            Dim name = Grid.UniqueID & "$f" & UniqueName
            Dim change = If(AutoPostBackOnFilter, " onchange=""" & HttpUtility.HtmlAttributeEncode(Grid.PostBack("filter")) & """", "")
            cell.Text = "<input type=""text"" name=""" & name & """ value=""" & HttpUtility.HtmlAttributeEncode(Grid.State("f" & UniqueName)) & """" & change & " />" &
                "<select name=""" & Grid.UniqueID & "$fn" & UniqueName & """ onchange=""" & HttpUtility.HtmlAttributeEncode(Grid.PostBack("filter")) & """>" &
                String.Concat(Grid.FilterMenu.Items.Select(Function(i) "<option" & If(i.Text = FilterFunction, " selected", "") & ">" & i.Text & "</option>")) & "</select>"
            Return cell
        End Function
    End Class

    Public Class GridNestedViewSettings
        Public Property DataSourceID As String
        Public ReadOnly Property ParentTableRelation As New List(Of GridRelationFields)
    End Class

    Public Class GridRelationFields
        Public Property DetailKeyField As String
        Public Property MasterKeyField As String
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

    ' holds settings of the grid's client side, which the stand-in has none of
    Public Class GridSettingsElement
        Implements IAttributeAccessor
        Public ReadOnly Property Selecting As GridSettingsElement = Me
        Public ReadOnly Property Resizing As GridSettingsElement = Me
        Public ReadOnly Property CollapseAnimation As GridSettingsElement = Me

        Public Function GetAttribute(key As String) As String Implements IAttributeAccessor.GetAttribute
            Return Nothing
        End Function

        Public Sub SetAttribute(key As String, value As String) Implements IAttributeAccessor.SetAttribute
        End Sub
    End Class

    Public Class GridFilterMenu
        Inherits WebControl
        Public ReadOnly Property Items As New List(Of RadMenuItem)
        Public ReadOnly Property CollapseAnimation As New GridSettingsElement

        Public Sub New()
            For Each name In "NoFilter Contains DoesNotContain StartsWith EndsWith EqualTo NotEqualTo GreaterThan LessThan GreaterThanOrEqualTo LessThanOrEqualTo IsEmpty NotIsEmpty IsNull NotIsNull".Split(" "c)
                Items.Add(New RadMenuItem With {.Text = name})
            Next
        End Sub
    End Class

    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Public ReadOnly Property ItemType As GridItemType
        Public ReadOnly Property ItemIndex As Integer = -1
        Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem

        Public Sub New(type As GridItemType, id As String, Optional index As Integer = -1, Optional data As Object = Nothing)
            ItemType = type
            Me.ID = id
            ItemIndex = index
            DataItem = data
        End Sub

        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
            Get
                Return ItemIndex
            End Get
        End Property

        Public ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property
    End Class

    Public Class GridDataItem
        Inherits GridItem
        Public ReadOnly Property OwnerTableView As GridTableView

        Public Sub New(owner As GridTableView, index As Integer, data As Object)
            MyBase.New(GridItemType.Item, "i" & index, index, data)
            OwnerTableView = owner
        End Sub

        Default Public ReadOnly Property Item(uniqueName As String) As TableCell
            Get
                Return Cells(If(uniqueName = "ExpandColumn", 0, OwnerTableView.Columns.FindIndex(Function(c) c.UniqueName = uniqueName) + 1))
            End Get
        End Property

        Public Function GetDataKeyValue(name As String) As Object
            Return OwnerTableView.DataKeyValues(ItemIndex)(name)
        End Function
    End Class

    Public Class GridNestedViewItem
        Inherits GridItem
        Public ReadOnly Property ParentItem As GridDataItem

        Public Sub New(parent As GridDataItem, data As Object)
            MyBase.New(GridItemType.NestedView, "n" & parent.ItemIndex, parent.ItemIndex, data)
            ParentItem = parent
        End Sub
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As GridItem

        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub
    End Class

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs

        Public Sub New(e As CommandEventArgs)
            MyBase.New(e)
        End Sub
    End Class
End Namespace
