' 004: events of 记录明细键.
Imports Foxtable
Imports Xunit

Public Class RecordTests
    ''' <summary>Two order lines, both in purchase order 000001, its links refreshed.</summary>
    Private Function Linked() As Session
        Dim s As New Session
        s.Seed()
        ' Adds a second 蔬菜 product, 萝卜, so checking the 蔬菜 node creates two order lines, with
        ' quantities 10 and 5.
        s.Run("add 商品管理", "edit 商品管理 1 商品类别 蔬菜", "edit 商品管理 1 商品名称 萝卜", "edit 商品管理 1 商品单位 斤",
              "edit 商品管理 1 张三 3", "save 商品管理",
              "node 导航 导航树 订单管理", "add 主订单", "edit 主订单 0 客户名称 张三", "save 主订单",
              "open 批量选择", "check 批量选择 TreeView1 蔬菜 on", "click 批量选择 批量添加明细",
              "edit 订单明细 0 预定数量 10", "edit 订单明细 1 预定数量 5", "save 订单明细", "tick 主订单 0 on", "click 主订单 打开采购单打印", "click 汇总打印 Button1", "click 采购单 采购单查询")
        Return s
    End Function

    <Fact>
    Public Sub SavedRecordLineWritesBackToTheOrderLine()
        Dim s = Linked()
        s.Run("edit 记录明细键 0 实际数量 4", "edit 记录明细键 0 送货备注 少一斤", "save 记录明细键")
        Dim line = s.Stored("订单明细", "商品名称='白菜'").Single()
        Assert.Equal(4.0, line("实际数量"))
        ' 4 actual units at 张三's 白菜 price of 12.5 from Seed gives 50.
        Assert.Equal(50.0, line("实际总价"))
        Assert.Equal("少一斤", line("送货备注"))
    End Sub

    <Fact>
    Public Sub ClickingARecordLineShowsItsHistory()
        Dim s = Linked()
        ' Selecting row 1 before row 0 checks that the history follows the latest selection.
        s.Run("open 历史价格", "select 记录明细键 1", "select 记录明细键 0")
        ' One history row, holding 张三's 白菜 price from Seed.
        Assert.Equal(12.5, Tables("价格历史").Rows.Single()("价格"))
        Assert.Equal("客户名称:张三", Forms("历史价格").Controls("t1").Text)
        Assert.Equal("商品:蔬菜\白菜\斤", Forms("历史价格").Controls("t2").Text)
        ' Index 5 is past both record lines, so the history should come back empty.
        s.Run("select 记录明细键 5")
        Assert.Empty(Tables("价格历史").Rows)
    End Sub
End Class
