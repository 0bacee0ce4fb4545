' Test helper: a fresh copy of the project and an empty working folder, opened the way the start
' opens it, driven with the start's commands.
Imports System.IO
Imports Foxtable

Public Class Session
    Private ReadOnly Log As New StringWriter
    Public ReadOnly Folder As String

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "fx-" & Guid.NewGuid().ToString("N"))
        Copy(Path.Combine(Root(), "Project"), Path.Combine(Folder, "Project"))
        Environment.CurrentDirectory = Folder
        Console.SetOut(Log)
        Host.Open(Path.Combine(Folder, "Project"))
    End Sub

    Public Shared Function Root() As String
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))
    End Function

    Private Shared Sub Copy(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(source)
            Copy(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>Runs the commands; returns what they printed.</summary>
    Public Function Run(ByVal ParamArray lines As String()) As String
        Log.GetStringBuilder().Clear()
        For Each l In lines
            Host.Run(l)
        Next
        Return Log.ToString()
    End Function

    ''' <summary>A customer 张三, a supplier 老王 and the product 蔬菜\白菜\斤 priced 12.5 and 8.</summary>
    Public Sub Seed()
        Run("add 客户管理", "edit 客户管理 0 客户名称 张三", "save 客户管理",
            "add 供应商管理", "edit 供应商管理 0 客户名称 老王", "save 供应商管理", "click 客户管理 刷新商品管理",
            "add 商品管理", "edit 商品管理 0 商品类别 蔬菜", "edit 商品管理 0 商品名称 白菜", "edit 商品管理 0 商品单位 斤",
            "edit 商品管理 0 张三 12.5", "edit 商品管理 0 老王 8", "save 商品管理")
    End Sub

    ''' <summary>Seed, then an order of 张三 holding the product, its line saved.</summary>
    Public Sub SeedOrder()
        Seed()
        Run("node 导航 导航树 订单管理", "add 主订单", "edit 主订单 0 客户名称 张三", "save 主订单",
            "open 批量选择", "check 批量选择 TreeView1 蔬菜 on", "click 批量选择 批量添加明细")
    End Sub

    ''' <summary>The stored rows of a table matching the filter.</summary>
    Public Function Stored(ByVal table As String, Optional ByVal filter As String = "", Optional ByVal sort As String = "") As List(Of DataRow)
        Return OO_00oOO.DataTables(table).SQLSelect(filter, sort)
    End Function

    ''' <summary>Runs the program itself on standard input; returns what it printed.</summary>
    Public Shared Function Program(ByVal input As String) As String
        Dim work = Path.Combine(Path.GetTempPath(), "fx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(work)
        Dim psi As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(Root(), "bin", "Foxtable.exe") & """ """ & Path.Combine(Root(), "Project") & """") With {
            .WorkingDirectory = work, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True,
            .StandardOutputEncoding = New Text.UTF8Encoding(False)}
        Using p = Diagnostics.Process.Start(psi)
            Dim w As New StreamWriter(p.StandardInput.BaseStream, New Text.UTF8Encoding(False))
            w.Write(input)
            w.Close()
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function
End Class
