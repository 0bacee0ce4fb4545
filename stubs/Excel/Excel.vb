' Stand-in for Microsoft.Office.Interop.Excel: opens a report file written by the host's report
' stand-in and prints what a preview would show.
Imports System.IO

Namespace Microsoft.Office.Interop.Excel

    Public Class ApplicationClass
        Public Visible As Boolean
        Public ReadOnly Workbooks As New Workbooks
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>
        ''' Every optional argument is ignored here and the file is read as plain text lines,
        ''' whereas Excel's Open parses a workbook and honours arguments such as ReadOnly and
        ''' Password.
        ''' </summary>
        Public Function Open(ByVal Filename As String, Optional ByVal a1 As Object = Nothing, Optional ByVal a2 As Object = Nothing, Optional ByVal a3 As Object = Nothing,
                             Optional ByVal a4 As Object = Nothing, Optional ByVal a5 As Object = Nothing, Optional ByVal a6 As Object = Nothing, Optional ByVal a7 As Object = Nothing,
                             Optional ByVal a8 As Object = Nothing, Optional ByVal a9 As Object = Nothing, Optional ByVal a10 As Object = Nothing, Optional ByVal a11 As Object = Nothing,
                             Optional ByVal a12 As Object = Nothing, Optional ByVal a13 As Object = Nothing, Optional ByVal a14 As Object = Nothing) As Workbook
            Return New Workbook(Filename.Replace("\", "/"))
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly Sheet As Worksheet
        Friend Sub New(ByVal file As String)
            Sheet = New Worksheet(file, System.IO.File.ReadAllLines(file))
        End Sub
        ''' <summary>The report is one sheet.</summary>
        Public ReadOnly Property Worksheets(ByVal index As Object) As Object
            Get
                ' Any index returns the same single sheet in this stub, unlike Excel, where an
                ' index past the last sheet fails.
                Return Sheet
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly File As String
        Private ReadOnly Lines As String()
        Public ProtectContents As Boolean
        Friend Sub New(ByVal file As String, ByVal lines As String())
            Me.File = file
            Me.Lines = lines
        End Sub
        Public Sub Protect(Optional ByVal Password As Object = Nothing, Optional ByVal a1 As Object = Nothing, Optional ByVal a2 As Object = Nothing, Optional ByVal a3 As Object = Nothing,
                           Optional ByVal a4 As Object = Nothing, Optional ByVal a5 As Object = Nothing, Optional ByVal a6 As Object = Nothing, Optional ByVal a7 As Object = Nothing,
                           Optional ByVal a8 As Object = Nothing, Optional ByVal a9 As Object = Nothing, Optional ByVal a10 As Object = Nothing, Optional ByVal a11 As Object = Nothing,
                           Optional ByVal a12 As Object = Nothing, Optional ByVal a13 As Object = Nothing, Optional ByVal a14 As Object = Nothing, Optional ByVal a15 As Object = Nothing)
            ProtectContents = True
        End Sub
        Public Sub PrintPreview(Optional ByVal EnableChanges As Object = Nothing)
            Console.WriteLine("[PrintPreview] " & File & If(ProtectContents, " (protected)", ""))
            For Each l In Lines
                Console.WriteLine("  " & l)
            Next
        End Sub
    End Class

End Namespace
