' Event handlers for an order-line table: a changed unit price is logged to a price-history table,
' line totals follow price and quantity edits, and moving the current row reloads that history.
' Both the save log and the reload filter use the same category, name, unit and customer fields,
' so logged rows are what the filter later finds.
Option Compare Text
Imports Foxtable

Public Module UserCode

    ''' <summary>
    ''' Logs only a change from a non-null original to a different non-zero price; a first price or
    ''' a cleared price writes nothing.
    ''' </summary>
    Sub BeforeSaveDataRow(e As Foxtable.DataRowEventArgs)
        Dim dr As Foxtable.DataRow

        If e.DataRow.IsNull("商品单价") Then Exit Sub

        If e.DataRow("商品单价") = 0 Then Exit Sub

        If e.DataRow.OriginalIsNull("商品单价") Then Exit Sub
        If e.DataRow.OriginalValue("商品单价") = e.DataRow("商品单价") Then Exit Sub

        DataTables("价格历史").StopRedraw()

        dr = DataTables("价格历史").AddNew(1)

        dr("商品类别") = e.DataRow("商品类别")
        dr("商品名称") = e.DataRow("商品名称")
        dr("商品单位") = e.DataRow("商品单位")
        ' The customer is that of the line's own order, not of whichever order is current.
        Dim order As Foxtable.DataRow = DataTables("主订单").SQLFind("订单号='" & FilterText(e.DataRow("订单号")) & "'")
        If order IsNot Nothing Then dr("客户名称") = order("客户名称")
        dr("价格日期") = Date.Now
        dr("价格") = e.DataRow("商品单价")

        ' The row is saved to the database, then removed from the loaded table so the loaded
        ' history stays limited to the current filter.
        dr.Save()
        dr.Remove()

        DataTables("价格历史").ResumeRedraw()


    End Sub

    Sub DataRowAdding(e As Foxtable.DataRowEventArgs)
        ' A 16-digit timestamp plus three random characters; two rows added within the same
        ' ten-thousandth of a second differ only by that suffix.
        e.DataRow("订单明细键") = Format(Date.Now, "yyMMddHHmmssffff") & Rand.NextString(3)
    End Sub


    Sub PrepareEdit(e As Foxtable.RowColEventArgs)
        Select Case e.Col.Name
            ' History rows are matched on these columns, so they stay read-only.
            Case "商品类别", "商品名称", "商品单位", "订单号"
                e.Cancel = True
        End Select
    End Sub

    Sub DataColChanged(e As Foxtable.DataColEventArgs)
        Dim dr As Foxtable.DataRow = e.DataRow
        Select Case e.DataCol.Name
            Case "商品单价"
                ' A price change refreshes both totals, e.g. price 2.5 with quantities 4 and 3
                ' gives 10 and 7.5.
                dr("预定总价") = dr("商品单价") * dr("预定数量")
                dr("实际总价") = dr("商品单价") * dr("实际数量")
            Case "预定数量"
                dr("预定总价") = dr("商品单价") * dr("预定数量")
            Case "实际数量"
                dr("实际总价") = dr("商品单价") * dr("实际数量")
        End Select

    End Sub

    Sub CurrentChanged(e As Foxtable.TableEventArgs)
        Dim dr As Foxtable.Row = e.Table.Current
        Dim colname As String = e.Table.Cols(e.Table.ColSel).Name
        Dim st As String
        If dr Is Nothing Then
            ' Matches no row, so the history empties when nothing is current.
            st = "1=2"


        Else
            st = "商品类别='" & FilterText(dr("商品类别")) & "' and 商品名称='" & FilterText(dr("商品名称")) & "' and 商品单位='" & FilterText(dr("商品单位")) & "' and 客户名称='" & FilterText(Tables("主订单").Current("客户名称")) & "'"
        End If

        If Not DataTables.Contains("价格历史") Then DataTables.Load("价格历史")
        DataTables("价格历史").LoadFilter = st
        DataTables("价格历史").Load(True, Nothing)

        ' Placed after loading so the empty filter still takes effect.
        If dr Is Nothing Then Exit Sub

        If Forms("历史价格").Opened = True Then
            Forms("历史价格").Controls("t1").text = "客户名称:" & Tables("主订单").Current("客户名称")
            Forms("历史价格").Controls("t2").text = "商品:" & dr("商品类别") & "\" & dr("商品名称") & "\" & dr("商品单位")

            Tables("价格历史").Sort = "价格日期 desc"
        End If

    End Sub

    Private Function FilterText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return CStr(value).Replace("'", "''")
    End Function


End Module
