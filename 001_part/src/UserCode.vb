' Handles purchase-order data events: deleting a row also deletes database rows with its 采购单号 from
' its own table, 采购明细 and 记录明细键, and adding a row saves it at once. Changing the current row opens
' form 采购单 if it is closed and reloads both detail tables for that order. Each 记录明细键 row is then
' refreshed from 订单明细 and 主订单 and saved.
Option Compare Text

Imports Foxtable
Imports Foxtable.Common
Imports Foxtable.ThirdParty

Public Module UserCode


    Public Sub DataRowDeleting(ByVal e As DataRowEventArgs)
        '请将事件处理代码写在下面


        e.DataTable.SQLDeleteFor("采购单号='" & SqlText(e.DataRow("采购单号")) & "'")
        DataTables("采购明细").SQLDeleteFor("采购单号='" & SqlText(e.DataRow("采购单号")) & "'")
        DataTables("记录明细键").SQLDeleteFor("采购单号='" & SqlText(e.DataRow("采购单号")) & "'")

    End Sub

    Public Sub DataRowAdded(ByVal e As DataRowEventArgs)
        '请将事件处理代码写在下面

        e.DataRow.Save()

    End Sub
    Public Sub CurrentChanged(ByVal e As TableEventArgs)
        '请将事件处理代码写在下面

        Dim s As String
        If e.Table.Current Is Nothing Then
            ' This filter matches nothing, so the detail tables load empty when no row is current.
            s = "1=2"
        Else
            s = "采购单号='" & SqlText(e.Table.Current("采购单号")) & "'"
        End If

        If Forms("采购单").Opened = False Then
            Forms("采购单").Open(Integer.MaxValue, Integer.MaxValue)
        End If

        DataTables("采购明细").LoadFilter = s
        DataTables("采购明细").Load()

        DataTables("记录明细键").LoadFilter = s
        DataTables("记录明细键").Load()

        For Each rd As Row In Tables("记录明细键").Rows

            Dim odr As DataRow = DataTables("订单明细").SQLFind("订单明细键='" & SqlText(rd("订单明细键")) & "'")
            If odr Is Nothing Then Continue For

            Dim mdr As DataRow = DataTables("主订单").SQLFind("订单号='" & SqlText(odr("订单号")) & "'")

            If Not mdr Is Nothing Then

                rd("客户名称") = mdr("客户名称")
                rd("建单日期") = mdr("建单日期")

            End If

            For Each col As Col In Tables("记录明细键").Cols

                ' Only columns that also exist in 订单明细 are copied, and the others keep their
                ' values.
                If Not DataTables("订单明细").DataCols.Contains(col.Name) Then Continue For


                rd(col.Name) = odr(col.Name)

            Next


            rd.Save()

        Next


    End Sub

    Private Function SqlText(ByVal value As Object) As String
        ' Doubling single quotes keeps the value inside the quoted SQL literal, so O'Neil becomes
        ' O''Neil.
        Return Convert.ToString(value).Replace("'", "''")
    End Function
End Module
