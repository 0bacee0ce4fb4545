' Handles the buttons, forms and tree events of an order and purchase system built on Foxtable
' tables such as 主订单, 订单明细, 采购单, 采购明细 and 商品管理. Navigation nodes open forms and set
' OO_00oOO.MainTable. The batch-selection handlers read MainTable later to decide whether checked
' products become 订单明细 rows, priced from a per-customer column in 商品管理, or 采购明细 rows tied to the
' current 采购单号. Before a tree is built, products already present in the detail table are filtered
' out. Customer and supplier handlers reload 商品管理, show or hide its per-name columns by the 合作中
' flag, and rebuild dependent combo lists. Deletes are passed to the shared function 删除保存操作 with
' an action word and a table name.
Option Compare Text

Imports Foxtable

Public Module UserCode

    ' 采购单 保存
    Public Sub 采购单保存_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Saves the header table first, then its detail table, then 记录明细键, in this fixed order.
        OO_00oOO.DataTables("采购单").Save()
        OO_00oOO.DataTables("采购明细").Save()
        OO_00oOO.DataTables("记录明细键").Save()
    End Sub

    Public Sub 未用按钮1_Click(ByVal e As Foxtable.ControlEventArgs)
    End Sub

    ' 主订单 显示复选框
    Public Sub 主订单显示复选框_FormOpened(ByVal e As Foxtable.FormEventArgs)
        ' Paired with the FormClosing handler below, so the check column of 主订单 shows only while
        ' this form is open. The 全选 and 反选 buttons set row.Checked, which is visible only then.
        OO_00oOO.Tables("主订单").ShowCheckBox = True
    End Sub

    ' 主订单 隐藏复选框
    Public Sub 主订单隐藏复选框_FormClosing(ByVal e As Foxtable.FormEventArgs)
        OO_00oOO.Tables("主订单").ShowCheckBox = False
    End Sub

    ' 用户管理 保存
    Public Sub 用户管理保存_Click(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.DataTables("用户管理").Save()
    End Sub

    ' 生成采购单 窗体打开时生成树结构
    Public Sub 采购明细选择_FormOpened(ByVal e As Foxtable.FormEventArgs)
        ' This query always uses the connection named db, while 批量选择 uses the project's first
        ' connection.
        Dim command As New Foxtable.SQLCommand
        command.ConnectionName = "db"
        command.CommandText = "select 商品类别,商品名称,商品单位 from {商品管理}" '从商品管理表调取菜单
        Dim dt As Foxtable.DataTable = command.ExecuteReader(False)
        Dim tv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1") '获取窗体中的treeview控件
        tv.Nodes.Clear()  '树清空

        '去除已在采购明细中的产品
        For Each r As Row In OO_00oOO.Tables("采购明细").Rows
            ' Removes every candidate row whose category, name and unit all match a product
            ' already in 采购明细. Single quotes are doubled for the filter, so a name like O'Neil
            ' becomes O''Neil. The & "" turns a null cell into an empty string.
            dt.DeleteFor("商品类别='" & Replace(r.Item("商品类别") & "", "'", "''") & "' and 商品名称='" & Replace(r.Item("商品名称") & "", "'", "''") & "' and 商品单位='" & Replace(r.Item("商品单位") & "", "'", "''") & "'")
        Next

        ' When every product is already listed, the form closes and no tree is built.
        If dt.DataRows.Count = 0 Then
            MessageBox.Show("商品信息 的数据已经用完,请将 产品信息告知管理员添加,再批量选择")
            e.Form.Close()
            Exit Sub

        End If
        ' Builds three levels, so 0 is the category, 1 the name and 2 the unit. Only level-2 nodes
        ' are treated as products by the confirm and check-count handlers.
        tv.BuildTree(dt, "商品类别|商品名称|商品单位", "", "")
    End Sub

    ' 生成采购单保存树节点
    Public Sub 确认生成_Click(ByVal e As Foxtable.ControlEventArgs)
        '主订单添加采购单 多表联动时
        If OO_00oOO.MainTable.Name = "主订单" Then
            '需求   ,订单明细增加主订单数据,并建立关系,一对多
            '第一步点 主订单传值到  订单明细
            Dim 客户名称 As String = OO_00oOO.Tables("主订单").Current.Item("客户名称")

            ' Requires a current row in 主订单, since both values are read from it without a null
            ' check.
            Dim 订单号 As String = OO_00oOO.Tables("主订单").Current.Item("订单号")
            Dim command As New Foxtable.SQLCommand

            ' Uses the first project connection when one exists. Otherwise ConnectionName stays
            ' unset.
            If OO_00oOO.Connections.Count > 0 Then
                command.ConnectionName = OO_00oOO.Connections(0).Name
            End If

            ' Each customer has a price column in 商品管理 named after it. A ] in the name is doubled
            ' for the bracketed identifier, so A]B becomes [A]]B].
            command.CommandText = "select 商品类别,商品名称,商品单位,质保期,[" & Replace(客户名称, "]", "]]") & "] from {商品管理}" '采购单价在 商品管理表中对应客户名称下
            Dim dt = command.ExecuteReader(False)
            For Each tn As Foxtable.WinForm.TreeNode In e.Form.Controls("TreeView1").AllNodes  '树节点遍历
                ' Only checked leaves (level 2) become detail rows; category and name nodes are
                ' skipped.
                If tn.Level < 2 Then Continue For '非末级节点跳过
                If tn.Checked = False Then Continue For '没有勾选的 跳过
                Dim row As Row = OO_00oOO.Tables("订单明细").AddNew
                ' FullName joins the path with backslashes, so "饮料\可乐\瓶" fills 商品类别=饮料, 商品名称=可乐,
                ' 商品单位=瓶. The mapping assumes no part itself contains a backslash.
                Dim arr() As String = tn.FullName.Split("\")
                Dim cols() As String = {"商品类别", "商品名称", "商品单位"}
                For i As Integer = 0 To cols.Length - 1
                    row(cols(i)) = arr(i)
                Next
                ' Looks up the new row's three fields in the price query to find the warranty and
                ' this customer's price.
                Dim dr As Foxtable.DataRow = dt.Find("商品类别='" & Replace(row.Item("商品类别") & "", "'", "''") & "' And 商品名称='" & Replace(row.Item("商品名称") & "", "'", "''") & "' and 商品单位='" & Replace(row.Item("商品单位") & "", "'", "''") & "'") '查找符合条件的第一行
                ' When the product is not found, the row added above is deleted again, so no line
                ' without its order is saved. Its tree node is not deleted and stays selectable.
                If dr Is Nothing Then row.Delete()
                If dr Is Nothing Then Continue For  '如果商品品名找不到,跳过并循环下一个
                ' The warranty comes from the product; the unit price is read from the column
                ' named by 客户名称.
                row.Item("质保期") = dr.Item("质保期")  '赋值质保期
                row.Item("订单号") = 订单号
                row.Item("商品单价") = dr.Item(客户名称)  '赋值单价

                ' Removing the converted node keeps the same product from being added again on a
                ' second click.
                tn.Delete()   '已转化的,删除
            Next
            ' All rows added in the loop are written in one save after the loop.
            OO_00oOO.Tables("订单明细").Save()

        ElseIf OO_00oOO.MainTable.Name = "采购单" Then
            ' Purchase lines get only the three product fields and the order number; no price
            ' lookup is done here.
            Dim 采购单号 As String = OO_00oOO.Tables("采购单").Current.Item("采购单号")
            For Each tn As Foxtable.WinForm.TreeNode In e.Form.Controls("TreeView1").AllNodes  '树节点遍历
                If tn.Level < 2 Then Continue For
                If tn.Checked = False Then Continue For
                Dim row As Row = OO_00oOO.Tables("采购明细").AddNew

                Dim arr() As String = tn.FullName.Split("\")
                Dim cols() As String = {"商品类别", "商品名称", "商品单位"}
                For i As Integer = 0 To cols.Length - 1
                    row(cols(i)) = arr(i)
                Next
                row.Item("采购单号") = 采购单号  '赋值采购单号,跟随主表最新建的采购单号,要不勾选就会赋值上一个采购单号 
                tn.Delete()   '赋值后清楚已转化的备选项
            Next
            ' Writes the rows added above in one save.
            OO_00oOO.Tables("采购明细").Save()

        End If
    End Sub

    ' 采购单 全选
    Public Sub 采购单全选_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        ' Checks every row shown in 采购单; the effect is visible only while its check column is
        ' shown.
        For Each row In OO_00oOO.Tables("采购单").Rows
            row.Checked = True
        Next
    End Sub

    ' 订单 删除明细时保存sql
    Public Sub 订单明细删除后保存(ByVal e As Foxtable.ControlEventArgs)
        '订单明细 删除赋值方法
        If OO_00oOO.Tables("订单明细").Current Is Nothing Then Return   '没有当前行则退出
        ' Returns without calling the shared delete function when 订单明细 has no current row.
        OO_00oOO.Functions.Execute("删除保存操作", "删除", "订单明细")
    End Sub

    ' 树形布局 导航菜单
    Public Sub 导航树_NodeClick(ByVal e As Foxtable.TreeViewEventArgs)
        ' Most cases open a form and set MainTable, which the selection handlers branch on. 程序注册
        ' and 历史价格 leave MainTable as it was. 历史价格 toggles between open and closed.
        Select Case e.Node.Name

            Case "订单管理"

                OO_00oOO.Forms("主订单").Open(Integer.MaxValue, Integer.MaxValue)
                OO_00oOO.MainTable = OO_00oOO.Tables("主订单")

            Case "客户管理"

                OO_00oOO.Forms("客户管理").Open(Integer.MaxValue, Integer.MaxValue)
                OO_00oOO.MainTable = OO_00oOO.Tables("客户管理")

            Case "商品管理"

                OO_00oOO.Forms("商品管理").Open(Integer.MaxValue, Integer.MaxValue)
                OO_00oOO.MainTable = OO_00oOO.Tables("商品管理")

            Case "用户管理"

                OO_00oOO.Forms("用户管理").Open(Integer.MaxValue, Integer.MaxValue)
                OO_00oOO.MainTable = OO_00oOO.Tables("用户管理")

            Case "程序注册"

                OO_00oOO.Forms("程序注册").Open(Integer.MaxValue, Integer.MaxValue)

            Case "供应商管理"
                OO_00oOO.Forms("供应商管理").Open(Integer.MaxValue, Integer.MaxValue)
                OO_00oOO.MainTable = OO_00oOO.Tables("供应商管理")

            Case "采购单管理"
                OO_00oOO.Forms("采购单").Open(Integer.MaxValue, Integer.MaxValue)
                OO_00oOO.MainTable = OO_00oOO.Tables("采购单")

            Case "历史价格"

                If OO_00oOO.Forms("历史价格").Opened = True Then
                    OO_00oOO.Forms("历史价格").Close()
                Else
                    OO_00oOO.Forms("历史价格").Open(Integer.MaxValue, Integer.MaxValue)
                End If
        End Select
        '打开时树节点   改变alltable的条件
        For Each mytable As Table In OO_00oOO.Tables
            ' Runs after every node click, even one matching no case. It puts every table in list
            ' mode and colors its current row.
            mytable.ListMode = True
            mytable.DataTable.SysStyles("CurrentRow").BackColor = Color.Moccasin '设置当前行的颜色
        Next
    End Sub

    ' 生成采购单保存树节点
    Public Sub 批量添加明细_Click(ByVal e As Foxtable.ControlEventArgs)
        '主订单添加采购单 多表联动时
        If OO_00oOO.MainTable.Name = "主订单" Then
            '需求   ,订单明细增加主订单数据,并建立关系,一对多
            '第一步点 主订单传值到  订单明细
            Dim 客户名称 As String = OO_00oOO.Tables("主订单").Current.Item("客户名称")
            Dim 订单号 As String = OO_00oOO.Tables("主订单").Current.Item("订单号")
            ' Same conversion as 确认生成, except that the price query here always uses the connection
            ' named db.
            Dim command As New Foxtable.SQLCommand
            command.ConnectionName = "db"
            command.CommandText = "select 商品类别,商品名称,商品单位,质保期,[" & Replace(客户名称, "]", "]]") & "] from {商品管理}"
            Dim dt = command.ExecuteReader(False)
            For Each tn As Foxtable.WinForm.TreeNode In e.Form.Controls("TreeView1").AllNodes '树节点遍历
                If tn.Level < 2 Then Continue For
                If tn.Checked = False Then Continue For
                Dim row As Row = OO_00oOO.Tables("订单明细").AddNew

                Dim arr() As String = tn.FullName.Split("\")
                Dim cols() As String = {"商品类别", "商品名称", "商品单位"}
                For i As Integer = 0 To cols.Length - 1
                    row(cols(i)) = arr(i)
                Next
                Dim dr As Foxtable.DataRow = dt.Find("商品类别='" & Replace(row.Item("商品类别") & "", "'", "''") & "' And 商品名称='" & Replace(row.Item("商品名称") & "", "'", "''") & "' and 商品单位='" & Replace(row.Item("商品单位") & "", "'", "''") & "'") '查找符合条件的第一行
                If dr Is Nothing Then row.Delete()
                If dr Is Nothing Then Continue For  '如果商品品名找不到,跳过并循环下一个
                row.Item("质保期") = dr.Item("质保期")  '赋值质保期
                row.Item("订单号") = 订单号
                row.Item("商品单价") = dr.Item(客户名称)  '赋值单价

                tn.Delete()   '已转化的,删除
            Next
            OO_00oOO.Tables("订单明细").Save()

        ElseIf OO_00oOO.MainTable.Name = "采购单" Then  '采购单添加采购单 多表联动时
            Dim 采购单号 As String = OO_00oOO.Tables("采购单").Current.Item("采购单号")
            For Each tn As Foxtable.WinForm.TreeNode In e.Form.Controls("TreeView1").AllNodes  '树节点遍历
                If tn.Level < 2 Then Continue For
                If tn.Checked = False Then Continue For
                Dim row As Row = OO_00oOO.Tables("采购明细").AddNew

                Dim arr() As String = tn.FullName.Split("\")
                Dim cols() As String = {"商品类别", "商品名称", "商品单位"}
                For i As Integer = 0 To cols.Length - 1
                    row(cols(i)) = arr(i)
                Next
                row.Item("采购单号") = 采购单号  '赋值采购单号,跟随主表最新建的采购单号,要不勾选就会赋值上一个采购单号 
                tn.Delete()   '赋值后清楚已转化的备选项
            Next
            OO_00oOO.Tables("采购明细").Save()

        End If
    End Sub

    ' 采购单明细 删除明细时保存sql
    Public Sub 采购明细删除后保存(ByVal e As Foxtable.ControlEventArgs)
        '采购明细 删除赋值方法
        OO_00oOO.Functions.Execute("删除保存操作", "删除", "采购明细")
    End Sub

    ' 主订单 窗体打开时加载下拉
    Public Sub 订单下拉加载_FormOpened(ByVal e As Foxtable.FormEventArgs)
        ' Order numbers and dates are listed newest first. Customer names are not sorted.
        e.Form.Controls("ComboBox1").Combolist = OO_00oOO.DataTables("主订单").SQLGetComboListString("订单号", "", "订单号 desc")
        e.Form.Controls("ComboBox2").Combolist = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "", "")
        ' Strips the " 00:00:00" time text so the date list shows dates only.
        e.Form.Controls("ComboBox3").Combolist = OO_00oOO.DataTables("主订单").SQLGetComboListString("建单日期", "", "建单日期 desc").Replace(" 00:00:00", "")
    End Sub

    ' 批量选择 窗体打开时生成树结构
    Public Sub 批量选择_FormOpened(ByVal e As Foxtable.FormEventArgs)
        '窗体在加载时,生成菜单目录
        Dim command As New Foxtable.SQLCommand
        ' Takes the first project connection when there is one, as 确认生成 does.
        If OO_00oOO.Connections.Count > 0 Then
            command.ConnectionName = OO_00oOO.Connections(0).Name
        End If
        command.CommandText = "select 商品类别,商品名称,商品单位 from {商品管理}" '从商品管理表调取菜单
        Dim dt As Foxtable.DataTable = command.ExecuteReader
        Dim tv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1") '获取窗体中的treeview控件
        tv.Nodes.Clear()  '树清空

        '主订单添加采购单 多表联动时
        If OO_00oOO.MainTable.Name = "主订单" Then
            '需求   ,订单明细增加主订单数据,并建立关系,一对多  
            For Each r As Row In OO_00oOO.Tables("订单明细").Rows
                dt.DeleteFor("商品类别='" & Replace(r.Item("商品类别") & "", "'", "''") & "' and 商品名称='" & Replace(r.Item("商品名称") & "", "'", "''") & "' and 商品单位='" & Replace(r.Item("商品单位") & "", "'", "''") & "'")
            Next

        ElseIf OO_00oOO.MainTable.Name = "采购单" Then
            For Each r As Row In OO_00oOO.Tables("采购明细").Rows
                dt.DeleteFor("商品类别='" & Replace(r.Item("商品类别") & "", "'", "''") & "' and 商品名称='" & Replace(r.Item("商品名称") & "", "'", "''") & "' and 商品单位='" & Replace(r.Item("商品单位") & "", "'", "''") & "'")
            Next
        End If

        ' If nothing is left after filtering, the form closes before the tree is built.
        If dt.DataRows.Count = 0 Then
            MessageBox.Show("商品信息 的数据已经用完,请将 产品信息告知管理员添加,再批量选择")
            e.Form.Close()
            Exit Sub

        End If

        ' Same three-level layout that 确认生成 and 批量添加明细 rely on, with the product at level 2.
        tv.BuildTree(dt, "商品类别|商品名称|商品单位", "", "")
    End Sub

    ' 保存生成
    Public Sub 订单保存刷新下拉_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Saves before reloading, so newly saved order numbers and dates appear in the lists.
        OO_00oOO.DataTables("主订单").Save()
        OO_00oOO.DataTables("订单明细").Save()
        '重新加载下拉
        e.Form.Controls("ComboBox1").Combolist = OO_00oOO.DataTables("主订单").SQLGetComboListString("订单号", "", "订单号 desc")
        e.Form.Controls("ComboBox2").Combolist = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "", "")
        e.Form.Controls("ComboBox3").Combolist = OO_00oOO.DataTables("主订单").SQLGetComboListString("建单日期", "", "建单日期 desc").Replace(" 00:00:00", "")
    End Sub

    ' 树形布局 - 展开
    Public Sub 展开节点1_Click(ByVal e As Foxtable.ControlEventArgs)
        '得到选中节点
        Dim tn As Foxtable.WinForm.TreeNode
        Dim tv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        ' Expands the whole branch under the selected node; with no selection, a message is shown
        ' instead.
        tn = tv.SelectedNode
        If Not tn Is Nothing Then
            tn.ExpandAll()
        Else
            MessageBox.Show("请点击需要展开的节点,然后再执行 展开")
        End If
    End Sub

    ' 商品管理 删除时保存sql
    Public Sub 商品管理删除后保存(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Functions.Execute("删除保存操作", "删除", "商品管理")
    End Sub

    ' 供应商表删除,级联删除商品管理的数据列
    Public Sub 供应商删除后刷新(ByVal e As Foxtable.ControlEventArgs)
        ' 商品管理 is saved nothing here. It is unloaded and loaded again so that it reflects the
        ' supplier changes just saved.
        OO_00oOO.DataTables("供应商管理").Save() '先保存当前供应商数据,再卸载
        OO_00oOO.DataTables.Unload("商品管理")  '再卸载商品管理的数据
        OO_00oOO.DataTables.Load("商品管理")  '卸载后重新加载  
        If OO_00oOO.Forms("商品管理").Opened = False Then '商品管理未打开则打开
            OO_00oOO.Forms("商品管理").Open(Integer.MaxValue, Integer.MaxValue)
        End If
        For Each r As Row In OO_00oOO.Tables("供应商管理").Rows
            ' Example: a supplier row named X with 合作中 False hides column X, and True shows it. A
            ' name with no matching column is left alone.
            If r.Item("合作中") = False AndAlso OO_00oOO.DataTables("商品管理").DataCols.Contains(r.Item("客户名称")) Then
                OO_00oOO.Tables("商品管理").Cols.Item(r.Item("客户名称")).Visible = False
            ElseIf r.Item("合作中") = True AndAlso OO_00oOO.DataTables("商品管理").DataCols.Contains(r.Item("客户名称")) Then
                OO_00oOO.Tables("商品管理").Cols.Item(r.Item("客户名称")).Visible = True
            End If
        Next
        ' The filter literal differs by backend: true for Access, 1 for SQL Server. Other source
        ' types leave the list unchanged.
        If OO_00oOO.DataTables("供应商管理").SourceType = enumSourceType.Access Then  '重新加载下拉
            OO_00oOO.Tables("采购明细").Cols("供应商").ComboList = OO_00oOO.DataTables("供应商管理").SQLGetComboListString("客户名称", "合作中=true", "") '重新设置ComboBox的下拉列表
        ElseIf OO_00oOO.DataTables("供应商管理").SourceType = enumSourceType.SQLServer Then
            OO_00oOO.Tables("采购明细").Cols("供应商").ComboList = OO_00oOO.DataTables("供应商管理").SQLGetComboListString("客户名称", "合作中=1", "")
        End If
    End Sub

    ' 客户表删除, 级联删除商品表的字段
    Public Sub 客户删除后刷新(ByVal e As Foxtable.ControlEventArgs)
        ' Same reload-and-visibility sequence as for suppliers, driven by 客户管理 instead.
        OO_00oOO.DataTables("客户管理").Save() '先保存当前客户数据,再卸载
        OO_00oOO.DataTables.Unload("商品管理")  '再卸载商品管理的数据
        OO_00oOO.DataTables.Load("商品管理")  '卸载后重新加载  
        If OO_00oOO.Forms("商品管理").Opened = False Then '商品管理未打开则打开
            OO_00oOO.Forms("商品管理").Open(Integer.MaxValue, Integer.MaxValue)
        End If
        For Each r As Row In OO_00oOO.Tables("客户管理").Rows
            If r.Item("合作中") = False AndAlso OO_00oOO.DataTables("商品管理").DataCols.Contains(r.Item("客户名称")) Then
                OO_00oOO.Tables("商品管理").Cols.Item(r.Item("客户名称")).Visible = False
            ElseIf r.Item("合作中") = True AndAlso OO_00oOO.DataTables("商品管理").DataCols.Contains(r.Item("客户名称")) Then
                OO_00oOO.Tables("商品管理").Cols.Item(r.Item("客户名称")).Visible = True
            End If
        Next

        ' Only customers marked 合作中 appear in the 主订单 customer list.
        If OO_00oOO.DataTables("客户管理").SourceType = enumSourceType.Access Then  '重新加载下拉
            OO_00oOO.Tables("主订单").Cols("客户名称").ComboList = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "合作中=true", "") '重新设置ComboBox的下拉列表
        ElseIf OO_00oOO.DataTables("客户管理").SourceType = enumSourceType.SQLServer Then
            OO_00oOO.Tables("主订单").Cols("客户名称").ComboList = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "合作中=1", "")
        End If
    End Sub

    ' 采购单 显示复选框
    Public Sub 采购单显示复选框_FormOpened(ByVal e As Foxtable.FormEventArgs)
        ' Check column of 采购单 shown while this form is open, and hidden again on closing below.
        OO_00oOO.Tables("采购单").ShowCheckBox = True
    End Sub

    ' 采购单 隐藏复选框
    Public Sub 采购单隐藏复选框_FormClosing(ByVal e As Foxtable.FormEventArgs)
        OO_00oOO.Tables("采购单").ShowCheckBox = False
    End Sub

    ' 打开汇总打印 送货单
    Public Sub 打开送货单打印_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Closes an open instance first so the form is opened again before its labels are set.
        If OO_00oOO.Forms("汇总打印").Opened = True Then
            OO_00oOO.Forms("汇总打印").Close()
        End If
        OO_00oOO.Forms("汇总打印").Open(Integer.MaxValue, Integer.MaxValue)
        ' The text of ganma is what 汇总打印确认 branches on, so it must be set after opening.
        OO_00oOO.Forms("汇总打印").Controls("Button1").text = "生成送货单(EXCEL)"
        OO_00oOO.Forms("汇总打印").Controls("ganma").text = "打印送货单"
    End Sub

    ' 控件设为只读
    Public Sub 控件设为只读(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ReadOnly = BooleanEnum.True
    End Sub

    ' 新增行
    Public Sub 新增行1_Click(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Row.AddNew()
    End Sub

    ' 商品管理 冻结列
    Public Sub 商品管理冻结列_FormOpened(ByVal e As Foxtable.FormEventArgs)
        ' Keeps the first four columns fixed while the per-customer price columns scroll.
        OO_00oOO.Tables("商品管理").Cols.Frozen = 4
    End Sub

    Public Sub 未用按钮2_Click(ByVal e As Foxtable.ControlEventArgs)
    End Sub

    ' 商品管理 保存
    Public Sub 商品管理保存_Click(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.DataTables("商品管理").Save()
        ' Price history is saved together with the products.
        OO_00oOO.DataTables("价格历史").Save()
    End Sub

    ' 采购单 反选
    Public Sub 采购单反选_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        For Each row In OO_00oOO.Tables("采购单").Rows
            ' Inverts the check of each row in 采购单.
            row.Checked = Not row.Checked
        Next
    End Sub

    ' 打印预览
    Public Sub 打印预览1_Click(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Functions.Execute("打印预览")
    End Sub

    ' 新增行
    Public Sub 新增行2_Click(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Row.AddNew()
    End Sub

    ' 显示或隐藏供应商列
    Public Sub 供应商列显示切换(ByVal e As Foxtable.ControlEventArgs)
        ' An empty filter reads every supplier row from the data source, not only loaded rows.
        Dim drs As List(Of Foxtable.DataRow) = OO_00oOO.DataTables("供应商管理").SQLSelect("", "", "")
        For Each dr As Foxtable.DataRow In drs
            If OO_00oOO.Tables("商品管理").Cols.Contains(dr("客户名称")) = False Then Continue For
            ' Unchecked hides every supplier column. Checked shows only suppliers marked 合作中 and
            ' keeps the rest hidden.
            If e.Sender.Checked = False Then
                OO_00oOO.Tables("商品管理").Cols.Item(dr("客户名称")).Visible = False
            Else
                OO_00oOO.Tables("商品管理").Cols.Item(dr("客户名称")).Visible = dr("合作中")
            End If
        Next
    End Sub

    ' 树节点勾选时同步子节点并统计
    Public Sub 树节点勾选1(ByVal e As Foxtable.TreeViewEventArgs)
        ' Copies the clicked node's check state to all its descendants before counting.
        For Each nd As Foxtable.WinForm.TreeNode In e.Node.AllNodes
            nd.Checked = e.Node.Checked
        Next
        Dim count As Integer = 0
        ' Counts checked leaves across the whole tree. Example: checking a category with three
        ' products of one unit each adds 3.
        For Each nd As Foxtable.WinForm.TreeNode In e.Form.Controls("TreeView1").AllNodes
            If nd.Checked AndAlso nd.Level = 2 Then
                count = count + 1
            End If
        Next
        e.Form.Controls("Label1").text = "当前选中: " & count & " 个"
    End Sub

    ' 主订单 反选
    Public Sub 主订单反选_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        For Each row In OO_00oOO.Tables("主订单").Rows
            row.Checked = Not row.Checked
        Next
    End Sub

    ' 汇总打印 确认
    Public Sub 汇总打印确认_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The branch depends on the label set by 打开采购单打印 or 打开送货单打印.
        If e.Form.Controls("ganma").text = "生成采购单" Then
            OO_00oOO.Functions.Execute("生成采购单")
            If OO_00oOO.Forms("采购单").Opened = False Then
                OO_00oOO.Forms("采购单").Open(Integer.MaxValue, Integer.MaxValue)
            End If
            ' Processes pending UI messages after the form opens and before MainTable switches to
            ' 采购单.
            Application.DoEvents()
            OO_00oOO.MainTable = OO_00oOO.Tables("采购单")
            e.Form.Close()
        ElseIf e.Form.Controls("ganma").text = "打印送货单" Then
            OO_00oOO.Functions.Execute("生成送货单")
        End If
    End Sub

    ' 退出系统
    Public Sub 退出系统_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Closes the current form, then exits the project.
        e.Form.Close()
        Syscmd.Project.Exit()
    End Sub

    Public Sub 未用按钮3_Click(ByVal e As Foxtable.ControlEventArgs)
    End Sub

    ' 树形布局 - 展开
    Public Sub 展开节点2_Click(ByVal e As Foxtable.ControlEventArgs)
        '得到选中节点
        Dim tn As Foxtable.WinForm.TreeNode
        Dim tv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        tn = tv.SelectedNode
        If Not tn Is Nothing Then
            tn.ExpandAll()
        Else
            MessageBox.Show("请点击需要展开的节点,然后再执行 展开")
        End If
    End Sub

    ' 显示或隐藏客户列
    Public Sub 客户列显示切换(ByVal e As Foxtable.ControlEventArgs)
        Dim drs As List(Of Foxtable.DataRow) = OO_00oOO.DataTables("客户管理").SQLSelect("", "", "")
        For Each dr As Foxtable.DataRow In drs
            ' A customer with no price column in 商品管理 is skipped.
            If OO_00oOO.Tables("商品管理").Cols.Contains(dr("客户名称")) = False Then Continue For
            ' Same rule as 供应商列显示切换: unchecked hides all, checked shows only customers marked 合作中.
            If e.Sender.Checked = False Then
                OO_00oOO.Tables("商品管理").Cols.Item(dr("客户名称")).Visible = False
            Else
                OO_00oOO.Tables("商品管理").Cols.Item(dr("客户名称")).Visible = dr("合作中")
            End If
        Next
    End Sub

    ' 删除行
    Public Sub 删除行_Click(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Row.Delete()
    End Sub

    ' 打开汇总打印 采购单
    Public Sub 打开采购单打印_Click(ByVal e As Foxtable.ControlEventArgs)
        If OO_00oOO.Forms("汇总打印").Opened = True Then
            OO_00oOO.Forms("汇总打印").Close()
        End If
        OO_00oOO.Forms("汇总打印").Open(Integer.MaxValue, Integer.MaxValue)
        ' Sets the ganma label to 生成采购单, which selects the purchase branch in 汇总打印确认.
        OO_00oOO.Forms("汇总打印").Controls("ganma").text = "生成采购单"
        OO_00oOO.Forms("汇总打印").Controls("Button1").text = "生成采购单"
    End Sub

    ' 采购单 删除时保存sql
    Public Sub 采购单删除后保存(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Functions.Execute("删除保存操作", "删除", "采购单")
    End Sub

    ' 价格历史 删除
    Public Sub 价格历史删除_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim result As DialogResult = MessageBox.Show("确定要删除吗,删除后会直接保存?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Answering No stops before anything is deleted. Yes deletes through the shared function
        ' and then saves 价格历史.
        If result = DialogResult.No Then Return
        OO_00oOO.Functions.Execute("删除保存操作", "删除", "价格历史")
        OO_00oOO.DataTables("价格历史").Save()
    End Sub

    ' 登录窗口 填入上次的用户名
    Public Sub 登录窗口_FormOpened(ByVal e As Foxtable.FormEventArgs)
        Dim savedName As String = ProjectConfig.GetConfigValue("name", "")
        ' Under Option Compare Text, > "" holds for any non-empty string, so a blank saved name
        ' leaves the field untouched.
        If savedName > "" Then
            e.Form.Controls("name").Value = savedName
        End If
    End Sub

    ' 新增行
    Public Sub 新增行3_Click(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Row.AddNew()
    End Sub

    ' 生成采购单导出EXCEL
    Public Sub 导出采购单EXCEL_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Closes the form after the export function returns.
        OO_00oOO.Functions.Execute("生成采购单导出EXCEL")
        e.Form.Close()
    End Sub

    ' 主订单 全选
    Public Sub 主订单全选_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row
        ' Checks every row in 主订单.
        For Each row In OO_00oOO.Tables("主订单").Rows
            row.Checked = True
        Next
    End Sub

    ' 采购单 窗体打开时加载下拉和记录明细键的列
    Public Sub 采购单窗口_FormOpened(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("ComboBox1").Combolist = OO_00oOO.DataTables("采购单").SQLGetComboListString("采购单号", "", "采购单号 desc")
        e.Form.Controls("ComboBox2").Combolist = OO_00oOO.DataTables("采购单").SQLGetComboListString("建单日期", "", "建单日期 desc").Replace(" 00:00:00", "")
        ' Makes 记录明细键 hold these 11 columns in this order, adding any missing one as a string
        ' column.
        Dim cols() As String = {"订单号", "客户名称", "建单日期", "商品类别", "商品名称", "商品单位", "商品单价", "预定数量", "客户备注", "实际数量", "送货备注"}
        For i As Integer = 0 To cols.Length - 1
            If OO_00oOO.DataTables("记录明细键").DataCols.Contains(cols(i)) = False Then
                OO_00oOO.DataTables("记录明细键").DataCols.Add(cols(i), GetType(String))
            End If
            ' Move(i) puts each column at position i, so the grid order follows the array.
            OO_00oOO.Tables("记录明细键").Cols(cols(i)).Move(i)
            ' Indices 0 to 8, from 订单号 through 客户备注, become read-only. Only 实际数量 and 送货备注 stay
            ' editable.
            If i < 9 Then
                OO_00oOO.Tables("记录明细键").Cols(cols(i)).AllowEdit = False
            End If
        Next
        ' Only suppliers marked 合作中 appear in the 供应商 list of 采购明细.
        If OO_00oOO.DataTables("供应商管理").SourceType = enumSourceType.Access Then  '重新加载下拉
            OO_00oOO.Tables("采购明细").Cols("供应商").ComboList = OO_00oOO.DataTables("供应商管理").SQLGetComboListString("客户名称", "合作中=true", "")
        ElseIf OO_00oOO.DataTables("供应商管理").SourceType = enumSourceType.SQLServer Then
            OO_00oOO.Tables("采购明细").Cols("供应商").ComboList = OO_00oOO.DataTables("供应商管理").SQLGetComboListString("客户名称", "合作中=1", "")
        End If
    End Sub

    ' 商品管理 增加时保存sql
    Public Sub 商品管理增加后保存(ByVal e As Foxtable.ControlEventArgs)
        ' Same shared function as the deletes, called with the action 增加.
        OO_00oOO.Functions.Execute("删除保存操作", "增加", "商品管理")
    End Sub

    ' 树节点勾选时同步子节点并统计
    Public Sub 树节点勾选2(ByVal e As Foxtable.TreeViewEventArgs)
        ' Same logic as 树节点勾选1: children follow the clicked node, then the level-2 checks are
        ' counted.
        For Each nd As Foxtable.WinForm.TreeNode In e.Node.AllNodes
            nd.Checked = e.Node.Checked
        Next
        Dim count As Integer = 0
        For Each nd As Foxtable.WinForm.TreeNode In e.Form.Controls("TreeView1").AllNodes
            If nd.Checked AndAlso nd.Level = 2 Then
                count = count + 1
            End If
        Next
        e.Form.Controls("Label1").text = "当前选中: " & count & " 个"
    End Sub

    ' 采购单查询
    Public Sub 采购单查询_Click(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Functions.Execute("采购单查询")
    End Sub

    ' 主订单 删除时保存并刷新下拉
    Public Sub 主订单删除后保存(ByVal e As Foxtable.ControlEventArgs)
        ' The shared delete runs first, so the rebuilt lists no longer contain the deleted order.
        OO_00oOO.Functions.Execute("删除保存操作", "删除", "主订单")
        e.Form.Controls("ComboBox1").Combolist = OO_00oOO.DataTables("主订单").SQLGetComboListString("订单号", "", "订单号 desc")
        e.Form.Controls("ComboBox2").Combolist = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "", "")
        e.Form.Controls("ComboBox3").Combolist = OO_00oOO.DataTables("主订单").SQLGetComboListString("建单日期", "", "建单日期 desc").Replace(" 00:00:00", "")
    End Sub

    Public Sub 未用按钮4_Click(ByVal e As Foxtable.ControlEventArgs)
    End Sub

    ' 删除客户
    Public Sub 删除客户_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Deletes the current row, saves, and reloads 商品管理. Unlike 客户删除后刷新, column visibility is
        ' not reapplied here.
        Syscmd.Row.Delete()
        OO_00oOO.DataTables("客户管理").Save()
        OO_00oOO.DataTables.Unload("商品管理")
        OO_00oOO.DataTables.Load("商品管理")
        If OO_00oOO.DataTables("客户管理").SourceType = enumSourceType.Access Then  '重新加载下拉
            OO_00oOO.Tables("主订单").Cols("客户名称").ComboList = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "合作中=true", "")
        ElseIf OO_00oOO.DataTables("客户管理").SourceType = enumSourceType.SQLServer Then
            OO_00oOO.Tables("主订单").Cols("客户名称").ComboList = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "合作中=1", "")
        End If
    End Sub

    ' 删除供应商
    Public Sub 删除供应商_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Same sequence for suppliers, refreshing the 供应商 list of 采购明细.
        Syscmd.Row.Delete()
        OO_00oOO.DataTables("供应商管理").Save()
        OO_00oOO.DataTables.Unload("商品管理")
        OO_00oOO.DataTables.Load("商品管理")
        If OO_00oOO.DataTables("供应商管理").SourceType = enumSourceType.Access Then  '重新加载下拉
            OO_00oOO.Tables("采购明细").Cols("供应商").ComboList = OO_00oOO.DataTables("供应商管理").SQLGetComboListString("客户名称", "合作中=true", "")
        ElseIf OO_00oOO.DataTables("供应商管理").SourceType = enumSourceType.SQLServer Then
            OO_00oOO.Tables("采购明细").Cols("供应商").ComboList = OO_00oOO.DataTables("供应商管理").SQLGetComboListString("客户名称", "合作中=1", "")
        End If
    End Sub

    ' 查询
    Public Sub 查询_Click(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Functions.Execute("查询")
    End Sub

    ' 刷新商品管理
    Public Sub 刷新商品管理_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Reloads 商品管理, opens its form and makes it the main table, then reapplies customer column
        ' visibility.
        OO_00oOO.DataTables.Unload("商品管理")
        OO_00oOO.DataTables.Load("商品管理")
        OO_00oOO.Forms("商品管理").Open(Integer.MaxValue, Integer.MaxValue)
        OO_00oOO.MainTable = OO_00oOO.Tables("商品管理")
        '重新生成控件
        Dim command As New Foxtable.SQLCommand
        Dim connName As String
        If OO_00oOO.Connections.Count > 0 Then
            connName = OO_00oOO.Connections(0).Name
        End If
        command.ConnectionName = connName
        ' Reads every customer's name and 合作中 flag through a query rather than from the loaded
        ' 客户管理 rows.
        command.CommandText = "select 客户名称,合作中 from {客户管理}"
        Dim dt = command.ExecuteReader(False)
        For Each r As Foxtable.DataRow In dt.DataRows
            ' Customers marked 合作中 get their price column shown. All others are hidden; a customer
            ' with no price column is skipped.
            If OO_00oOO.Tables("商品管理").Cols.Contains(r.Item("客户名称")) = False Then Continue For
            If r.Item("合作中") = True Then
                OO_00oOO.Tables("商品管理").Cols.Item(r.Item("客户名称")).Visible = True
            Else
                OO_00oOO.Tables("商品管理").Cols.Item(r.Item("客户名称")).Visible = False

            End If
        Next

        ' Rebuilds the 主订单 customer list from customers marked 合作中, as the customer handlers do.
        If OO_00oOO.DataTables("客户管理").SourceType = enumSourceType.Access Then  '重新加载下拉
            OO_00oOO.Tables("主订单").Cols("客户名称").ComboList = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "合作中=true", "") '重新设置ComboBox的下拉列表
        ElseIf OO_00oOO.DataTables("客户管理").SourceType = enumSourceType.SQLServer Then
            OO_00oOO.Tables("主订单").Cols("客户名称").ComboList = OO_00oOO.DataTables("客户管理").SQLGetComboListString("客户名称", "合作中=1", "")
        End If
    End Sub

    ' 打印预览
    Public Sub 打印预览2_Click(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Functions.Execute("打印预览")
    End Sub

    ' 打开生成采购单选择
    Public Sub 打开生成采购单选择_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Closes an open instance first, so the selection form is always opened fresh.
        If OO_00oOO.Forms("生成采购单选择").Opened = True Then
            OO_00oOO.Forms("生成采购单选择").Close()
        End If
        OO_00oOO.Forms("生成采购单选择").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

End Module
