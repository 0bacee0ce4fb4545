' Prepares a local Access database folder, limits which rows some external tables load, and closes
' the project when a form's text fails a hash check. The data files are copied from the project's
' Attachments folder before the Jet connection string points at the local copy.
Option Compare Text

Imports Foxtable

Namespace My
    Partial Friend Class MyApplication
    End Class
End Namespace

Public Module UserCode

    Public Sub BeforeConnectOuterDataSource(ByVal e As Foxtable.BeforeConnectOuterDataSourceEventArgs) '连接到外部数据库
        ' Files are copied only when missing, so existing local data is never overwritten.
        If Not FileSys.FileExists("d:\ct送鲜生数据文件\mdb.mdb") Then
            If Not FileSys.DirectoryExists("d:\ct送鲜生数据文件") Then
                FileSys.CreateDirectory("d:\ct送鲜生数据文件")
            End If
            FileSys.CopyFile(ProjectPath & "Attachments\ct-送鲜生数据文件.MDB", "d:\ct送鲜生数据文件\mdb.mdb")
        End If
        If Not FileSys.FileExists("d:\ct送鲜生数据文件\采购单.xls") Then
            FileSys.CopyFile(ProjectPath & "Attachments\采购单.xls", "d:\ct送鲜生数据文件\采购单.xls")
        End If
        If Not FileSys.FileExists("d:\ct送鲜生数据文件\打印模版.xls") Then
            FileSys.CopyFile(ProjectPath & "Attachments\打印模版.xls", "d:\ct送鲜生数据文件\打印模版.xls")
        End If
        e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=d:\ct送鲜生数据文件\mdb.mdb;Persist Security Info=False"
    End Sub

    Public Sub BeforeLoadOuterTable(ByVal e As Foxtable.BeforeLoadOuterTableEventArgs) '当加载表时，过滤数据
        Select Case e.DataTableName
            Case "价格历史", "主订单", "订单明细", "采购单", "采购明细", "记录明细键"
                ' For these six tables only rows with a null _Identify load; other tables keep
                ' their default query.
                e.SelectString = "Select * From {" + e.DataTableName + "} Where [_Identify] Is Null"

        End Select


    End Sub

    Public Sub Timer_计划2()

        ' The check does nothing unless the 程序注册 form is open.
        If Not Forms("程序注册").Opened Then
            Exit Sub
        End If
        ' The form text plus a fixed suffix is hashed and compared with a stored value; any
        ' mismatch exits the project.
        If MD5Encrypt(Forms("程序注册").Text & "123@#$%gfdD}{") <> "2jWLk9E3b5llwmlPok3HEw==" Then
            Syscmd.Project.Exit(False)
        End If
    End Sub

End Module
