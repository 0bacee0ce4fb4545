' Two event handlers: one issues an SQL delete on the backing table for each deleted row that was
' already stored, and the other, after a load, redraws the chart on the open form 历史价格 from the 价格
' column of table 价格历史.
Option Compare Text

Imports System.Drawing
Imports Foxtable
Imports Foxtable.WinForm

Public Module UserCode
Public Sub DataRowDeleting(ByVal e As Foxtable.DataRowEventArgs) 
	' Rows still in Added state were never saved, so they get no SQL delete.
	If e.DataRow.RowState <> Foxtable.DataRowState.Added Then
			e.DataTable.SQLDeleteFor("[_identify]=" & e.DataRow("_identify"))
	End If
End Sub

Public Sub AfterLoad(ByVal e As Foxtable.LoadEventArgs)
  ' If the form is closed, there is no chart to redraw.
  If Not Forms("历史价格").Opened Then
  Exit Sub
  End If
  Dim chart1 As Chart = Forms("历史价格").Controls("Chart1")
   
    
  chart1.SeriesList.Clear()
  chart1.AxisX.ClearValueLabel()
 
  Dim s As ChartSeries = chart1.SeriesList.Add() '增加SeriesList里的实例
  Dim i As Integer
  Dim RowNum As Integer = Tables("价格历史").Rows.Count '数据点的个数

  s.Length = RowNum '设置数据的长度
  For i = RowNum - 1 To 0 Step - 1 '从最后一个数据点循环到第一个数据点
    '设置第i个数据点的 X坐标
    s.X(i) = RowNum - i  '设置了X坐标
    chart1.AxisX.SetValueLabel (i,i) '设置横坐标文本
    '设置第i个数据点的Y坐标
    s.Y(i)=Tables("价格历史").Rows(i)("价格")
    
  Next
   '标注最后一个点
  chart1.AxisX.SetValueLabel (RowNum,RowNum)
  s.LineColor = Color.Red '设置折线图的颜色
  s.MarkColor=Color.Green '设置标记符号的颜色
  s.MarkShape = 2 '设置标记符号的形状
  chart1.AxisX.AnnoWithLabels=True '水平轴文本和标记点一致
	  
End Sub

End Module
