' Encrypts and decrypts strings through a COM-visible class. Each method derives a 24-byte Triple
' DES key from the caller's seed with Rfc2898DeriveBytes, then runs the text through a
' CryptoStream in ECB mode with PKCS7 padding. Text goes in and out as ASCII, and ciphertext
' travels as Base64. The two methods must keep identical key-derivation steps, mode, padding and
' encoding, or text encrypted with a seed will not decrypt with that same seed. Any exception in
' either method is caught and returned as an empty string.
Imports System.Runtime.InteropServices

Namespace PT.LorriLia
''' <summary>
''' The fixed Guid gives COM clients a stable class identity, so changing it breaks clients
''' registered against the old one.
''' </summary>
<ComVisible(True), Guid("80EB7686-D9E1-4d94-9346-B0C7FC1FE3CA")> _
Public Class StringEncrypt
  Implements IStringEncrypt

  ' Public methods 
  Public Function EncryptText(ByVal PlainText As String, ByVal Seed As String) As String Implements IStringEncrypt.Encrypt
    Dim tripleDES As System.Security.Cryptography.TripleDESCryptoServiceProvider = Nothing
    Dim rng As System.Security.Cryptography.RandomNumberGenerator = Nothing
    Dim derivedBytes As System.Security.Cryptography.Rfc2898DeriveBytes = Nothing
    Dim IV As Byte()
    Dim salt(11) As Byte
    ' VB array bounds are upper indexes, so salt holds 12 bytes and key holds 24, the three-key
    ' Triple DES length.
    Dim key(23) As Byte
    Dim encryptedBytes As Byte()
    Dim keyb As Byte()
    Dim encryptor As System.Security.Cryptography.ICryptoTransform = Nothing
    Dim cryptoStream As System.Security.Cryptography.CryptoStream
    Dim memoryStream As System.IO.MemoryStream
    Dim byteArray As Byte()
    Dim encryptedText As String = ""
    Try
      tripleDES = New System.Security.Cryptography.TripleDESCryptoServiceProvider
      rng = System.Security.Cryptography.RandomNumberGenerator.Create()

      ' The derivation object is created before the salt array is filled; DecryptText follows this
      ' exact order, so any change here must be mirrored there.
      derivedBytes = New System.Security.Cryptography.Rfc2898DeriveBytes(Seed, salt)
      rng.GetBytes(salt)

      key = derivedBytes.GetBytes(key.Length)

      tripleDES.Padding = System.Security.Cryptography.PaddingMode.PKCS7
      ' ECB encrypts each 8-byte block on its own, so the IV generated below does not affect the
      ' output and is not stored with the ciphertext.
      tripleDES.Mode = System.Security.Cryptography.CipherMode.ECB
      tripleDES.Key = key
      keyb = tripleDES.Key

      tripleDES.GenerateIV()
      IV = tripleDES.IV

      encryptor = tripleDES.CreateEncryptor(keyb, IV)
      memoryStream = New System.IO.MemoryStream
      cryptoStream = New System.Security.Cryptography.CryptoStream(memoryStream, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)
      ' ASCII encoding turns every character above 127 into '?', so such characters do not survive
      ' a round trip.
      byteArray = System.Text.Encoding.ASCII.GetBytes(PlainText)
      cryptoStream.Write(byteArray, 0, byteArray.Length)

      ' FlushFinalBlock writes the padded last block. For example, 5 input bytes pad to 8 and give
      ' 12 Base64 characters, while 8 bytes pad to 16 and give 24 characters.
      cryptoStream.FlushFinalBlock()
      encryptedBytes = memoryStream.ToArray()

      encryptedText = Convert.ToBase64String(encryptedBytes)

      Return encryptedText

    Catch ex As Exception
      ' A successful result is never empty, because padding always adds at least one block, so an
      ' empty string signals failure.
      Return ""
    End Try
  End Function

  Public Function DecryptText(ByVal EncryptedText As String, ByVal Seed As String) As String Implements IStringEncrypt.Decrypt
    Dim tripleDES As System.Security.Cryptography.TripleDESCryptoServiceProvider = Nothing
    Dim rng As System.Security.Cryptography.RandomNumberGenerator = Nothing
    Dim derivedBytes As System.Security.Cryptography.Rfc2898DeriveBytes = Nothing

    Try
      tripleDES = New System.Security.Cryptography.TripleDESCryptoServiceProvider
      rng = System.Security.Cryptography.RandomNumberGenerator.Create()

      Dim salt(11) As Byte
      Dim key(23) As Byte
      Dim decryptor As System.Security.Cryptography.ICryptoTransform
      Dim cryptoStream As System.Security.Cryptography.CryptoStream
      Dim memoryStream As System.IO.MemoryStream
      Dim byteArray As Byte()
      Dim decryptedBytes As Byte()
      Dim decryptedText As String
      Dim IV As Byte()
      Dim keyb As Byte()

      ' Uses the same derivation order, mode and padding as EncryptText so that the same seed
      ' produces the same key.
      derivedBytes = New System.Security.Cryptography.Rfc2898DeriveBytes(Seed, salt)
      rng.GetBytes(salt)

      key = derivedBytes.GetBytes(key.Length)

      tripleDES.Padding = System.Security.Cryptography.PaddingMode.PKCS7
      tripleDES.Mode = System.Security.Cryptography.CipherMode.ECB
      tripleDES.Key = key
      keyb = tripleDES.Key

      tripleDES.GenerateIV()
      IV = tripleDES.IV

      ' Text that is not valid Base64 throws FormatException here, which ends in the Catch.
      byteArray = Convert.FromBase64String(EncryptedText)
      decryptor = tripleDES.CreateDecryptor(keyb, IV)
      memoryStream = New System.IO.MemoryStream(byteArray)
      cryptoStream = New System.Security.Cryptography.CryptoStream(memoryStream, decryptor, System.Security.Cryptography.CryptoStreamMode.Read)

      ' New Byte(n) {} has n+1 elements, and PKCS7 only adds bytes, so the plaintext always fits
      ' in this buffer for the single Read.
      decryptedBytes = New Byte(byteArray.Length) {}
      cryptoStream.Read(decryptedBytes, 0, decryptedBytes.Length)

      decryptedText = System.Text.Encoding.ASCII.GetString(decryptedBytes)

      Return decryptedText
    Catch ex As Exception
      ' A wrong seed usually shows up as a padding error during the read and returns an empty
      ' string here.
      Return ""
    End Try
  End Function

End Class
End Namespace
