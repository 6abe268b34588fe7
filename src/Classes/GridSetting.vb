Imports Telerik.Web.UI

Namespace Passwordstate
    ' a grid's page size and sort order, saved per signed-in user, grid and screen resolution
    Public Class GridSetting

        Public Shared Sub LoadGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As RadGrid)
            Dim Settings As DataTable = Common.Query("SELECT PageSize, SortExpression FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2",
                HttpContext.Current.Session("UserID"), GridName, ScreenResolution)
            ' With no saved row, the grid keeps the settings from its markup.
            If Settings.Rows.Count = 0 Then Return

            ' a page size of 0 means all records
            Grid.AllowPaging = Settings.Rows(0)("PageSize") <> 0
            ' PageSize is set only when paging is on, so a saved 0 leaves the grid's own page size
            ' as it was.
            If Grid.AllowPaging Then Grid.PageSize = Settings.Rows(0)("PageSize")
            Grid.MasterTableView.SortExpression = Settings.Rows(0)("SortExpression")
        End Sub

        Public Shared Sub SaveGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As RadGrid, ByVal PageSize As Integer)
            ' The delete and the insert run as one batch, so each user, grid and resolution keeps
            ' a single row. A grid with paging off is stored with page size 0, for example
            ' PageSize 25 with paging off saves 0, which LoadGridSettings reads back as paging
            ' off.
            Common.Query("DELETE FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2; " &
                "INSERT INTO GridSettings (UserID, GridName, ScreenResolution, PageSize, SortExpression) VALUES (@p0, @p1, @p2, @p3, @p4)",
                HttpContext.Current.Session("UserID"), GridName, ScreenResolution, If(Grid.AllowPaging, PageSize, 0), Grid.MasterTableView.SortExpression)
        End Sub

    End Class
End Namespace
