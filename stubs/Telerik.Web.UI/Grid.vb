' Stand-in for the Telerik RadGrid (the commercial control is not served here): binding through
' NeedDataSource, sorting, filtering and paging with DataView and PagedDataSource, nested views.
Imports System.Text.RegularExpressions

Public Enum GridItemType
    Header
    FilteringItem
    Item
    NestedView
    Pager
End Enum

<ParseChildren(True)>
Public Class RadGrid
    Inherits WebControl
    Implements INamingContainer, IPostBackEventHandler

    Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
    Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
    Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)

    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property MasterTableView As New GridTableView(Me)
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property GroupingSettings As New GridGroupingSettings
    ' client-side settings, which the stand-in has no use for: their attributes and elements are dropped
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property ClientSettings As New Panel
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property FilterMenu As New GridFilterMenu
    Public Property DataSource As Object
    Public Property AllowSorting As Boolean
    Public Property AllowFilteringByColumn As Boolean
    Public Property AllowPaging As Boolean
    Public Property PageSize As Integer = 10
    Public Property CurrentPageIndex As Integer
    ' each column's filter value under its UniqueName, and its filter function under "fn" & UniqueName
    Friend Filters As New Hashtable
    Private bound As Boolean

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Function SaveViewState() As Object
        Return New Object() {AllowPaging, PageSize, CurrentPageIndex, MasterTableView.SortExpression, Filters}
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        Dim state As Object() = savedState
        AllowPaging = state(0)
        PageSize = state(1)
        CurrentPageIndex = state(2)
        MasterTableView.SortExpression = state(3)
        Filters = state(4)
    End Sub

    Protected Overrides Sub OnInit(e As EventArgs)
        MasterTableView.ID = "mt"
        MasterTableView.EnableViewState = False
        Controls.Add(MasterTableView)
        For Each c In MasterTableView.Columns
            c.Grid = Me
        Next
        MyBase.OnInit(e)
    End Sub

    ' on a postback the rows are bound again, so that their controls can raise their events
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If Not Page.IsPostBack Then Return
        For Each c In MasterTableView.Columns
            Dim value = Page.Request.Form(UniqueID & "$f" & c.UniqueName)
            Dim filterFunction = Page.Request.Form(UniqueID & "$fn" & c.UniqueName)
            If value IsNot Nothing AndAlso (value <> Filters(c.UniqueName) OrElse filterFunction <> c.FilterFunction) Then
                Filters(c.UniqueName) = value
                Filters("fn" & c.UniqueName) = filterFunction
                CurrentPageIndex = 0
            End If
        Next
        ' In this stub, every postback raises NeedDataSource, and a page or sort postback raises
        ' it a second time through RaisePostBackEvent. Telerik's grid restores plain postbacks
        ' from view state and raises NeedDataSource only when it has to rebind.
        Rebind()
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        If Not bound Then Rebind()
        MyBase.OnPreRender(e)
    End Sub

    ' "page$N", "sort$SortExpression" (ascending, descending, none) or "filter" (read in OnLoad)
    Public Sub RaisePostBackEvent(argument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim parts = argument.Split("$"c)
        If parts(0) = "page" Then CurrentPageIndex = CInt(parts(1))
        If parts(0) = "sort" Then
            Dim sort = MasterTableView.SortExpression
            MasterTableView.SortExpression = If(sort = parts(1) & " ASC", parts(1) & " DESC", If(sort = parts(1) & " DESC", "", parts(1) & " ASC"))
        End If
        Rebind()
    End Sub

    Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
        If Not TypeOf args Is CommandEventArgs Then Return False
        RaiseEvent ItemCommand(Me, New GridCommandEventArgs(args))
        Return True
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

    Friend Function PostBackLink(text As String, argument As String) As String
        Return "<a href=""javascript:" & HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackEventReference(Me, argument)) & """>" & text & "</a>"
    End Function
End Class

<ParseChildren(True)>
Public Class GridTableView
    Inherits Table

    Private Shared ReadOnly FilterFormats As New Dictionary(Of String, String) From {
        {"Contains", "{0} LIKE '%{1}%'"}, {"DoesNotContain", "{0} NOT LIKE '%{1}%'"}, {"StartsWith", "{0} LIKE '{1}%'"}, {"EndsWith", "{0} LIKE '%{1}'"},
        {"EqualTo", "{2} = '{3}'"}, {"NotEqualTo", "{2} <> '{3}'"}, {"GreaterThan", "{2} > '{3}'"}, {"LessThan", "{2} < '{3}'"},
        {"GreaterThanOrEqualTo", "{2} >= '{3}'"}, {"LessThanOrEqualTo", "{2} <= '{3}'"}}
    Private ReadOnly grid As RadGrid
    Public ReadOnly Property Columns As New List(Of GridTemplateColumn)
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property NestedViewSettings As New GridNestedViewSettings
    <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridNestedViewItem))> Public Property NestedViewTemplate As ITemplate
    Public Property DataKeyNames As String
    Public ReadOnly Property DataKeyValues As New List(Of Hashtable)
    Public ReadOnly Property Items As New List(Of GridDataItem)
    ' in DataView Sort syntax
    Public Property SortExpression As String = ""
    Private nestedKey As Object
    Private hooked As Boolean

    Public Sub New(owner As RadGrid)
        grid = owner
    End Sub

    ' the filter in use, in DataView RowFilter syntax
    Public ReadOnly Property FilterExpression As String
        Get
            Dim parts As New List(Of String)
            For Each c In Columns
                Dim value = Convert.ToString(grid.Filters(c.UniqueName)).Replace("'", "''")
                ' Functions without a format here add no condition, including IsEmpty and IsNull
                ' from the filter menu, and an empty filter box adds none either. In Telerik's
                ' grid, IsEmpty and IsNull filter for empty or null values without any text in the
                ' box.
                If value <> "" AndAlso FilterFormats.ContainsKey(c.FilterFunction) Then
                    parts.Add("(" & String.Format(FilterFormats(c.FilterFunction), "Convert([" & c.DataField & "], 'System.String')",
                        Regex.Replace(value, "[\[\]%*]", "[$0]"), "[" & c.DataField & "]", value) & ")")
                End If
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
        AddRow(New GridItem(GridItemType.Header, "h"), Function(c) c.HeaderCell())
        If grid.AllowFilteringByColumn Then AddRow(New GridItem(GridItemType.FilteringItem, "f"), Function(c) c.FilterCell())
        ' the nested view's data source gets each row's key in its select command, so that its other binders keep their own rows
        Dim source As SqlDataSource = If(NestedViewTemplate Is Nothing, Nothing, grid.NamingContainer.FindControl(NestedViewSettings.DataSourceID))
        Dim relation = NestedViewSettings.ParentTableRelation.FirstOrDefault()
        If source IsNot Nothing AndAlso Not hooked Then
            hooked = True
            AddHandler source.Selecting, Sub(s, e) e.Command.Parameters("@" & relation.DetailKeyField).Value = nestedKey
        End If
        For Each row As DataRowView In paged
            Dim keys As New Hashtable
            ' In this stub, DataKeyNames must be set, because it is split for every row, and each
            ' key it names must be a column of the row. Telerik's grid also binds when
            ' DataKeyNames is not set.
            For Each name In DataKeyNames.Split(","c)
                keys(name.Trim()) = row(name.Trim())
            Next
            DataKeyValues.Add(keys)
            Dim item As New GridDataItem(Me, Items.Count, row)
            AddRow(item, Function(c) New TableCell)
            Items.Add(item)
            For Each c In Columns
                c.ItemTemplate.InstantiateIn(item(c.UniqueName))
                item(c.UniqueName).ApplyStyle(c.ItemStyle)
            Next
            item.DataBind()
            grid.OnItemDataBound(item)
            If source Is Nothing Then Continue For
            item.Cells(0).Controls.Add(New LiteralControl("<a href=""#"" class=""rgExpand"" onclick=""var r=this.parentNode.parentNode.nextElementSibling;r.style.display=r.style.display?'':'none';return false"">&#9658;</a>"))
            nestedKey = row(relation.MasterKeyField)
            Dim details As DataView = source.Select(DataSourceSelectArguments.Empty)
            Dim nested As New GridNestedViewItem(item, If(details.Count > 0, details(0), details.AddNew()))
            Rows.Add(nested)
            nested.Style("display") = "none"
            nested.Cells.Add(New TableCell)
            nested.Cells.Add(New TableCell)
            NestedViewTemplate.InstantiateIn(nested.Cells(1))
            nested.DataBind()
        Next
        If Not paged.IsPagingEnabled OrElse paged.PageCount < 2 Then Return
        Dim pager As New GridItem(GridItemType.Pager, "p")
        Rows.Add(pager)
        Dim links As New List(Of String)
        If Not paged.IsFirstPage Then links.Add(grid.PostBackLink("&lt; Prev", "page$" & (paged.CurrentPageIndex - 1)))
        For p = 0 To paged.PageCount - 1
            links.Add(If(p = paged.CurrentPageIndex, "<b>" & (p + 1) & "</b>", grid.PostBackLink(p + 1, "page$" & p)))
        Next
        If Not paged.IsLastPage Then links.Add(grid.PostBackLink("Next &gt;", "page$" & (paged.CurrentPageIndex + 1)))
        pager.Cells.Add(New TableCell With {.Text = String.Join(" ", links)})
    End Sub

    ' a row with the expand column's cell and one cell for each column
    Private Sub AddRow(item As GridItem, cell As Func(Of GridTemplateColumn, TableCell))
        Rows.Add(item)
        item.Cells.Add(New TableCell)
        For Each c In Columns
            item.Cells.Add(cell(c))
        Next
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        For Each item As GridItem In Rows
            If item.Cells.Count = Columns.Count + 1 Then
                For i = 0 To Columns.Count - 1
                    item.Cells(i + 1).Visible = Columns(i).Visible
                Next
            Else
                item.Cells(item.Cells.Count - 1).ColumnSpan = Columns.Where(Function(c) c.Visible).Count() + 2 - item.Cells.Count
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
            Return If(Grid.Filters("fn" & UniqueName), CurrentFilterFunction)
        End Get
    End Property

    Friend Function HeaderCell() As TableCell
        Dim cell As New TableHeaderCell With {.Text = HttpUtility.HtmlEncode(HeaderText)}
        cell.ApplyStyle(HeaderStyle)
        Dim sort = Grid.MasterTableView.SortExpression
        If Grid.AllowSorting AndAlso SortExpression <> "" Then
            cell.Text = Grid.PostBackLink(cell.Text, "sort$" & SortExpression) &
                If(sort = SortExpression & " ASC", " &#9650;", If(sort = SortExpression & " DESC", " &#9660;", ""))
        End If
        Return cell
    End Function

    ' a filter box and a choice of the filter menu's functions
    Friend Function FilterCell() As TableCell
        If Not AllowFiltering Then Return New TableCell
        Dim postBack = HttpUtility.HtmlAttributeEncode(Grid.Page.ClientScript.GetPostBackEventReference(Grid, "filter"))
        Return New TableCell With {.Text = "<input type=""text"" name=""" & Grid.UniqueID & "$f" & UniqueName & """ value=""" &
            HttpUtility.HtmlAttributeEncode(Grid.Filters(UniqueName)) & """" & If(AutoPostBackOnFilter, " onchange=""" & postBack & """", "") & " /> " &
            "<select name=""" & Grid.UniqueID & "$fn" & UniqueName & """ onchange=""" & postBack & """>" &
            String.Concat(Grid.FilterMenu.Items.Select(Function(i) "<option" & If(i.Text = FilterFunction, " selected", "") & ">" & i.Text & "</option>")) & "</select>"}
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

Public Class GridFilterMenu
    Inherits Panel
    Public ReadOnly Property Items As New List(Of RadMenuItem)

    Public Sub New()
        For Each name In "NoFilter Contains DoesNotContain StartsWith EndsWith EqualTo NotEqualTo GreaterThan LessThan GreaterThanOrEqualTo LessThanOrEqualTo IsEmpty IsNull".Split(" "c)
            Items.Add(New RadMenuItem With {.Text = name})
        Next
    End Sub
End Class

Public Class GridItem
    Inherits TableRow
    Implements INamingContainer

    Public ReadOnly Property ItemType As GridItemType
    Public ReadOnly Property ItemIndex As Integer
    Public ReadOnly Property DataItem As Object

    Public Sub New(type As GridItemType, id As String, Optional index As Integer = -1, Optional data As Object = Nothing)
        ItemType = type
        Me.ID = id
        ItemIndex = index
        DataItem = data
    End Sub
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
            ' In this stub, a name that no column has gives index -1 + 1 = 0, so it returns the
            ' expand cell instead of failing. Telerik's grid throws when no cell is bound to the
            ' column name.
            Return Cells(OwnerTableView.Columns.FindIndex(Function(c) c.UniqueName = uniqueName) + 1)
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
