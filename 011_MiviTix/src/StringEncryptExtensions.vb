' Extension wrappers that let FrameID call ElraVik.StringEncrypt as methods on strings, passing
' every argument through and defaulting ASCIIEncoding to True.
Imports System.Runtime.CompilerServices

''' <summary>
''' FrameID calls EncryptText and DecryptText on strings; they hand on to ElraVik.StringEncrypt.
''' </summary>
Friend Module StringEncryptExtensions

    <Extension()>
    Friend Function EncryptText(ByVal PlainText As String, ByVal Seed As String, Optional ByVal ASCIIEncoding As Boolean = True) As String
        Return ElraVik.StringEncrypt.EncryptText(PlainText, Seed, ASCIIEncoding)
    End Function

    ''' <summary>
    ''' A decryption error is reported through the ByRef ErrorDescription.
    ''' </summary>
    <Extension()>
    Friend Function DecryptText(ByVal EncryptedText As String, ByVal Seed As String, ByRef ErrorDescription As String, Optional ByVal ASCIIEncoding As Boolean = True) As String
        Return ElraVik.StringEncrypt.DecryptText(EncryptedText, Seed, ErrorDescription, ASCIIEncoding)
    End Function

End Module
