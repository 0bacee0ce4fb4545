' Stand-in for the host program: its forms and their controls (plain objects that keep what they
' are given), the tree and the chart.
Imports System.Drawing

Namespace Foxtable

    Public Enum BooleanEnum
        [False] = 0
        [True] = 1
    End Enum

    ''' <summary>A control of a form; its events call the handlers Project.xml binds to them.</summary>
    Public Class Control
        Public Name As String
        Public Text As String = ""
        Public Value As Object
        Public ForeColor As Color = Color.Black
        Public ComboList As String = ""
        Public [ReadOnly] As Object = False
        Public Checked As Boolean
        Friend ReadOnly Handlers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    End Class

    Public Class Form
        Public ReadOnly Name As String
        Public Text As String = ""
        Private _opened As Boolean
        Friend ReadOnly Handlers As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Items As New Dictionary(Of String, Control)
        Friend ReadOnly ControlOrder As New List(Of String)

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Opened As Boolean
            Get
                Return _opened
            End Get
        End Property

        Public ReadOnly Property Controls(ByVal name As String) As Object
            Get
                If Not Items.ContainsKey(name) Then Throw New ArgumentException("窗口 " & Me.Name & " 没有控件: " & name)
                Return Items(name)
            End Get
        End Property

        Friend Sub RaiseFormEvent(ByVal ev As String)
            If Not Handlers.ContainsKey(ev) Then Return
            For Each h In Handlers(ev)
                Host.CallHandler(h, New FormEventArgs(Me))
            Next
        End Sub

        ''' <summary>Opens the form and raises its opened handlers; a no-op when already open.</summary>
        Public Sub Open(Optional ByVal x As Integer = 0, Optional ByVal y As Integer = 0)
            ' The x and y arguments are ignored here: no window is shown or placed. In the host
            ' program, Open places the form at that position on screen.
            If _opened Then Return
            _opened = True
            RaiseFormEvent("Opened")
        End Sub

        Public Sub Close()
            If Not _opened Then Return
            RaiseFormEvent("Closing")
            _opened = False
        End Sub
    End Class

    Public Class FormCollection
        Friend ReadOnly List As New Dictionary(Of String, Form)
        Default Public ReadOnly Property Item(ByVal name As String) As Form
            Get
                If Not List.ContainsKey(name) Then Throw New ArgumentException("没有此窗口: " & name)
                Return List(name)
            End Get
        End Property
    End Class

End Namespace

Namespace Foxtable.WinForm

    Public Class TreeNodes
        Implements IEnumerable(Of TreeNode)
        Friend ReadOnly List As New List(Of TreeNode)
        Private ReadOnly Parent As TreeNode
        Friend Sub New(ByVal parent As TreeNode)
            Me.Parent = parent
        End Sub
        Public Sub Clear()
            List.Clear()
        End Sub
        Public Function Add(ByVal name As String) As TreeNode
            Dim n As New TreeNode(name, Parent, Me)
            List.Add(n)
            Return n
        End Function
        ''' <summary>These nodes and all below them, depth first.</summary>
        Friend Function All() As List(Of TreeNode)
            Dim l As New List(Of TreeNode)
            For Each n In List
                l.Add(n)
                l.AddRange(n.Nodes.All())
            Next
            Return l
        End Function
        Public Function GetEnumerator() As IEnumerator(Of TreeNode) Implements IEnumerable(Of TreeNode).GetEnumerator
            Return New List(Of TreeNode)(List).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TreeNode
        Public ReadOnly Name As String
        Public Checked As Boolean
        Public Expanded As Boolean
        Public ReadOnly Parent As TreeNode
        Public ReadOnly Nodes As TreeNodes
        Private ReadOnly Owner As TreeNodes

        Friend Sub New(ByVal name As String, ByVal parent As TreeNode, ByVal owner As TreeNodes)
            Me.Name = name
            Me.Parent = parent
            Me.Owner = owner
            Nodes = New TreeNodes(Me)
        End Sub

        Public ReadOnly Property Level As Integer
            Get
                Return If(Parent Is Nothing, 0, Parent.Level + 1)
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return If(Parent Is Nothing, Name, Parent.FullName & "\" & Name)
            End Get
        End Property

        ''' <summary>Every node below this one, as a snapshot.</summary>
        Public ReadOnly Property AllNodes As List(Of TreeNode)
            Get
                Return Nodes.All()
            End Get
        End Property

        Public Sub ExpandAll()
            Expanded = True
            For Each n In AllNodes
                n.Expanded = True
            Next
        End Sub

        Public Sub Delete()
            Owner.List.Remove(Me)
        End Sub
    End Class

    Public Class TreeView
        Inherits Foxtable.Control
        Public ReadOnly Nodes As New TreeNodes(Nothing)
        Public SelectedNode As TreeNode

        ''' <summary>Every node, as a snapshot, so nodes may be deleted while looping.</summary>
        Public ReadOnly Property AllNodes As List(Of TreeNode)
            Get
                Return Nodes.All()
            End Get
        End Property

        ''' <summary>One level per column of "a|b|c", from the table's rows.</summary>
        Public Sub BuildTree(ByVal dt As Foxtable.DataTable, ByVal levels As String, Optional ByVal filter As String = "", Optional ByVal sort As String = "")
            Dim cols = levels.Split("|"c)
            For Each r In dt.Raw.Select(filter, sort, System.Data.DataViewRowState.CurrentRows)
                Dim nodes = Me.Nodes
                For Each c In cols
                    Dim v = r(c).ToString()
                    Dim n = nodes.List.Find(Function(x) x.Name = v)
                    If n Is Nothing Then n = nodes.Add(v)
                    nodes = n.Nodes
                Next
            Next
        End Sub

        Friend Function Find(ByVal path As String) As TreeNode
            Return AllNodes.Find(Function(n) n.FullName = path)
        End Function
    End Class

    Public Class ChartSeries
        Private xs As Double() = {}
        Private ys As Double() = {}
        Public LineColor As Color
        Public MarkColor As Color
        Public MarkShape As Integer

        Public Property Length As Integer
            Get
                Return xs.Length
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve xs(value - 1)
                ReDim Preserve ys(value - 1)
            End Set
        End Property

        Public Property X(ByVal i As Integer) As Double
            Get
                Return xs(i)
            End Get
            Set(ByVal value As Double)
                xs(i) = value
            End Set
        End Property

        Public Property Y(ByVal i As Integer) As Double
            Get
                Return ys(i)
            End Get
            Set(ByVal value As Double)
                ys(i) = value
            End Set
        End Property
    End Class

    Public Class ChartSeriesList
        Inherits List(Of ChartSeries)
        Public Overloads Function Add() As ChartSeries
            Dim s As New ChartSeries
            MyBase.Add(s)
            Return s
        End Function
    End Class

    Public Class ChartAxis
        Public ReadOnly Labels As New SortedDictionary(Of Double, String)
        Public AnnoWithLabels As Boolean
        Public Sub ClearValueLabel()
            Labels.Clear()
        End Sub
        Public Sub SetValueLabel(ByVal value As Double, ByVal text As String)
            Labels(value) = text
        End Sub
    End Class

    Public Class Chart
        Inherits Foxtable.Control
        Public ReadOnly SeriesList As New ChartSeriesList
        Public ReadOnly AxisX As New ChartAxis
    End Class

End Namespace
