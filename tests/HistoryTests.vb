' 009: events of 价格历史.
Imports Foxtable
Imports Xunit

Public Class HistoryTests
    <Fact>
    Public Sub DeletedHistoryRowLeavesTheDatabaseAtOnce()
        Dim s As New Session
        s.Seed()
        ' Deleting a loaded history row removes it from the database without a save.
        s.Run("select 商品管理 0 张三", "delete 价格历史 0")
        Assert.Empty(s.Stored("价格历史", "客户名称='张三'"))
        s.Run("add 价格历史", "delete 价格历史 0")
        ' A new, unsaved row deleted at once leaves the one stored row and an empty table.
        Assert.Single(s.Stored("价格历史"))
        Assert.Empty(Tables("价格历史").Rows)
    End Sub

    <Fact>
    Public Sub LoadingHistoryRedrawsTheChart()
        Dim s As New Session
        s.Seed()
        s.Run("edit 商品管理 0 张三 13", "save 商品管理", "select 商品管理 0 张三")
        Dim chart As WinForm.Chart = Forms("历史价格").Controls("Chart1")
        ' Selecting a price cell while the chart form is closed leaves the chart empty.
        Assert.Empty(chart.SeriesList)
        s.Run("open 历史价格", "select 商品管理 0 张三")
        Dim line = chart.SeriesList.Single()
        Assert.Equal(Drawing.Color.Red, line.LineColor)
        Assert.Equal(2, line.Length)
        ' The newest point sits at 1: 13 is at X = 1 and the older 12.5 at X = 2.
        Assert.Equal({2.0, 1.0}, {line.X(0), line.X(1)})
        Assert.Equal({12.5, 13.0}, {line.Y(0), line.Y(1)})
        Assert.Equal(3, chart.AxisX.Labels.Count)
    End Sub
End Class
