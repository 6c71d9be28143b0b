Option Explicit On
Imports System.Text
Imports System.Runtime.InteropServices
Imports SQ4SMP.Microsoft.Win32
Imports OLSOFT.Cryptography

''' <summary>
''' Handles licensing for one product. The state lives in one value under the current user's vendor
''' registry key, named by mstrProduct and encrypted. Plaintext starting with "0" is a trial record
''' holding a first-run date. Plaintext starting with "1" is a registration holding key, e-mail and
''' name.
''' </summary>
<ComVisible(False)> Public Class cReg
    Private m_strRegisteredName As String
    Private m_intRestDays As Integer = 0
    ''' <summary>
    ''' The 32-character alphabet that key characters are looked up in (InStr gives 1..32, or 0 if
    ''' absent). Its length matches RANDOM_UPPER so that hash bytes taken mod 32 always land inside
    ''' it.
    ''' </summary>
    Private VALID_CHARS As String = "E7F6JKV89ALGH5MP0N1UB2DQ3X4CRTWY"
    Private Const RANDOM_LOWER As Integer = 1
    Private Const RANDOM_UPPER As Integer = 32
    ''' <summary>
    ''' Options bitmask decoded from the key by IsKeyOK, and later ANDed with m_CommonRunOption.
    ''' </summary>
    Private m_lngAllowedOpts As Integer = 0
    ''' <summary>
    ''' Mixed into the key hash in IsKeyOK. The ProductKey property can replace it.
    ''' </summary>
    Private m_StrAppSecredID As String
    ''' <summary>
    ''' Hashed into the byte arrays that EncryptData and DecryptData hand to Rijndael. Changing
    ''' either password makes every stored value unreadable.
    ''' </summary>
    Private m_StrCompanyFirstPWD As String
    Private m_StrCompanySecondPWD As String

    Private mstrProduct As String
    Private mlngDays As Integer
    Private Const VendorRegKey As String = "SOFTWARE\ExampleVendor"

    ''' <summary>
    ''' Option bit this build requires. The value 2 means a key's decoded options must have bit 1
    ''' set.
    ''' </summary>
    Dim m_CommonRunOption As Integer = 2

    ''' <summary>
    ''' The registry is read at the end of the constructor. Days and ProductName set afterwards do
    ''' not affect RestDays or RegisteredName until UnRegister re-runs the initialisation.
    ''' </summary>
    Sub New()
        m_StrAppSecredID = "APP_SECRET_ID_PLACEHOLDER"
        m_StrCompanyFirstPWD = "COMPANY_FIRST_PASSWORD_PLACEHOLDER"
        m_StrCompanySecondPWD = "COMPANY_SECOND_PASSWORD_PLACEHOLDER"

        mlngDays = 15 'Default Trial Period = 15 days
        mstrProduct = "SWP"
        m_CommonRunOption = 2
        m_strRegisteredName = "None / Trial Period"
        InitializeRestDaysOrUserName()
    End Sub

    ''' <summary>
    ''' Each read builds a new key object for the standard predefined root handle. Of these four
    ''' roots, only CurrentUser is used by this class.
    ''' </summary>
    ReadOnly Property LocalMachine() As Microsoft.Win32.RegistryKey
        Get
            Dim key As Microsoft.Win32.RegistryKey = New Microsoft.Win32.RegistryKey
            Return key.getKey(&H80000002, "\\HKEY_LOCAL_MACHINE", True, True)
        End Get
    End Property

    ReadOnly Property CurrentUser() As Microsoft.Win32.RegistryKey
        Get
            Dim key As Microsoft.Win32.RegistryKey = New Microsoft.Win32.RegistryKey
            Return key.getKey(&H80000001, "\\HKEY_CURRENT_USER", True, True)
        End Get
    End Property

    ReadOnly Property ClassesRoot() As Microsoft.Win32.RegistryKey
        Get
            Dim key As Microsoft.Win32.RegistryKey = New Microsoft.Win32.RegistryKey
            Return key.getKey(&H80000000, "\\HKEY_CLASSES_ROOT", True, True)
        End Get
    End Property

    ReadOnly Property Users() As Microsoft.Win32.RegistryKey
        Get
            Dim key As Microsoft.Win32.RegistryKey = New Microsoft.Win32.RegistryKey
            Return key.getKey(&H80000003, "\\HKEY_USERS", True, True)
        End Get
    End Property

    Public WriteOnly Property Days() As Integer
        Set(ByVal value As Integer)
            mlngDays = value
        End Set
    End Property

    Public WriteOnly Property ProductName() As String
        Set(ByVal value As String)
            mstrProduct = value
        End Set
    End Property

    Public WriteOnly Property ProductKey() As String
        Set(ByVal value As String)
            m_StrAppSecredID = value
        End Set
    End Property

    ''' <summary>
    ''' The key is upper-cased and the e-mail lower-cased before validation, so e-mail case never
    ''' matters. Only a valid key is stored, as "1" followed by key, e-mail and name separated by
    ''' "#|#".
    ''' </summary>
    Public Function Register(ByVal Key As String, ByVal eMail As String, ByVal Name As String) As Boolean
        Key = Trim(UCase(Key))
        eMail = Trim(LCase(eMail))

        Dim sDataFile As String
        Dim enKey() As Char
        Dim regkey As Microsoft.Win32.RegistryKey
        Register = False
        If IsKeyOK(Key, eMail) Then
            sDataFile = "1" & Key & "#|#" & eMail & "#|#" & Name
            enKey = EncryptData(sDataFile)
            regkey = CurrentUser.OpenSubKey(VendorRegKey)
            regkey.SetValue(mstrProduct, CType(enKey, String))
            regkey.Close()
            Register = True
            m_strRegisteredName = Name
        End If
    End Function

    ''' <summary>
    ''' Accepts 25 characters, or 29 with separators at positions 6, 12, 18 and 24 dropped. AddKey
    ''' is hashed along with the key, so a key only validates for the same e-mail. On success this
    ''' also sets m_lngAllowedOpts, which IsAccessGranted relies on.
    ''' </summary>
    Public Function IsKeyOK(ByVal sKey As String, ByVal AddKey As String) As Boolean
        Dim sNo2 As String = Nothing
        Dim sNo3 As String = Nothing
        Dim sNo5 As String = Nothing
        Dim sNo6 As String = Nothing
        Dim sJunk As String = Nothing
        Dim X As Integer
        Dim lngRand As Integer
        Dim alngNo(5) As Integer
        Dim osha As CSHA256
        Dim sSHA256 As String = Nothing

        IsKeyOK = False

        If Len(sKey) = 25 Or Len(sKey) = 29 Then
            If Len(sKey) = 29 Then
                sKey = (Mid(sKey, 1, 5) & Mid(sKey, 7, 5) & Mid(sKey, 13, 5) & Mid(sKey, 19, 5) & Mid(sKey, 25, 5))
            End If

            sNo3 = Mid(sKey, 1, 9)

            For X = 1 To 2
                ' Characters 4 and 5 each choose a position from 10 to 25. For example, 'F' is
                ' alphabet position 3, so it gives 9 + 3 + 1 = 13.
                alngNo(X - 1) = 9 + (InStr(VALID_CHARS, Mid(sKey, X + 3, 1)) Mod 16) + RANDOM_LOWER
                sNo2 = sNo2 & Mid(sKey, alngNo(X - 1), 1)
            Next X

            For X = 1 To 4
                ' Characters 6 to 9 choose four more positions the same way. Their characters form
                ' sNo5, which later carries the options.
                alngNo(X + 1) = 9 + (InStr(VALID_CHARS, Mid(sKey, X + 5, 1)) Mod 16) + RANDOM_LOWER
                sNo5 = sNo5 & Mid(sKey, alngNo(X + 1), 1)
            Next X

            osha = New CSHA256

            sSHA256 = osha.SHA256Str(m_StrAppSecredID & sNo3 & sNo2 & sNo5 & AddKey)

            osha = Nothing

            For X = 1 To 10
                ' Each pair of hex digits is a byte from 0 to 255. Taking it mod 32 gives an
                ' alphabet index; "A7" = 167 gives 7, the 8th character.
                lngRand = CInt("&H" & Mid(sSHA256, ((X * 2) - 1), 2)) Mod RANDOM_UPPER
                sJunk = sJunk & Mid(VALID_CHARS, lngRand + 1, 1)
            Next X

            ' Positions 10 to 25 are 16 characters. Removing the six chosen ones leaves 10 to
            ' compare with the 10-character sJunk. If two choices coincide, more than 10 remain
            ' and the key can never match.
            For X = 10 To 25
                If X <> alngNo(0) And X <> alngNo(1) And X <> alngNo(2) And X <> alngNo(3) And X <> alngNo(4) And X <> alngNo(5) Then
                    sNo6 = sNo6 & Mid(sKey, X, 1)
                End If
            Next X

            IsKeyOK = sNo6 = sJunk

            If IsKeyOK Then
                sSHA256 = ""
                For X = 1 To 4
                    If X Mod 2 = 0 Then
                        ' Odd characters contribute hex(position - 1) and even ones hex(position -
                        ' 17). Alphabet positions 1, 17, 1, 19 give "0002", which is 2, and 2 And
                        ' 2 <> 0 passes.
                        sSHA256 = sSHA256 & Hex(InStr(VALID_CHARS, Mid(sNo5, X, 1)) - 16 - 1)
                    Else
                        sSHA256 = sSHA256 & Hex(InStr(VALID_CHARS, Mid(sNo5, X, 1)) - 1)
                    End If
                Next
                sNo5 = "&H" & sSHA256
                m_lngAllowedOpts = CInt(sNo5)
                IsKeyOK = (m_CommonRunOption And m_lngAllowedOpts) <> 0
            End If
        End If
    End Function

    ''' <summary>
    ''' The text is encoded as UTF-16 and passed to Rijndael with the SHA-256 digests of both
    ''' passwords, using 128-bit blocks, a 128-bit key and ECB mode. The result is then
    ''' Base64-encoded. Any exception yields an empty array.
    ''' </summary>
    Private Function EncryptData(ByVal sData As String) As Char()

        Dim oChar() As Char
        Dim oByte(), eByte() As Byte

        Try


            eByte = SHA256.MessageSHA256(System.Text.Encoding.Unicode.GetBytes(Me.m_StrCompanySecondPWD))

            oByte = SHA256.MessageSHA256(System.Text.Encoding.Unicode.GetBytes(Me.m_StrCompanyFirstPWD))

            oByte = Rijndael.EncryptData(System.Text.Encoding.Unicode.GetBytes(sData), oByte, eByte, Rijndael.BlockSize.Bits128, Rijndael.KeySize.Bits128, Rijndael.EncryptionMode.ECB)

            oChar = (New Base64Encoder(oByte)).GetEncoded()
        Catch ex As Exception
            ReDim oChar(-1)

        End Try
        EncryptData = oChar
    End Function

    ''' <summary>
    ''' Undoes EncryptData in reverse order. Any failure, including a bad Base64 string or a
    ''' different password, returns an empty array. In that case IsRegistered and
    ''' InitializeRestDaysOrUserName see a first character that is neither "0" nor "1".
    ''' </summary>
    Private Function DecryptData(ByVal EncData() As Char) As Char()

        Dim oChar() As Char
        Dim oByte(), eByte(), EncByte() As Byte

        Try
            eByte = SHA256.MessageSHA256(System.Text.Encoding.Unicode.GetBytes(Me.m_StrCompanySecondPWD))

            EncByte = (New Base64Decoder(EncData)).GetDecoded()

            oByte = SHA256.MessageSHA256(System.Text.Encoding.Unicode.GetBytes(Me.m_StrCompanyFirstPWD))

            oByte = Rijndael.DecryptData(EncByte, oByte, eByte, Rijndael.BlockSize.Bits128, Rijndael.KeySize.Bits128, Rijndael.EncryptionMode.ECB)

            oChar = System.Text.Encoding.Unicode.GetChars(oByte, 0, oByte.Length)

        Catch ex As Exception

            ReDim oChar(-1)

        End Try
        DecryptData = oChar

    End Function

    ''' <summary>
    ''' After the value is deleted, re-initialising finds it empty. It then writes a new trial
    ''' record dated today.
    ''' </summary>
    Public Sub UnRegister()
        Dim regkey As Microsoft.Win32.RegistryKey
        regkey = CurrentUser.OpenSubKey(VendorRegKey)
        If Not regkey Is Nothing Then
            regkey.DeleteValue(mstrProduct)
            regkey.Close()
        End If
        InitializeRestDaysOrUserName()
    End Sub

    ''' <summary>
    ''' A missing value creates the trial record. Its plaintext is returned directly, so no
    ''' decryption is needed in that branch. RestDays is set to 15 there regardless of Days.
    ''' </summary>
    Public Function IsAccessGranted() As Boolean
        Dim oData() As Char = New Char(-1) {}
        Dim regkey As Microsoft.Win32.RegistryKey

        IsAccessGranted = False

        regkey = CurrentUser.OpenSubKey(VendorRegKey)
        If Not regkey Is Nothing Then
            oData = regkey.GetValue(mstrProduct).ToString.ToCharArray
        End If

        If oData Is Nothing OrElse oData.Length = 0 Then
            oData = FirstTimeExecute()
            m_intRestDays = 15
        Else
            oData = DecryptData(oData)
        End If


        Select Case oData(0)
            Case "0"c
                IsAccessGranted = IsDateValid(Mid(New String(oData), 2))
            Case "1"c
                Dim Parts() As String
                Parts = Split(Mid(New String(oData), 2), "#|#")
                ' Parts(0) is the key and Parts(1) the e-mail. IsKeyOK has just refreshed
                ' m_lngAllowedOpts for the next line.
                If IsKeyOK(Parts(0), Parts(1)) Then
                    IsAccessGranted = (m_CommonRunOption And m_lngAllowedOpts) <> 0
                End If
            Case Else
                IsAccessGranted = False
        End Select

    End Function

    ''' <summary>
    ''' Unlike the other readers, this never writes a trial record. RegisteredName is updated only
    ''' when the stored key re-validates.
    ''' </summary>
    Public Function IsRegistered() As Boolean
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim sJunk As String = String.Empty
        Dim sCrypt As String = String.Empty

        IsRegistered = False
        If Len(mstrProduct) = 0 Then Exit Function
        regkey = CurrentUser.OpenSubKey(VendorRegKey)

        If Not regkey Is Nothing Then
            sCrypt = DirectCast(regkey.GetValue(mstrProduct), String)
            If Len(sCrypt) = 0 Then
                Exit Function
            End If
            sJunk = New String(DecryptData(sCrypt.ToCharArray))

            If Left(sJunk, 1) = "1" Then  'Registered Copy

                Dim Parts() As String
                Parts = Split(Mid(sJunk, 2), "#|#")

                IsRegistered = IsKeyOK(Parts(0), Parts(1))
                If IsRegistered Then m_strRegisteredName = Parts(2)

            End If
        End If

    End Function

    ''' <summary>
    ''' Rest days stay 0 when there is no product name, Days is 0, the vendor key is absent, or the
    ''' record is a registration. An empty value gets a new trial record first.
    ''' </summary>
    Private Sub InitializeRestDaysOrUserName()
        'This procedure sets the restdays or user name
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim sCrypt As String = String.Empty
        Dim sJunk As String = String.Empty

        m_intRestDays = 0
        If Len(mstrProduct) = 0 Then Exit Sub
        If mlngDays = 0 Then Exit Sub
        regkey = CurrentUser.OpenSubKey(VendorRegKey)
        If regkey Is Nothing Then Exit Sub
        sCrypt = DirectCast(regkey.GetValue(mstrProduct), String)
        If Len(sCrypt) = 0 Then
            sJunk = New String(FirstTimeExecute())
        Else
            sJunk = New String(DecryptData(sCrypt.ToCharArray))
        End If

        Dim d As Date
        If Left(sJunk, 1) = "0" Then

            Dim i As String = Mid(sJunk, 2)

            d = Date.FromFileTime(Long.Parse(i))
            Dim days As Integer = (Today - d).Days
            ' The record holds midnight of the first-run day. With Days = 15 and a first run 3
            ' days ago, days = 3 and RestDays = 12. On day 15, or if the clock is set back,
            ' RestDays stays 0.
            If days >= 0 And days < mlngDays Then
                m_intRestDays = mlngDays - days
            End If
        ElseIf Left(sJunk, 1) = "1" Then  'Registered Copy

            Dim Parts() As String
            Parts = Split(Mid(sJunk, 2), "#|#")

            ' The name is taken without re-checking the key, unlike IsRegistered.
            m_strRegisteredName = Parts(2)
        End If

    End Sub

    ''' <summary>
    ''' The record is "0" followed by the decimal FILETIME of today's local midnight. It is stored
    ''' encrypted and returned as plaintext. The vendor key is created if it is missing.
    ''' </summary>
    Private Function FirstTimeExecute() As Char()
        'In the registry, store
        'The code 0 for trial copy
        'The date of the first execution (to find out expiration)

        Dim regkey As Microsoft.Win32.RegistryKey
        Dim CryptData() As Char
        Dim sJunk As String = "0"
        Dim arr() As Char
        Dim d As Long = Today.ToFileTime
        arr = (sJunk & d.ToString).ToCharArray
        CryptData = EncryptData(New String(arr))

        regkey = CurrentUser.OpenSubKey(VendorRegKey)


        If regkey Is Nothing Then
            regkey = CurrentUser.CreateSubKey(VendorRegKey)
        End If
        regkey.SetValue(mstrProduct, New String(CryptData))
        regkey.Close()
        Return arr
    End Function

    Private Function IsDateValid(ByVal KeyDate As String) As Boolean
        Dim d As Date
        Dim days As Integer
        'Return True or False
        IsDateValid = False
        If mlngDays = 0 Then Exit Function
        ' Any parse or date-conversion error jumps to L0, leaving the result False.
        On Error GoTo L0
        d = Date.FromFileTime(Long.Parse(KeyDate))
        days = (Today - d).Days
        ' Same window as InitializeRestDaysOrUserName: the trial is valid while 0 <= days <
        ' mlngDays.
        If days >= 0 And days < mlngDays Then IsDateValid = True
L0:
    End Function

    ReadOnly Property RestDays() As Integer
        Get
            RestDays = m_intRestDays
        End Get
    End Property

    ReadOnly Property RegisteredName() As String
        Get
            RegisteredName = m_strRegisteredName
        End Get
    End Property
End Class
