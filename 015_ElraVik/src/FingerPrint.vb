Imports System
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The three GUID constants fix the COM class, interface and event identities, so changing them
''' breaks existing COM registrations.
''' </summary>
<ComClass(FingerPrint.ClassId, FingerPrint.InterfaceId, FingerPrint.EventsId)> _
Public Class FingerPrint
    Public Const ClassId As String = "cb42b3e4-c3e3-4bb0-9e6d-1f19a9133354"
    Public Const InterfaceId As String = "79838278-d50d-4362-a0d4-0f1634b33c21"
    Public Const EventsId As String = "33a4693d-8c05-431b-991e-a7be7965e977"

    ''' <summary>
    ''' Shared cache for Value; empty means not yet computed, and it stays empty when the native
    ''' call yields fewer than nine characters, so each later call tries again.
    ''' </summary>
    Private Shared mstrFingerPrint As String = String.Empty

    Declare Sub SetLicenseKey Lib "HardwareID.dll" (ByVal LicenseKey As String)
    Declare Sub SetAppName Lib "HardwareID.dll" (ByVal AppName As String)
    ''' <summary>
    ''' The four flags choose which hardware sources to use; Value passes a 255-space buffer and
    ''' treats the return value as the number of characters to keep.
    ''' </summary>
    Declare Function GetHardwareId Lib "HardwareID.dll" (ByVal HDD As Boolean, ByVal NIC As Boolean, ByVal CPU As Boolean, ByVal BIOS As Boolean, ByVal lpHWID As String, ByVal nMaxCount As Integer) As Integer
    Declare Function IsInsideVMWare Lib "HardwareID.dll" () As Boolean
    Declare Function IsInsideVirtualPC Lib "HardwareID.dll" () As Boolean

    ''' <summary>
    ''' The encrypted phrase is recomputed on each call and compared with Valid; only an exact match
    ''' yields a key, and any other input gives an empty string.
    ''' </summary>
    Public Function KeyCom(ByVal Valid As String, ByVal Code As String, ByVal Product As String, ByVal [Mod] As Integer, ByVal Period As Integer) As String
        If Valid = StringEncrypt.EncryptText("Hello.  I'm Leonard Nimoy.  The following tale of alien encounters is true.  And by true, I mean false.  It's all lies. But they're entertaining lies.  And in the end, isn't that the real truth?  The answer is: No.", "Mirezo", True) Then
            Return CodeValidate.ProduceLicenseKey(Code, Product, [Mod], Period, "XXXX-XXXX")
        Else
            Return ""
        End If
    End Function

    <Obsolete("No longer used")> _
    Public ReadOnly Property SmartIDCom() As String
        Get
            ' Instance wrapper so COM clients, which cannot reach shared members, can call
            ' SmartID.
            Return SmartID()
        End Get
    End Property

    <Obsolete("No longer used")> _
    Public Shared Function SmartID() As String
        Dim strResult As String = ""
        Try
            strResult = ElraVik.SmartID.SmartIDWMI()
            ' The API route is tried only when WMI returned an empty string; if WMI returns
            ' Nothing, Length throws and the Catch returns an empty string.
            If strResult.Length <= 0 Then
                strResult = ElraVik.SmartID.SmartIDAPI()
            End If
            Return strResult
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public ReadOnly Property ValueCom() As String
        Get
            ' Instance wrapper so COM clients can reach the shared, cached Value.
            Return Value()
        End Get
    End Property

    Public Shared Function Value() As String
        Dim strHWID As String = ""
        Dim intLen As Integer = 0

        ' The native library is called only while the cache is empty; once filled, the cached
        ' string is returned without touching the DLL.
        If String.IsNullOrEmpty(mstrFingerPrint) Then
            SetLicenseKey("YOUR_HARDWAREID_LICENSE_KEY")
            SetAppName("")
            ' The buffer is pre-filled to 255 characters to match the nMaxCount passed to the
            ' native call.
            strHWID = Space(255)
            intLen = GetHardwareId(True, False, False, False, strHWID, 255)
            strHWID = strHWID.Substring(0, intLen)
            ' When the disk-only request produced nothing, a second request uses only the
            ' network-adapter source.
            If intLen <= 0 Then
                strHWID = Space(255)
                intLen = GetHardwareId(False, True, False, False, strHWID, 255)
                strHWID = strHWID.Substring(0, intLen)
            End If
            ' IDs shorter than nine characters are not cached, so the method returns an empty
            ' string; a longer ID such as "ABCD1234EF" is cut to "ABCD1234E".
            If strHWID.Length >= 9 Then
                mstrFingerPrint = strHWID.Substring(0, 9)
            End If
        End If

        Return mstrFingerPrint
    End Function

    ''' <summary>
    ''' ASCII bytes are hashed with MD5 (non-ASCII characters become '?'), the 16-byte digest
    ''' becomes 39 characters of hex grouped by hyphens, and StringEncrypt output is cut to nine
    ''' characters; any exception, including output under nine characters, yields an empty string.
    ''' </summary>
    Friend Shared Function GetHashv6(ByVal s As String) As String
        Dim Algo As MD5 = Nothing
        Dim Enc As ASCIIEncoding = Nothing
        Dim ByteSource() As Byte = Nothing

        Try
            Algo = New MD5CryptoServiceProvider()
            Enc = New ASCIIEncoding()
            ByteSource = Enc.GetBytes(s)
            'Hash the bytes and return the custom Hex-format conversion, encrypted
            Return StringEncrypt.EncryptText("truckie", GetHexString(Algo.ComputeHash(ByteSource)), True).Substring(0, 9)
        Catch
            Return ""
        Finally
            Algo = Nothing
            Enc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pipeline as GetHashv6 but with a different fixed word, so one input gives two different
    ''' nine-character results.
    ''' </summary>
    Friend Shared Function GetHash(ByVal s As String) As String
        Dim Algo As MD5 = Nothing
        Dim Enc As ASCIIEncoding = Nothing
        Dim ByteSource() As Byte = Nothing

        Try
            Algo = New MD5CryptoServiceProvider()
            Enc = New ASCIIEncoding()
            ByteSource = Enc.GetBytes(s)
            'Hash the bytes and return the custom Hex-format conversion, encrypted
            Return StringEncrypt.EncryptText("pootie", GetHexString(Algo.ComputeHash(ByteSource)), True).Substring(0, 9)
        Catch
            Return ""
        Finally
            Algo = Nothing
            Enc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each byte becomes two uppercase hex digits, high nibble first, with a hyphen after every
    ''' second byte except the last; bytes 1F, A0, 3C give "1FA0-3C", and an empty array gives an
    ''' empty string.
    ''' </summary>
    Private Shared Function GetHexString(ByVal abytData() As Byte, Optional ByVal LimitBytes As Integer = -1) As String
        Dim strTemp As String = String.Empty
        Dim intCount As Integer = 0
        Dim intLast As Integer = abytData.Length - 1
        Dim bytTemp As Byte
        Dim bytFull As Integer
        Dim bytLow As Integer
        Dim bytHigh As Integer

        ' A LimitBytes of -1 keeps all bytes; LimitBytes 4 on a 16-byte digest stops after index
        ' 3, giving "XXXX-XXXX" shaped output.
        If LimitBytes <> -1 AndAlso intLast > (LimitBytes - 1) Then
            intLast = LimitBytes - 1
        End If

        For intCount = 0 To intLast
            bytTemp = abytData(intCount)
            bytFull = CInt(bytTemp)
            bytLow = (bytFull And 15)
            bytHigh = (bytFull >> 4) And 15
            If bytHigh > 9 Then
                ' Nibbles 10 to 15 map to character codes 65 to 70, the letters A to F.
                strTemp &= Chr(bytHigh - 10 + 65).ToString
            Else
                strTemp &= bytHigh.ToString
            End If
            If bytLow > 9 Then
                strTemp &= Chr(bytLow - 10 + 65).ToString
            Else
                strTemp &= bytLow.ToString
            End If
            ' The first test stops a trailing hyphen after the last byte, the second places one
            ' after every even-numbered byte.
            If intCount + 1 <> intLast + 1 And (intCount + 1) Mod 2 = 0 Then
                strTemp &= "-"
            End If
        Next

        Return strTemp
    End Function

    ''' <summary>
    ''' Returns the property from the first instance whose filter property reads "True"; a null
    ''' filter value throws into the outer Catch, which returns an empty string for the whole class.
    ''' </summary>
    Private Shared Function identifier(ByVal wmiClass As String, _
        ByVal wmiProperty As String, _
        ByVal wmiMustBeTrue As String) As String
        Dim result As String = ""
        Dim classItem As ManagementClass = Nothing
        Try
            classItem = New ManagementClass(wmiClass)
            For Each objItem As ManagementObject In classItem.GetInstances()
                If (objItem(wmiMustBeTrue).ToString() = "True") Then
                    If result = "" Then
                        Try
                            ' A null property value makes ToString throw; the inner Catch swallows
                            ' it so the loop moves on to the next instance.
                            result = objItem(wmiProperty).ToString()
                            Exit For
                        Catch
                        End Try
                    End If
                End If
            Next
            Return result
        Catch
            Return ""
        Finally
            ' Runs on every path, so the ManagementClass is disposed whether a value was found,
            ' none was found or WMI failed.
            If (classItem Is Nothing = False) Then
                classItem.Dispose()
            End If
            classItem = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the property of the first instance whose value is not null, or an empty string when
    ''' none has it or the query fails.
    ''' </summary>
    Private Shared Function identifier(ByVal wmiClass As String, ByVal wmiProperty As String) As String
        Dim result As String = ""
        Dim classItem As ManagementClass = Nothing
        Try
            classItem = New ManagementClass(wmiClass)
            For Each objItem As ManagementObject In classItem.GetInstances()
                If (result = "") Then
                    Try
                        result = objItem(wmiProperty).ToString()
                        Exit For
                    Catch
                    End Try
                End If
            Next
            Return result
        Catch
            Return ""
        Finally
            If (classItem Is Nothing = False) Then
                classItem.Dispose()
            End If
            classItem = Nothing
        End Try
    End Function

    Private Shared Function cpuId() As String
        Dim retVal As String = ""
        Try
            ' Tried in order UniqueId, ProcessorId, then Name (or Manufacturer when Name is empty)
            ' with MaxClockSpeed appended, so a name "X" at 2400 gives "X2400".
            retVal = identifier("Win32_Processor", "UniqueId")
            If retVal = "" Then
                retVal = identifier("Win32_Processor", "ProcessorId")
                If (retVal = "") Then  '//Low profile processor
                    retVal = identifier("Win32_Processor", "Name")
                    If (retVal = "") Then  '//No Name?
                        retVal = identifier("Win32_Processor", "Manufacturer")
                    End If
                    retVal = retVal + identifier("Win32_Processor", "MaxClockSpeed")
                End If
            End If
            Return retVal
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function biosId() As String
        Try
            ' Six BIOS properties are joined in a fixed order; any missing one adds an empty
            ' string, so the result changes if the order changes.
            Return _
            identifier("Win32_BIOS", "Manufacturer") _
            + identifier("Win32_BIOS", "SMBIOSBIOSVersion") _
            + identifier("Win32_BIOS", "IdentificationCode") _
            + identifier("Win32_BIOS", "SerialNumber") _
            + identifier("Win32_BIOS", "ReleaseDate") _
            + identifier("Win32_BIOS", "Version")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function diskId() As String
        Try
            ' Only the first disk instance carrying each property contributes, so adding drives
            ' can change which device a property comes from.
            Return _
            identifier("Win32_DiskDrive", "Model") _
            + identifier("Win32_DiskDrive", "Manufacturer") _
            + identifier("Win32_DiskDrive", "Signature") _
            + identifier("Win32_DiskDrive", "TotalHeads")
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function baseId() As String
        Try
            Return _
            identifier("Win32_BaseBoard", "Model") _
            + identifier("Win32_BaseBoard", "Manufacturer") _
            + identifier("Win32_BaseBoard", "Name") _
            + identifier("Win32_BaseBoard", "SerialNumber")
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function videoId() As String
        Try
            Return _
            identifier("Win32_VideoController", "DriverVersion") _
            + identifier("Win32_VideoController", "Name")
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function macId() As String
        Try
            Return _
            identifier("Win32_NetworkAdapterConfiguration", "MACAddress", "IPEnabled")
        Catch
            Return ""
        End Try
    End Function

End Class
