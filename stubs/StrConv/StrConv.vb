' Stand-in for Visual Basic's StrConv(…, vbSimplifiedChinese, …), which throws
' PlatformNotSupportedException under Mono. Compiled into COM_Kit, where this module's StrConv is
' found before the imported Microsoft.VisualBasic.Strings.StrConv: it hands the Simplified Chinese
' conversion on to OpenCC's t2s (Debian's libopencc1.1 with libopencc-data) and every other
' conversion to Visual Basic's own StrConv.
Imports System.Runtime.InteropServices
Imports System.Text

Friend Module StrConvStandIn

    Private Const OpenCCLibrary As String = "libopencc.so.1.1"

    <DllImport(OpenCCLibrary)>
    Private Function opencc_open(ByVal configFileName As String) As IntPtr
    End Function

    <DllImport(OpenCCLibrary)>
    Private Function opencc_convert_utf8(ByVal opencc As IntPtr, ByVal input As Byte(), ByVal length As UIntPtr) As IntPtr
    End Function

    <DllImport(OpenCCLibrary)>
    Private Sub opencc_convert_utf8_free(ByVal str As IntPtr)
    End Sub

    Private mConverter As IntPtr = IntPtr.Zero

    Public Function StrConv(ByVal str As String, ByVal Conversion As VbStrConv, Optional ByVal LocaleID As Integer = 0) As String
        If (Conversion And VbStrConv.SimplifiedChinese) = 0 Then Return Strings.StrConv(str, Conversion, LocaleID)
        If String.IsNullOrEmpty(str) Then Return str
        SyncLock GetType(StrConvStandIn)
            If mConverter = IntPtr.Zero Then
                mConverter = opencc_open("/usr/share/opencc/t2s.json")
                If mConverter = New IntPtr(-1) Then
                    mConverter = IntPtr.Zero
                    Throw New ArgumentException("OpenCC could not open t2s.json")
                End If
            End If
            Dim input As Byte() = Encoding.UTF8.GetBytes(str)
            Dim output As IntPtr = opencc_convert_utf8(mConverter, input, New UIntPtr(CUInt(input.Length)))
            Try
                Dim length As Integer = 0
                Do While Marshal.ReadByte(output, length) <> 0
                    length += 1
                Loop
                Dim bytes(length - 1) As Byte
                Marshal.Copy(output, bytes, 0, length)
                Return Encoding.UTF8.GetString(bytes)
            Finally
                opencc_convert_utf8_free(output)
            End Try
        End SyncLock
    End Function

End Module
