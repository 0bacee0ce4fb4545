' Stand-in for the host program: its database (a DataSet kept as XML with its schema), the loaded
' rows of each table, and the events a table raises.
Imports System.Reflection
Imports SD = System.Data

Namespace Foxtable

    Public Enum DataRowState
        Detached = 1
        Unchanged = 2
        Added = 4
        Deleted = 8
        Modified = 16
    End Enum

    Public Enum enumSourceType
        Access = 1
        SQLServer = 2
    End Enum

    ''' <summary>The stored rows: one DataSet file, written back after every change.</summary>
    Friend Class Db
        Public Shared Current As Db
        ' The numbers the database gives a master row when it is first stored (derived from _Identify).
        Private Shared ReadOnly Given As New Dictionary(Of String, String) From {{"主订单", "订单号"}, {"采购单", "采购单号"}}
        Public ReadOnly Path As String
        Public ReadOnly Data As New SD.DataSet

        Sub New(ByVal path As String)
            Me.Path = IO.Path.GetFullPath(path)
            Using f = IO.File.OpenRead(Me.Path)
                Data.ReadXml(f, SD.XmlReadMode.ReadSchema)
            End Using
        End Sub

        Public Sub Write()
            Data.AcceptChanges()
            Using f = IO.File.Create(Path)
                Data.WriteXml(f, SD.XmlWriteMode.WriteSchema)
            End Using
        End Sub

        Public Function Table(ByVal name As String) As SD.DataTable
            If Not Data.Tables.Contains(name) Then Throw New ArgumentException("数据库中没有表: " & name)
            Return Data.Tables(name)
        End Function

        ''' <summary>Inserts or updates the stored copy of a loaded row; copies the given values back.</summary>
        Public Sub Store(ByVal name As String, ByVal raw As SD.DataRow)
            Dim st = Table(name)
            Dim target As SD.DataRow = Nothing
            Dim isNew = raw.IsNull("_Identify")
            If isNew Then
                target = st.NewRow()
            Else
                Dim found = st.Select("[_Identify]=" & raw("_Identify"))
                If found.Length = 0 Then Return
                target = found(0)
            End If
            For Each c As SD.DataColumn In st.Columns
                If c.ColumnName = "_Identify" OrElse Not raw.Table.Columns.Contains(c.ColumnName) Then Continue For
                target(c) = raw(c.ColumnName)
            Next
            If isNew Then
                st.Rows.Add(target)
                raw("_Identify") = target("_Identify")
                If Given.ContainsKey(name) AndAlso target.IsNull(Given(name)) Then
                    target(Given(name)) = CInt(target("_Identify")).ToString("000000")
                    raw(Given(name)) = target(Given(name))
                End If
                ' The creation date defaults to the day the row is first stored.
                If st.Columns.Contains("建单日期") AndAlso target.IsNull("建单日期") Then
                    target("建单日期") = Date.Today
                    raw("建单日期") = target("建单日期")
                End If
            End If
            Write()
        End Sub

        Public Sub Remove(ByVal name As String, ByVal id As Object)
            For Each r In Table(name).Select("[_Identify]=" & id)
                r.Delete()
            Next
            Write()
        End Sub
    End Class

    ''' <summary>A column of a DataTable.</summary>
    Public Class DataCol
        Friend ReadOnly Column As SD.DataColumn
        Friend Sub New(ByVal c As SD.DataColumn)
            Column = c
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Column.ColumnName
            End Get
        End Property
    End Class

    ''' <summary>The columns of a DataTable, system columns (starting with "_") left out.</summary>
    Public Class DataCols
        Implements IEnumerable(Of DataCol)
        Private ReadOnly Owner As DataTable
        Friend Sub New(ByVal owner As DataTable)
            Me.Owner = owner
        End Sub
        Private Function List() As List(Of DataCol)
            Dim l As New List(Of DataCol)
            For Each c As SD.DataColumn In Owner.Raw.Columns
                If Not c.ColumnName.StartsWith("_") Then l.Add(New DataCol(c))
            Next
            Return l
        End Function
        Default Public ReadOnly Property Item(ByVal name As String) As DataCol
            Get
                Return New DataCol(Owner.Raw.Columns(name))
            End Get
        End Property
        Public Function Contains(ByVal name As String) As Boolean
            Return Owner.Raw.Columns.Contains(name) AndAlso Not name.StartsWith("_")
        End Function
        ''' <summary>Adds a column to the loaded rows only; storing writes only stored columns.</summary>
        Public Sub Add(ByVal name As String, ByVal type As Type)
            Owner.Raw.Columns.Add(name, type)
            Owner.LocalCols(name) = type
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of DataCol) Implements IEnumerable(Of DataCol).GetEnumerator
            Return List().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Row styles of a table (only the colour is kept).</summary>
    Public Class SysStyle
        Public BackColor As System.Drawing.Color
    End Class

    ''' <summary>A table: its loaded rows, its stored rows and the handlers of its part.</summary>
    Public Class DataTable
        Private ReadOnly _name As String
        Friend Raw As SD.DataTable
        Friend Part As Type
        Friend ReadOnly Stored As Boolean
        Friend ReadOnly LocalCols As New Dictionary(Of String, Type)
        Friend ReadOnly Styles As New Dictionary(Of String, SysStyle)
        Friend Grid As Table
        Public LoadFilter As String = ""

        ''' <summary>A table of the database, with the handlers of its part.</summary>
        Friend Sub New(ByVal name As String, ByVal part As Type)
            _name = name
            Me.Part = part
            Stored = True
            Raw = Db.Current.Table(name).Clone()
            Grid = New Table(Me)
        End Sub

        ''' <summary>A table of its own (a query result or a grouping), not in the database.</summary>
        Friend Sub New(ByVal name As String, ByVal raw As SD.DataTable)
            _name = name
            Me.Raw = raw
            raw.AcceptChanges()
            Grid = New Table(Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property SourceType As enumSourceType
            Get
                ' Always reports Access in this stub, whatever the table is connected to, while
                ' Foxtable reports the table's actual source type.
                Return enumSourceType.Access
            End Get
        End Property

        Public ReadOnly Property DataCols As DataCols
            Get
                Return New DataCols(Me)
            End Get
        End Property

        Public ReadOnly Property SysStyles(ByVal name As String) As SysStyle
            Get
                If Not Styles.ContainsKey(name) Then Styles(name) = New SysStyle
                Return Styles(name)
            End Get
        End Property

        Public ReadOnly Property DataRows As List(Of DataRow)
            Get
                Return Wrap(Raw.Select("", "", SD.DataViewRowState.CurrentRows))
            End Get
        End Property

        Friend Function Wrap(ByVal rows As IEnumerable(Of SD.DataRow)) As List(Of DataRow)
            Dim l As New List(Of DataRow)
            For Each r In rows
                l.Add(New DataRow(Me, r))
            Next
            Return l
        End Function

        ''' <summary>Calls the part's handler of that name, when there is one.</summary>
        Friend Sub Raise(ByVal handler As String, ByVal e As Object)
            If Part Is Nothing Then Return
            Dim m = Part.GetMethod(handler, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.IgnoreCase)
            If m IsNot Nothing Then Host.Invoke(m, New Object() {e})
        End Sub

        ''' <summary>Replaces the loaded rows by the stored rows matching the filter (all when empty).</summary>
        Public Sub Load(Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing)
            LoadWhere(LoadFilter)
        End Sub

        Friend Sub LoadWhere(ByVal filter As String)
            Dim st = Db.Current.Table(Name)
            Dim fresh = st.Clone()
            For Each kv In LocalCols
                If Not fresh.Columns.Contains(kv.Key) Then fresh.Columns.Add(kv.Key, kv.Value)
            Next
            fresh.Columns("_Identify").AutoIncrement = False
            For Each r In st.Select(If(filter, ""))
                fresh.ImportRow(r)
            Next
            fresh.AcceptChanges()
            Raw = fresh
            Grid.Checks.Clear()
            Raise("AfterLoad", New LoadEventArgs(Me))
            Grid.Sync(True)
        End Sub

        ''' <summary>
        ''' Does nothing in this stub; in Foxtable it stops the table's grid from repainting until
        ''' ResumeRedraw is called.
        ''' </summary>
        Public Sub StopRedraw()
        End Sub

        ''' <summary>
        ''' Also empty here, so there is no suspended repaint to resume, unlike Foxtable.
        ''' </summary>
        Public Sub ResumeRedraw()
        End Sub

        ''' <summary>BeforeAddDataRow, DataRowAdding, the row added, DataRowAdded, the new row made current.</summary>
        Public Function AddNew(Optional ByVal count As Integer = 1) As DataRow
            Dim dr As DataRow = Nothing
            For i = 1 To count
                Dim before As New DataRowEventArgs(Me, Nothing)
                Raise("BeforeAddDataRow", before)
                If before.Cancel Then Return Nothing
                dr = New DataRow(Me, Raw.NewRow()) With {.Quiet = True}
                Raise("DataRowAdding", New DataRowEventArgs(Me, dr))
                dr.Quiet = False
                Raw.Rows.Add(dr.Raw)
                Raise("DataRowAdded", New DataRowEventArgs(Me, dr))
                Grid.SetCurrent(dr.Raw)
            Next
            Return dr
        End Function

        Public Sub Save()
            For Each r In Raw.Select("", "", SD.DataViewRowState.Added Or SD.DataViewRowState.ModifiedCurrent Or SD.DataViewRowState.Deleted)
                SaveRow(r)
            Next
        End Sub

        Friend Sub SaveRow(ByVal r As SD.DataRow)
            Select Case r.RowState
                Case SD.DataRowState.Added, SD.DataRowState.Modified
                    Raise("BeforeSaveDataRow", New DataRowEventArgs(Me, New DataRow(Me, r)))
                    If r.RowState = SD.DataRowState.Detached Then Return
                    If Stored Then Db.Current.Store(Name, r)
                    r.AcceptChanges()
                Case SD.DataRowState.Deleted
                    Dim id = r("_Identify", SD.DataRowVersion.Original)
                    If Stored AndAlso Not IsDBNull(id) Then Db.Current.Remove(Name, id)
                    r.AcceptChanges()
            End Select
        End Sub

        Public Function Find(ByVal filter As String, Optional ByVal sort As String = "", Optional ByVal index As Integer = 0) As DataRow
            Dim rows = Raw.Select(filter, sort, SD.DataViewRowState.CurrentRows)
            If index < rows.Length Then Return New DataRow(Me, rows(index))
            Return Nothing
        End Function

        Public Sub DeleteFor(ByVal filter As String)
            For Each r In Raw.Select(filter, "", SD.DataViewRowState.CurrentRows)
                Call New DataRow(Me, r).Delete()
            Next
        End Sub

        ' The SQL... members work on the stored rows; the loaded rows are left as they are.
        Private Function StoredRows(ByVal filter As String, Optional ByVal sort As String = "") As SD.DataRow()
            Return Db.Current.Table(Name).Select(If(filter, ""), If(sort, ""))
        End Function

        Public Function SQLFind(ByVal filter As String, Optional ByVal sort As String = "", Optional ByVal index As Integer = 0) As DataRow
            Dim rows = StoredRows(filter, sort)
            If index < rows.Length Then Return New DataRow(Nothing, rows(index))
            Return Nothing
        End Function

        Public Function SQLSelect(ByVal filter As String, Optional ByVal sort As String = "", Optional ByVal columns As String = "") As List(Of DataRow)
            Dim l As New List(Of DataRow)
            For Each r In StoredRows(filter, sort)
                l.Add(New DataRow(Nothing, r))
            Next
            Return l
        End Function

        Public Function SQLGetValues(ByVal column As String, Optional ByVal filter As String = "", Optional ByVal sort As String = "") As List(Of String)
            Dim l As New List(Of String)
            For Each r In StoredRows(filter, sort)
                If r.IsNull(column) Then Continue For
                Dim v = If(TypeOf r(column) Is Date, CDate(r(column)).ToString("yyyy-MM-dd HH:mm:ss"), CStr(r(column)))
                If Not l.Contains(v) Then l.Add(v)
            Next
            Return l
        End Function

        Public Function SQLGetComboListString(ByVal column As String, Optional ByVal filter As String = "", Optional ByVal sort As String = "") As String
            Return String.Join("|", SQLGetValues(column, filter, sort))
        End Function

        Public Function SQLDeleteFor(ByVal filter As String) As Integer
            Dim rows = StoredRows(filter)
            For Each r In rows
                r.Delete()
            Next
            Db.Current.Write()
            Return rows.Length
        End Function

        Public Function SQLReplaceFor(ByVal column As String, ByVal value As Object, Optional ByVal filter As String = "") As Integer
            Dim rows = StoredRows(filter)
            For Each r In rows
                r(column) = If(value, DBNull.Value)
            Next
            Db.Current.Write()
            Return rows.Length
        End Function
    End Class

    ''' <summary>A row: loaded (with events) or a stored row handed out by the SQL... members.</summary>
    Public Class DataRow
        Friend ReadOnly Raw As SD.DataRow
        Friend ReadOnly Owner As DataTable
        Friend Quiet As Boolean

        Friend Sub New(ByVal owner As DataTable, ByVal raw As SD.DataRow)
            Me.Owner = owner
            Me.Raw = raw
        End Sub

        Public ReadOnly Property DataTable As DataTable
            Get
                Return Owner
            End Get
        End Property

        ''' <summary>A null reads as its type's default: "", 0, False, Nothing for dates.</summary>
        Friend Shared Function Read(ByVal v As Object, ByVal type As Type) As Object
            If Not IsDBNull(v) Then Return v
            If type Is GetType(String) Then Return ""
            If type Is GetType(Boolean) Then Return False
            If type Is GetType(Date) Then Return Nothing
            Return Convert.ChangeType(0, type)
        End Function

        Private Function Version() As SD.DataRowVersion
            Return If(Raw.RowState = SD.DataRowState.Deleted, SD.DataRowVersion.Original, SD.DataRowVersion.Default)
        End Function

        Default Public Property Item(ByVal column As String) As Object
            Get
                Return Read(Raw(column, Version()), Raw.Table.Columns(column).DataType)
            End Get
            Set(ByVal value As Object)
                SetValue(column, value, False)
            End Set
        End Property

        Friend Shared Function ToStored(ByVal c As SD.DataColumn, ByVal v As Object, ByVal user As Boolean) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            If TypeOf v Is String AndAlso CStr(v) = "" AndAlso (user OrElse c.DataType IsNot GetType(String)) Then Return DBNull.Value
            If c.DataType Is GetType(String) Then Return CStr(v)
            If c.DataType Is GetType(Boolean) Then Return CBool(v)
            If c.DataType Is GetType(Date) Then Return CDate(v)
            Return Convert.ChangeType(v, c.DataType)
        End Function

        ''' <summary>DataColChanging (Cancel keeps the old value, NewValue may change), the value, DataColChanged.</summary>
        Friend Sub SetValue(ByVal column As String, ByVal value As Object, ByVal user As Boolean)
            Dim c = Raw.Table.Columns(column)
            If c Is Nothing Then Throw New ArgumentException("没有此列: " & column)
            Dim v = ToStored(c, value, user)
            If Quiet OrElse Owner Is Nothing Then
                Raw(c) = v
                Return
            End If
            Dim old = Raw(c)
            If old.Equals(v) Then Return
            Dim e As New DataColEventArgs(Owner, Me, New DataCol(c), If(user AndAlso IsDBNull(v), "", value), Read(old, c.DataType))
            Owner.Raise("DataColChanging", e)
            If e.Cancel Then Return
            v = ToStored(c, e.NewValue, user)
            If old.Equals(v) Then Return
            Raw(c) = v
            Owner.Raise("DataColChanged", e)
        End Sub

        Public Function IsNull(ByVal column As String) As Boolean
            Return IsDBNull(Raw(column, Version()))
        End Function

        ''' <summary>The value as last loaded or stored (null for a row never stored).</summary>
        Private Function Original(ByVal column As String) As Object
            If Not Raw.HasVersion(SD.DataRowVersion.Original) Then Return DBNull.Value
            Return Raw(column, SD.DataRowVersion.Original)
        End Function

        Public Function OriginalValue(ByVal column As String) As Object
            Return Read(Original(column), Raw.Table.Columns(column).DataType)
        End Function

        Public Function OriginalIsNull(ByVal column As String) As Boolean
            Return IsDBNull(Original(column))
        End Function

        Public ReadOnly Property RowState As DataRowState
            Get
                Return CType(CInt(Raw.RowState), DataRowState)
            End Get
        End Property

        Public Sub Save()
            If Owner Is Nothing Then Return
            Owner.SaveRow(Raw)
        End Sub

        ''' <summary>DataRowDeleting, then the row leaves the grid; storage follows at the next save.</summary>
        Public Sub Delete()
            If Owner IsNot Nothing Then Owner.Raise("DataRowDeleting", New DataRowEventArgs(Owner, Me))
            Raw.Delete()
            If Owner IsNot Nothing Then Owner.Grid.Sync(False)
        End Sub

        ''' <summary>Leaves the loaded rows; storage is untouched.</summary>
        Public Sub Remove()
            Raw.Table.Rows.Remove(Raw)
            If Owner IsNot Nothing Then Owner.Grid.Sync(False)
        End Sub
    End Class

    ''' <summary>The loaded tables.</summary>
    Public Class DataTableCollection
        Implements IEnumerable(Of DataTable)
        Friend ReadOnly List As New Dictionary(Of String, DataTable)

        Default Public ReadOnly Property Item(ByVal name As String) As DataTable
            Get
                If Not List.ContainsKey(name) Then Throw New ArgumentException("表未加载: " & name)
                Return List(name)
            End Get
        End Property

        Public Function Contains(ByVal name As String) As Boolean
            Return List.ContainsKey(name)
        End Function

        ''' <summary>Loads a table of the database, through the project's BeforeLoadOuterTable.</summary>
        Public Sub Load(ByVal name As String)
            Dim e As New BeforeLoadOuterTableEventArgs(name)
            Host.RaiseProject("BeforeLoadOuterTable", e)
            Dim filter = ""
            If e.SelectString > "" Then filter = SQLCommand.Parse(e.SelectString).Filter
            Dim dt As New DataTable(name, Host.PartOf(name))
            List(name) = dt
            dt.LoadWhere(filter)
        End Sub

        Public Sub Unload(ByVal name As String)
            List.Remove(name)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DataTable) Implements IEnumerable(Of DataTable).GetEnumerator
            Return New List(Of DataTable)(List.Values).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Connection
        Public Property Name As String
    End Class

    Public Class ConnectionCollection
        Friend ReadOnly List As New List(Of Connection)
        Default Public ReadOnly Property Item(ByVal index As Integer) As Connection
            Get
                Return List(index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
    End Class

    ''' <summary>select a,[b] from {T} [where …]: a projection of T's stored rows plus the filter.</summary>
    Public Class SQLCommand
        Public Property ConnectionName As String
        Public Property CommandText As String

        Friend Class Query
            Public Table As String
            Public Columns As New List(Of String)
            Public Filter As String = ""
        End Class

        Friend Shared Function Parse(ByVal sql As String) As Query
            Dim m = System.Text.RegularExpressions.Regex.Match(sql, "^\s*select\s+(.+?)\s+from\s+\{(.+?)\}(?:\s+where\s+(.*))?\s*$",
                System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
            If Not m.Success Then Throw New ArgumentException("无法解析的SQL: " & sql)
            Dim q As New Query With {.Table = m.Groups(2).Value, .Filter = m.Groups(3).Value}
            For Each c As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(m.Groups(1).Value, "\[((?:[^\]]|\]\])*)\]|[^,\s]+")
                q.Columns.Add(If(c.Groups(1).Success, c.Groups(1).Value.Replace("]]", "]"), c.Value))
            Next
            Return q
        End Function

        ''' <summary>Runs a query on the stored rows into a table of its own.</summary>
        Friend Shared Function Run(ByVal sql As String, ByVal name As String) As DataTable
            Dim q = Parse(sql)
            Dim st = Db.Current.Table(q.Table)
            Dim cols = If(q.Columns.Contains("*"), (From c As SD.DataColumn In st.Columns Select c.ColumnName).ToList(), q.Columns)
            Dim view As New SD.DataView(st, q.Filter, "", SD.DataViewRowState.CurrentRows)
            Return New DataTable(If(name, q.Table), view.ToTable(False, cols.ToArray()))
        End Function

        Public Function ExecuteReader(Optional ByVal a As Boolean = False) As DataTable
            Return Run(CommandText, Nothing)
        End Function
    End Class

    ''' <summary>Groups rows by the group columns and sums the totals into a new table of that name.</summary>
    Public Class GroupTableBuilder
        Private ReadOnly _name As String
        Private ReadOnly Source As DataTable
        Public ReadOnly Groups As New Defs
        Public ReadOnly Totals As New Defs
        Public FromServer As Boolean
        Public Filter As String = ""

        Public Class Defs
            Friend ReadOnly Names As New List(Of String)
            Public Sub AddDef(ByVal name As String, Optional ByVal a As Object = Nothing)
                Names.Add(name)
            End Sub
        End Class

        Public Sub New(ByVal name As String, ByVal source As DataTable)
            _name = name
            Me.Source = source
        End Sub

        Public Sub Build()
            Dim src = If(FromServer, Db.Current.Table(Source.Name), Source.Raw)
            Dim result As New SD.DataTable(_name)
            For Each g In Groups.Names
                result.Columns.Add(g, src.Columns(g).DataType)
            Next
            For Each t In Totals.Names
                result.Columns.Add(t, GetType(Double))
            Next
            Dim sort = String.Join(",", Groups.Names.Select(Function(g) "[" & g & "]"))
            Dim byKey As New Dictionary(Of String, SD.DataRow)
            For Each r In src.Select(If(Filter, ""), sort, SD.DataViewRowState.CurrentRows)
                Dim key = String.Join(ChrW(1), Groups.Names.Select(Function(g) r(g).ToString()))
                If Not byKey.ContainsKey(key) Then
                    Dim nr = result.NewRow()
                    For Each g In Groups.Names
                        nr(g) = r(g)
                    Next
                    For Each t In Totals.Names
                        nr(t) = 0.0
                    Next
                    result.Rows.Add(nr)
                    byKey(key) = nr
                End If
                For Each t In Totals.Names
                    If Not r.IsNull(t) Then byKey(key)(t) = CDbl(byKey(key)(t)) + CDbl(r(t))
                Next
            Next
            OO_00oOO.DataTables.List(_name) = New DataTable(_name, result)
        End Sub
    End Class

    Public Enum ADOXType
        [Double]
    End Enum

    ''' <summary>Adds and drops stored columns; loaded tables see the change after a reload.</summary>
    Public Class ADOXBuilder
        ''' <summary>
        ''' The connection name is ignored and every builder works on the one stored database; Open
        ''' and Close below do nothing here, where ADOX opens and closes a catalog connection.
        ''' </summary>
        Public Sub New(Optional ByVal connectionName As String = Nothing)
        End Sub
        Public Sub Open()
        End Sub
        Public Sub Close()
        End Sub
        Public ReadOnly Property Tables(ByVal name As String) As ADOXTable
            Get
                Return New ADOXTable(Db.Current.Table(name))
            End Get
        End Property
    End Class

    Public Class ADOXTable
        Private ReadOnly St As SD.DataTable
        Friend Sub New(ByVal st As SD.DataTable)
            Me.St = st
        End Sub
        ''' <summary>
        ''' The type and size arguments are ignored and every new column is Double, whereas ADOX
        ''' creates the column with the given type and, for text, the given size.
        ''' </summary>
        Public Sub AddColumn(ByVal name As String, ByVal type As ADOXType, Optional ByVal size As Integer = 0)
            If St.Columns.Contains(name) Then Throw New ArgumentException("列已存在: " & name)
            St.Columns.Add(name, GetType(Double))
            Db.Current.Write()
        End Sub
        Public Sub DeleteColumn(ByVal name As String)
            If Not St.Columns.Contains(name) OrElse name.StartsWith("_") Then Throw New ArgumentException("没有此列: " & name)
            St.Columns.Remove(name)
            Db.Current.Write()
        End Sub
    End Class

End Namespace
