' 003: events of 商品管理.
Imports Foxtable
Imports Xunit

Public Class ProductTests
    <Fact>
    Public Sub DuplicateProductIsRefused()
        Dim s As New Session
        s.Seed()
        s.Run("add 商品管理", "edit 商品管理 1 商品类别 蔬菜", "edit 商品管理 1 商品名称 白菜")
        ' Filling the unit so that category, name and unit match another loaded row is refused,
        ' and the unit stays null.
        Assert.Contains("表里已存在: 蔬菜\白菜\斤", s.Run("edit 商品管理 1 商品单位 斤"))
        Assert.True(Tables("商品管理").Rows(1).IsNull("商品单位"))
        ' Rows that are not loaded are found in the database.
        DataTables("商品管理").LoadFilter = "商品名称 <> '白菜'"
        DataTables("商品管理").Load()
        Assert.Contains("数据库已存在", s.Run("add 商品管理", "edit 商品管理 0 商品类别 蔬菜", "edit 商品管理 0 商品名称 白菜", "edit 商品管理 0 商品单位 斤"))
        ' A different unit makes the combination unique, so no message appears.
        Assert.DoesNotContain("MessageBox", s.Run("edit 商品管理 0 商品单位 箱"))
    End Sub

    <Fact>
    Public Sub SavedPricesAreWrittenToHistory()
        Dim s As New Session
        s.Seed()
        Assert.Equal(2, s.Stored("价格历史").Count)
        s.Run("edit 商品管理 0 质保期 3天", "save 商品管理")
        ' Changing a non-price column adds no history row.
        Assert.Equal(2, s.Stored("价格历史").Count)
        s.Run("edit 商品管理 0 张三 13", "save 商品管理", "edit 商品管理 0 张三 0", "save 商品管理")
        Assert.Equal(13.0, s.Stored("价格历史", "客户名称='张三'", "价格 desc")(0)("价格"))
        ' Setting 13 adds one row; setting the price back to 0 adds none, so the count reaches 3.
        Assert.Equal(3, s.Stored("价格历史").Count)
        s.Run("click 商品管理 供应商列", "click 商品管理 供应商列", "edit 商品管理 0 老王 9", "save 商品管理")
        ' After two clicks on 供应商列, the supplier price edit adds no history row.
        Assert.Equal(3, s.Stored("价格历史").Count)
    End Sub

    <Fact>
    Public Sub NewProductStartsAtZero()
        Dim s As New Session
        s.Seed()
        s.Run("add 商品管理")
        Dim r = Tables("商品管理").Rows(1)
        Assert.Equal(0.0, r("张三"))
        Assert.Equal(0.0, r("老王"))
        Assert.Equal("0", r("质保期"))
        ' A new product gets 0 in the price columns and the text "0" in 质保期, while its name stays
        ' empty.
        Assert.True(r.IsNull("商品名称"))
    End Sub

    <Fact>
    Public Sub ClickingAPriceShowsItsHistory()
        Dim s As New Session
        s.Seed()
        s.Run("edit 商品管理 0 张三 13", "save 商品管理", "open 历史价格", "select 商品管理 0 张三")
        ' The history lists the newest price first.
        Assert.Equal({13.0, 12.5}, Tables("价格历史").Rows.Select(Function(r) CDbl(r("价格"))))
        Assert.Equal("客户名称:张三", Forms("历史价格").Controls("t1").Text)
        Assert.Equal("商品:蔬菜\白菜\斤", Forms("历史价格").Controls("t2").Text)
        s.Run("select 商品管理 0 老王")
        Assert.Equal("供应商名称:老王", Forms("历史价格").Controls("t1").Text)
        Assert.Single(Tables("价格历史").Rows)
        s.Run("select 商品管理 0 商品名称")
        ' Selecting a non-price column clears the history view.
        Assert.Empty(Tables("价格历史").Rows)
    End Sub
End Class
