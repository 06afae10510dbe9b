Imports System.Text.RegularExpressions
Imports ElraVik

Public Class ElraVikTests
    Private Const RegCode As String = "07D4-7719"

    ' A text encrypted under a seed decrypts under that seed only.
    <Fact>
    Public Sub EncryptedTextDecryptsWithItsSeedOnly()
        Dim objEncrypt As New StringEncrypt
        Dim strCipher As String = objEncrypt.EncryptTextCom("Frame 1234", "3f2504e0-4f89-11d3-9a0c-0305e82c3301")
        Assert.Matches("^[0-9A-F]{4}(-[0-9A-F]{4})+$", strCipher)
        Assert.Equal("Frame 1234", objEncrypt.DecryptTextCom(strCipher, "3f2504e0-4f89-11d3-9a0c-0305e82c3301"))
        Assert.NotEqual("Frame 1234", objEncrypt.DecryptTextCom(strCipher, "another seed"))
    End Sub

    ' The machine's hardware ID is nine characters (xxxx-xxxx); the key function stays shut
    ' without its passphrase, and no other public member makes a key.
    <Fact>
    Public Sub FingerPrintGivesNineCharacterIdAndKeyComNeedsPassphrase()
        Dim objFingerPrint As New FingerPrint
        Assert.Matches("^[0-9A-F]{4}-[0-9A-F]{4}$", FingerPrint.Value())
        Assert.Equal("", objFingerPrint.KeyCom("wrong", "A01B-09B0", "I", 3, 0))
        Assert.Null(GetType(CodeValidate).GetMethod("ProduceLicenseKey"))
    End Sub

    ' A client's commands reach the server's DataReceived and come back with its reply, also
    ' one right after another.
    <Fact>
    Public Sub SendCommandGetsServersReply()
        Dim received As New List(Of String)
        Using objServer As New NamedPipes("ElraVikTests", True)
            AddHandler objServer.DataReceived, Sub(Data As String, ByRef ReturnData As String)
                                                   received.Add(Data)
                                                   ReturnData = "ACK " & Data
                                               End Sub
            Dim objClient As New NamedPipes("ElraVikTests", False)
            Assert.Equal("ACK first", objClient.SendCommand("first"))
            Assert.Equal("ACK second", objClient.SendCommand("second"))
            Assert.Equal({"first", "second"}, received.ToArray())
            Assert.Equal("", objServer.SendCommand("from server"))
        End Using
    End Sub

    ' With no activation stored, neither scheme is licensed; each gives this machine's serial
    ' number for the License dialog and leaves the modules alone.
    <Fact>
    Public Sub NoActivationIsNotLicensed()
        Dim intLicenseCode As Integer = -1
        Assert.True(CodeValidate.IsAbleToLicense(intLicenseCode, RegCode))
        Assert.Equal(0, intLicenseCode)
        Dim intModules As Integer = -1
        Dim strSerial As String = ""
        Assert.False(CodeValidate.IsLicensedv6("I", intModules, strSerial, RegCode))
        Assert.Matches("^[0-9A-F]{4}-[0-9A-F]{4}$", strSerial)
        Assert.Equal(-1, intModules)
        Dim strSerialOld As String = ""
        Assert.False(CodeValidate.IsLicensed("I", intModules, strSerialOld, RegCode))
        Assert.Matches("^[0-9A-F]{4}-[0-9A-F]{4}$", strSerialOld)
        Assert.Equal(-1, intModules)
    End Sub

    ' A wrong or malformed activation code is refused and nothing is stored.
    <Fact>
    Public Sub WrongActivationCodeIsRefused()
        Dim intModules As Integer = -1
        Dim strSerial As String = ""
        Dim strError As String = ""
        CodeValidate.IsLicensedv6("M", intModules, strSerial, RegCode)
        For Each strCode As String In {"0003-0000-1234-ABCD", "12345678", "ZZZZ-ZZZZ-ZZZZ-ZZZZ", ""}
            Assert.False(CodeValidate.LicenseProductv6("M", strSerial, strCode, intModules, strError, RegCode))
            Assert.Equal("Invalid activation code.", strError)
        Next
        Assert.False(CodeValidate.LicenseProduct("M", strSerial, "0003-0000-1234-ABCD", intModules, strError, RegCode))
        Assert.NotEqual("", strError)
        Assert.False(CodeValidate.IsLicensedv6("M", intModules, strSerial, RegCode))
        Assert.Equal(-1, intModules)
    End Sub

    ' A serial number of another product (or no product) is refused before any code is looked at.
    <Fact>
    Public Sub WrongProductIsRefused()
        Dim intModules As Integer = -1
        Dim strSerial As String = ""
        Dim strError As String = ""
        CodeValidate.IsLicensedv6("I", intModules, strSerial, RegCode)
        Assert.False(CodeValidate.LicenseProductv6("D", strSerial, "0003-0000-1234-ABCD", intModules, strError, RegCode))
        Assert.Equal("The serial number does not belong to this computer and product.", strError)
        Assert.False(CodeValidate.LicenseProductv6("", strSerial, "0003-0000-1234-ABCD", intModules, strError, RegCode))
        Assert.Equal("No hardware ID or product code.", strError)
    End Sub

    ' Without an activation there is nothing to transfer, so no transfer code is given.
    <Fact>
    Public Sub TransferWithoutActivationGivesNoCode()
        Assert.Equal("", CodeValidate.TransferLicensev6("I", "1A2B-3C4D", "XXXX-XXXX"))
        Assert.Equal("", CodeValidate.TransferLicense("I", "1A2B-3C4D", "XXXX-XXXX"))
    End Sub
End Class
