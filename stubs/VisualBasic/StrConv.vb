' Stand-in for one member of Microsoft.VisualBasic that Mono lacks: StrConv with SimplifiedChinese or
' TraditionalChinese (Mono throws PlatformNotSupportedException) goes through Debian's libopencc;
' every other conversion is handed to Microsoft.VisualBasic.Strings.StrConv.
Imports System.Runtime.InteropServices
Imports System.Text

Public Module ChineseStrConv
    <DllImport("libopencc.so.1.1")>
    Private Function opencc_open(ByVal configFileName As String) As IntPtr
    End Function
    <DllImport("libopencc.so.1.1")>
    Private Function opencc_convert_utf8(ByVal opencc As IntPtr, ByVal input As Byte(), ByVal length As UIntPtr) As IntPtr
    End Function
    <DllImport("libopencc.so.1.1")>
    Private Sub opencc_convert_utf8_free(ByVal str As IntPtr)
    End Sub
    <DllImport("libopencc.so.1.1")>
    Private Function opencc_close(ByVal opencc As IntPtr) As Integer
    End Function

    Private Function OpenCC(ByVal text As String, ByVal config As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        Dim cc = opencc_open("/usr/share/opencc/" & config)
        If cc = New IntPtr(-1) Then Throw New InvalidOperationException("opencc: " & config)
        Try
            Dim bytes = Encoding.UTF8.GetBytes(text)
            Dim result = opencc_convert_utf8(cc, bytes, New UIntPtr(CUInt(bytes.Length)))
            Dim n = 0
            While Marshal.ReadByte(result, n) <> 0
                n += 1
            End While
            Dim output(n - 1) As Byte
            Marshal.Copy(result, output, 0, n)
            opencc_convert_utf8_free(result)
            Return Encoding.UTF8.GetString(output)
        Finally
            opencc_close(cc)
        End Try
    End Function

    Public Function StrConv(ByVal str As String, ByVal Conversion As VbStrConv, Optional ByVal LocaleID As Integer = 0) As String
        ' LocaleID is ignored by both Chinese conversions here, where OpenCC's t2s and s2t tables
        ' alone decide the text, unlike the library, which passes it on.
        If Conversion = VbStrConv.SimplifiedChinese Then Return OpenCC(str, "t2s.json")
        If Conversion = VbStrConv.TraditionalChinese Then Return OpenCC(str, "s2t.json")
        Return Strings.StrConv(str, Conversion, LocaleID)
    End Function
End Module
