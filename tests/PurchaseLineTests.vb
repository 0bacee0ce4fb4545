' 005: events of 采购明细.
Imports Foxtable
Imports Xunit

Public Class PurchaseLineTests
    ''' <summary>Seed, purchase order 000001 with one line of 蔬菜\白菜\斤.</summary>
    Private Function WithLine() As Session
        Dim s As New Session
        s.Seed()
        ' The navigation node opens purchase management, where a purchase order and one 蔬菜\白菜\斤
        ' line are added.
        s.Run("node 导航 导航树 采购单管理", "add 采购单", "add 采购明细",
              "edit 采购明细 0 商品类别 蔬菜", "edit 采购明细 0 商品名称 白菜", "edit 采购明细 0 商品单位 斤")
        Return s
    End Function

    <Fact>
    Public Sub SupplierMustExist()
        Dim s = WithLine()
        Assert.Contains("供应商管理里面无此: 张三", s.Run("edit 采购明细 0 供应商 张三"))
        ' A customer name is not a supplier, so it is refused and the column stays null.
        Assert.True(Tables("采购明细").Rows(0).IsNull("供应商"))
        s.Run("edit 采购明细 0 供应商 老王")
        Assert.Equal("老王", Tables("采购明细").Rows(0)("供应商"))
    End Sub

    <Fact>
    Public Sub ChangedPurchasePriceIsLoggedUnderTheSupplier()
        Dim s = WithLine()
        s.Run("edit 采购明细 0 供应商 老王", "save 采购明细", "edit 采购明细 0 采购单价 8", "save 采购明细")
        ' The first saved price change logs one row under the supplier.
        Assert.Single(s.Stored("价格历史", "客户名称='老王'"))
        s.Run("edit 采购明细 0 采购单价 9", "save 采购明细")
        Assert.Equal(9.0, s.Stored("价格历史", "客户名称='老王'", "价格 desc")(0)("价格"))
        ' Each saved change of purchase price adds its own row, so there are two after 8 and 9.
        Assert.Equal(2, s.Stored("价格历史", "客户名称='老王'").Count)
    End Sub

    <Fact>
    Public Sub SupplierGivesThePriceAndQuantityTheTotal()
        Dim s = WithLine()
        s.Run("edit 采购明细 0 实采购数 10")
        ' With no price yet, a quantity of 10 gives a total of 0.
        Assert.Equal(0.0, Tables("采购明细").Rows(0)("总金额"))
        s.Run("edit 采购明细 0 供应商 老王")
        Assert.Equal(8.0, Tables("采购明细").Rows(0)("采购单价"))
        ' Choosing the supplier fills in its price of 8, making the total 10 × 8 = 80.
        Assert.Equal(80.0, Tables("采购明细").Rows(0)("总金额"))
        s.Run("edit 采购明细 0 供应商")
        Assert.Equal(0.0, Tables("采购明细").Rows(0)("采购单价"))
        ' Clearing the supplier resets the price to 0, but the total keeps 80.
        Assert.Equal(80.0, Tables("采购明细").Rows(0)("总金额"))
    End Sub

    <Fact>
    Public Sub LineNeedsACurrentPurchaseOrder()
        Dim s As New Session
        ' With no current purchase order the add is refused with a message, and no row appears.
        Assert.Contains("请先建立 采购单", s.Run("add 采购明细"))
        Assert.Empty(Tables("采购明细").Rows)
        s.Run("add 采购单", "add 采购明细")
        Assert.Single(Tables("采购明细").Rows)
    End Sub

    <Fact>
    Public Sub ClickingALineShowsItsHistoryAndLinks()
        Dim s As New Session
        s.SeedOrder()
        s.Run("edit 订单明细 0 预定数量 10", "save 订单明细", "tick 主订单 0 on", "click 主订单 打开采购单打印", "click 汇总打印 Button1",
              "edit 采购明细 0 供应商 老王", "save 采购明细", "add 采购明细", "open 历史价格", "select 采购明细 1", "select 采购明细 0")
        Assert.Equal("供应商名称:老王", Forms("历史价格").Controls("t1").Text)
        Assert.Equal(8.0, Tables("价格历史").Rows.Single()("价格"))
        Dim link = Tables("记录明细键").Rows.Single()
        Assert.Equal("张三", link("客户名称"))
        ' The link row leads back to the customer's order line, with its quantity of 10 as text.
        Assert.Equal("10", link("预定数量"))
    End Sub
End Class
