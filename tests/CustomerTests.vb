' 010: events of 客户管理 and 供应商管理.
Imports Foxtable
Imports Xunit

Public Class CustomerTests
    <Fact>
    Public Sub CustomerNameRules()
        Dim s As New Session
        s.Seed()
        s.Run("add 客户管理")
        ' Each of these names is refused with a message box and leaves the cell empty, so row 1 is
        ' still unnamed for the next step.
        For Each bad In {"质保期", "商品名称", "1号店", "A-B", "张三", "老王"}
            Assert.Contains("[MessageBox]", s.Run("edit 客户管理 1 客户名称 " & bad))
            Assert.True(Tables("客户管理").Rows(1).IsNull("客户名称"), bad)
        Next
        ' The name is typed with spaces around it, and the stored value is expected without them.
        s.Run("edit 客户管理 1 客户名称  李四 ")
        Assert.Equal("李四", Tables("客户管理").Rows(1)("客户名称"))
        Assert.Contains("不要直接清空客户名称", s.Run("edit 客户管理 1 客户名称"))
        Assert.Equal("李四", Tables("客户管理").Rows(1)("客户名称"))
        ' A second row given a name already in the table is refused as a duplicate.
        Assert.Contains("表里已存在客户", s.Run("add 客户管理", "edit 客户管理 2 客户名称 李四"))
    End Sub

    <Fact>
    Public Sub SavedCustomerGetsAPriceColumn()
        Dim s As New Session
        s.Seed()
        s.Run("add 客户管理", "edit 客户管理 1 客户名称 李四", "save 客户管理", "click 客户管理 刷新商品管理", "edit 商品管理 0 李四 12.5")
        Assert.Equal(12.5, Tables("商品管理").Rows(0)("李四"))
        ' The edited 12.5 is still unsaved, while the store holds 0 in the column created for the
        ' saved customer.
        Assert.Equal(0.0, s.Stored("商品管理").Single()("李四"))
        s.Run("edit 客户管理 1 客户名称 王五", "save 客户管理", "click 客户管理 刷新商品管理")
        Assert.True(DataTables("商品管理").DataCols.Contains("王五"))
        Assert.False(DataTables("商品管理").DataCols.Contains("李四"))
    End Sub

    <Fact>
    Public Sub NewCustomerIsActive()
        Dim s As New Session
        s.Run("add 供应商管理")
        Assert.True(Tables("供应商管理").Rows(0)("合作中"))
    End Sub

    <Fact>
    Public Sub DeletedCustomerLosesItsColumn()
        Dim s As New Session
        s.Seed()
        s.Run("delete 客户管理 0")
        Assert.Empty(s.Stored("客户管理"))
        Assert.DoesNotContain("张三", s.Run("sql 商品管理"))
    End Sub
End Class
