' Handlers for Foxtable row and column events keep a purchase-detail table consistent with its
' lookup tables. Column changes reject a 供应商 missing from 供应商管理, take the unit price from the
' matching 商品管理 row, and recompute 总金额. Saving a row whose nonzero 采购单价 changed adds a 价格历史
' record, and new rows are refused without a current 采购单 that has a 采购单号. Moving the current row
' reloads 价格历史 and 记录明细键 for it, then copies shared columns from matching 订单明细 rows into 记录明细键.
Option Compare Text

Imports System.Windows.Forms
Imports Foxtable

Public Module UserCode

	''' <summary>
	''' Doubles single quotes so the value can sit inside a quoted SQL literal, e.g. a'b becomes
	''' a''b.
	''' </summary>
	Private Function SqlText(ByVal value As Object) As String
		Return Convert.ToString(value).Replace("'", "''")
	End Function

	Public Sub DataColChanging(ByVal e As DataColEventArgs)
		' An empty new value fails the > "" test, so clearing the supplier skips the lookup.
		If e.DataCol.Name = "供应商" AndAlso e.NewValue > "" Then
			Dim row1 As DataRow = DataTables("供应商管理").SQLFind("客户名称='" & SqlText(e.NewValue) & "'", "", 0)
			If row1 Is Nothing Then
				' Cancelling keeps the old value, so only suppliers present in 供应商管理 can be
				' entered.
				e.Cancel = True
				MessageBox.Show("供应商管理里面无此: " & e.NewValue & " ,请添加后保存,再选择")
			End If
		End If
	End Sub

	Public Sub BeforeSaveDataRow(ByVal e As Foxtable.DataRowEventArgs)
		If e.DataRow.IsNull("供应商") Then
		Else
			If e.DataRow.IsNull("采购单价") Then
			Else
				' History is written only when a supplier is set, the new price is nonzero, and an
				' earlier non-null price differs from it, so a row's first price creates no
				' record.
				If e.DataRow("采购单价") = 0 Then
				Else
					If e.DataRow.OriginalIsNull("采购单价") Then
					Else
						If e.DataRow.OriginalValue("采购单价") = e.DataRow("采购单价") Then
						Else
							DataTables("价格历史").StopRedraw()
							Dim xRow As DataRow = DataTables("价格历史").AddNew(1)
							xRow("商品类别") = e.DataRow("商品类别")
							xRow("商品名称") = e.DataRow("商品名称")
							xRow("商品单位") = e.DataRow("商品单位")
							xRow("客户名称") = e.DataRow("供应商")
							xRow("价格日期") = Now
							xRow("价格") = e.DataRow("采购单价")
							xRow.Save()
							' After Save has stored the record, Remove takes it out of the loaded
							' rows, leaving the loaded 价格历史 as CurrentChanged filtered it.
							xRow.Remove()
							DataTables("价格历史").ResumeRedraw()
						End If
					End If
				End If
			End If
		End If
	End Sub

	Public Sub DataColChanged(ByVal e As DataColEventArgs)
		Dim rowDylb As DataRow = e.DataRow
		Dim sCol As String
		sCol = e.DataCol.Name
		Select Case sCol
			Case "供应商"
				Dim rowCsdj As DataRow
				rowCsdj = DataTables("商品管理").SQLFind("商品类别='" & SqlText(rowDylb("商品类别")) & "' and 商品名称='" & SqlText(rowDylb("商品名称")) & "' and 商品单位='" & SqlText(rowDylb("商品单位")) & "'", "", 0)
				If rowCsdj Is Nothing Then
				Else
					If e.NewValue > "" Then
						' The supplier name is used as a column name of the 商品管理 row, e.g.
						' supplier X reads rowCsdj("X").
						e.DataRow("采购单价") = rowCsdj(e.NewValue)
					Else
						e.DataRow("采购单价") = 0
					End If
				End If

			Case "采购单价", "实采购数"
				' Both values must be positive; price 2.5 and quantity 4 give 10, while a zero
				' leaves 总金额 unchanged.
				If e.DataRow("采购单价") > 0 AndAlso e.DataRow("实采购数") > 0 Then
					e.DataRow("总金额") = e.DataRow("采购单价") * e.DataRow("实采购数")
				End If
		End Select
	End Sub

	Public Sub BeforeAddDataRow(ByVal e As Foxtable.DataRowEventArgs)
		If Tables("采购单").Current Is Nothing Then
			MessageBox.Show("请先建立 采购单")
			e.Cancel = True
		ElseIf Tables("采购单").Current.IsNull("采购单号") Then
			MessageBox.Show("请先建立 采购单号")
			e.Cancel = True
		End If
	End Sub

	Public Sub CurrentChanged(ByVal e As TableEventArgs)

		' Without focus nothing is reloaded, so current-row changes made while the table is not
		' focused are ignored.
		If e.Table.Focused = False Then Exit Sub
		'取得表格当前行
		Dim rd As Row
		rd = e.Table.Current

		Dim sCol As String
		'取得表格当前操作的列的名称sCol
		sCol = e.Table.Cols(e.Table.ColSel).Name

		If rd Is Nothing Then
			'更新相关表格的过滤条件
			DataTables("价格历史").LoadFilter = "1=2"
			DataTables("价格历史").Load(True, Nothing)
			DataTables("记录明细键").LoadFilter = "1=2"
			DataTables("记录明细键").Load(True, Nothing)
			Exit Sub
		End If

		Dim sFilter_Sub_Price As String
		sFilter_Sub_Price = "商品类别='" & SqlText(rd("商品类别")) & "' and 商品名称='" & SqlText(rd("商品名称")) & "' and 商品单位='" & SqlText(rd("商品单位")) & "' and 客户名称='" & SqlText(rd("供应商")) & "'"
		If Not DataTables.Contains("价格历史") Then
			DataTables.Load("价格历史")
		End If
		DataTables("价格历史").LoadFilter = sFilter_Sub_Price
		DataTables("价格历史").Load(True, Nothing)

		If Forms("历史价格").Opened = True Then
			Forms("历史价格").Controls("t1").text = "供应商名称:" & rd("供应商")
			Forms("历史价格").Controls("t2").text = "商品:" & rd("商品类别") & "\" & rd("商品名称") & "\" & rd("商品单位")

			Tables("价格历史").Sort = "价格日期 desc"
		End If

		Dim ls_Number_OP As String
		Dim ls_Filter_Sub_Sub As String
		ls_Number_OP = DataTables("记录明细键").SQLGetComboListString("订单明细键", "采购单号='" & SqlText(rd("采购单号")) & "'", "")
		ls_Filter_Sub_Sub = "1=2"
		If ls_Number_OP > "" Then
			' Turns the |-separated key list into quoted SQL items, e.g. k1|k2 becomes 'k1','k2'.
			ls_Number_OP = "'" & ls_Number_OP.Replace("'", "''").Replace("|", "','") & "'"
			' Keeps only keys whose 订单明细 row has the same product as the current row.
			ls_Number_OP = DataTables("订单明细").SQLGetComboListString("订单明细键", "订单明细键 In(" & ls_Number_OP & ") And 商品类别='" & SqlText(rd("商品类别")) & "' and 商品名称='" & SqlText(rd("商品名称")) & "' and 商品单位='" & SqlText(rd("商品单位")) & "'", "")
			If ls_Number_OP > "" Then
				ls_Number_OP = "'" & ls_Number_OP.Replace("'", "''").Replace("|", "','") & "'"
				ls_Filter_Sub_Sub = "采购单号='" & SqlText(rd("采购单号")) & "' And 订单明细键 in(" & ls_Number_OP & ") "
			End If
		End If
		DataTables("记录明细键").LoadFilter = ls_Filter_Sub_Sub
		DataTables("记录明细键").Load(True, Nothing)

		' Empty here means either lookup found no keys, and 记录明细键 was loaded with 1=2.
		If ls_Number_OP = "" Then
			Exit Sub
		End If
		Dim myRows As List(Of DataRow)
		myRows = DataTables("订单明细").SQLSelect("订单明细键 in(" & ls_Number_OP & ") and 商品类别='" & SqlText(rd("商品类别")) & "' and 商品名称='" & SqlText(rd("商品名称")) & "' and 商品单位='" & SqlText(rd("商品单位")) & "'", "", "")
		If myRows.Count = 0 Then
			Exit Sub
		End If
		Dim drTmp_Sub As DataRow
		Dim drTmp_Sub_JLDJ As DataRow
		Dim drTmp_Sub_DD As DataRow
		If Forms("采购单").Opened = False Then
			Forms("采购单").Open(Integer.MaxValue, Integer.MaxValue)
		End If
		For Each drTmp_Sub In myRows
			' Find searches only the 记录明细键 rows just loaded for this order and these keys.
			drTmp_Sub_JLDJ = DataTables("记录明细键").Find("订单明细键='" & SqlText(drTmp_Sub("订单明细键")) & "'", "", 0)
			If drTmp_Sub_JLDJ Is Nothing Then
			Else
				drTmp_Sub_DD = DataTables("订单明细").SQLFind("订单明细键='" & SqlText(drTmp_Sub("订单明细键")) & "'", "", 0)
				If drTmp_Sub_DD Is Nothing Then
				Else
					' The 主订单 row found by 订单号 supplies 客户名称 and 建单日期.
					drTmp_Sub_DD = DataTables("主订单").SQLFind("订单号='" & SqlText(drTmp_Sub("订单号")) & "'", "", 0)
					If drTmp_Sub_DD Is Nothing Then
					Else
						drTmp_Sub_JLDJ("客户名称") = drTmp_Sub_DD("客户名称")
						drTmp_Sub_JLDJ("建单日期") = drTmp_Sub_DD("建单日期")
					End If
				End If
				' 遍历一遍 明细各列. 共用的用于更新.
				Dim c As Col
				For Each c In Tables("记录明细键").Cols
					' Only columns present in both tables are copied; other 记录明细键 columns keep
					' their values.
					If DataTables("订单明细").DataCols.Contains(c.Name) = False Then
						Continue For
					End If
					drTmp_Sub_JLDJ(c.Name) = drTmp_Sub(c.Name)
				Next
				drTmp_Sub_JLDJ.Save()
			End If
		Next
	End Sub
End Module
