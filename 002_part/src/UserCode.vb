' Event handlers for an order table: they check new customer names against the customer table,
' delete an order's detail rows with the order, lock the order number, save new rows at once, and
' reload detail rows whenever the current order changes. SqlText quotes every value placed into a
' filter string.
Option Compare Text

Imports Foxtable

Public Module UserCode


    Public Sub DataColChanging(ByVal e As DataColEventArgs)

        If e.DataCol.Name = "客户名称" AndAlso e.NewValue > "" Then

            ' SqlText doubles quotes, so O'Neil becomes O''Neil inside the filter.
            Dim dr As DataRow = OO_00oOO.DataTables("客户管理").SQLFind("客户名称='" & SqlText(e.NewValue) & "'")

            If dr Is Nothing Then
                ' Cancelling keeps the previous value when no matching customer exists.
                e.Cancel = True
                MessageBox.Show("客户管理里面无此: " & e.NewValue & " ,请添加后保存,再选择")
            End If

        End If

    End Sub

    Public Sub DataRowDeleting(ByVal e As DataRowEventArgs)

        ' Stored rows with this order number are deleted from both this table and the detail
        ' table.
        e.DataTable.SQLDeleteFor("订单号='" & SqlText(e.DataRow("订单号")) & "'")
        OO_00oOO.DataTables("订单明细").SQLDeleteFor("订单号='" & SqlText(e.DataRow("订单号")) & "'")

    End Sub

    Public Sub PrepareEdit(ByVal e As RowColEventArgs)

        Select Case e.Col.Name
            Case "订单号"
                e.Cancel = True
        End Select

    End Sub

    Public Sub DataRowAdded(ByVal e As DataRowEventArgs)
        e.DataRow.Save()

    End Sub


    Public Sub CurrentChanged(ByVal e As TableEventArgs)

        If e.Table.Current Is Nothing Then
            ' The filter 1=2 matches nothing, so no detail rows load without a current order.
            OO_00oOO.DataTables("订单明细").LoadFilter = "1=2"
            OO_00oOO.DataTables("订单明细").Load()

            If OO_00oOO.Forms("主订单").Opened Then
                OO_00oOO.Forms("主订单").Controls("ddh").text = ""

            End If

            Exit Sub
        End If

        If OO_00oOO.Forms("主订单").Opened Then
            OO_00oOO.Forms("主订单").Controls("ddh").text = "当前订单号:" & e.Table.Current("订单号") & "     客户名称:" & e.Table.Current("客户名称")
            ' The colour swaps between red and blue on each change, so a switch is visible even
            ' when the text repeats.
            If CType(OO_00oOO.Forms("主订单").Controls("ddh").ForeColor, System.Drawing.Color) = System.Drawing.Color.Red Then
                OO_00oOO.Forms("主订单").Controls("ddh").ForeColor = System.Drawing.Color.Blue
            Else
                OO_00oOO.Forms("主订单").Controls("ddh").ForeColor = System.Drawing.Color.Red

            End If

        End If

        OO_00oOO.DataTables("订单明细").LoadFilter = "订单号='" & SqlText(e.Table.Current("订单号")) & "'"
        OO_00oOO.DataTables("订单明细").Load()

    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

End Module
