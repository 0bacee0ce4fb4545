' Stand-in for the host program: opens the project (Project/Project.xml), binds the parts' handlers,
' and turns typed commands into the events a user would cause.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports SD = System.Data

Namespace Foxtable

    Public Module Host
        Friend ProjectDir As String = ""
        Friend ReadOnly Property Out As TextWriter
            Get
                Return Console.Out
            End Get
        End Property
        ''' <summary>Answers for the parts' message boxes (Windows Forms' own), queued by the answer command.</summary>
        Friend ReadOnly Answers As New Queue(Of DialogResult)
        <ThreadStatic> Private BoxWatch As System.Windows.Forms.Timer
        Friend FocusedTable As Table
        Private ReadOnly Parts As New Dictionary(Of String, Type)
        Private ReadOnly TableParts As New Dictionary(Of String, String)
        Private ReadOnly ProjectEvents As New Dictionary(Of String, String())
        Private ReadOnly FunctionMap As New Dictionary(Of String, String())
        Private FormPart As String
        Private GlobalPart As String
        Private Timer As String()

        ''' <summary>A path the parts hand over, with "\" used as "/".</summary>
        Friend Function PathOf(ByVal p As String) As String
            Return p.Replace("\", "/")
        End Function

        Private Function PartType(ByVal part As String) As Type
            If Not Parts.ContainsKey(part) Then
                Dim file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, part & ".dll")
                Parts(part) = Assembly.LoadFrom(file).GetType("UserCode", True)
            End If
            Return Parts(part)
        End Function

        Private Function Method(ByVal part As String, ByVal name As String) As MethodInfo
            Dim m = PartType(part).GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            If m Is Nothing Then Throw New MissingMethodException(part, name)
            Return m
        End Function

        ''' <summary>Calls a handler; its own exception comes out unwrapped.</summary>
        Friend Function Invoke(ByVal m As MethodInfo, ByVal args As Object(), Optional ByVal target As Object = Nothing) As Object
            Try
                Return m.Invoke(target, args)
            Catch ex As TargetInvocationException
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function

        Friend Function PartOf(ByVal table As String) As Type
            If TableParts.ContainsKey(table) AndAlso TableParts(table) > "" Then Return PartType(TableParts(table))
            Return Nothing
        End Function

        Friend Sub RaiseProject(ByVal name As String, ByVal e As Object)
            If ProjectEvents.ContainsKey(name) Then Invoke(Method(ProjectEvents(name)(0), ProjectEvents(name)(1)), New Object() {e})
        End Sub

        Friend Sub CallHandler(ByVal handler As String, ByVal e As Object)
            Invoke(Method(FormPart, handler), New Object() {e})
        End Sub

        Friend Function CallFunction(ByVal name As String, ByVal args As Object()) As Object
            If Not FunctionMap.ContainsKey(name) Then Throw New ArgumentException("没有此函数: " & name)
            Return Invoke(Method(FunctionMap(name)(0), FunctionMap(name)(1)), New Object() {args})
        End Function

        ''' <summary>Starts, on the thread that runs the commands, a timer that ticks inside an open message
        ''' box's own modal loop: the box is printed as [MessageBox] caption: text and closed with the
        ''' next queued answer, else OK or Yes, which is what MessageBox.Show returns to the part.</summary>
        Private Sub WatchBoxes()
            If BoxWatch IsNot Nothing Then Return
            BoxWatch = New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler BoxWatch.Tick, AddressOf AnswerBox
            BoxWatch.Start()
        End Sub

        Private Sub AnswerBox(ByVal sender As Object, ByVal e As EventArgs)
            For Each box In Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.DialogResult = DialogResult.None).ToList()
                Dim field = Function(name As String) box.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                Out.WriteLine("[MessageBox] " & box.Text & ": " & CStr(field("msgbox_text")))
                Dim buttons = CType(field("msgbox_buttons"), MessageBoxButtons)
                box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), If(buttons = MessageBoxButtons.YesNo OrElse buttons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK))
            Next
        End Sub

        Private Function Attr(ByVal x As XElement, ByVal name As String) As String
            Return If(x.Attribute(name)?.Value, "")
        End Function

        ''' <summary>Opens the project the way the host does.</summary>
        Public Sub Open(ByVal folder As String)
            WatchBoxes()
            Dim zh As New CultureInfo("zh-CN")
            Threading.Thread.CurrentThread.CurrentCulture = zh
            Threading.Thread.CurrentThread.CurrentUICulture = zh
            CultureInfo.DefaultThreadCurrentCulture = zh
            CultureInfo.DefaultThreadCurrentUICulture = zh
            ProjectDir = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar)
            TableParts.Clear() : ProjectEvents.Clear() : FunctionMap.Clear() : Answers.Clear()
            OO_00oOO.TheDataTables.List.Clear() : OO_00oOO.TheForms.List.Clear() : OO_00oOO.TheConnections.List.Clear()
            OO_00oOO.TheMainTable = Nothing
            FocusedTable = Nothing
            Dim doc = XDocument.Load(Path.Combine(ProjectDir, "Project.xml")).Root
            Dim ev = doc.Element("Events")
            For Each x In ev.Elements("Event")
                ProjectEvents(Attr(x, "Name")) = {Attr(ev, "Part"), Attr(x, "Handler")}
            Next
            Timer = {Attr(ev, "Part"), Attr(ev.Element("Timer"), "Handler")}
            GlobalPart = Attr(doc.Element("GlobalCode"), "Part")
            For Each x In doc.Element("Tables").Elements("Table")
                TableParts(Attr(x, "Name")) = Attr(x, "Part")
            Next
            Dim fx = doc.Element("Functions")
            For Each x In fx.Elements("Function")
                FunctionMap(Attr(x, "Name")) = {Attr(fx, "Part"), Attr(x, "Handler")}
            Next
            Dim forms = doc.Element("Forms")
            FormPart = Attr(forms, "Part")
            For Each x In forms.Elements("Form")
                Dim f As New Form(Attr(x, "Name"))
                For Each a In x.Attributes().Where(Function(at) at.Name <> "Name")
                    f.Handlers(a.Name.LocalName) = a.Value.Split(" "c).ToList()
                Next
                For Each cx In x.Elements("Control")
                    Dim c As Control
                    Select Case Attr(cx, "Type")
                        Case "TreeView"
                            Dim tv As New WinForm.TreeView
                            AddNodes(tv.Nodes, cx)
                            c = tv
                        Case "Chart"
                            c = New WinForm.Chart
                        Case Else
                            c = New Control
                    End Select
                    c.Name = Attr(cx, "Name")
                    c.Text = Attr(cx, "Text")
                    For Each a In cx.Attributes().Where(Function(at) at.Name <> "Name" AndAlso at.Name <> "Type" AndAlso at.Name <> "Text")
                        c.Handlers(a.Name.LocalName) = a.Value
                    Next
                    c.Handlers("Type") = Attr(cx, "Type")
                    f.Items(c.Name) = c
                    f.ControlOrder.Add(c.Name)
                Next
                OO_00oOO.TheForms.List(f.Name) = f
            Next
            ' Connect: the project's handler gives the connection string, whose Data Source is the file.
            Dim ce As New BeforeConnectOuterDataSourceEventArgs
            RaiseProject("BeforeConnectOuterDataSource", ce)
            ' The connection string is used here only for its Data Source value, which is taken as
            ' a file path and opened as Db.Current. Its other parts, such as a provider, are
            ' ignored, whereas the host connects with the whole string. A string with no Data
            ' Source part makes First throw, so Open fails before any table is loaded.
            Dim source = ce.ConnectionString.Split(";"c).Select(Function(s) s.Split({"="c}, 2)).First(Function(s) s(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase))(1)
            Db.Current = New Db(PathOf(source.Trim()))
            OO_00oOO.TheConnections.List.Add(New Connection With {.Name = ce.ConnectionName})
            For Each t In TableParts.Keys
                OO_00oOO.DataTables.Load(t)
            Next
            OO_00oOO.Forms(Attr(doc, "StartForm")).Open()
        End Sub

        Private Sub AddNodes(ByVal nodes As WinForm.TreeNodes, ByVal x As XElement)
            For Each nx In x.Elements("Node")
                AddNodes(nodes.Add(Attr(nx, "Name")).Nodes, nx)
            Next
        End Sub

        ''' <summary>The project timer: ticked once after every command.</summary>
        Friend Sub Tick()
            If Timer(1) > "" Then Invoke(Method(Timer(0), Timer(1)), New Object() {})
        End Sub

        Friend Function Text(ByVal v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
            Return CStr(v)
        End Function

        Friend Function RowText(ByVal r As SD.DataRow) As String
            Return String.Join(" ", From c As SD.DataColumn In r.Table.Columns Select c.ColumnName & "=" & If(r.IsNull(c), "null", Text(r(c))))
        End Function

        Private Sub ShowTable(ByVal t As Table)
            Out.WriteLine("[Table " & t.Name & "] rows=" & t.Rows.Count & " current=" & t.Position & If(t.Focused, " focused", "") & If(t.ShowCheckBox, " checkboxes", "") & " frozen=" & t.Cols.Frozen & If(t.Sort > "", " sort=" & t.Sort, ""))
            Out.WriteLine("  cols: " & String.Join(" | ", t.Cols.Select(Function(c) c.Name & If(c.Visible, "", "(hidden)") & If(c.AllowEdit, "", "(locked)") & If(c.ComboList > "", "{" & c.ComboList & "}", ""))))
            Dim i = 0
            For Each r In t.Rows
                Out.WriteLine("  " & i & If(i = t.Position, "*", " ") & If(r.Checked, "[x] ", "[ ] ") & String.Join(" | ", t.Cols.Select(Function(c) Text(r.DataRow.Raw(c.Name)))))
                i += 1
            Next
        End Sub

        Private Sub ShowForm(ByVal f As Form)
            Out.WriteLine("[Form " & f.Name & "] " & If(f.Opened, "opened", "closed") & If(f.Text > "", " text=" & f.Text, ""))
            For Each name In f.ControlOrder
                Dim c = f.Items(name)
                Out.WriteLine("  " & name & ": text=" & c.Text & If(c.Value IsNot Nothing, " value=" & Text(c.Value), "") & " color=" & c.ForeColor.Name &
                    If(c.ComboList > "", " list=" & c.ComboList, "") & If(CBool(c.ReadOnly), " readonly", "") & If(c.Checked, " checked", ""))
                If TypeOf c Is WinForm.TreeView Then
                    For Each n In DirectCast(c, WinForm.TreeView).AllNodes
                        Out.WriteLine("    " & New String(" "c, n.Level * 2) & If(n.Checked, "[x] ", "[ ] ") & n.Name & If(n.Expanded, " +", ""))
                    Next
                ElseIf TypeOf c Is WinForm.Chart Then
                    Dim ch = DirectCast(c, WinForm.Chart)
                    For Each s In ch.SeriesList
                        Out.WriteLine("    series color=" & s.LineColor.Name & " mark=" & s.MarkShape & " points=" & String.Join(" ", Enumerable.Range(0, s.Length).Select(Function(k) "(" & s.X(k) & "," & s.Y(k) & ")")))
                    Next
                    Out.WriteLine("    labels=" & String.Join(" ", ch.AxisX.Labels.Select(Function(kv) kv.Key & ":" & kv.Value)))
                End If
            Next
        End Sub

        Private Function ControlOf(ByVal f As Form, ByVal name As String) As Control
            Return DirectCast(f.Controls(name), Control)
        End Function

        ''' <summary>Runs one command line as the user's action; then the timer ticks.</summary>
        Public Function Run(ByVal line As String) As Boolean
            WatchBoxes()
            Dim a = line.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If a.Length = 0 Then Return True
            ' The rest of the line after n words, its own spaces kept.
            Dim rest = Function(n As Integer) If(a.Length <= n, "", System.Text.RegularExpressions.Regex.Replace(line.TrimStart(), "^(?:\S+\s){" & n & "}", ""))
            Try
                Select Case a(0).ToLowerInvariant()
                    Case "quit"
                        Return False
                    Case "open"
                        OO_00oOO.Forms(a(1)).Open()
                    Case "close"
                        OO_00oOO.Forms(a(1)).Close()
                    Case "click"
                        Dim f = OO_00oOO.Forms(a(1))
                        Dim c = ControlOf(f, a(2))
                        If c.Handlers("Type") = "CheckBox" Then c.Checked = Not c.Checked
                        If c.Handlers.ContainsKey("Click") Then CallHandler(c.Handlers("Click"), New ControlEventArgs(c, f))
                    Case "text"
                        Dim c = ControlOf(OO_00oOO.Forms(a(1)), a(2))
                        c.Text = rest(3)
                        c.Value = c.Text
                    Case "node", "check"
                        Dim f = OO_00oOO.Forms(a(1))
                        Dim tv = DirectCast(ControlOf(f, a(2)), WinForm.TreeView)
                        Dim path = If(a(0) = "check", String.Join(" ", a.Skip(3).Take(a.Length - 4)), rest(3))
                        Dim n = tv.Find(path)
                        If n Is Nothing Then Throw New ArgumentException("没有此节点: " & path)
                        If a(0) = "node" Then
                            tv.SelectedNode = n
                            If tv.Handlers.ContainsKey("NodeClick") Then CallHandler(tv.Handlers("NodeClick"), New TreeViewEventArgs(n, f))
                        Else
                            n.Checked = a.Last() = "on"
                            If tv.Handlers.ContainsKey("AfterCheck") Then CallHandler(tv.Handlers("AfterCheck"), New TreeViewEventArgs(n, f))
                        End If
                    Case "add"
                        FocusedTable = OO_00oOO.Tables(a(1))
                        FocusedTable.AddNew()
                    Case "edit"
                        Dim t = OO_00oOO.Tables(a(1))
                        SelectCell(t, CInt(a(2)), a(3))
                        Dim r = t.Rows(CInt(a(2)))
                        Dim e As New RowColEventArgs(t, r, t.Cols(a(3)))
                        t.DataTable.Raise("PrepareEdit", e)
                        If e.Cancel OrElse Not e.Col.AllowEdit Then
                            Out.WriteLine("[Refused] " & a(3) & " 不可编辑")
                        Else
                            r.DataRow.SetValue(a(3), rest(4), True)
                        End If
                    Case "select"
                        Dim t = OO_00oOO.Tables(a(1))
                        SelectCell(t, CInt(a(2)), If(a.Length > 3, a(3), Nothing))
                        Dim r = If(CInt(a(2)) < t.Rows.Count, t.Rows(CInt(a(2))), Nothing)
                        t.DataTable.Raise("Click", New RowColEventArgs(t, r, t.Cols(t.ColSel)))
                    Case "tick"
                        OO_00oOO.Tables(a(1)).Rows(CInt(a(2))).Checked = a(3) = "on"
                    Case "range"
                        Dim t = OO_00oOO.Tables(a(1))
                        FocusedTable = t
                        t.SelTop = CInt(a(2))
                        t.SelBottom = CInt(a(3))
                    Case "delete"
                        OO_00oOO.Tables(a(1)).Rows(CInt(a(2))).Delete()
                    Case "save"
                        OO_00oOO.DataTables(a(1)).Save()
                    Case "show"
                        Dim found = False
                        If OO_00oOO.DataTables.Contains(a(1)) Then ShowTable(OO_00oOO.Tables(a(1))) : found = True
                        If OO_00oOO.TheForms.List.ContainsKey(a(1)) Then ShowForm(OO_00oOO.Forms(a(1))) : found = True
                        If Not found Then Throw New ArgumentException("没有此表或窗口: " & a(1))
                    Case "sql"
                        Dim rows = Db.Current.Table(a(1)).Select(rest(2))
                        Out.WriteLine("[sql " & a(1) & "] " & rows.Length & " rows")
                        For Each r In rows
                            Out.WriteLine("  " & RowText(r))
                        Next
                    Case "answer"
                        Answers.Enqueue(CType([Enum].Parse(GetType(DialogResult), a(1), True), DialogResult))
                    Case "call"
                        CallCommand(a(1), a.Skip(2).ToArray())
                    Case Else
                        Out.WriteLine("[Error] 未知命令: " & a(0))
                End Select
            Catch ex As Exception
                Out.WriteLine("[Error] " & ex.GetType().Name & ": " & ex.Message)
            End Try
            Try
                Tick()
            Catch ex As Exception
                Out.WriteLine("[Error] " & ex.GetType().Name & ": " & ex.Message)
            End Try
            Return True
        End Function

        ''' <summary>A user's click on a cell: focus, column, current row.</summary>
        Private Sub SelectCell(ByVal t As Table, ByVal row As Integer, ByVal column As String)
            FocusedTable = t
            t.SelTop = -1
            t.SelBottom = -1
            If column IsNot Nothing Then t.ColSel = t.Cols.Names().FindIndex(Function(n) n.Equals(column, StringComparison.OrdinalIgnoreCase))
            t.Position = row
        End Sub

        ''' <summary>call NAME [ARG…]: a project function, a function of the global code, or Class.Method.</summary>
        Private Sub CallCommand(ByVal name As String, ByVal args As String())
            If FunctionMap.ContainsKey(name) Then
                Out.WriteLine("[Result] " & Text(CallFunction(name, args)))
                Return
            End If
            Dim type = PartType(GlobalPart)
            Dim methodName = name
            If name.Contains(".") Then
                type = type.GetNestedType(name.Split("."c)(0))
                methodName = name.Split("."c)(1)
            End If
            Dim mi = type?.GetMethods().FirstOrDefault(Function(m) m.Name.Equals(methodName, StringComparison.OrdinalIgnoreCase))
            If mi Is Nothing Then Throw New ArgumentException("没有此函数: " & name)
            Dim target As Object = Nothing
            If Not mi.IsStatic Then
                target = type.GetMethods(BindingFlags.Public Or BindingFlags.Static).First(Function(m) m.ReturnType Is type AndAlso m.GetParameters().Length = 0).Invoke(Nothing, Nothing)
            End If
            Dim ps = mi.GetParameters()
            ' Words beyond the parameters belong to the last one, e.g. call StrToTitleCase hello world.
            If args.Length > ps.Length AndAlso ps.Length > 0 Then args = args.Take(ps.Length - 1).Concat({String.Join(" ", args.Skip(ps.Length - 1))}).ToArray()
            Dim values(ps.Length - 1) As Object
            For i = 0 To ps.Length - 1
                Dim pt = If(ps(i).ParameterType.IsByRef, ps(i).ParameterType.GetElementType(), ps(i).ParameterType)
                If i < args.Length AndAlso Not ps(i).ParameterType.IsByRef Then
                    values(i) = If(pt Is GetType(Date), Date.Parse(args(i), CultureInfo.InvariantCulture), Convert.ChangeType(args(i), pt, CultureInfo.InvariantCulture))
                ElseIf ps(i).IsOptional Then
                    values(i) = ps(i).DefaultValue
                Else
                    values(i) = If(pt.IsValueType, Activator.CreateInstance(pt), Nothing)
                End If
            Next
            Dim result = Invoke(mi, values, target)
            If mi.ReturnType IsNot GetType(Void) Then Out.WriteLine("[Result] " & Describe(result))
            For i = 0 To ps.Length - 1
                If ps(i).ParameterType.IsByRef Then Out.WriteLine("[ByRef] " & ps(i).Name & "=" & Describe(values(i)))
            Next
        End Sub

        Private Function Describe(ByVal v As Object) As String
            If TypeOf v Is IDictionary Then
                Dim d = DirectCast(v, IDictionary)
                Return String.Join(", ", From k In d.Keys.Cast(Of Object)() Select k & "=" & d(k))
            End If
            Return Text(v)
        End Function

        ''' <summary>Foxtable.exe PROJECTFOLDER: opens the project, then one command a line from standard input.</summary>
        Public Sub Main(ByVal args As String())
            If args.Length < 1 Then
                Console.Error.WriteLine("用法: Foxtable.exe PROJECTFOLDER")
                Environment.Exit(2)
            End If
            Console.OutputEncoding = New System.Text.UTF8Encoding(False)
            Console.InputEncoding = New System.Text.UTF8Encoding(False)
            Try
                Open(args(0))
                Tick()
            Catch ex As Exception
                Out.WriteLine("[Error] " & ex.GetType().Name & ": " & ex.Message)
            End Try
            Out.WriteLine("[Ready] " & ProjectDir)
            Do
                Dim line = Console.ReadLine()
                If line Is Nothing OrElse Not Run(line) Then Exit Do
            Loop
        End Sub
    End Module

End Namespace
