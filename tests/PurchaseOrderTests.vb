' 001: events of 采购单.
Imports Foxtable
Imports Xunit

Public Class PurchaseOrderTests
    ''' <summary>An order of 张三 ticked and turned into purchase order 000001.</summary>
    Private Function Generated() As Session
        Dim s As New Session
        s.SeedOrder()
        ' Button1 on 汇总打印 generates purchase order 000001 from the ticked order with quantity 10.
        s.Run("edit 订单明细 0 预定数量 10", "save 订单明细", "tick 主订单 0 on", "click 主订单 打开采购单打印", "click 汇总打印 Button1")
        Return s
    End Function

    <Fact>
    Public Sub DeletingAPurchaseOrderRemovesItsLinesAndLinks()
        Dim s = Generated()
        Assert.Single(s.Stored("采购明细"))
        s.Run("delete 采购单 0")
        Assert.Empty(s.Stored("采购单"))
        Assert.Empty(s.Stored("采购明细"))
        ' Deleting the purchase order also removes its lines and link rows from the database.
        Assert.Empty(s.Stored("记录明细键"))
    End Sub

    <Fact>
    Public Sub AddedPurchaseOrderIsStoredWithItsNumber()
        Dim s As New Session
        s.Run("node 导航 导航树 采购单管理", "add 采购单")
        Assert.Equal("000001", s.Stored("采购单")(0)("采购单号"))
        ' The new purchase order also becomes the current row.
        Assert.Equal("000001", Tables("采购单").Current("采购单号"))
    End Sub

    <Fact>
    Public Sub MovingToAPurchaseOrderLoadsAndRefreshesItsLines()
        Dim s = Generated()
        s.Run("add 采购单")
        ' A new, empty purchase order has no link rows loaded.
        Assert.Empty(DataTables("记录明细键").DataRows)
        s.Run("select 采购单 0")
        Dim link = Tables("记录明细键").Rows(0)
        Assert.Equal("张三", link("客户名称"))
        Assert.Equal("白菜", link("商品名称"))
        Assert.Equal("10", link("预定数量"))
        ' The link row shows the customer, product, quantity and date read from the source order
        ' line.
        Assert.Equal(Date.Today, CDate(link("建单日期")))
        Assert.Single(DataTables("采购明细").DataRows)
        ' A link whose order line is gone is skipped.
        s.Run("node 导航 导航树 订单管理", "click 主订单 查询", "select 订单明细 0", "click 主订单 订单明细删除后保存", "save 订单明细",
              "select 采购单 1", "select 采购单 0")
        ' Once the source order line is deleted and the purchase order is re-entered, its link row
        ' shows an empty customer.
        Assert.Equal("", Tables("记录明细键").Rows(0)("客户名称"))
        s.Run("delete 采购单 1", "delete 采购单 0")
        Assert.Empty(DataTables("采购明细").DataRows)
        ' Deleting both purchase orders leaves no lines or links loaded.
        Assert.Empty(DataTables("记录明细键").DataRows)
    End Sub
End Class
