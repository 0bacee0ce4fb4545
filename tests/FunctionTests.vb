' 007: the project functions, called the way the forms call them.
Imports System.IO
Imports Foxtable
Imports Xunit

''' <summary>
''' Each test starts a fresh Session and drives project functions through Run's command strings. It
''' then checks the saved rows through Stored, or the loaded rows through the shared Tables.
''' </summary>
Public Class FunctionTests
    <Fact>
    Public Sub AddsARowOrDeletesTheSelectedRows()
        Dim s As New Session
        For Each name In {"a", "b", "c"}
            s.Run("call 删除保存操作 增加 用户管理")
            ' Rows.Count - 1 points at the row just added, so each new row gets the next name in
            ' turn.
            s.Run("edit 用户管理 " & Tables("用户管理").Rows.Count - 1 & " 用户名 " & name)
        Next
        ' The range selects rows 0 and 1. Deleting them and saving leaves only the third row,
        ' named c.
        s.Run("range 用户管理 0 1", "call 删除保存操作 删除 用户管理", "save 用户管理")
        Assert.Equal("c", s.Stored("用户管理").Single()("用户名"))
    End Sub

    <Fact>
    Public Sub QueryLoadsOrdersByNumberCustomerAndDate()
        Dim s As New Session
        s.Seed()
        ' Two orders are added and only the first gets a customer. After saving, the query with
        ' empty criteria loads both.
        s.Run("node 导航 导航树 订单管理", "add 主订单", "edit 主订单 0 客户名称 张三", "add 主订单", "save 主订单", "click 主订单 查询")
        Assert.Equal(2, Tables("主订单").Rows.Count)
        ' Part of the customer name plus today's date narrows the result to the first order, so
        ' the customer criterion must match part of the name.
        s.Run("text 主订单 ComboBox2 三", "text 主订单 ComboBox3 " & Format(Date.Today, "yyyy-MM-dd"), "click 主订单 查询")
        Assert.Equal("000001", Tables("主订单").Rows.Single()("订单号"))
        ' Adding order number 000002 as a criterion excludes the only match, which shows the
        ' criteria are combined.
        s.Run("text 主订单 ComboBox1 000002", "click 主订单 查询")
        Assert.Empty(Tables("主订单").Rows)
        ' With two boxes cleared and an old date set, nothing matches, since the orders were
        ' created today.
        s.Run("text 主订单 ComboBox1", "text 主订单 ComboBox2", "text 主订单 ComboBox3 2000-01-01", "click 主订单 查询")
        Assert.Empty(Tables("主订单").Rows)
    End Sub

    <Fact>
    Public Sub TickedOrdersBecomeAPurchaseOrder()
        Dim s As New Session
        s.SeedOrder()
        ' With nothing ticked the call returns 1; with the order ticked it returns 2.
        Assert.Contains("[Result] 1", s.Run("call 生成采购单"))
        Assert.Contains("[Result] 2", s.Run("tick 主订单 0 on", "call 生成采购单"))
        ' Two orders of the same customer each get one vegetable line, with quantities 10 and 5,
        ' and both are ticked before generating.
        s.Run("edit 订单明细 0 预定数量 10", "save 订单明细", "add 主订单", "edit 主订单 1 客户名称 张三",
              "close 批量选择", "open 批量选择", "check 批量选择 TreeView1 蔬菜 on", "click 批量选择 批量添加明细", "edit 订单明细 0 预定数量 5",
              "save 订单明细", "tick 主订单 0 on", "tick 主订单 1 on", "call 生成采购单")
        Assert.Equal("000001", s.Stored("采购单").Single()("采购单号"))
        Dim line = s.Stored("采购明细").Single()
        ' The two lines for the same product merge into one purchase line with 10 + 5 = 15 as its
        ' planned quantity.
        Assert.Equal({"000001", "白菜", "15"}, {line("采购单号"), line("商品名称"), CStr(line("预采购数"))})
        ' One link row is kept per source order line, so there are two here under purchase order
        ' 000001.
        Assert.Equal(2, s.Stored("记录明细键", "采购单号='000001'").Count)
    End Sub

    <Fact>
    Public Sub PrintPreviewOfTheTickedOrder()
        Dim s As New Session
        s.Seed()
        s.Run("edit 客户管理 0 联系人 小张", "edit 客户管理 0 联系电话 123", "save 客户管理", "node 导航 导航树 订单管理",
              "add 主订单", "add 主订单", "edit 主订单 1 客户名称 张三", "save 主订单",
              "open 批量选择", "check 批量选择 TreeView1 蔬菜 on", "click 批量选择 批量添加明细")
        ' With no order ticked the call only shows a message.
        Assert.Contains("[MessageBox] : 无....", s.Run("call 打印预览"))
        Dim output = s.Run("tick 主订单 1 on", "call 打印预览")
        ' The report for ticked order 000002 is written under Project/Reports and previewed as
        ' protected.
        Assert.Contains("[PrintPreview] " & Path.Combine(s.Folder, "Project", "Reports", "000002.xls") & " (protected)", output)
        ' Contact details edited on the customer record show up in the preview output.
        Assert.Contains("联系人=小张", output)
        Assert.Contains("联系电话=123", output)
        Assert.Contains("订单号=000002 商品类别=蔬菜 商品名称=白菜", output)
        ' Nothing from the unticked order 000001 appears.
        Assert.DoesNotContain("000001", output)
    End Sub

    <Fact>
    Public Sub DeliveryNotesAfterYes()
        Dim s As New Session
        s.SeedOrder()
        s.Run("add 主订单", "edit 主订单 1 客户名称 张三", "save 主订单", "tick 主订单 0 on", "tick 主订单 1 on")
        ' Answering No to the confirmation, which counts the two ticked orders, stops before any
        ' file is opened.
        Dim output = s.Run("answer No", "call 生成送货单")
        Assert.Contains("当前选中有: 2 个订单", output)
        Assert.DoesNotContain("[Process]", output)
        ' With no queued answer the call goes ahead. It writes one report per ticked order and
        ' opens 000002.xls.
        output = s.Run("call 生成送货单")
        Dim reports = Path.Combine(s.Folder, "Project", "Reports")
        Assert.Contains("[Process] 打开 " & Path.Combine(reports, "000002.xls"), output)
        Assert.Contains("联系人=", File.ReadAllText(Path.Combine(reports, "000001.xls")))
        Assert.Contains("商品名称=白菜", File.ReadAllText(Path.Combine(reports, "000001.xls")))
        ' The program itself: the real message box answered No, then Yes by default.
        Dim boxes = Session.Program("node 导航 导航树 订单管理" & vbLf & "add 主订单" & vbLf & "tick 主订单 0 on" & vbLf & "answer No" & vbLf &
            "call 生成送货单" & vbLf & "call 生成送货单" & vbLf).Split({"[MessageBox] 提示: 当前选中有: 1 个订单,是否继续?"}, StringSplitOptions.None)
        ' Splitting on the confirmation text gives three pieces when the box appears twice. Only
        ' the piece after the second box holds a process start.
        Assert.Equal(3, boxes.Length)
        Assert.DoesNotContain("[Process]", boxes(1))
        Assert.Contains("[Process]", boxes(2))
    End Sub

    <Fact>
    Public Sub PurchaseOrderReports()
        Dim s As New Session
        s.Run("add 采购单", "add 采购单", "tick 采购单 1 on")
        Dim output = s.Run("call 生成采购单导出EXCEL")
        Assert.Contains("[Process] 打开 " & Path.Combine(s.Folder, "Project", "Reports", "000002.xls"), output)
        ' Of the two purchase orders, only the ticked second one is exported and opened.
        Assert.DoesNotContain("000001.xls", output)
    End Sub

    <Fact>
    Public Sub PurchaseOrderQuery()
        Dim s As New Session
        s.Run("add 采购单", "add 采购单", "open 采购单", "text 采购单 ComboBox1 000002", "click 采购单 采购单查询")
        ' ComboBox1 filters by purchase order number.
        Assert.Equal("000002", Tables("采购单").Rows.Single()("采购单号"))
        s.Run("text 采购单 ComboBox1", "text 采购单 ComboBox2 " & Format(Date.Today, "yyyy-MM-dd"), "click 采购单 采购单查询")
        ' With the number cleared and today's date given, both purchase orders come back.
        Assert.Equal(2, Tables("采购单").Rows.Count)
    End Sub
End Class
