' 002: events of 主订单.
Imports Foxtable
Imports Xunit

Public Class OrderTests
    <Fact>
    Public Sub CustomerMustExistButMayBeCleared()
        Dim s As New Session
        s.Seed()
        Dim output = s.Run("node 导航 导航树 订单管理", "add 主订单", "edit 主订单 0 客户名称 张三", "edit 主订单 0 客户名称 李四")
        ' An unknown customer is refused with a message, and the previous value is kept.
        Assert.Contains("[MessageBox] : 客户管理里面无此: 李四", output)
        ' Program runs the whole program on a script of newline-separated commands, and the same
        ' message appears there.
        Assert.Contains("[MessageBox] : 客户管理里面无此: 李四", Session.Program("node 导航 导航树 订单管理" & vbLf & "add 主订单" & vbLf & "edit 主订单 0 客户名称 李四" & vbLf))
        Assert.Equal("张三", Tables("主订单").Rows(0)("客户名称"))
        ' An empty value is accepted and leaves the column null.
        s.Run("edit 主订单 0 客户名称")
        Assert.True(Tables("主订单").Rows(0).IsNull("客户名称"))
    End Sub

    <Fact>
    Public Sub DeletingAnOrderRemovesItsLines()
        Dim s As New Session
        s.SeedOrder()
        ' The range selects only the first order, which is deleted together with its lines before
        ' saving.
        s.Run("add 主订单", "save 主订单", "range 主订单 0 0", "click 主订单 主订单删除后保存", "save 主订单")
        Assert.Equal("000002", s.Stored("主订单").Single()("订单号"))
        Assert.Empty(s.Stored("订单明细"))
        ' The order-number dropdown is rebuilt from the orders that remain.
        Assert.Equal("000002", Forms("主订单").Controls("ComboBox1").ComboList)
    End Sub

    <Fact>
    Public Sub OrderNumberCannotBeEdited()
        Dim s As New Session
        Dim output = s.Run("node 导航 导航树 订单管理", "add 主订单", "edit 主订单 0 订单号 X")
        ' The refusal names the column, and the generated number stays in place.
        Assert.Contains("[Refused] 订单号", output)
        Assert.Equal("000001", Tables("主订单").Rows(0)("订单号"))
    End Sub

    <Fact>
    Public Sub AddedOrderIsStoredWithItsNumberAndDate()
        Dim s As New Session
        s.Run("node 导航 导航树 订单管理", "add 主订单", "add 主订单")
        ' Order numbers are six digits, counting up from 000001.
        Assert.Equal({"000001", "000002"}, s.Stored("主订单").Select(Function(r) CStr(r("订单号"))))
        Assert.Equal(Date.Today, s.Stored("主订单")(0)("建单日期"))
    End Sub

    <Fact>
    Public Sub MovingToAnOrderShowsItAndLoadsItsLines()
        Dim s As New Session
        s.SeedOrder()
        s.Run("add 主订单", "select 主订单 0")
        Dim ddh = Forms("主订单").Controls("ddh")
        Assert.Equal("当前订单号:000001     客户名称:张三", ddh.Text)
        Dim first = ddh.ForeColor
        Assert.Single(DataTables("订单明细").DataRows)
        s.Run("select 主订单 1")
        ' The label colour changes from one order to the next, and the second order has no lines
        ' to load.
        Assert.NotEqual(first, ddh.ForeColor)
        Assert.Empty(DataTables("订单明细").DataRows)
        s.Run("delete 主订单 1", "delete 主订单 0")
        ' With no orders left the label is cleared and no lines remain loaded.
        Assert.Equal("", ddh.Text)
        Assert.Empty(DataTables("订单明细").DataRows)
    End Sub
End Class
