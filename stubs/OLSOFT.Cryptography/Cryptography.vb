' Stand-in for the OLSOFT.Cryptography library that cReg uses: only the members cReg calls,
' handing on to System.Security.Cryptography and Convert.
Imports System.Security.Cryptography

Public Class CSHA256
    ''' <summary>The SHA-256 digest of the text's UTF-8 bytes, as hex.</summary>
    Public Function SHA256Str(ByVal value As String) As String
        Return BitConverter.ToString(SHA256.MessageSHA256(System.Text.Encoding.UTF8.GetBytes(value))).Replace("-", "")
    End Function
End Class

Public Class SHA256
    Public Shared Function MessageSHA256(ByVal data As Byte()) As Byte()
        Using h As HashAlgorithm = System.Security.Cryptography.SHA256.Create()
            Return h.ComputeHash(data)
        End Using
    End Function
End Class

Public Class Rijndael
    Public Enum BlockSize
        Bits128 = 128
    End Enum
    Public Enum KeySize
        Bits128 = 128
    End Enum
    Public Enum EncryptionMode
        ECB
    End Enum

    Public Shared Function EncryptData(ByVal data As Byte(), ByVal key As Byte(), ByVal iv As Byte(), ByVal bs As BlockSize, ByVal ks As KeySize, ByVal mode As EncryptionMode) As Byte()
        Using r As RijndaelManaged = Create(key, iv, bs, ks), t As ICryptoTransform = r.CreateEncryptor()
            Return t.TransformFinalBlock(data, 0, data.Length)
        End Using
    End Function

    Public Shared Function DecryptData(ByVal data As Byte(), ByVal key As Byte(), ByVal iv As Byte(), ByVal bs As BlockSize, ByVal ks As KeySize, ByVal mode As EncryptionMode) As Byte()
        Using r As RijndaelManaged = Create(key, iv, bs, ks), t As ICryptoTransform = r.CreateDecryptor()
            Return t.TransformFinalBlock(data, 0, data.Length)
        End Using
    End Function

    ' Key and IV are cut to the sizes asked for; ECB is the only mode callers use.
    Private Shared Function Create(ByVal key As Byte(), ByVal iv As Byte(), ByVal bs As BlockSize, ByVal ks As KeySize) As RijndaelManaged
        Dim r As New RijndaelManaged
        r.BlockSize = bs
        r.Mode = CipherMode.ECB
        r.Padding = PaddingMode.PKCS7
        ReDim Preserve key(ks \ 8 - 1)
        ReDim Preserve iv(bs \ 8 - 1)
        r.Key = key
        r.IV = iv
        Return r
    End Function
End Class

Public Class Base64Encoder
    Private ReadOnly mData As Byte()
    Public Sub New(ByVal data As Byte())
        mData = data
    End Sub
    Public Function GetEncoded() As Char()
        Return Convert.ToBase64String(mData).ToCharArray()
    End Function
End Class

Public Class Base64Decoder
    Private ReadOnly mData As Char()
    Public Sub New(ByVal data As Char())
        mData = data
    End Sub
    Public Function GetDecoded() As Byte()
        Return Convert.FromBase64CharArray(mData, 0, mData.Length)
    End Function
End Class
