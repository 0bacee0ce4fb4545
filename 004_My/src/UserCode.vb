' Two Foxtable event handlers keep order details and price history in step with the rows users
' work on. BeforeSaveDataRow writes a saved row's actual quantity, recomputed actual total and
' delivery note into the 订单明细 database records that share its key. CurrentChanged reloads 价格历史 for
' the focused row's product and customer, and refreshes the 历史价格 form when that form is open.
Option Compare Text

Imports Foxtable

' 在此处定义全局变量和方法(Define global variables and methods here)
Public Module UserCode

    Public Sub BeforeSaveDataRow(ByVal e As Foxtable.DataRowEventArgs)
        Dim Row As Foxtable.DataRow = e.DataRow
        '如果实际数量为空,则不作操作
        If Not Row.IsNull("实际数量") Then
            ' Single quotes in the key are doubled so the filter stays a valid SQL literal; for
            ' example, O'1 becomes 'O''1'.
            DataTables("订单明细").SQLReplaceFor("实际数量", Row("实际数量"), "订单明细键='" & Replace(Row("订单明细键") & "", "'", "''") & "'")
            '更新实际总价
            DataTables("订单明细").SQLReplaceFor("实际总价", Row("实际数量") * Row("商品单价"), "订单明细键='" & Replace(Row("订单明细键") & "", "'", "''") & "'")
        End If
        '如果送货备注为空,则不作操作
        If Not Row.IsNull("送货备注") Then
            DataTables("订单明细").SQLReplaceFor("送货备注", Row("送货备注"), "订单明细键='" & Replace(Row("订单明细键") & "", "'", "''") & "'")
        End If

    End Sub

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        '只有当用户单击了行(或移动行标题产生的行变化)时才处理
        If Not Tables("记录明细键").Focused Then Exit Sub
        '得到当前行
        Dim Row As Foxtable.Row = e.Table.Current
        '得到列名称
        Dim ColName As String = e.Table.Cols(e.Table.ColSel).Name

        '当单击空行或各格、单头时均将导航表清空
        If Row Is Nothing Then
            ' The condition 1=2 matches no rows, so this reload empties the table instead of
            ' leaving old history on screen.
            DataTables("价格历史").LoadFilter = "1=2"
            DataTables("价格历史").Load(True, Nothing)
            Exit Sub
        End If
        ' A null field turns into an empty string through & "", so that part of the filter
        ' compares against empty text.
        Dim filter As String = "商品类别='" & Replace(Row("商品类别") & "", "'", "''") & "' and 商品名称='" & Replace(Row("商品名称") & "", "'", "''") & "' and 商品单位='" & Replace(Row("商品单位") & "", "'", "''") & "' and 客户名称='" & Replace(Row("客户名称") & "", "'", "''") & "'"
        ' The table is loaded on first use so that the LoadFilter assignment below has a table to
        ' act on.
        If Not DataTables.Contains("价格历史") Then
            DataTables.Load("价格历史")
        End If
        DataTables("价格历史").LoadFilter = filter
        DataTables("价格历史").Load(True, Nothing)
        If Forms("历史价格").Opened Then
            Forms("历史价格").Controls("t1").text = "客户名称:" & Row("客户名称")
            Forms("历史价格").Controls("t2").text = "商品:" & Row("商品类别") & "\" & Row("商品名称") & "\" & Row("商品单位")
            ' This sorts the history so the newest price dates come first.
            Tables("价格历史").Sort = "价格日期 desc"
        End If

    End Sub

End Module
