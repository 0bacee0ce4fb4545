' Holds the form-driven routines for orders and purchase orders: adding or deleting rows in a
' named table, and narrowing what 主订单 and 采购单 load using the text in form combo boxes. It also
' builds a purchase order from the checked main orders by grouping their 订单明细 on the server and
' writing header, detail and link rows. Other routines fill Excel templates for each checked row,
' save them under ProjectPath Reports and open them. Every routine takes an Args array; several
' return 1 or 2 when they stop early. Option Compare Text makes string comparisons such as = and >
' ignore case.
Option Compare Text

Imports Foxtable
Imports Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports Foxtable.XLS
Imports System.Reflection
Imports System.Text

Public Module UserCode

    ''' <summary>
    ''' Args(0) is the action and Args(1) the table name; "增加" adds one row to the DataTable, "删除"
    ''' deletes rows of the Table, and any other action does nothing.
    ''' </summary>
    Function 删除保存操作(ByVal Args() As Object)
        Dim ActionType As String = CStr(Args(0)) '参数1
        Dim TableName As String = CStr(Args(1)) '参数2
        If ActionType = "增加" Then
            DataTables(TableName).AddNew(1)
        ElseIf ActionType = "删除" Then
            Dim ed As Integer = Tables(TableName).BottomPosition
            Dim i As Integer = Tables(TableName).TopPosition
            ' Deletes from BottomPosition up to TopPosition so earlier deletions never shift rows
            ' still to be deleted; with Top 2 and Bottom 4 it removes rows 4, 3, then 2, and
            ' nothing if Bottom is below Top.
            While ed >= i
                Tables(TableName).Rows(ed).Delete()
                ed -= 1
            End While
        End If
    End Function

    ''' <summary>
    ''' Reads three combo boxes on the 主订单 form and reloads 主订单 with a filter built from them.
    ''' </summary>
    Function 查询(ByVal Args() As Object)

        Dim xlbl As String = Forms("主订单").Controls("ComboBox1").text
        Dim sjbh As String
        Dim xzkh As String = Forms("主订单").Controls("ComboBox2").text
        Dim jdrq As String = Forms("主订单").Controls("ComboBox3").text
        ' Starting from "1=1" lets each optional clause be appended with " and ..."; if ComboBox1
        ' holds A1 and the others are empty, the filter is "1=1 and 订单号 like 'A1%'".
        sjbh = "1=1"

        ' Only non-empty text is greater than "", so empty boxes add no clause; single quotes are
        ' doubled to stay inside the SQL literal.
        If xlbl > "" Then
            sjbh = sjbh + " and 订单号 like '" + xlbl.Replace("'", "''") + "%'"
        End If

        If xzkh > "" Then
            sjbh = sjbh + " and 客户名称 like '%" + xzkh.Replace("'", "''") + "%'"
        End If

        ' Date literals differ by backend: Access uses #date#, SQL Server a quoted string, and
        ' other source types get no date clause.
        If jdrq > "" AndAlso DataTables("主订单").SourceType = enumSourceType.Access Then
            sjbh = sjbh + " And 建单日期=#" + jdrq.Replace("'", "''") + "#"
        End If

        If jdrq > "" AndAlso DataTables("主订单").SourceType = enumSourceType.SQLServer Then
            sjbh = sjbh + " And 建单日期='" + jdrq.Replace("'", "''") + "'"
        End If

        ' The filter is set before Load so the reload fetches only matching rows.
        DataTables("主订单").LoadFilter = sjbh
        DataTables("主订单").Load(True)
    End Function

    Function 生成采购单(ByVal Args() As Object)
        Dim sl As New StringBuilder()
        Dim ddbh As String
        For Each dr As Row In Tables("主订单").Rows

            If dr.Checked = False Then

                Continue For

            End If
            ' Collects each checked order number as a quoted item followed by a comma.
            sl.Append("'" & SqlText(dr("订单号")) & "',")

        Next
        ddbh = sl.ToString()
        If ddbh > "" Then

            ' Drops the trailing comma, so "'A1','A2'," becomes "'A1','A2'".
            ddbh = ddbh.TrimEnd(",")

        End If

        ' Returns 1 when no order is checked.
        If ddbh = "" Then

            MessageBox.Show("无...")

            Return 1

        End If


        ' Besides the selected orders, only details with a positive 预定数量 take part in the
        ' grouping.
        Dim sqlfs As String = "[订单号] in (" + ddbh + ") and 预定数量>0"

        ' Sums 预定数量 per 商品类别, 商品名称 and 商品单位 into table 统计表1, grouping the server data.
        Dim gbrr As New Foxtable.GroupTableBuilder("统计表1", Foxtable.DataTables("订单明细"))
        gbrr.Groups.AddDef("商品类别")
        gbrr.Groups.AddDef("商品名称")
        gbrr.Groups.AddDef("商品单位")
        gbrr.Totals.AddDef("预定数量", False)
        gbrr.FromServer = True
        gbrr.Filter = sqlfs
        gbrr.Build() '生成这个表 就是你看不见的  

        Dim trr As Foxtable.Table = Tables("统计表1")

        ' Returns 2 when the selected orders have no details with a positive quantity.
        If trr.Rows.Count = 0 Then

            MessageBox.Show("无...")

            Return 2

        End If

        ' The header row is saved before the detail loop, and each detail copies its 采购单号.
        Dim nr As Foxtable.Row = Tables("采购单").AddNew()
        nr.Save()

        '生成采购单
        For Each crr As Foxtable.Row In trr.Rows

            Dim mr As Foxtable.Row = Tables("采购明细").AddNew()
            mr("商品类别") = crr("商品类别")
            mr("商品名称") = crr("商品名称")
            mr("商品单位") = crr("商品单位")
            mr("预采购数") = crr("预定数量")
            mr("采购单号") = nr("采购单号")
            mr.Save()

        Next


        ' This query has no 预定数量 condition, so a link row is written for every detail key of the
        ' selected orders.
        Dim ddmxjs As List(Of String) = DataTables("订单明细").SQLGetValues("订单明细键", "[订单号] in (" + ddbh + ")")

        Foxtable.Output.Show(sqlfs & "  " & ddmxjs.Count & "   [订单号] in (" & ddbh & ")")

        '增加记录明细 为下次采购 保存 时 取消归类做准备
        For Each sr As String In ddmxjs

            ' Each 记录明细键 row ties one 订单明细键 to the new 采购单号.
            Dim jlmq As Foxtable.Row = Tables("记录明细键").AddNew()
            jlmq("采购单号") = nr("采购单号")
            jlmq("订单明细键") = sr
            jlmq.Save()

        Next

    End Function

    ''' <summary>
    ''' Because of Exit For at the end of the loop, only the first checked order is previewed.
    ''' </summary>
    Function 打印预览(ByVal Args() As Object)

        '打印记录表
        Dim rowList As List(Of Foxtable.Row) = Tables("主订单").GetCheckedRows()


        If rowList.Count = 0 Then
            MessageBox.Show("无....")
            Return 1
        End If

        For Each dr As Foxtable.Row In rowList

            Dim excelapp As Microsoft.Office.Interop.Excel.ApplicationClass
            Dim mbr As New Foxtable.XLS.Book("d:\ct送鲜生数据文件\打印模版.xls")

            ' The report file is named by the order number, so generating the same order twice
            ' overwrites the earlier file.
            Dim bc As String = ProjectPath & "Reports\" & dr("订单号") & ".xls"
            mbr.AddDataTable("主订单", "db", "Select * from {主订单} where 订单号= '" & SqlText(dr("订单号")) & "'")
            mbr.AddDataTable("订单明细", "db", "Select * from {订单明细} where 订单号= '" & SqlText(dr("订单号")) & "'")

            mbr.AddRelation("主订单", "订单号", "订单明细", "订单号")

            mbr.Marks.Add("当前日期", DateTime.Now)
            Dim r As Foxtable.DataRow
            ' Contact marks are added only when a 客户管理 row with the same 客户名称 exists.
            r = DataTables("客户管理").SQLFind("客户名称='" & SqlText(dr("客户名称")) & "'", "", 0)
            If r IsNot Nothing Then

                mbr.Marks.Add("联系人", r("联系人"))
                mbr.Marks.Add("联系电话", r("联系电话"))

            End If

            mbr.Build()

            mbr.Save(bc)

            ' Opens the saved file through Excel interop, protects its first sheet with a
            ' password, shows the print preview, and then quits Excel.
            excelapp = New Microsoft.Office.Interop.Excel.ApplicationClass

            Dim wb As Microsoft.Office.Interop.Excel.Workbook = excelapp.Workbooks.Open(bc, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

            Dim ws As Microsoft.Office.Interop.Excel.Worksheet = wb.Worksheets(1)

            ws.Protect("foxtable", Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

            excelapp.Visible = True

            ws.PrintPreview()
            excelapp.Quit()
            Exit For

        Next


    End Function

    ''' <summary>
    ''' Asks for confirmation, then fills the template once for each checked order and opens each
    ''' saved file.
    ''' </summary>
    Function 生成送货单(ByVal Args() As Object)

        '打印记录表
        Dim zddname As String
        Dim rowList As List(Of Foxtable.Row) = Tables("主订单").GetCheckedRows()

        If rowList.Count = 0 Then
            MessageBox.Show("无....")
            Return 1
        End If

        Dim rlss As DialogResult = MessageBox.Show("当前选中有: " & rowList.Count & " 个订单,是否继续?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If rlss = DialogResult.No Then
            Return 1
        End If

        ' The data source name for the template queries is the first connection; with no
        ' connections it stays Nothing.
        If Foxtable.Connections.Count > 0 Then

            zddname = Foxtable.Connections(0).Name

        End If

        For Each rr As Foxtable.Row In rowList

            Dim mbr As New Foxtable.XLS.Book("d:\ct送鲜生数据文件\打印模版.xls")
            Dim bc As String = ProjectPath & "Reports\" & rr("订单号") & ".xls"
            mbr.AddDataTable("主订单", zddname, "Select * from {主订单} where 订单号= '" & SqlText(rr("订单号")) & "'")
            mbr.AddDataTable("订单明细", zddname, "Select * from {订单明细} where 订单号= '" & SqlText(rr("订单号")) & "'")


            mbr.AddRelation("主订单", "订单号", "订单明细", "订单号")

            mbr.Marks.Add("当前日期", DateTime.Now)
            Dim r As Foxtable.DataRow
            r = DataTables("客户管理").SQLFind("客户名称='" & SqlText(rr("客户名称")) & "'", "", 0)
            If r IsNot Nothing Then

                mbr.Marks.Add("联系人", r("联系人"))
                mbr.Marks.Add("联系电话", r("联系电话"))

            End If

            mbr.Build()

            mbr.Save(bc)

            ' Opens the saved workbook with its associated program.
            Dim p As New Foxtable.Process
            p.File = bc
            p.Start()

        Next
    End Function

    ''' <summary>
    ''' Same flow as the delivery routine, but it uses the 采购单 rows, the 采购单.xls template and no
    ''' extra marks.
    ''' </summary>
    Function 生成采购单导出EXCEL(ByVal Args() As Object)

        '打印记录表
        Dim zddname As String
        Dim rowList As List(Of Foxtable.Row) = Tables("采购单").GetCheckedRows()

        If rowList.Count = 0 Then
            MessageBox.Show("无....")
            Return 1
        End If

        Dim rlss As DialogResult = MessageBox.Show("当前选中有: " & rowList.Count & " 个订单,是否继续?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If rlss = DialogResult.No Then
            Return 1
        End If

        If Foxtable.Connections.Count > 0 Then

            zddname = Foxtable.Connections(0).Name

        End If

        For Each rr As Foxtable.Row In rowList

            Dim mbr As New Foxtable.XLS.Book("d:\ct送鲜生数据文件\采购单.xls")
            Dim bc As String = ProjectPath & "Reports\" & rr("采购单号") & ".xls"
            mbr.AddDataTable("采购单", zddname, "Select * from {采购单} where 采购单号= '" & SqlText(rr("采购单号")) & "'")
            mbr.AddDataTable("采购明细", zddname, "Select * from {采购明细} where 采购单号= '" & SqlText(rr("采购单号")) & "'")


            mbr.AddRelation("采购单", "采购单号", "采购明细", "采购单号")

            mbr.Build()

            mbr.Save(bc)

            Dim p As New Foxtable.Process
            p.File = bc
            p.Start()


        Next


    End Function

    ''' <summary>
    ''' Reloads 采购单 using a 采购单号 prefix and a date taken from the 采购单 form.
    ''' </summary>
    Function 采购单查询(ByVal Args() As Object)

        Dim clbh As String = ""
        Dim dyrq As String = ""
        Dim sjbh As String = ""
        clbh = Forms("采购单").Controls("ComboBox1").text
        dyrq = Forms("采购单").Controls("ComboBox2").text
        sjbh = "1=1"
        If clbh > "" Then
            sjbh = sjbh + " and 采购单号 like '" + clbh.Replace("'", "''") + "%'"
        End If
        ' The date syntax is chosen from the source type of 主订单, not 采购单.
        If dyrq > "" AndAlso DataTables("主订单").SourceType = enumSourceType.Access Then
            sjbh = sjbh + " And 建单日期=#" + dyrq.Replace("'", "''") + "#"
        End If

        If dyrq > "" AndAlso DataTables("主订单").SourceType = enumSourceType.SQLServer Then
            sjbh = sjbh + " And 建单日期='" + dyrq.Replace("'", "''") + "'"
        End If

        DataTables("采购单").LoadFilter = sjbh
        DataTables("采购单").Load(True)

    End Function

    ''' <summary>
    ''' Converts a value to text and doubles its single quotes so it can sit inside a quoted SQL
    ''' literal; Nothing and DBNull become "".
    ''' </summary>
    Private Function SqlText(ByVal v As Object) As String
        Return Convert.ToString(v).Replace("'", "''")
    End Function

End Module
