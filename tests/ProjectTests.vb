' 011: the project's own events (J1-J3).
Imports System.IO
Imports Xunit

Public Class ProjectTests
    <Fact>
    Public Sub J1_OpenCreatesTheDataFolderAndConnects()
        Dim s As New Session
        Dim data = Path.Combine(s.Folder, "d:", "ct送鲜生数据文件")
        Assert.True(File.Exists(Path.Combine(data, "mdb.mdb")))
        Assert.True(File.Exists(Path.Combine(data, "采购单.xls")))
        Assert.True(File.Exists(Path.Combine(data, "打印模版.xls")))
        Assert.Equal("db", Foxtable.Connections(0).Name)
    End Sub
End Class
