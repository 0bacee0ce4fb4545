' 006: form events, through the controls Project.xml binds them to.
Imports System.IO
Imports Foxtable
Imports Xunit

Public Class FormTests
    <Fact>
    Public Sub NavigationOpensFormsAndSetsMainTable()
        Dim s As New Session
        s.Run("node 导航 导航树 商品管理")
        Assert.True(Forms("商品管理").Opened)
        Assert.Equal("商品管理", MainTable.Name)
        Assert.All(Tables, Sub(t) Assert.True(t.ListMode))
        Assert.Equal(Drawing.Color.Moccasin, DataTables("主订单").SysStyles("CurrentRow").BackColor)
        s.Run("node 导航 导航树 历史价格")
        Assert.True(Forms("历史价格").Opened)
        ' Choosing the node of a form that is already open closes it, so the same node toggles the
        ' form.
        s.Run("node 导航 导航树 历史价格")
        Assert.False(Forms("历史价格").Opened)
    End Sub

    <Fact>
    Public Sub SaveButtons()
        Dim s As New Session
        s.Seed()
        ' Each save button writes its own table to the store; after the order is saved, 订单保存刷新下拉
        ' also refills ComboBox1 with its number 000001.
        s.Run("node 导航 导航树 订单管理", "add 主订单", "edit 主订单 0 客户名称 张三", "click 主订单 订单保存刷新下拉",
              "add 用户管理", "edit 用户管理 0 用户名 admin", "click 用户管理 用户管理保存",
              "edit 商品管理 0 质保期 7天", "click 商品管理 商品管理保存",
              "add 采购单", "add 采购明细", "edit 采购明细 0 商品名称 白菜", "click 采购单 采购单保存")
        Assert.Equal("张三", s.Stored("主订单").Single()("客户名称"))
        Assert.Equal("000001", Forms("主订单").Controls("ComboBox1").ComboList)
        Assert.Single(s.Stored("用户管理"))
        Assert.Equal("7天", s.Stored("商品管理").Single()("质保期"))
        Assert.Equal("白菜", s.Stored("采购明细").Single()("商品名称"))
    End Sub

    <Fact>
    Public Sub CheckBoxesWhileOpenAndTicking()
        Dim s As New Session
        s.Run("add 主订单", "add 主订单", "add 采购单", "node 导航 导航树 订单管理", "click 主订单 主订单全选")
        Assert.True(Tables("主订单").ShowCheckBox)
        Assert.Equal(2, Tables("主订单").GetCheckedRows().Count)
        ' With row 0 unticked and row 1 ticked, 反选 inverts both, giving row 0 ticked and row 1
        ' not.
        s.Run("tick 主订单 0 off", "click 主订单 主订单反选")
        Assert.True(Tables("主订单").Rows(0).Checked)
        Assert.False(Tables("主订单").Rows(1).Checked)
        ' Closing 主订单 turns its check boxes off; on 采购单, 全选 then 反选 leaves no row checked.
        s.Run("close 主订单", "open 采购单", "click 采购单 采购单全选", "click 采购单 采购单反选")
        Assert.False(Tables("主订单").ShowCheckBox)
        Assert.True(Tables("采购单").ShowCheckBox)
        Assert.Empty(Tables("采购单").GetCheckedRows())
    End Sub

    <Fact>
    Public Sub OrderFormFillsItsCombos()
        Dim s As New Session
        s.Seed()
        s.Run("add 主订单", "add 主订单", "open 主订单")
        ' ComboBox1 lists order numbers newest first, ComboBox2 the seeded customer and ComboBox3
        ' today's date as yyyy-MM-dd.
        Assert.Equal("000002|000001", Forms("主订单").Controls("ComboBox1").ComboList)
        Assert.Equal("张三", Forms("主订单").Controls("ComboBox2").ComboList)
        Assert.Equal(Format(Date.Today, "yyyy-MM-dd"), Forms("主订单").Controls("ComboBox3").ComboList)
    End Sub

    <Fact>
    Public Sub PurchaseFormPreparesItsGrids()
        Dim s As New Session
        s.Seed()
        ' Supplier 老李 is saved with 合作中 False, so the 供应商 combo of 采购明细 lists only the seeded 老王.
        s.Run("add 供应商管理", "edit 供应商管理 1 客户名称 老李", "edit 供应商管理 1 合作中 False", "save 供应商管理", "add 采购单", "open 采购单")
        Assert.Equal("000001", Forms("采购单").Controls("ComboBox1").ComboList)
        Assert.Equal(Format(Date.Today, "yyyy-MM-dd"), Forms("采购单").Controls("ComboBox2").ComboList)
        Dim cols = Tables("记录明细键").Cols
        Assert.Equal({"订单号", "客户名称", "建单日期"}, {cols(0).Name, cols(1).Name, cols(2).Name})
        Assert.Equal({"实际数量", "送货备注"}, cols.Where(Function(c) c.AllowEdit).Select(Function(c) c.Name).Take(2))
        Assert.False(cols("客户备注").AllowEdit)
        Assert.Equal("老王", Tables("采购明细").Cols("供应商").ComboList)
    End Sub

    <Fact>
    Public Sub ProductPickerTree()
        Dim s As New Session
        s.SeedOrder()
        s.Run("close 批量选择", "open 批量选择")
        Assert.Contains("数据已经用完", s.Run("close 批量选择", "open 批量选择"))
        Assert.False(Forms("批量选择").Opened)
        ' Two 萝卜 rows that differ only in unit give the tree one 蔬菜\萝卜 node with a leaf for each
        ' unit.
        s.Run("add 商品管理", "edit 商品管理 1 商品类别 蔬菜", "edit 商品管理 1 商品名称 萝卜", "edit 商品管理 1 商品单位 斤",
              "add 商品管理", "edit 商品管理 2 商品类别 蔬菜", "edit 商品管理 2 商品名称 萝卜", "edit 商品管理 2 商品单位 箱", "save 商品管理",
              "open 批量选择")
        Dim tv As WinForm.TreeView = Forms("批量选择").Controls("TreeView1")
        Assert.Equal({"蔬菜", "蔬菜\萝卜", "蔬菜\萝卜\斤", "蔬菜\萝卜\箱"}, tv.AllNodes.Select(Function(n) n.FullName))
        ' 展开 with no node selected asks for one; after 蔬菜 is selected it expands every node.
        Assert.Contains("请点击需要展开的节点", s.Run("click 批量选择 展开"))
        s.Run("check 批量选择 TreeView1 蔬菜\萝卜 on", "node 批量选择 TreeView1 蔬菜", "click 批量选择 展开")
        ' The count 2 equals the two unit nodes under the ticked 蔬菜\萝卜, and unticking 箱 brings it
        ' to 1.
        Assert.Equal("当前选中: 2 个", Forms("批量选择").Controls("Label1").Text)
        Assert.True(tv.AllNodes.All(Function(n) n.Expanded))
        s.Run("check 批量选择 TreeView1 蔬菜\萝卜\箱 off")
        Assert.Equal("当前选中: 1 个", Forms("批量选择").Controls("Label1").Text)
    End Sub

    <Fact>
    Public Sub ConfirmedProductsBecomeLines()
        Dim s As New Session
        s.SeedOrder()
        Dim line = s.Stored("订单明细").Single()
        Assert.Equal({"000001", "白菜", "12.5", "0"}, {line("订单号"), line("商品名称"), CStr(line("商品单价")), line("质保期")})
        Dim tv As WinForm.TreeView = Forms("批量选择").Controls("TreeView1")
        ' With 白菜 already on the order, no unit-level node is left in the picker tree.
        Assert.DoesNotContain(tv.AllNodes, Function(n) n.Level = 2)
        s.Run("close 批量选择", "add 商品管理", "edit 商品管理 1 商品类别 蔬菜", "edit 商品管理 1 商品名称 萝卜", "edit 商品管理 1 商品单位 斤",
              "save 商品管理", "open 批量选择", "edit 商品管理 1 商品单位 箱", "save 商品管理", "check 批量选择 TreeView1 蔬菜 on", "click 批量选择 批量添加明细")
        Assert.Single(s.Stored("订单明细"))
        ' Two purchase orders exist when 确认生成 runs, and the 白菜 line goes to 000002, the later one.
        s.Run("node 导航 导航树 采购单管理", "add 采购单", "add 采购单", "open 生成采购单选择", "check 生成采购单选择 TreeView1 蔬菜 on", "click 生成采购单选择 确认生成")
        Assert.Equal("000002", s.Stored("采购明细", "商品名称='白菜'").Single()("采购单号"))
    End Sub

    <Fact>
    Public Sub DeleteAndSaveButtons()
        Dim s As New Session
        s.Seed()
        ' Answering No to the delete confirmation keeps both stored price rows; the second delete
        ' has no scripted answer and removes one.
        s.Run("select 商品管理 0 张三", "select 价格历史 0", "answer No", "click 历史价格 价格历史删除")
        Assert.Equal(2, s.Stored("价格历史").Count)
        s.Run("select 价格历史 0", "click 历史价格 价格历史删除")
        Assert.Single(s.Stored("价格历史"))
        ' 增加后保存 stores a blank product, then the seeded row 0 is deleted, so the one product left
        ' has no name.
        s.Run("node 导航 导航树 商品管理", "click 商品管理 商品管理增加后保存", "select 商品管理 0", "click 商品管理 商品管理删除后保存", "save 商品管理")
        Assert.True(s.Stored("商品管理").Single().IsNull("商品名称"))
        s.Run("add 采购单", "add 采购明细", "save 采购明细", "select 采购明细 0", "click 采购单 采购明细删除后保存", "save 采购明细",
              "select 采购单 0", "click 采购单 采购单删除后保存", "save 采购单")
        Assert.Empty(s.Stored("采购明细"))
        Assert.Empty(s.Stored("采购单"))
    End Sub

    <Fact>
    Public Sub DeletingCustomersAndSuppliersRefreshesProducts()
        Dim s As New Session
        s.Seed()
        ' 李四 is saved as not cooperating, so its price column is hidden and the order's customer
        ' combo lists only 张三.
        s.Run("add 客户管理", "edit 客户管理 1 客户名称 李四", "edit 客户管理 1 合作中 False", "save 客户管理",
              "click 客户管理 刷新商品管理")
        Assert.False(Tables("商品管理").Cols("李四").Visible)
        Assert.Equal("张三", Tables("主订单").Cols("客户名称").ComboList)
        ' Deleting a customer or supplier drops its price column from 商品管理, and deleting 张三 also
        ' empties the order's customer combo.
        s.Run("select 客户管理 0", "click 客户管理 删除客户")
        Assert.False(DataTables("商品管理").DataCols.Contains("张三"))
        Assert.Equal("", Tables("主订单").Cols("客户名称").ComboList)
        s.Run("select 供应商管理 0", "click 供应商管理 删除供应商")
        Assert.False(DataTables("商品管理").DataCols.Contains("老王"))
        ' Setting 李四 back to cooperating and refreshing shows its column again and puts it in the
        ' customer combo; the new supplier 老李 fills the purchase line's supplier combo.
        s.Run("edit 客户管理 0 合作中 True", "click 客户管理 客户删除后刷新", "add 供应商管理", "edit 供应商管理 0 客户名称 老李",
              "click 供应商管理 供应商删除后刷新")
        Assert.True(Tables("商品管理").Cols("李四").Visible)
        Assert.Equal("李四", Tables("主订单").Cols("客户名称").ComboList)
        Assert.Equal("老李", Tables("采购明细").Cols("供应商").ComboList)
        ' A customer saved without a name has no price column.
        Assert.DoesNotContain("[Error]", s.Run("add 客户管理", "save 客户管理", "click 客户管理 刷新商品管理"))
    End Sub

    <Fact>
    Public Sub PriceColumnCheckBoxes()
        Dim s As New Session
        s.Seed()
        ' The first press of 客户列 shows the cooperating customer 张三 but not the inactive 李四; the
        ' second press hides 张三 again.
        s.Run("add 客户管理", "edit 客户管理 1 客户名称 李四", "edit 客户管理 1 合作中 False", "save 客户管理", "click 客户管理 刷新商品管理",
              "click 商品管理 客户列")
        Assert.True(Tables("商品管理").Cols("张三").Visible)
        Assert.False(Tables("商品管理").Cols("李四").Visible)
        s.Run("click 商品管理 客户列", "click 商品管理 供应商列", "click 商品管理 供应商列")
        Assert.False(Tables("商品管理").Cols("张三").Visible)
        Assert.False(Tables("商品管理").Cols("老王").Visible)
    End Sub

    <Fact>
    Public Sub SummaryPrintForm()
        Dim s As New Session
        s.SeedOrder()
        ' The order line gets a booked quantity and the order is ticked before 打开送货单打印 relabels
        ' the shared print form for delivery notes.
        s.Run("edit 订单明细 0 预定数量 10", "save 订单明细", "tick 主订单 0 on", "click 主订单 打开送货单打印")
        Assert.Equal("打印送货单", Forms("汇总打印").Controls("ganma").Text)
        Assert.Equal("生成送货单(EXCEL)", Forms("汇总打印").Controls("Button1").Text)
        ' In delivery mode Button1 starts an outside process and 打印预览2 opens a print preview.
        Assert.Contains("[Process]", s.Run("click 汇总打印 Button1"))
        Assert.Contains("[PrintPreview]", s.Run("click 汇总打印 打印预览2"))
        ' Opened through 打开采购单打印, the same form's Button1 instead stores one purchase order,
        ' closes itself and opens 采购单 as the main table.
        s.Run("click 主订单 打开采购单打印")
        Assert.Equal("生成采购单", Forms("汇总打印").Controls("Button1").Text)
        s.Run("click 汇总打印 Button1")
        Assert.Single(s.Stored("采购单"))
        Assert.False(Forms("汇总打印").Opened)
        Assert.True(Forms("采购单").Opened)
        Assert.Equal("采购单", MainTable.Name)
        ' Exporting the ticked purchase order writes Reports/000001.xls, named by its number, and
        ' closes the 采购单 form.
        s.Run("tick 采购单 0 on", "click 采购单 导出采购单EXCEL")
        Assert.True(File.Exists(Path.Combine(s.Folder, "Project", "Reports", "000001.xls")))
        Assert.False(Forms("采购单").Opened)
        Assert.Contains("数据已经用完", s.Run("click 采购单 打开生成采购单选择"))
    End Sub

    <Fact>
    Public Sub RowButtonsReadOnlyFrozenAndLogin()
        Dim s As New Session
        ' 新增行3 runs twice, once with row 0 selected, and 删除行 then leaves the 用户管理 grid with a
        ' single row.
        s.Run("node 导航 导航树 订单管理", "click 主订单 新增行1", "node 导航 导航树 采购单管理", "click 采购单 新增行2",
              "node 导航 导航树 用户管理", "click 用户管理 新增行3", "select 用户管理 0", "click 用户管理 新增行3", "click 用户管理 删除行")
        Assert.Single(s.Stored("主订单"))
        Assert.Single(s.Stored("采购单"))
        Assert.Single(Tables("用户管理").Rows)
        s.Run("open 商品管理")
        Assert.Equal(4, Tables("商品管理").Cols.Frozen)
        ' A saved user name in ProjectConfig.txt fills the login name box and makes it read-only
        ' when clicked.
        File.WriteAllText(Path.Combine(s.Folder, "Project", "ProjectConfig.txt"), "name=admin" & vbLf)
        s.Run("open 登录窗口", "click 登录窗口 name")
        Assert.Equal("admin", Forms("登录窗口").Controls("name").Value)
        Assert.Equal(BooleanEnum.True, Forms("登录窗口").Controls("name").ReadOnly)
        ' Session.Program runs a whole script; 退出系统 exits, so the following show 导航 never prints
        ' the form.
        Dim output = Session.Program("click 导航 退出系统" & vbLf & "show 导航" & vbLf)
        Assert.Contains("[Exit]", output)
        Assert.DoesNotContain("[Form 导航]", output)
    End Sub
End Class
