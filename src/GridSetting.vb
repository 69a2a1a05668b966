Imports System.Web
Imports Telerik.Web.UI

''' <summary>A grid's layout (its page size, or "0" for all rows) for the signed-in user and screen resolution.</summary>
Public Class GridSetting

    ''' <summary>
    ''' INSERT OR REPLACE overwrites an earlier value only where a unique constraint covers UserID,
    ''' GridName and ScreenResolution; without one, each save adds a row and LoadGridSettings
    ''' applies them all in turn.
    ''' </summary>
    Public Shared Sub SaveGridSettings(GridName As String, ScreenResolution As String, Grid As RadGrid, Value As String)
        Database.Execute("INSERT OR REPLACE INTO GridSettings (UserID, GridName, ScreenResolution, Value) VALUES (@UserID, @GridName, @ScreenResolution, @Value)",
                         "@UserID", HttpContext.Current.Session("UserID"), "@GridName", GridName, "@ScreenResolution", ScreenResolution, "@Value", Value)
    End Sub

    ''' <summary>
    ''' "0" turns paging off, and any other value turns it on with that page size, so "25" gives 25
    ''' rows a page. With no stored row, the grid keeps its own settings, and a value that is not a
    ''' number makes CInt throw.
    ''' </summary>
    Public Shared Sub LoadGridSettings(GridName As String, ScreenResolution As String, Grid As RadGrid)
        For Each Row As DataRow In Database.Query("SELECT Value FROM GridSettings WHERE UserID = @UserID AND GridName = @GridName AND ScreenResolution = @ScreenResolution",
                                                  "@UserID", HttpContext.Current.Session("UserID"), "@GridName", GridName, "@ScreenResolution", ScreenResolution).Rows
            Grid.AllowPaging = Row("Value").ToString <> "0"
            If Grid.AllowPaging Then Grid.PageSize = CInt(Row("Value"))
        Next
    End Sub

End Class
