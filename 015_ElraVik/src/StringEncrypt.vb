' Encrypts strings with Triple DES, using a key derived from a caller's seed through
' Rfc2898DeriveBytes, and returns the ciphertext as uppercase hex text grouped by dashes.
' EncryptText encodes the text, encrypts it with PKCS7 padding in ECB mode and hands the bytes to
' GetHexString. DecryptText repeats the same key setup, turns the hex back into bytes with
' GetByteArray and decrypts them. The two instance methods expose this to COM callers with ASCII
' encoding fixed. No state is kept between calls, and failures come back as an empty string.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

''' <summary>
''' The three GUIDs here must match ClassId, InterfaceId and EventsId below, in that order.
''' </summary>
<ComClass("9ed5b5c3-4b62-4041-a705-050e94164170", "0926a9e8-d5dc-4185-9cb9-1655937d83f4", "5178f641-03ac-41c9-ac72-d3ee3ebf6734")> _
Public Class StringEncrypt

    Public Const ClassId As String = "9ed5b5c3-4b62-4041-a705-050e94164170"
    Public Const InterfaceId As String = "0926a9e8-d5dc-4185-9cb9-1655937d83f4"
    Public Const EventsId As String = "5178f641-03ac-41c9-ac72-d3ee3ebf6734"

    ''' <summary>
    ''' Always uses ASCII encoding, so the result decodes correctly only with ASCII decoding, which
    ''' DecryptTextCom uses.
    ''' </summary>
    Public Function EncryptTextCom(ByVal PlainText As String, ByVal Seed As String) As String
        Return EncryptText(PlainText, Seed, True)
    End Function

    ''' <summary>
    ''' COM callers get an empty string on any failure and have no way to see the reason.
    ''' </summary>
    Public Function DecryptTextCom(ByVal EncryptedText As String, ByVal Seed As String) As String
        Return DecryptText(EncryptedText, Seed, "", True)  'no error description
    End Function


    ''' <summary>
    ''' Any exception yields an empty string. Empty plaintext still encrypts to one padded 8-byte
    ''' block, which gives 16 hex digits in four dash-separated groups. With ASCII encoding,
    ''' characters outside ASCII become '?' before encryption.
    ''' </summary>
    Public Shared Function EncryptText(ByVal PlainText As String, ByVal Seed As String, Optional ByVal ASCIIEncoding As Boolean = True) As String
        Dim strEncrypt As String
        Dim des As TripleDESCryptoServiceProvider = Nothing
        Dim encrypt As ICryptoTransform = Nothing
        Dim rng As RandomNumberGenerator = Nothing
        Dim strHex As String = ""
        Try
            des = New TripleDESCryptoServiceProvider()
            rng = RandomNumberGenerator.Create()
            Dim _iv As Byte() = New Byte(11) {}
            Dim _key As Byte() = New Byte(23) {}

            ' The key depends only on Seed and this salt array. DecryptText repeats these steps in
            ' the same order, and the two sequences must stay identical for its key to match.
            Dim pbdk As New Rfc2898DeriveBytes(Seed, _iv)
            rng.GetBytes(_iv)

            ' 24 bytes gives a three-key Triple DES key.
            _key = pbdk.GetBytes(_key.Length)

            des.Padding = PaddingMode.PKCS7
            des.Mode = CipherMode.ECB
            des.Key = _key
            Dim key As Byte() = des.Key
            ' In ECB mode the transform does not use the IV, so this random IV does not need to be
            ' kept or to match at decryption.
            des.GenerateIV()
            Dim IV As Byte() = des.IV
            encrypt = des.CreateEncryptor(key, IV)
            Dim msEncrypt As New System.IO.MemoryStream()
            Dim csEncrypt As New System.Security.Cryptography.CryptoStream(msEncrypt, encrypt, System.Security.Cryptography.CryptoStreamMode.Write)

            Dim toEncrypt As Byte()
            If ASCIIEncoding Then
                toEncrypt = System.Text.ASCIIEncoding.ASCII.GetBytes(PlainText)
            Else
                toEncrypt = System.Text.UnicodeEncoding.UTF8.GetBytes(PlainText)
            End If
            csEncrypt.Write(toEncrypt, 0, toEncrypt.Length)
            ' This writes the PKCS7 padding, which brings the data to a multiple of 8 bytes. For
            ' example, 5 input bytes become one 8-byte block. Without this call the final block
            ' would be missing from the output.
            csEncrypt.FlushFinalBlock()
            Dim encrypted() As Byte = msEncrypt.ToArray()
            strHex = GetHexString(encrypted)
            strEncrypt = strHex
        Catch ex As Exception
            strEncrypt = ""
        End Try

        Return strEncrypt
    End Function

    Public Shared Function DecryptText(ByVal EncryptedText As String, ByVal Seed As String, _
                                       ByRef ErrorDescription As String, _
                                       Optional ByVal ASCIIEncoding As Boolean = True) As String
        Dim strDecrypt As String
        Dim des As TripleDESCryptoServiceProvider = Nothing
        Dim rng As RandomNumberGenerator = Nothing
        ' An empty ErrorDescription means success. On failure it holds whatever GetByteArray left
        ' in it, followed by the exception text.
        ErrorDescription = ""
        Try
            des = New TripleDESCryptoServiceProvider()
            rng = RandomNumberGenerator.Create()
            Dim _iv As Byte() = New Byte(11) {}
            Dim _key As Byte() = New Byte(23) {}

            Dim pbdk As New Rfc2898DeriveBytes(Seed, _iv)
            rng.GetBytes(_iv)
            _key = pbdk.GetBytes(_key.Length)

            des.Padding = PaddingMode.PKCS7
            des.Mode = CipherMode.ECB
            des.Key = _key
            Dim key As Byte() = des.Key
            des.GenerateIV()
            Dim IV As Byte() = des.IV

            Dim encryptedData As Byte() = GetByteArray(EncryptedText, ErrorDescription)
            Dim decrypt As ICryptoTransform = des.CreateDecryptor(key, IV)
            Dim msDecrypt As New System.IO.MemoryStream(encryptedData)
            Dim csDecrypt As New System.Security.Cryptography.CryptoStream(msDecrypt, decrypt, System.Security.Cryptography.CryptoStreamMode.Read)
            ' Decrypted data is never longer than the ciphertext, so this buffer is large enough;
            ' VB's inclusive bound makes it one byte longer. bytesRead limits the bytes that are
            ' decoded.
            Dim fromEncrypt(encryptedData.Length) As Byte
            Dim bytesRead As Integer = csDecrypt.Read(fromEncrypt, 0, fromEncrypt.Length)
            If ASCIIEncoding Then
                strDecrypt = System.Text.ASCIIEncoding.ASCII.GetString(fromEncrypt, 0, bytesRead)
            Else
                strDecrypt = System.Text.UnicodeEncoding.UTF8.GetString(fromEncrypt, 0, bytesRead)
            End If
        Catch ex As Exception
            ErrorDescription &= vbCrLf & ex.ToString
            strDecrypt = ""
        End Try

        Return strDecrypt
    End Function

    ''' <summary>
    ''' Reverses GetHexString. Dashes are removed, then each pair of characters forms one byte, with
    ''' the first character as the high nibble. Only digits and uppercase A–F are accepted; any
    ''' other character makes Byte.Parse throw, leaving that character in ErrorDescription. An odd
    ''' final character is dropped.
    ''' </summary>
    Friend Shared Function GetByteArray(ByVal strHexData As String, ByRef ErrorDescription As String) As Byte()
        Dim abytBuffer As New List(Of Byte)()
        Dim bytTemp As Byte
        Dim ii As Integer = 0

        ErrorDescription = ""
        strHexData = strHexData.Replace("-", "")

        bytTemp = 0
        For ii = 0 To strHexData.Length - 1
            Dim strDigit As Char = CChar(strHexData.Substring(ii, 1))
            Dim bytDigit As Byte = 0
            Select Case strDigit
                Case "A"c, "B"c, "C"c, "D"c, "E"c, "F"c
                    bytDigit = CByte((Asc(strDigit) - 65) + 10)
                Case Else
                    ErrorDescription = CStr(strDigit) & ":" & CStr(Runtime.InteropServices.Marshal.SizeOf(strDigit))
                    bytDigit = Byte.Parse(strDigit)
            End Select

            ' For "3F", '3' at index 0 sets bytTemp to 48, then 'F' at index 1 gives 15, so 63 is
            ' added.
            If (ii + 1) Mod 2 = 0 Then
                abytBuffer.Add(CByte(bytTemp + bytDigit))
                bytTemp = 0
            Else
                bytTemp = CByte(bytDigit << 4)
            End If
        Next

        ErrorDescription = ""
        Return abytBuffer.ToArray()
    End Function

    ''' <summary>
    ''' Each byte becomes two uppercase hex digits, high nibble first. For example, 63 gives "3F".
    ''' </summary>
    Friend Shared Function GetHexString(ByVal abytData As Byte()) As String
        Dim ii As Integer
        Dim strHexData As String = String.Empty

        For ii = 0 To abytData.Length - 1
            Dim bytData As Byte = abytData(ii)
            Dim intValue As Int32 = bytData
            Dim intLowNibble As Int32 = intValue And 15
            Dim intHighNibble As Int32 = intValue >> 4 And 15

            If intHighNibble > 9 Then
                strHexData &= Chr(intHighNibble - 10 + 65).ToString()
            Else
                strHexData &= intHighNibble.ToString()
            End If

            If intLowNibble > 9 Then
                strHexData &= Chr(intLowNibble - 10 + 65).ToString()
            Else
                strHexData &= intLowNibble.ToString()
            End If

            ' Inserts a dash after every second byte except the last, so {1,2,3} gives "0102-03".
            If (ii + 1) <> abytData.Length And (ii + 1) Mod 2 = 0 Then
                strHexData &= "-"
            End If
        Next

        Return strHexData
    End Function

End Class
