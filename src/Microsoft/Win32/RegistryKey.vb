Namespace Microsoft.Win32
''' <summary>
''' A registry key of the program, reached from a root handle (&amp;H80000000 classes root to
''' &amp;H80000003 users). It works on the runtime's own registry.
''' </summary>
Public Class RegistryKey
    ''' <summary>
    ''' The runtime key that every other member calls through; it stays Nothing until GetRootKey
    ''' matches a root or Wrap sets it.
    ''' </summary>
    Private mKey As Global.Microsoft.Win32.RegistryKey

    Public Function getKey(ByVal root As Integer, ByVal name As String, ByVal writable As Boolean, ByVal create As Boolean) As RegistryKey
        Return GetRootKey(root, name, writable, create)
    End Function

    Public Function GetRootKey(ByVal root As Integer, ByVal name As String, ByVal writable As Boolean, ByVal create As Boolean) As RegistryKey
        ' Sets mKey on this same instance and returns Me rather than a new object; a root other
        ' than the four cases leaves mKey as it was, e.g. &H80000001 selects CurrentUser.
        Select Case root
            Case &H80000000 : mKey = Global.Microsoft.Win32.Registry.ClassesRoot
            Case &H80000001 : mKey = Global.Microsoft.Win32.Registry.CurrentUser
            Case &H80000002 : mKey = Global.Microsoft.Win32.Registry.LocalMachine
            Case &H80000003 : mKey = Global.Microsoft.Win32.Registry.Users
        End Select
        Return Me
    End Function

    Public Function OpenSubKey(ByVal name As String) As RegistryKey
        ' Opened writable; a subkey that does not exist comes back from the runtime as Nothing,
        ' which Wrap passes on unchanged.
        Return Wrap(mKey.OpenSubKey(name, True))
    End Function

    Public Function CreateSubKey(ByVal name As String) As RegistryKey
        Return Wrap(mKey.CreateSubKey(name))
    End Function

    Private Shared Function Wrap(ByVal key As Global.Microsoft.Win32.RegistryKey) As RegistryKey
        ' Each key found gets its own wrapper, so a subkey never shares mKey with the instance it
        ' was opened from.
        If key Is Nothing Then Return Nothing
        Dim k As New RegistryKey
        k.mKey = key
        Return k
    End Function

    Public Function GetValue(ByVal name As String, Optional ByVal defaultValue As Object = Nothing) As Object
        Return mKey.GetValue(name, defaultValue)
    End Function

    Public Sub SetValue(ByVal name As String, ByVal value As Object)
        mKey.SetValue(name, value)
    End Sub

    Public Sub DeleteValue(ByVal name As String)
        ' False makes deleting a value that does not exist do nothing instead of throwing.
        mKey.DeleteValue(name, False)
    End Sub

    Public Sub Close()
        mKey.Close()
    End Sub
End Class
End Namespace
