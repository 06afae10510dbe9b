Imports Microsoft.Win32

''' <summary>
''' The licensing core. A program's serial number is a hash of this machine's hardware ID
''' (FingerPrint.Value) and its product code. An activation code is four groups of four hex digits
''' (as the License dialog builds it): the licensed modules and the period in days (0 = no end),
''' then a check made from the serial number, product, modules, period and the program's
''' registration code. A valid activation is stored under HKLM\SOFTWARE\ElraVik\Licenses, sealed to
''' this machine, where IsLicensed finds it; TransferLicense removes it and gives a transfer code.
''' The v6 members use the v6 hash for the serial number and transfer code and keep their own entry.
''' </summary>
Public Class CodeValidate

    Private Const mcstrStoreKey As String = "SOFTWARE\ElraVik\Licenses"

    Public Shared Function IsLicensed(ByVal Product As String, ByRef Modules As Integer, ByRef SerialNumber As String, ByVal RegCode As String) As Boolean
        Return Licensed(Product, Modules, SerialNumber, RegCode, False)
    End Function

    Public Shared Function IsLicensedv6(ByVal Product As String, ByRef Modules As Integer, ByRef SerialNumber As String, ByVal RegCode As String) As Boolean
        Return Licensed(Product, Modules, SerialNumber, RegCode, True)
    End Function

    ''' <summary>True when this machine has a hardware ID and the licence store can be written
    ''' (administrator rights); else LicenseCode tells which failed (1 no hardware ID, 2 store).</summary>
    Public Shared Function IsAbleToLicense(ByRef LicenseCode As Integer, ByVal RegCode As String) As Boolean
        LicenseCode = 0
        If FingerPrint.Value().Length = 0 Then
            LicenseCode = 1
            Return False
        End If
        Try
            Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(mcstrStoreKey)
                If Key Is Nothing Then LicenseCode = 2
            End Using
        Catch ex As Exception
            LicenseCode = 2
        End Try
        Return LicenseCode = 0
    End Function

    Public Shared Function LicenseProduct(ByVal Product As String, ByVal SerialNumber As String, ByVal ActivationCode As String, ByRef Modules As Integer, ByRef ErrorText As String, ByVal RegCode As String) As Boolean
        Return Activate(Product, SerialNumber, ActivationCode, Modules, ErrorText, RegCode, False)
    End Function

    Public Shared Function LicenseProductv6(ByVal Product As String, ByVal SerialNumber As String, ByVal ActivationCode As String, ByRef Modules As Integer, ByRef ErrorText As String, ByVal RegCode As String) As Boolean
        Return Activate(Product, SerialNumber, ActivationCode, Modules, ErrorText, RegCode, True)
    End Function

    Public Shared Function TransferLicense(ByVal Product As String, ByVal ShelfNumber As String, ByVal RegCode As String) As String
        Return Transfer(Product, ShelfNumber, RegCode, False)
    End Function

    Public Shared Function TransferLicensev6(ByVal Product As String, ByVal ShelfNumber As String, ByVal RegCode As String) As String
        Return Transfer(Product, ShelfNumber, RegCode, True)
    End Function

    ''' <summary>The activation code for a customer's serial number (the vendor's side).</summary>
    Friend Shared Function ProduceLicenseKey(ByVal Code As String, ByVal Product As String, ByVal [Mod] As Integer, ByVal Period As Integer, ByVal RegCode As String) As String
        Try
            If String.IsNullOrEmpty(Code) OrElse String.IsNullOrEmpty(Product) Then Return ""
            Dim strKey As String = ([Mod] And &HFFFF).ToString("X4") & (Period And &HFFFF).ToString("X4")
            strKey &= Check(Code, Product, strKey, RegCode)
            If strKey.Length <> 16 Then Return ""
            Return strKey.Substring(0, 4) & "-" & strKey.Substring(4, 4) & "-" & strKey.Substring(8, 4) & "-" & strKey.Substring(12, 4)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function Licensed(ByVal Product As String, ByRef Modules As Integer, ByRef SerialNumber As String, ByVal RegCode As String, ByVal v6 As Boolean) As Boolean
        Dim strCode As String = ""
        Dim strDate As String = ""
        Dim intModules As Integer
        Dim intPeriod As Integer
        Try
            SerialNumber = Serial(Product, v6)
            If SerialNumber.Length = 0 OrElse Not ReadActivation(Product, v6, SerialNumber, strCode, strDate) Then Return False
            If Not Decode(strCode, SerialNumber, Product, RegCode, intModules, intPeriod) Then Return False
            If intPeriod > 0 AndAlso Date.Today > Date.ParseExact(strDate, "yyyyMMdd", Nothing).AddDays(intPeriod) Then Return False
            Modules = intModules
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function Activate(ByVal Product As String, ByVal SerialNumber As String, ByVal ActivationCode As String, ByRef Modules As Integer, ByRef ErrorText As String, ByVal RegCode As String, ByVal v6 As Boolean) As Boolean
        Dim intModules As Integer
        Dim intPeriod As Integer
        ErrorText = ""
        Try
            Dim strSerial As String = Serial(Product, v6)
            If strSerial.Length = 0 Then
                ErrorText = "No hardware ID or product code."
                Return False
            End If
            If String.Compare(("" & SerialNumber).Trim(), strSerial, True) <> 0 Then
                ErrorText = "The serial number does not belong to this computer and product."
                Return False
            End If
            If Not Decode(ActivationCode, strSerial, Product, RegCode, intModules, intPeriod) Then
                ErrorText = "Invalid activation code."
                Return False
            End If
            Dim strCode As String = ActivationCode.Trim().ToUpper()
            Dim strDate As String = Date.Today.ToString("yyyyMMdd")
            Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(mcstrStoreKey)
                Key.SetValue(ValueName(Product, v6), strCode & "|" & strDate & "|" & Seal(strSerial, strCode, strDate))
            End Using
            Modules = intModules
            Return True
        Catch ex As Exception
            ErrorText = ex.Message
            Return False
        End Try
    End Function

    Private Shared Function Transfer(ByVal Product As String, ByVal ShelfNumber As String, ByVal RegCode As String, ByVal v6 As Boolean) As String
        Dim strCode As String = ""
        Dim strDate As String = ""
        Try
            Dim strSerial As String = Serial(Product, v6)
            If String.IsNullOrEmpty(ShelfNumber) OrElse strSerial.Length = 0 OrElse Not ReadActivation(Product, v6, strSerial, strCode, strDate) Then Return ""
            Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(mcstrStoreKey, True)
                Key.DeleteValue(ValueName(Product, v6))
            End Using
            If v6 Then Return FingerPrint.GetHashv6(strSerial & ShelfNumber.Trim().ToUpper() & strCode & RegCode)
            Return FingerPrint.GetHash(strSerial & ShelfNumber.Trim().ToUpper() & strCode & RegCode)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>This machine's serial number for a product ("" without a hardware ID).</summary>
    Private Shared Function Serial(ByVal Product As String, ByVal v6 As Boolean) As String
        Dim strID As String = FingerPrint.Value()
        If strID.Length = 0 OrElse String.IsNullOrEmpty(Product) Then Return ""
        If v6 Then Return FingerPrint.GetHashv6(strID & Product)
        Return FingerPrint.GetHash(strID & Product)
    End Function

    ''' <summary>Reads the modules and period from an activation code that fits the serial number,
    ''' product and registration code.</summary>
    Private Shared Function Decode(ByVal ActivationCode As String, ByVal SerialNumber As String, ByVal Product As String, ByVal RegCode As String, ByRef Modules As Integer, ByRef Period As Integer) As Boolean
        Dim lngValue As ULong
        Dim strKey As String = ("" & ActivationCode).Replace("-", "").Trim().ToUpper()
        If strKey.Length <> 16 OrElse Not ULong.TryParse(strKey, Globalization.NumberStyles.AllowHexSpecifier, Nothing, lngValue) Then Return False
        If Check(SerialNumber, Product, strKey.Substring(0, 8), RegCode) <> strKey.Substring(8) Then Return False
        Modules = Convert.ToInt32(strKey.Substring(0, 4), 16)
        Period = Convert.ToInt32(strKey.Substring(4, 4), 16)
        Return True
    End Function

    Private Shared Function Check(ByVal SerialNumber As String, ByVal Product As String, ByVal Payload As String, ByVal RegCode As String) As String
        Return FingerPrint.GetHashv6(SerialNumber.Trim().ToUpper() & Product & Payload & RegCode).Replace("-", "")
    End Function

    Private Shared Function Seal(ByVal SerialNumber As String, ByVal Code As String, ByVal ActivationDate As String) As String
        Return FingerPrint.GetHashv6(SerialNumber & Code & ActivationDate & GalviTor.fcRegCode)
    End Function

    Private Shared Function ValueName(ByVal Product As String, ByVal v6 As Boolean) As String
        If v6 Then Return Product & "v6"
        Return Product
    End Function

    ''' <summary>The stored activation of a product, if it is sealed to this machine's serial number.</summary>
    Private Shared Function ReadActivation(ByVal Product As String, ByVal v6 As Boolean, ByVal SerialNumber As String, ByRef Code As String, ByRef ActivationDate As String) As Boolean
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(mcstrStoreKey)
            If Key Is Nothing Then Return False
            Dim astrParts() As String = CStr(Key.GetValue(ValueName(Product, v6), "")).Split("|"c)
            If astrParts.Length <> 3 OrElse astrParts(2) <> Seal(SerialNumber, astrParts(0), astrParts(1)) Then Return False
            Code = astrParts(0)
            ActivationDate = astrParts(1)
            Return True
        End Using
    End Function

End Class
