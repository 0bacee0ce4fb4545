' Keeps a price column in 商品管理 matched to each customer name by changing that table's schema
' through an ADOXBuilder opened on the first connection. DataColChanging screens a new name before
' it is accepted. BeforeSaveDataRow then changes columns only when the saved name is found neither
' in this table's database nor in 供应商管理's. DataRowDeleting drops the column and removes the stored
' row. Option Compare Text makes every name comparison here case-insensitive.
Option Compare Text
Imports Foxtable


''' <summary>
''' Each customer name is also the name of a price column in 商品管理, so these handlers keep that
''' column in step with the name.
''' </summary>
Public Module UserCode

    Public Sub DataColChanging(ByVal e As Foxtable.DataColEventArgs)
        '请在此处编写事件代码
        If e.DataCol.Name = "客户名称" Then
            ' A blank or whitespace-only name is refused, so the indexing at e.NewValue(0) below
            ' always has a character to read.
            If e.NewValue Is Nothing OrElse e.NewValue.Trim = "" Then
                MessageBox.Show("不要直接清空客户名称,请删除或者直接改名")

                e.Cancel = True
                Exit Sub
            End If
            e.NewValue = e.NewValue.Trim
            Select Case e.NewValue
                ' These names are refused as the program's own names, per the message.
                Case "商品类别", "商品名称", "商品单位", "质保期"
                    e.Cancel = True
                    MessageBox.Show("禁止使用程序自带 名称: " & e.NewValue)
                    Exit Sub
                Case Else
            End Select


            ' The comparison ignores case, so a change from "abc" to "ABC" exits here and skips
            ' the duplicate checks.
            If e.OldValue = e.NewValue Then
                Exit Sub
            End If


            If Char.IsNumber(e.NewValue(0)) Then
                MessageBox.Show("客户名称不能以 数字开头,请用 中文或者 字母开头")
                e.Cancel = True
                Exit Sub
            End If

            Dim i As Integer
            ' Only letters and digits pass, and Char.IsLetter counts Chinese characters as
            ' letters. "张三A1" passes, while "A-B" stops at '-'.
            For i = 0 To e.NewValue.length - 1
                If Not Char.IsLetter(e.NewValue(i)) Then
                    If Not Char.IsNumber(e.NewValue(i)) Then
                        MessageBox.Show("客户名称只能包含,中文,字母,数字")
                        e.Cancel = True
                        Exit Sub
                    End If
                End If

            Next

            ' 检查客户名称存在性
            If e.DataTable.SQLFind("客户名称='" & e.NewValue & "'") IsNot Nothing Then
                MessageBox.Show("数据库已存在客户   " & e.NewValue)
                e.Cancel = True
                Exit Sub
            End If

            ' Find also sees loaded rows that are not yet saved. The same database and table pair
            ' is then checked in 供应商管理.
            If e.DataTable.Find("客户名称='" & e.NewValue & "'") IsNot Nothing Then
                MessageBox.Show("表里已存在客户   " & e.NewValue)
                e.Cancel = True
                Exit Sub
            End If

            If DataTables("供应商管理").SQLFind("客户名称='" & e.NewValue & "'") IsNot Nothing Then
                MessageBox.Show("供应商数据库里已存在客户   " & e.NewValue)
                e.Cancel = True
                Exit Sub
            End If

            If DataTables("供应商管理").Find("客户名称='" & e.NewValue & "'") IsNot Nothing Then
                MessageBox.Show("供应商表里已存在客户   " & e.NewValue)
                e.Cancel = True
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs before a row is written. A name already in the database already has its column, so only
    ''' new or renamed names reach the builder.
    ''' </summary>
    Public Sub BeforeSaveDataRow(ByVal e As Foxtable.DataRowEventArgs)
        '请在此处编写事件代码
        If e.DataRow.IsNull("客户名称") Then
            Exit Sub
        End If

        Dim strConn As String

        If e.DataTable.SQLFind("客户名称='" & CStr(e.DataRow("客户名称")).Replace("'", "''") & "'") IsNot Nothing Then
            Exit Sub
        End If

        If DataTables("供应商管理").SQLFind("客户名称='" & CStr(e.DataRow("客户名称")).Replace("'", "''") & "'") IsNot Nothing Then
            Exit Sub
        End If


        If Connections.Count > 0 Then
            strConn = Connections(0).Name
        End If

        Dim myBuilder As New ADOXBuilder(strConn)

        myBuilder.Open()

        ' Exceptions from the column changes are caught with no action, so Close and the fill
        ' below still run.
        Try

            '查看原始值是否为空 表示不是新添加的 并且新旧客户名字不一样 那么就需要把先前旧的客户删除掉 再添加新增的客户
            If Not e.DataRow.OriginalIsNull("客户名称") AndAlso e.DataRow.OriginalValue("客户名称") <> e.DataRow("客户名称") Then
                ' A rename drops the old column and adds a new empty one, so values under the old
                ' name are not carried over.
                myBuilder.Tables("商品管理").DeleteColumn(e.DataRow.OriginalValue("客户名称"))
            End If


            myBuilder.Tables("商品管理").AddColumn(e.DataRow("客户名称"), ADOXType.Double, 16)

        Catch ex As System.Exception
        End Try

        myBuilder.Close()

        ' Sets the customer's column to 0 in every stored 商品管理 row.
        DataTables("商品管理").SQLReplaceFor(e.DataRow("客户名称"), 0)

    End Sub

    ''' <summary>
    ''' New rows start as 合作中 = True.
    ''' </summary>
    Public Sub DataRowAdding(ByVal e As Foxtable.DataRowEventArgs)
        '请在此处编写事件代码
        e.DataRow("合作中") = True

    End Sub

    Public Sub DataRowDeleting(ByVal e As Foxtable.DataRowEventArgs)
        '请在此处编写事件代码
        If e.DataRow.IsNull("客户名称") Then
            Exit Sub
        End If


        Dim strConn As String
        If Connections.Count > 0 Then
            strConn = Connections(0).Name
        End If

        Dim myBuilder As New ADOXBuilder(strConn)

        myBuilder.Open()

        Try

            ' The column is found by the row's current name.
            myBuilder.Tables("商品管理").DeleteColumn(e.DataRow("客户名称"))

        Catch ex As System.Exception
        End Try

        myBuilder.Close()


        If e.DataRow.RowState <> Foxtable.DataRowState.Added Then
            ' A row never stored has no database row; a stored one is matched by _identify.
            e.DataTable.SQLDeleteFor("[_identify]=" & e.DataRow("_identify"))
        End If
    End Sub

End Module
