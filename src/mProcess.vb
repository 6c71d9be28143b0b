' Opens a URL or file through the Windows CE shell. The string is copied into native memory, and
' its address goes to ShellExecuteEx inside a structure laid out field for field. The buffer is
' allocated and freed around the single call.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Module mProcess
    ''' <summary>
    ''' Declared as a class with sequential layout, so passing it ByVal gives the native function a
    ''' pointer to these fields in this order. With 32-bit pointers, the 15 four-byte fields make
    ''' the 60 bytes put into cbSize.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class CSHELLEXECUTEEX
        Public cbSize As UInteger
        Public fMask As UInteger
        Public hwnd As IntPtr
        Public lpVerb As IntPtr
        Public lpFile As IntPtr
        Public lpParameters As IntPtr
        Public lpDirectory As IntPtr
        Public nShow As Integer
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        Public lpClass As IntPtr
        Public hkeyClass As IntPtr
        Public dwHotKey As UInteger
        Public hIcon As IntPtr
        Public hProcess As IntPtr
    End Class

    <DllImport("coredll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> _
    Public Function ShellExecuteEx(ByVal ex As CSHELLEXECUTEEX) As Integer
    End Function


    <DllImport("coredll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> _
    Public Function LocalAlloc(ByVal flags As Int32, ByVal size As Int32) As IntPtr
    End Function

    <DllImport("coredll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> _
    Public Sub LocalFree(ByVal ptr As IntPtr)

    End Sub


    Public Sub OpenUrl(ByVal Url As String)
        ' The size is two bytes per UTF-16 character plus two for the terminator, so a
        ' 10-character URL allocates 22 bytes and copies 20.
        Dim len As Integer = (Url.Length * 2) + 2
        ' Flag 64 asks LocalAlloc for zeroed memory, which leaves the final two bytes as the null
        ' terminator.
        Dim buf As IntPtr = LocalAlloc(64, len)
        System.Runtime.InteropServices.Marshal.Copy(System.Text.Encoding.Unicode.GetBytes(Url), 0, buf, len - 2)
        Dim fae As New CSHELLEXECUTEEX
        fae.cbSize = Convert.ToUInt32(60)
        fae.dwHotKey = Convert.ToUInt32(0)
        fae.fMask = Convert.ToUInt32(0)
        fae.hIcon = IntPtr.Zero
        fae.hInstApp = IntPtr.Zero
        fae.hProcess = IntPtr.Zero
        fae.lpClass = IntPtr.Zero
        fae.lpDirectory = IntPtr.Zero
        fae.lpIDList = IntPtr.Zero
        fae.lpParameters = IntPtr.Zero
        fae.lpVerb = IntPtr.Zero
        fae.nShow = 0
        fae.lpFile = buf
        ' A zero verb selects the shell's default action. The return value is ignored, and the
        ' buffer is freed only after the call returns.
        ShellExecuteEx(fae)
        LocalFree(buf)
    End Sub

End Module
