' 011: the project's own events.
Imports System.IO
Imports Foxtable
Imports Xunit

Public Class ProjectTests
    <Fact>
    Public Sub OpenCreatesTheDataFolderAndConnects()
        Dim s As New Session
        ' Path.Combine treats "d:" as an ordinary segment, so the data folder sits under the
        ' session folder.
        Dim data = Path.Combine(s.Folder, "d:", "ct送鲜生数据文件")
        Assert.True(File.Exists(Path.Combine(data, "mdb.mdb")))
        Assert.True(File.Exists(Path.Combine(data, "采购单.xls")))
        Assert.True(File.Exists(Path.Combine(data, "打印模版.xls")))
        Assert.Equal("db", Connections(0).Name)
    End Sub

    <Fact>
    Public Sub DocumentTablesLoadEmptyTheOthersWhole()
        Dim s As New Session
        s.SeedOrder()
        ' Reopening the project shows which tables start empty and which load in full.
        Host.Open(Path.Combine(s.Folder, "Project"))
        Assert.Single(s.Stored("主订单"))
        Assert.Empty(DataTables("主订单").DataRows)
        Assert.Empty(DataTables("订单明细").DataRows)
        Assert.Empty(DataTables("价格历史").DataRows)
        ' The lookup tables load whole, and SeedOrder gives each of them one row.
        Assert.Single(DataTables("客户管理").DataRows)
        Assert.Single(DataTables("商品管理").DataRows)
    End Sub

    <Fact>
    Public Sub LicenceCheckEndsTheProgramOnlyWhileTheFormIsOpen()
        Assert.Contains("[Form 导航] opened", Session.Program("show 导航" & vbLf))
        ' Choosing the registration node before showing 导航 makes the program exit instead of
        ' opening the form.
        Dim output = Session.Program("node 导航 导航树 程序注册" & vbLf & "show 导航" & vbLf)
        Assert.Contains("[Exit]", output)
        Assert.DoesNotContain("[Form 导航]", output)
    End Sub
End Class
