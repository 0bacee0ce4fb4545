' Stand-in for the host program: the globals the parts call, the event arguments, and the small
' services (files, settings, output, random text, MD5, pinyin, reports, opening a file).
Imports System.IO
Imports System.Windows.Forms

Namespace Foxtable

    ''' <summary>The host's globals: DataTables(…), Foxtable.DataTables(…) and OO_00oOO.DataTables(…) are one thing.</summary>
    Public Module OO_00oOO
        Friend ReadOnly TheDataTables As New DataTableCollection
        Friend ReadOnly TheForms As New FormCollection
        Friend ReadOnly TheConnections As New ConnectionCollection
        Friend TheMainTable As Table

        Public ReadOnly Property DataTables As DataTableCollection
            Get
                Return TheDataTables
            End Get
        End Property
        Public ReadOnly Property Tables As New TableCollection
        Public ReadOnly Property Forms As FormCollection
            Get
                Return TheForms
            End Get
        End Property
        Public Property MainTable As Table
            Get
                Return TheMainTable
            End Get
            Set(ByVal value As Table)
                TheMainTable = value
            End Set
        End Property
        Public ReadOnly Property Connections As ConnectionCollection
            Get
                Return TheConnections
            End Get
        End Property
        Public ReadOnly Property Functions As New FunctionCollection
        Public ReadOnly Property Syscmd As New SyscmdObject
        Public ReadOnly Property FileSys As New FileSysObject
        Public ReadOnly Property ProjectConfig As New ProjectConfigObject
        Public ReadOnly Property Output As New OutputObject
        Public ReadOnly Property Rand As New RandObject

        ''' <summary>The project folder, ending with a separator.</summary>
        Public ReadOnly Property ProjectPath As String
            Get
                Return Host.ProjectDir & Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>MD5 of the text's UTF-8 bytes, as Base64.</summary>
        Public Function MD5Encrypt(ByVal text As String) As String
            Using md5 = System.Security.Cryptography.MD5.Create()
                Return Convert.ToBase64String(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)))
            End Using
        End Function
    End Module

    Public Class DataRowEventArgs
        Public ReadOnly DataTable As DataTable
        Public ReadOnly DataRow As DataRow
        Public Cancel As Boolean
        Friend Sub New(ByVal dt As DataTable, ByVal dr As DataRow)
            DataTable = dt
            DataRow = dr
        End Sub
    End Class

    Public Class DataColEventArgs
        Public ReadOnly DataTable As DataTable
        Public ReadOnly DataRow As DataRow
        Public ReadOnly DataCol As DataCol
        Public NewValue As Object
        Public ReadOnly OldValue As Object
        Public Cancel As Boolean
        Friend Sub New(ByVal dt As DataTable, ByVal dr As DataRow, ByVal dc As DataCol, ByVal newValue As Object, ByVal oldValue As Object)
            DataTable = dt
            DataRow = dr
            DataCol = dc
            Me.NewValue = newValue
            Me.OldValue = oldValue
        End Sub
    End Class

    Public Class TableEventArgs
        Public ReadOnly Table As Table
        Friend Sub New(ByVal t As Table)
            Table = t
        End Sub
    End Class

    Public Class RowColEventArgs
        Public ReadOnly Table As Table
        Public ReadOnly Row As Row
        Public ReadOnly Col As Col
        Public Cancel As Boolean
        Friend Sub New(ByVal t As Table, ByVal r As Row, ByVal c As Col)
            Table = t
            Row = r
            Col = c
        End Sub
    End Class

    Public Class LoadEventArgs
        Public ReadOnly DataTable As DataTable
        Friend Sub New(ByVal dt As DataTable)
            DataTable = dt
        End Sub
    End Class

    Public Class BeforeConnectOuterDataSourceEventArgs
        Public ReadOnly ConnectionName As String = "db"
        Public ConnectionString As String = ""
    End Class

    Public Class BeforeLoadOuterTableEventArgs
        Public ReadOnly DataTableName As String
        Public SelectString As String = ""
        Friend Sub New(ByVal name As String)
            DataTableName = name
        End Sub
    End Class

    Public Class ControlEventArgs
        Public ReadOnly Sender As Object
        Public ReadOnly Form As Form
        Friend Sub New(ByVal sender As Object, ByVal form As Form)
            Me.Sender = sender
            Me.Form = form
        End Sub
    End Class

    Public Class FormEventArgs
        Public ReadOnly Form As Form
        Friend Sub New(ByVal form As Form)
            Me.Form = form
        End Sub
    End Class

    Public Class TreeViewEventArgs
        Public ReadOnly Node As WinForm.TreeNode
        Public ReadOnly Form As Form
        Friend Sub New(ByVal node As WinForm.TreeNode, ByVal form As Form)
            Me.Node = node
            Me.Form = form
        End Sub
    End Class

    ''' <summary>The project's functions, each bound by Project.xml to a method.</summary>
    Public Class FunctionCollection
        Public Function Execute(ByVal name As String, ByVal ParamArray args As Object()) As Object
            Return Host.CallFunction(name, args)
        End Function
    End Class

    Public Class SyscmdObject
        Public ReadOnly Row As New RowCommands
        Public ReadOnly Project As New ProjectCommands

        ''' <summary>Row commands act on the focused grid, else on MainTable.</summary>
        Public Class RowCommands
            Private Function Target() As Table
                Return If(Host.FocusedTable, OO_00oOO.MainTable)
            End Function
            Public Sub AddNew()
                Target().AddNew()
            End Sub
            Public Sub Delete()
                Dim t = Target()
                If t.Current IsNot Nothing Then t.Current.Delete()
            End Sub
        End Class

        Public Class ProjectCommands
            ''' <summary>Ends the program after saying so.</summary>
            Public Sub [Exit](Optional ByVal ask As Boolean = True)
                Host.Out.WriteLine("[Exit] 项目退出")
                Host.Out.Flush()
                Environment.Exit(0)
            End Sub
        End Class
    End Class

    ''' <summary>File work; a path's "\" is used as "/".</summary>
    Public Class FileSysObject
        Public Function FileExists(ByVal p As String) As Boolean
            Return File.Exists(Host.PathOf(p))
        End Function
        Public Function DirectoryExists(ByVal p As String) As Boolean
            Return Directory.Exists(Host.PathOf(p))
        End Function
        Public Sub CreateDirectory(ByVal p As String)
            Directory.CreateDirectory(Host.PathOf(p))
        End Sub
        Public Sub CopyFile(ByVal source As String, ByVal target As String, Optional ByVal overwrite As Boolean = False)
            File.Copy(Host.PathOf(source), Host.PathOf(target), overwrite)
        End Sub
    End Class

    ''' <summary>Settings from the key=value file Project/ProjectConfig.txt; the default when absent.</summary>
    Public Class ProjectConfigObject
        Public Function GetConfigValue(ByVal key As String, Optional ByVal [default] As String = "") As String
            Dim f = Path.Combine(Host.ProjectDir, "ProjectConfig.txt")
            If File.Exists(f) Then
                For Each line In File.ReadAllLines(f)
                    Dim i = line.IndexOf("="c)
                    If i > 0 AndAlso line.Substring(0, i).Trim() = key Then Return line.Substring(i + 1).Trim()
                Next
            End If
            Return [default]
        End Function
    End Class

    Public Class OutputObject
        Public Sub Show(ByVal text As Object)
            Host.Out.WriteLine("[Output] " & CStr(text))
        End Sub
    End Class

    Public Class RandObject
        Private Shared ReadOnly R As New Random()
        Public Function NextString(ByVal length As Integer) As String
            Const chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
            Return New String(Enumerable.Range(0, length).Select(Function(i) chars(R.Next(chars.Length))).ToArray())
        End Function
    End Class

    ''' <summary>A character's Mandarin reading without tone marks, from Debian's Unihan readings.</summary>
    Public Class chs2py
        Private Shared Readings As Dictionary(Of String, String)
        Private Const Source = "/usr/share/unicode/Unihan_Readings.txt.bz2"

        Private Shared Sub LoadReadings()
            Readings = New Dictionary(Of String, String)
            If Not File.Exists(Source) Then Return
            Dim p = System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("bzcat", Source) With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = System.Text.Encoding.UTF8})
            Do
                Dim line = p.StandardOutput.ReadLine()
                If line Is Nothing Then Exit Do
                Dim f = line.Split(ControlChars.Tab)
                If f.Length < 3 OrElse f(1) <> "kMandarin" Then Continue Do
                Dim ch = Char.ConvertFromUtf32(System.Convert.ToInt32(f(0).Substring(2), 16))
                Readings(ch) = WithoutTones(f(2).Split(" "c)(0))
            Loop
            p.WaitForExit()
        End Sub

        ''' <summary>Drops the tone marks (macron, acute, caron, grave); ü keeps its dots.</summary>
        Private Shared Function WithoutTones(ByVal s As String) As String
            Dim d = s.Normalize(System.Text.NormalizationForm.FormD)
            Dim kept = d.Where(Function(c) c <> ChrW(&H304) AndAlso c <> ChrW(&H301) AndAlso c <> ChrW(&H30C) AndAlso c <> ChrW(&H300))
            Return New String(kept.ToArray()).Normalize(System.Text.NormalizationForm.FormC)
        End Function

        Public Shared Function convert(ByVal s As String) As String
            If Readings Is Nothing Then LoadReadings()
            Dim r As String = Nothing
            If s IsNot Nothing AndAlso Readings.TryGetValue(s, r) Then Return r
            Return ""
        End Function
    End Class

    ''' <summary>Opening a file: prints the file it would open.</summary>
    Public Class Process
        Public File As String
        Public Sub Start()
            Host.Out.WriteLine("[Process] 打开 " & Host.PathOf(File))
        End Sub
    End Class

End Namespace

Namespace Foxtable.XLS

    Public Class Marks
        Friend ReadOnly List As New List(Of KeyValuePair(Of String, Object))
        Public Sub Add(ByVal name As String, ByVal value As Object)
            List.Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub
    End Class

    ''' <summary>A report from a template: Build runs its queries on the stored rows; Save writes the
    ''' marks and each table's rows as plain text lines.</summary>
    Public Class Book
        Public ReadOnly Marks As New Marks
        Private ReadOnly Queries As New List(Of KeyValuePair(Of String, String))
        Private ReadOnly Results As New List(Of Foxtable.DataTable)

        Public Sub New(ByVal template As String)
            ' Only the template's existence is checked here, and its content is never read. The
            ' host's report, by contrast, is filled in from the template.
            If Not File.Exists(Host.PathOf(template)) Then Throw New FileNotFoundException("模板文件不存在: " & template)
        End Sub

        ''' <summary>
        ''' The connection argument is ignored here, and every query runs through SQLCommand.Run on
        ''' the one database the host opened. The host, by contrast, runs the query on the named
        ''' connection.
        ''' </summary>
        Public Sub AddDataTable(ByVal name As String, ByVal connection As String, ByVal sql As String)
            Queries.Add(New KeyValuePair(Of String, String)(name, sql))
        End Sub

        ''' <summary>
        ''' This body is empty, so the relation is dropped and Save lists each table's rows
        ''' unlinked. The host's report, by contrast, uses the relation to link the tables' rows.
        ''' </summary>
        Public Sub AddRelation(ByVal parent As String, ByVal parentCol As String, ByVal child As String, ByVal childCol As String)
        End Sub

        Public Sub Build()
            Results.Clear()
            For Each q In Queries
                Results.Add(SQLCommand.Run(q.Value, q.Key))
            Next
        End Sub

        Public Sub Save(ByVal target As String)
            Dim p = Host.PathOf(target)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(p)))
            Dim lines As New List(Of String)
            For Each m In Marks.List
                lines.Add(m.Key & "=" & Host.Text(m.Value))
            Next
            For Each t In Results
                lines.Add("[" & t.Name & "]")
                For Each r In t.Raw.Rows
                    lines.Add(Host.RowText(r))
                Next
            Next
            File.WriteAllLines(p, lines)
        End Sub
    End Class

End Namespace
