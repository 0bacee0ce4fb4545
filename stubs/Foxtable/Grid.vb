' Stand-in for the host program: the grids (Table, Row, Col) that show a table's loaded rows.
Imports SD = System.Data

Namespace Foxtable

    ''' <summary>A grid column: kept by name, so its settings outlive a reload.</summary>
    Public Class Col
        Friend Grid As Table
        Private ReadOnly _name As String
        Public Visible As Boolean = True
        Public AllowEdit As Boolean = True
        Public ComboList As String = ""
        Friend Sub New(ByVal grid As Table, ByVal name As String)
            Me.Grid = grid
            _name = name
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
        Public Sub Move(ByVal index As Integer)
            Dim order = Grid.Cols.Names()
            order.Remove(_name)
            order.Insert(Math.Min(index, order.Count), _name)
            Grid.Order = order
        End Sub
    End Class

    ''' <summary>The grid's columns in display order, system columns left out.</summary>
    Public Class Cols
        Implements IEnumerable(Of Col)
        Private ReadOnly Grid As Table
        Friend Sub New(ByVal grid As Table)
            Me.Grid = grid
        End Sub
        Friend Function Names() As List(Of String)
            Dim present = Grid.DataTable.DataCols.Select(Function(c) c.Name).ToList()
            Dim l = Grid.Order.Where(Function(n) present.Contains(n)).ToList()
            l.AddRange(present.Where(Function(n) Not l.Contains(n)))
            Return l
        End Function
        Private Function GetCol(ByVal name As String) As Col
            If Not Grid.DataTable.Raw.Columns.Contains(name) Then Throw New ArgumentException("没有此列: " & name)
            name = Grid.DataTable.Raw.Columns(name).ColumnName
            If Not Grid.ColState.ContainsKey(name) Then Grid.ColState(name) = New Col(Grid, name)
            Return Grid.ColState(name)
        End Function
        Default Public ReadOnly Property Item(ByVal name As String) As Col
            Get
                Return GetCol(name)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As Col
            Get
                Return GetCol(Names()(index))
            End Get
        End Property
        Public Function Contains(ByVal name As String) As Boolean
            Return Names().Contains(name, StringComparer.OrdinalIgnoreCase)
        End Function
        Public Property Frozen As Integer
            Get
                Return Grid.FrozenCols
            End Get
            Set(ByVal value As Integer)
                Grid.FrozenCols = value
            End Set
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Col) Implements IEnumerable(Of Col).GetEnumerator
            Return Names().Select(Function(n) GetCol(n)).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A row as the grid shows it.</summary>
    Public Class Row
        Public ReadOnly DataRow As DataRow
        Private ReadOnly Grid As Table
        Friend Sub New(ByVal grid As Table, ByVal dr As DataRow)
            Me.Grid = grid
            DataRow = dr
        End Sub
        Default Public Property Item(ByVal column As String) As Object
            Get
                Return DataRow(column)
            End Get
            Set(ByVal value As Object)
                DataRow(column) = value
            End Set
        End Property
        Public Property Checked As Boolean
            Get
                Return Grid.Checks.Contains(DataRow.Raw)
            End Get
            Set(ByVal value As Boolean)
                If value Then Grid.Checks.Add(DataRow.Raw) Else Grid.Checks.Remove(DataRow.Raw)
            End Set
        End Property
        Public Function IsNull(ByVal column As String) As Boolean
            Return DataRow.IsNull(column)
        End Function
        Public Sub Save()
            DataRow.Save()
        End Sub
        Public Sub Delete()
            DataRow.Delete()
        End Sub
    End Class

    ''' <summary>The grid of a table: its rows ordered by Sort, the current row, ticks and selection.</summary>
    Public Class Table
        Public ReadOnly DataTable As DataTable
        Friend Order As New List(Of String)
        Friend ReadOnly ColState As New Dictionary(Of String, Col)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Checks As New HashSet(Of SD.DataRow)
        Friend FrozenCols As Integer
        Friend SelTop As Integer = -1
        Friend SelBottom As Integer = -1
        Private CurRaw As SD.DataRow
        Private _sort As String = ""
        Public ColSel As Integer
        Public ShowCheckBox As Boolean
        Public ListMode As Boolean

        Friend Sub New(ByVal dt As DataTable)
            DataTable = dt
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return DataTable.Name
            End Get
        End Property

        Public Property Sort As String
            Get
                Return _sort
            End Get
            Set(ByVal value As String)
                _sort = If(value, "")
            End Set
        End Property

        Friend Function View() As List(Of SD.DataRow)
            Dim v As New SD.DataView(DataTable.Raw, "", _sort, SD.DataViewRowState.CurrentRows)
            Return (From r As SD.DataRowView In v Select r.Row).ToList()
        End Function

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return View().Select(Function(r) New Row(Me, New DataRow(DataTable, r))).ToList()
            End Get
        End Property

        Public ReadOnly Property Cols As Cols
            Get
                Return New Cols(Me)
            End Get
        End Property

        ''' <summary>Makes a row current; CurrentChanged when it is another row (or Nothing).</summary>
        Friend Sub SetCurrent(ByVal raw As SD.DataRow)
            If raw Is CurRaw Then Return
            CurRaw = raw
            DataTable.Raise("CurrentChanged", New TableEventArgs(Me))
        End Sub

        ''' <summary>After a load the first row is current; after a delete the nearest row.</summary>
        Friend Sub Sync(ByVal first As Boolean)
            Dim rows = View()
            If first OrElse CurRaw Is Nothing Then
                SetCurrent(If(rows.Count > 0, rows(0), Nothing))
            ElseIf Not rows.Contains(CurRaw) Then
                SetCurrent(If(rows.Count > 0, rows(Math.Max(0, Math.Min(LastPos, rows.Count - 1))), Nothing))
            End If
        End Sub

        Private LastPos As Integer

        Public Property Position As Integer
            Get
                Dim p = If(CurRaw Is Nothing, -1, View().IndexOf(CurRaw))
                If p >= 0 Then LastPos = p
                Return p
            End Get
            Set(ByVal value As Integer)
                Dim rows = View()
                LastPos = value
                SetCurrent(If(value >= 0 AndAlso value < rows.Count, rows(value), Nothing))
            End Set
        End Property

        Public ReadOnly Property Current As Row
            Get
                If CurRaw Is Nothing OrElse Not View().Contains(CurRaw) Then Return Nothing
                Return New Row(Me, New DataRow(DataTable, CurRaw))
            End Get
        End Property

        Public ReadOnly Property Focused As Boolean
            Get
                Return Host.FocusedTable Is Me
            End Get
        End Property

        Public ReadOnly Property TopPosition As Integer
            Get
                Return If(SelTop >= 0, SelTop, Position)
            End Get
        End Property

        Public ReadOnly Property BottomPosition As Integer
            Get
                Return If(SelBottom >= 0, SelBottom, Position)
            End Get
        End Property

        Public Function AddNew(Optional ByVal count As Integer = 1) As Row
            Dim dr = DataTable.AddNew(count)
            If dr Is Nothing Then Return Nothing
            Return New Row(Me, dr)
        End Function

        Public Sub Save()
            DataTable.Save()
        End Sub

        Public Function GetCheckedRows() As List(Of Row)
            Return Rows.Where(Function(r) r.Checked).ToList()
        End Function
    End Class

    ''' <summary>The grids of the loaded tables.</summary>
    Public Class TableCollection
        Implements IEnumerable(Of Table)
        Default Public ReadOnly Property Item(ByVal name As String) As Table
            Get
                Return OO_00oOO.DataTables(name).Grid
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
            Return OO_00oOO.DataTables.Select(Function(d) d.Grid).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
