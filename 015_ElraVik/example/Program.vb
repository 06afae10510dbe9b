' Does what a COM client of ElraVik does: reads this machine's hardware ID, encrypts and decrypts a
' text, sends a command to a named-pipe server and reads its reply, and asks whether a product is
' licensed (it is not, until a real activation code is entered).
Module Program

    Private WithEvents mobjServer As ElraVik.NamedPipes

    Private Sub mobjServer_DataReceived(ByVal Data As String, ByRef ReturnData As String) Handles mobjServer.DataReceived
        Console.WriteLine("Server received: " & Data)
        ReturnData = "ACK " & Data.ToUpper()
    End Sub

    Sub Main(ByVal args() As String)
        Dim strProduct As String = If(args.Length > 0, args(0), "I")
        Dim objFingerPrint As New ElraVik.FingerPrint
        Console.WriteLine("Hardware ID: " & objFingerPrint.ValueCom)

        Dim objEncrypt As New ElraVik.StringEncrypt
        Dim strCipher As String = objEncrypt.EncryptTextCom("Manhole 12 to 13", "inspection-guid")
        Console.WriteLine("Encrypted: " & strCipher)
        Console.WriteLine("Decrypted: " & objEncrypt.DecryptTextCom(strCipher, "inspection-guid"))

        mobjServer = New ElraVik.NamedPipes("ElraVikExample", True)
        Dim objClient As New ElraVik.NamedPipes("ElraVikExample", False)
        Console.WriteLine("Reply: " & objClient.SendCommand("status"))
        Console.WriteLine("Reply: " & objClient.SendCommand("second"))
        mobjServer.Dispose()

        Dim intModules As Integer = -1
        Dim strSerial As String = ""
        Dim strError As String = ""
        Console.WriteLine("Licensed (" & strProduct & "): " & ElraVik.CodeValidate.IsLicensedv6(strProduct, intModules, strSerial, "07D4-7719"))
        Console.WriteLine("Serial number: " & strSerial)
        Dim intLicenseCode As Integer = 0
        Console.WriteLine("Able to license: " & ElraVik.CodeValidate.IsAbleToLicense(intLicenseCode, "07D4-7719") & " (code " & intLicenseCode & ")")
        Console.WriteLine("Activation with 0000-0000-0000-0000: " & ElraVik.CodeValidate.LicenseProductv6(strProduct, strSerial, "0000-0000-0000-0000", intModules, strError, "07D4-7719") & " (" & strError & ")")
    End Sub

End Module
