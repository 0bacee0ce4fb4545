' Event handlers for a product price table keyed by category, name and unit, where every other
' column holds the price for the customer or supplier it is named after. DataRowAdding zeroes the
' non-key columns, and DataColChanging rejects key edits that would duplicate a product.
' BeforeSaveDataRow writes 价格历史 records for nonzero prices that are new or changed. Click and
' CurrentChanged reload 价格历史 for the selected price cell, and every filter value passes through
' SqlValue.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode


    Sub DataColChanging(ByVal e As DataColEventArgs)
        '修改商品信息不能与已有的相同
        Dim R As DataRow = e.DataRow
        Dim tSpLB, tSPMC, tSPDW As String  '受影响行的键值	
        Dim tR As DataRow
        Select Case e.DataCol.Name
            Case "商品类别", "商品名称", "商品单位"
                ' The candidate key uses the incoming value for the edited column and the row's
                ' current values for the other two.
                tSpLB = IIf(e.DataCol.Name = "商品类别", e.NewValue, R("商品类别"))
                tSPMC = IIf(e.DataCol.Name = "商品名称", e.NewValue, R("商品名称"))
                tSPDW = IIf(e.DataCol.Name = "商品单位", e.NewValue, R("商品单位"))
                ' The check runs only when all three parts are non-blank, so a partly filled key
                ' is never rejected.
                If tSpLB.Trim > "" AndAlso tSPMC.Trim > "" AndAlso tSPDW.Trim > "" Then
                    R = e.DataTable.SQLFind("商品类别='" & SqlValue(tSpLB) & "' and 商品名称='" & SqlValue(tSPMC) & "' and 商品单位='" & SqlValue(tSPDW) & "'")
                    ' SQLFind searches the database, while Find searches only rows loaded here; a
                    ' match among loaded rows is reported first.
                    tR = e.DataTable.Find("商品类别='" & SqlValue(tSpLB) & "' and 商品名称='" & SqlValue(tSPMC) & "' and 商品单位='" & SqlValue(tSPDW) & "'")
                    If Not tR Is Nothing Then
                        MessageBox.Show("表里已存在: " & tSpLB & "\" & tSPMC & "\" & tSPDW)
                        e.Cancel = True
                    ElseIf Not R Is Nothing Then
                        MessageBox.Show("数据库已存在: " & tSpLB & "\" & tSPMC & "\" & tSPDW)
                        e.Cancel = True
                    End If
                End If
        End Select
    End Sub

    Sub BeforeSaveDataRow(ByVal e As DataRowEventArgs)
        Dim R0 As DataRow, R As DataRow
        Dim tSpLB, tSPMC, tSPDW, tCol As String
        tSpLB = e.DataRow("商品类别")
        tSPMC = e.DataRow("商品名称")
        tSPDW = e.DataRow("商品单位")
        ' Each visible column other than the key and 质保期 is treated as a price column whose name
        ' goes into 客户名称.
        For Each col As DataCol In e.DataTable.DataCols
            If Not Tables(e.DataTable.Name).Cols(col.Name).Visible Then
                Continue For
            End If
            tCol = col.Name
            Select Case tCol
                Case "商品类别", "商品名称", "商品单位", "质保期" : Continue For
                Case Else '动态数据  								
                    ' Zero, the default from DataRowAdding, never creates history.
                    If e.DataRow(col.Name) = 0 Then '价格为0,不用写价格历史表了
                        Continue For
                    End If
                    ' Looks for existing history for this product and party in the database,
                    ' whether or not the product row is new.
                    R0 = DataTables("价格历史").SQLFind("商品类别='" & SqlValue(tSpLB) & "' and 商品名称='" & SqlValue(tSPMC) & "' and 商品单位='" & SqlValue(tSPDW) & "' and 客户名称='" & SqlValue(col.Name) & "'") '可以不管是新插入的还是原有的行
                    ' No history yet, so the first nonzero price is recorded.
                    If R0 Is Nothing Then ' 找不到 价格历史表里面的,说明是新加的:商品,加上:客户名称 这样新增的客户的列时(价格为0时,上面已经Continue了)
                        DataTables("价格历史").StopRedraw()
                        R = DataTables("价格历史").AddNew
                        R("商品类别") = e.DataRow("商品类别")
                        R("商品名称") = e.DataRow("商品名称")
                        R("商品单位") = e.DataRow("商品单位")
                        R("客户名称") = col.Name
                        R("价格日期") = Now()
                        R("价格") = e.DataRow(col.Name)
                        ' The history row is saved and then removed from the rows loaded in 价格历史.
                        R.Save()
                        R.Remove()
                        DataTables("价格历史").ResumeRedraw()
                    Else '有以前价格的行
                        ' With history present, a record is added only when the price had an
                        ' original value and now differs from it.
                        If e.DataRow.OriginalIsNull(tCol) Then
                            Continue For
                        End If
                        If e.DataRow.OriginalValue(tCol) = e.DataRow(tCol) Then
                            Continue For
                        End If
                        DataTables("价格历史").StopRedraw()
                        R = DataTables("价格历史").AddNew
                        R("商品类别") = e.DataRow("商品类别")
                        R("商品名称") = e.DataRow("商品名称")
                        R("商品单位") = e.DataRow("商品单位")
                        R("客户名称") = col.Name
                        R("价格日期") = Now()
                        R("价格") = e.DataRow(col.Name)
                        R.Save()
                        R.Remove()
                        DataTables("价格历史").ResumeRedraw()
                    End If '首先判断 R0是不是空,如果是空,那么写入一条记录,并且暂停刷新,写完后 恢复刷新; 如果不是空,那么要跟原来的价格对比一下
            End Select

        Next
    End Sub

    Sub DataRowAdding(ByVal e As DataRowEventArgs)
        ' Every non-key column, 质保期 included, starts at 0.
        For Each col As DataCol In e.DataTable.DataCols
            Select Case col.Name
                Case "商品类别", "商品名称", "商品单位"
                Case Else '动态数据  								
                    e.DataRow(col.Name) = 0
            End Select
        Next
    End Sub

    Sub CurrentChanged(ByVal e As TableEventArgs)
        Dim R As Row
        Dim tColName As String
        R = e.Table.Current
        tColName = e.Table.Cols(e.Table.ColSel).Name
        ' The filter 1=2 matches nothing, so with no current row the history table is emptied.
        If R Is Nothing Then
            DataTables("价格历史").LoadFilter = "1=2"
            DataTables("价格历史").Load()
        End If
    End Sub
    Sub Click(ByVal e As RowColEventArgs)
        Dim R As Row, tRowFilterStr As String
        Dim tColName As String
        R = e.Table.Current
        tColName = e.Table.Cols(e.Table.ColSel).Name
        If R Is Nothing Then
            tRowFilterStr = "1=2"
        Else
            Select Case tColName
                ' Key columns and 质保期 are not prices, so they also load an empty history.
                Case "商品类别", "商品名称", "商品单位", "质保期" : tRowFilterStr = "1=2"
                Case Else '动态数据  								
                    ' A price cell loads the history for this product and the party named by the
                    ' column.
                    tRowFilterStr = "商品类别='" & SqlValue(R("商品类别")) & "' and 商品名称='" & SqlValue(R("商品名称")) & "' and 商品单位='" & SqlValue(R("商品单位")) & "' and 客户名称='" & SqlValue(tColName) & "'"
            End Select
        End If
        DataTables("价格历史").LoadFilter = tRowFilterStr
        DataTables("价格历史").Load()

        ' The history is reloaded even when the form is closed; only the labels depend on it being
        ' open.
        If Forms("历史价格").Opened = False Then Exit Sub
        ' 客户管理 is checked before 供应商管理, both by 客户名称. If neither matches, t1 keeps its old text.
        If Not DataTables("客户管理").SQLFind("客户名称='" & SqlValue(tColName) & "'") Is Nothing Then
            Forms("历史价格").Controls("t1").text = "客户名称:" & tColName
        ElseIf Not DataTables("供应商管理").SQLFind("客户名称='" & SqlValue(tColName) & "'") Is Nothing Then
            Forms("历史价格").Controls("t1").text = "供应商名称:" & tColName
        End If
        Forms("历史价格").Controls("t2").text = "商品:" & e.Row("商品类别") & "\" & e.Row("商品名称") & "\" & e.Row("商品单位")
        Tables("价格历史").Sort = "价格日期 desc"
    End Sub

    Private Function SqlValue(ByVal v As Object) As String
        ' Appending "" turns Nothing into an empty string, and each single quote is doubled, so
        ' O'Brien becomes O''Brien inside the quoted literal.
        Return Replace(v & "", "'", "''")
    End Function
End Module
