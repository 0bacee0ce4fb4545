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

    ''' <summary>The stored rows of a table matching the filter.</summary>
    Public Function Stored(ByVal table As String, Optional ByVal filter As String = "") As List(Of DataRow)
        Return OO_00oOO.DataTables(table).SQLSelect(filter)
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
