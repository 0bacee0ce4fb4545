' Stand-in for System.Management (WMI): the few classes the global code asks for, answered from this
' machine (/proc, /sys, the X screen, /etc/os-release). A class this machine has no source for has
' no instances.
Imports System.IO

Namespace System.Management

    Public Class PropertyData
        Public ReadOnly Value As Object
        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class PropertyDataCollection
        Private ReadOnly Values As Dictionary(Of String, Object)
        Friend Sub New(ByVal values As Dictionary(Of String, Object))
            Me.Values = values
        End Sub
        ''' <summary>
        ''' A name the object lacks gives a PropertyData whose Value is Nothing in this stub, unlike
        ''' System.Management, which throws a ManagementException for a property it does not have.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As PropertyData
            Get
                Dim v As Object = Nothing
                Values.TryGetValue(name, v)
                Return New PropertyData(v)
            End Get
        End Property
    End Class

    Public Class ManagementObject
        Public ReadOnly Properties As PropertyDataCollection
        Friend Sub New(ByVal values As Dictionary(Of String, Object))
            Properties = New PropertyDataCollection(values)
        End Sub
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Properties(name).Value
            End Get
        End Property
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable
        Private ReadOnly Items As List(Of ManagementObject)
        Friend Sub New(ByVal items As List(Of ManagementObject))
            Me.Items = items
        End Sub
        Public Function GetEnumerator() As ManagementObjectEnumerator
            Return New ManagementObjectEnumerator(Items)
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Class ManagementObjectEnumerator
            Implements IEnumerator
            Private ReadOnly Items As List(Of ManagementObject)
            Private Index As Integer = -1
            Friend Sub New(ByVal items As List(Of ManagementObject))
                Me.Items = items
            End Sub
            Public ReadOnly Property Current As ManagementObject
                Get
                    Return Items(Index)
                End Get
            End Property
            Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
                Get
                    Return Current
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                Index += 1
                Return Index < Items.Count
            End Function
            Public Sub Reset() Implements IEnumerator.Reset
                Index = -1
            End Sub
        End Class
    End Class

    Public Class SelectQuery
        Friend ReadOnly ClassName As String
        ''' <summary>
        ''' The condition and selectedProperties arguments are dropped, so every instance comes back
        ''' with all its values, unlike the real SelectQuery, which filters on them.
        ''' </summary>
        Public Sub New(ByVal className As String, Optional ByVal condition As String = "", Optional ByVal selectedProperties As String() = Nothing)
            Me.ClassName = className
        End Sub
    End Class

    Public Class ManagementClass
        Private ReadOnly Name As String
        Public Sub New(ByVal path As String)
            Name = path
        End Sub
        Public Function GetInstances() As ManagementObjectCollection
            Return Machine.Instances(Name)
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Public Query As SelectQuery
        Public Sub New()
        End Sub
        ''' <summary>"Select * from CLASS".</summary>
        Public Sub New(ByVal queryString As String)
            ' Only the last word of the query is kept as the class name, so a query ending in a
            ' WHERE clause gets a wrong class and no instances, unlike the real WQL parsing.
            Query = New SelectQuery(queryString.Trim().Split(" "c).Last())
        End Sub
        Public Function [Get]() As ManagementObjectCollection
            Return Machine.Instances(Query.ClassName)
        End Function
    End Class

    ''' <summary>What this machine tells of itself.</summary>
    Friend Module Machine
        Private Function Read(ByVal file As String) As String
            If Not IO.File.Exists(file) Then Return Nothing
            Return IO.File.ReadAllText(file).Trim()
        End Function

        Private Function CpuInfo(ByVal key As String) As String
            For Each line In IO.File.ReadAllLines("/proc/cpuinfo")
                Dim p = line.Split({":"c}, 2)
                If p.Length = 2 AndAlso p(0).Trim() = key Then Return p(1).Trim()
            Next
            Return Nothing
        End Function

        Private Function One(ByVal ParamArray kv As Object()) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To kv.Length - 1 Step 2
                d(CStr(kv(i))) = kv(i + 1)
            Next
            Return d
        End Function

        Friend Function Instances(ByVal name As String) As ManagementObjectCollection
            Dim l As New List(Of Dictionary(Of String, Object))
            Select Case name.ToLowerInvariant()
                Case "win32_processor"
                    ' x86 names the model; Arm gives its implementer and part.
                    Dim model = If(CpuInfo("model name"), "CPU " & CpuInfo("CPU implementer") & " " & CpuInfo("CPU part"))
                    ' NumberOfCores here is Environment.ProcessorCount, the machine's logical
                    ' processors in one instance, while WMI gives physical cores per processor.
                    l.Add(One("Name", model, "NumberOfCores", Environment.ProcessorCount))
                Case "win32_physicalmemory"
                    Dim kb = IO.File.ReadAllLines("/proc/meminfo").First(Function(s) s.StartsWith("MemTotal:")).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)
                    l.Add(One("Capacity", (CLng(kb) * 1024).ToString()))
                Case "win32_diskdrive"
                    For Each d In Directory.GetDirectories("/sys/block")
                        If Not Directory.Exists(Path.Combine(d, "device")) Then Continue For
                        l.Add(One("Size", (CLng(Read(Path.Combine(d, "size"))) * 512).ToString(), "Name", Path.GetFileName(d)))
                    Next
                Case "win32_computersystemproduct"
                    Dim v = Read("/sys/class/dmi/id/product_version")
                    If v IsNot Nothing Then l.Add(One("Version", v))
                Case "win32_desktopmonitor"
                    Try
                        Dim b = Windows.Forms.Screen.PrimaryScreen.Bounds
                        l.Add(One("ScreenWidth", b.Width, "ScreenHeight", b.Height))
                    Catch
                    End Try
                Case "win32_videocontroller"
                    If Directory.Exists("/sys/class/drm") Then
                        For Each c In Directory.GetDirectories("/sys/class/drm", "card*").Where(Function(x) Not Path.GetFileName(x).Contains("-"))
                            Dim uevent = If(Read(Path.Combine(c, "device", "uevent")), "")
                            Dim driver = uevent.Split(ControlChars.Lf).FirstOrDefault(Function(s) s.StartsWith("DRIVER="))
                            l.Add(One("VideoProcessor", If(driver?.Substring(7), Path.GetFileName(c)),
                                      "AdapterRAM", Read(Path.Combine(c, "device", "mem_info_vram_total"))))
                        Next
                    End If
                Case "win32_operatingsystem"
                    If IO.File.Exists("/etc/os-release") Then
                        Dim pretty = IO.File.ReadAllLines("/etc/os-release").FirstOrDefault(Function(s) s.StartsWith("PRETTY_NAME="))
                        If pretty IsNot Nothing Then l.Add(One("Name", pretty.Substring(12).Trim(""""c) & "|/|" & Environment.OSVersion.VersionString))
                    End If
            End Select
            Return New ManagementObjectCollection(l.Select(Function(d) New ManagementObject(d)).ToList())
        End Function
    End Module

End Namespace
