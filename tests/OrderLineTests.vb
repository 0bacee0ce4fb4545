' 012: events of 订单明细.
Imports Foxtable
Imports Xunit

Public Class OrderLineTests
    <Fact>
    Public Sub ChangedUnitPriceIsLoggedUnderTheOrdersCustomer()
        Dim s As New Session
        s.SeedOrder()
        s.Run("edit 订单明细 0 预定数量 2", "save 订单明细")
        ' Saving a line whose quantity changed logs one price row under the customer of its order.
        Assert.Single(s.Stored("价格历史", "客户名称='张三'"))
        s.Run("edit 订单明细 0 商品单价 13", "save 订单明细")
        ' After the price is changed to 13 and saved, the highest logged price is 13.
        Assert.Equal(13.0, s.Stored("价格历史", "客户名称='张三'", "价格 desc")(0)("价格"))
        ' With its order deleted the new line has no order customer, yet its price edits still
        ' save.
        s.Run("delete 主订单 0", "add 订单明细", "edit 订单明细 0 商品单价 5", "save 订单明细", "edit 订单明细 0 商品单价 6", "save 订单明细")
        Assert.Equal(6.0, s.Stored("订单明细").Single()("商品单价"))
    End Sub

    <Fact>
    Public Sub NewLineGetsItsKey()
        Dim s As New Session
        s.Run("add 订单明细")
        Dim key As String = Tables("订单明细").Rows(0)("订单明细键")
        ' The key is the yyMMdd date followed by ten digits and three letters or digits.
        Assert.Matches("^" & Format(Date.Now, "yyMMdd") & "\d{10}[A-Za-z0-9]{3}$", key)
    End Sub

    <Fact>
    Public Sub ProductAndOrderColumnsCannotBeEdited()
        Dim s As New Session
        s.SeedOrder()
        For Each c In {"商品类别", "商品名称", "商品单位", "订单号"}
            ' Each product and order column is refused on edit, while the note column below is
            ' accepted.
            Assert.Contains("[Refused]", s.Run("edit 订单明细 0 " & c & " X"))
        Next
        Assert.DoesNotContain("[Refused]", s.Run("edit 订单明细 0 客户备注 X"))
    End Sub

    <Fact>
    Public Sub TotalsFollowPriceAndQuantities()
        Dim s As New Session
        s.SeedOrder()
        s.Run("edit 订单明细 0 预定数量 4", "edit 订单明细 0 实际数量 3")
        Dim r = Tables("订单明细").Rows(0)
        ' Quantities 4 and 3 at the seeded price of 12.5 give 50 and 37.5; at price 10 they become
        ' 40 and 30.
        Assert.Equal({50.0, 37.5}, {r("预定总价"), r("实际总价")})
        s.Run("edit 订单明细 0 商品单价 10")
        Assert.Equal({40.0, 30.0}, {r("预定总价"), r("实际总价")})
    End Sub

    <Fact>
    Public Sub MovingToALineShowsItsHistory()
        Dim s As New Session
        s.SeedOrder()
        s.Run("open 历史价格", "add 订单明细", "select 订单明细 0")
        ' Selecting the seeded line loads its customer's history, a single price of 12.5.
        Assert.Equal(12.5, Tables("价格历史").Rows.Single()("价格"))
        Assert.Equal("客户名称:张三", Forms("历史价格").Controls("t1").Text)
        s.Run("delete 订单明细 1", "delete 订单明细 0")
        ' Deleting both lines empties the history view.
        Assert.Empty(Tables("价格历史").Rows)
    End Sub
End Class
