Namespace Passwordstate
    ' A grid's page size saved for the user, the grid and the screen resolution: "0" is all records.
    Public Class GridSetting
        Public Shared Sub LoadGridSettings(gridName As String, screenResolution As String, grid As Telerik.Web.UI.RadGrid)
            ' A Nothing resolution is looked up as "", the same way SaveGridSettings stores it, so
            ' the two match.
            Dim saved = Common.Query("SELECT GridSize FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2", HttpContext.Current.Session("UserID"), gridName, If(screenResolution, ""))
            If saved.Rows.Count = 0 Then Return
            ' Only the first row is read; SaveGridSettings deletes before it inserts, which keeps
            ' at most one row per user, grid and resolution.
            Dim size As String = saved.Rows(0)("GridSize")
            grid.AllowPaging = size <> "0"
            ' "30" turns paging on with 30 rows a page, "0" turns paging off so every row shows,
            ' and a non-numeric size throws InvalidCastException here.
            If grid.AllowPaging Then grid.PageSize = size
        End Sub

        Public Shared Sub SaveGridSettings(gridName As String, screenResolution As String, grid As Telerik.Web.UI.RadGrid, size As String)
            Common.Query("DELETE FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2; INSERT INTO GridSettings (UserID, GridName, ScreenResolution, GridSize) VALUES (@p0, @p1, @p2, @p3)", HttpContext.Current.Session("UserID"), gridName, If(screenResolution, ""), size)
        End Sub
    End Class
End Namespace
