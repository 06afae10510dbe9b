' Reads a hardware serial number for the disk that holds the Windows system folder, by one of two
' independent routes. SmartIDWMI follows WMI associations from the system drive letter to its
' partition, then its disk drive, then its physical media, and returns that media's SerialNumber.
' SmartIDAPI opens the system volume as a device and asks the disk driver which IDE devices are
' present. For each present device it enables SMART, sends an ATA or ATAPI identify command and
' decodes the serial field from the returned sector, stopping at the first device that answers.
' Both functions return the trimmed serial or an empty string on any failure, and the native
' helpers allocate their unmanaged buffers per call and free them in Finally blocks.
Imports System
Imports System.Runtime.InteropServices

Imports System.Management
Imports System.Text

Imports System.Security.AccessControl
Imports System.Security.Principal


Imports System.IO
Imports System.ComponentModel

Imports System.Threading.Interlocked


Imports Microsoft.Win32


''' <summary>
''' Holds only constants, structure layouts, P/Invoke declarations and shared functions, with no
''' fields, so each Friend function can be called on its own and in any order.
''' </summary>
<ComVisible(False)> _
Friend Class SmartID
    #Region "SMART - Constants"
    ''-----------------------------------------------------'
    ''Constants used in calling the SMART i/o call
    ''From winioctl.h
    Private Const SMART_READ_ATTRIBUTE_VALUES    As Integer = 208
    Private Const SMART_READ_ATTRIBUTE_THRESHOLDS As Integer = 209
    Private Const SMART_ENABLE_DISABLE_ATTRIBUTE_AUTOSAVE As Integer = 210
    Private Const SMART_SAVE_ATTRIBUTE_VALUES    As Integer = 211
    Private Const SMART_EXECUTE_OFFLINE_IMMEDIATE As Integer = 212
    Private Const SMART_ENABLE_SMART_OPERATIONS  As Integer = 216
    Private Const SMART_DISABLE_SMART_OPERATIONS As Integer = 217
    Private Const SMART_RETURN_SMART_STATUS      As Integer = 218
    Private Const IDE_ATAPI_ID                   As Integer = &HA1&
    Private Const IDE_ID_FUNCTION                As Integer = &HEC
    ''' <summary>
    ''' ATA command code that carries a SMART subcommand in the features register; EnableSMART puts
    ''' it in bCommandReg.
    ''' </summary>
    Private Const IDE_EXECUTE_SMART_FUNCTION     As Integer = &HB0
    ''' <summary>
    ''' Together with SMART_CYL_HI, these are the fixed values the ATA standard requires in the
    ''' cylinder registers for a SMART command; EnableSMART writes both, while Identify writes zeros
    ''' instead.
    ''' </summary>
    Private Const SMART_CYL_LOW                  As Integer = &H4F
    Private Const SMART_CYL_HI                   As Integer = &HC2
    ''' <summary>
    ''' Bounds the device loop in SmartIDAPI to device numbers 0 through 3, which are tested against
    ''' the low bits of bIDEDeviceMap.
    ''' </summary>
    Private Const MAX_IDE_DRIVES                 As Integer = 4
    ''Buffer size constants
    Private Const READ_ATTRIBUTE_BUFFER_SIZE     As Integer = 512
    ''' <summary>
    ''' Length of one identify sector; Identify sends it as cBufferSize and sizes its output buffer
    ''' as this value plus 19.
    ''' </summary>
    Private Const IDENTIFY_BUFFER_SIZE           As Integer = 512
    Private Const READ_THRESHOLD_BUFFER_SIZE     As Integer = 512
    ''From DDK's ntdddisk.h file
    Private Const DFP_GET_VERSION                As Integer = &H74080
    ''' <summary>
    ''' Used by EnableSMART for a command that returns no data sector.
    ''' </summary>
    Private Const DFP_SEND_DRIVE_COMMAND         As Integer = &H7C084
    ''' <summary>
    ''' Used by Identify for a command whose data sector follows the SENDCMDOUTPARAMS header in the
    ''' output buffer.
    ''' </summary>
    Private Const DFP_RECEIVE_DRIVE_DATA         As Integer = &H7C088
    #End Region
    
    #Region "SMART - structs"
    ''*******************************************
    ''Structures needed for SMART functionality
    ''From ntdddisk.h
    ''-----------------------------------------------------
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure IDEREGS
        ''' <summary>
        ''' Mirrors the eight ATA task-file registers byte for byte in declaration order, so with
        ''' sequential layout the fields must stay in this order to land in the right registers.
        ''' </summary>
        Public bFeaturesReg As Byte
        ' Used for specifying SMART "commands".
        Public bSectorCountReg As Byte
        ' IDE sector count register
        Public bSectorNumberReg As Byte
        ' IDE sector number register
        Public bCylLowReg As Byte
        ' IDE low order cylinder value
        Public bCylHighReg As Byte
        ' IDE high order cylinder value
        Public bDriveHeadReg As Byte
        ' IDE drive/head register
        Public bCommandReg As Byte
        ' Actual IDE command.
        Public bReserved As Byte
        '  reserved for future use.  Must be zero.
    End Structure
    ''------------------------------------------------------
    
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SENDCMDINPARAMS
        ''' <summary>
        ''' Input block for both drive IOCTLs: register values, the target drive number and a
        ''' one-byte trailing buffer; Marshal.SizeOf of this layout sets the input length passed to
        ''' DeviceIoControl.
        ''' </summary>
        Public cBufferSize As Integer
        ' buffer size in bytes
        Public irDriveRegs As IDEREGS
        ' structure with drive register values.
        Public bDriveNumber As Byte
        ' physical drive number to send
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> _
        Public bReserved As Byte()
        ' bytes reserved
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> _
        Public dwReserved As Integer()
        ' DWORDs reserved
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1)> _
        Public bBuffer As Byte()
    End Structure
    ''------------------------------------------------------
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure DRIVERSTATUS
        ''' <summary>
        ''' Status block embedded in SENDCMDOUTPARAMS; its two bytes, two reserved bytes and two
        ''' reserved DWORDs marshal to 12 bytes.
        ''' </summary>
        Public bDriverError As Byte
        ' Error code from driver, or 0 if no error.
        Public bIDEStatus As Byte
        ' Contents of IDE Error register. Only valid when bDriverError is SMART_IDE_ERROR.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> _
        Public bReserved As Byte()
        ' Reserved for future expansion.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> _
        Public dwReserved As Integer()
        ' Reserved for future expansion.
    End Structure
    ''------------------------------------------------------
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SENDCMDOUTPARAMS
        ''' <summary>
        ''' Output header of the drive IOCTLs: a 4-byte size plus the 12-byte DRIVERSTATUS, so
        ''' bBuffer and any identify sector after it start at offset 16 of the output memory, which
        ''' SmartIDAPI's byte offsets rely on.
        ''' </summary>
        Public cBufferSize As Integer
        ' Size of bBuffer in bytes
        Public DriverStatus As DRIVERSTATUS
        ' Driver status structure.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1)> _
        Public bBuffer As Byte()
        ' Buffer of arbitrary length in which to store the data read from the drive.
    End Structure
    ''------------------------------------------------------
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure IDSECTOR
        ''' <summary>
        ''' Describes the identify sector; the code reads it as raw bytes instead of marshalling to
        ''' this type, but its layout fixes the offsets used: seven shorts plus three vendor shorts
        ''' put sSerialNumber at byte 20 of the sector.
        ''' </summary>
        Public wGenConfig As Short
        Public wNumCyls As Short
        Public wReserved As Short
        Public wNumHeads As Short
        Public wBytesPerTrack As Short
        Public wBytesPerSector As Short
        Public wSectorsPerTrack As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> _
        Public wVendorUnique As Short()
        ''' <summary>
        ''' Twenty serial bytes (identify words 10 to 19), which SmartIDAPI reads at output offsets
        ''' 16 + 20 = 36 through 55.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20)> _
        Public sSerialNumber As Char()
        Public wBufferType As Short
        Public wBufferSize As Short
        Public wECCSize As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public sFirmwareRev As Char()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=40)> _
        Public sModelNumber As Char()
        Public wMoreVendorUnique As Short
        Public wDoubleWordIO As Short
        Public wCapabilities As Short
        Public wReserved1 As Short
        Public wPIOTiming As Short
        Public wDMATiming As Short
        Public wBS As Short
        Public wNumCurrentCyls As Short
        Public wNumCurrentHeads As Short
        Public wNumCurrentSectorsPerTrack As Short
        Public ulCurrentSectorCapacity As Integer
        Public wMultSectorStuff As Short
        Public ulTotalAddressableSectors As Integer
        Public wSingleWordDMA As Short
        Public wMultiWordDMA As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)> _
        Public bReserved As Byte()
    End Structure
    ''------------------------------------------------------
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure GETVERSIONOUTPARAMS
        'Байтовая,                  ; версия ПО драйвера
        Public bVersion As Byte
        'Байтовая,                  ; ревизия драйвера
        Public bRevision As Byte
        'Байтовая,                  ; зарезервировано
        Public bReserved As Byte
        'Байтовая,                  ; Карта поддерживаемых устройств
        Public bIDEDeviceMap As Byte
        'DWORD,                     ; Расширенная информация о возможностях
        Public fCapabilities As Integer
        'DWORD [4]                  ; Зарезервировано, должен быть 0
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> _
        Public dwReserved As Integer()
    End Structure
    ''--------------------------------------------------------
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Structure EXPLICIT_ACCESS
        Public grfAccessPermissions As UInteger
        Public grfAccessMode As UInteger
        Public grfInheritance As UInteger
        Public Trustee As TRUSTEE
    End Structure
    ''--------------------------------------------------------
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Auto, Pack:=4)> _
    Private Structure TRUSTEE
        Public pMultipleTrustee As System.IntPtr
        ' *MULTIPLE_TRUSTEE
        Public MultipleTrusteeOperation As Integer
        ' MULTIPLE_TRUSTEE_OPERATION
        Public TrusteeForm As Integer
        ' TRUSTEE_FORM
        Public TrusteeType As Integer
        ' TRUSTEE_TYPE
        Public ptstrName As String
        ' LPTCH
    End Structure
    ''--------------------------------------------------------
    <Flags()> _
    Private Enum SECURITY_INFORMATION As Integer
        OWNER_SECURITY_INFORMATION = &H1&
        GROUP_SECURITY_INFORMATION = 2
        DACL_SECURITY_INFORMATION = 4
        SACL_SECURITY_INFORMATION = 8
        UNPROTECTED_SACL_SECURITY_INFORMATION = &H10000000&
        UNPROTECTED_DACL_SECURITY_INFORMATION = &H20000000&
        PROTECTED_SACL_SECURITY_INFORMATION = &H40000000&
        PROTECTED_DACL_SECURITY_INFORMATION = &H80000000
    End Enum
    ''--------------------------------------------------------
    Private Enum ACCESS_MODE As Integer
        NOT_USED_ACCESS = 0
        GRANT_ACCESS
        SET_ACCESS
        DENY_ACCESS
        REVOKE_ACCESS
        SET_AUDIT_SUCCESS
        SET_AUDIT_FAILURE
    End Enum
    ''--------------------------------------------------------
    Private Enum SID_NAME_USE As Integer
        SidTypeUser = 1
        SidTypeGroup
        SidTypeDomain
        SidTypeAlias
        SidTypeWellKnownGroup
        SidTypeDeletedAccount
        SidTypeInvalid
        SidTypeUnknown
        SidTypeComputer
    End Enum
    ''--------------------------------------------------------
    Private Enum SE_OBJECT_TYPE As Integer
        SE_UNKNOWN_OBJECT_TYPE = 0
        SE_FILE_OBJECT
        SE_SERVICE
        SE_PRINTER
        SE_REGISTRY_KEY
        SE_LMSHARE
        SE_KERNEL_OBJECT
        SE_WINDOW_OBJECT
        SE_DS_OBJECT
        SE_DS_OBJECT_ALL
        SE_PROVIDER_DEFINED_OBJECT
        SE_WMIGUID_OBJECT
        SE_REGISTRY_WOW64_32KEY
    End Enum
    ''--------------------------------------------------------
    #End Region

    #Region "SMART - Diskdrive IOCTL function signatures"

    ''' <summary>
    ''' Takes raw pointers, so callers marshal structures into CoTaskMem buffers themselves and read
    ''' results back with PtrToStructure or ReadByte.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function DeviceIoControl(hDevice As IntPtr, dwIoControlCode As UInt32, _
                                           lpInBuffer As IntPtr, nInBufferSize As UInt32, _
                                           lpOutBuffer As IntPtr, nOutBufferSize As UInt32, ByRef lpBytesReturned As UInt32, _
                                           lpOverlapped As IntPtr) As Boolean
    End Function

    ''--------------------------------------------------------
    <DllImport("advapi32.dll", EntryPoint:="SetNamedSecurityInfo", CharSet:=CharSet.Auto)> _
    Private Shared Function SetNamedSecurityInfo(ByVal pObjectName As String, _
        ByVal ObjectType As SE_OBJECT_TYPE, ByVal SecurityInfo As SECURITY_INFORMATION, _
        ByVal psidOwner As System.IntPtr, ByVal psidGroup As System.IntPtr, _
        ByVal pDacl As System.IntPtr, _
        ByVal pSacl As System.IntPtr) As UInt32
    End Function
    ''--------------------------------------------------------
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Shared Function SetEntriesInAcl(ByVal cCountOfExplicitEntries As Integer, _
        ByRef pListOfExplicitEntries As EXPLICIT_ACCESS, ByVal OldAcl As System.IntPtr, _
        ByRef NewAcl As System.IntPtr) As Integer
    End Function
    ''--------------------------------------------------------
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Sub BuildExplicitAccessWithName(ByRef pExplicitAccess As EXPLICIT_ACCESS, ByVal pTrusteeName As String, ByVal AccessPermissions As UInteger, ByVal AccessMode As UInteger, ByVal Inheritance As UInteger)
    End Sub
    ''--------------------------------------------------------
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function LookupAccountSid(ByVal lpSystemName As String, _
        ByVal Sid As IntPtr, ByVal lpName As StringBuilder, _
        ByRef cchName As UInteger, ByVal ReferencedDomainName As StringBuilder, _
        ByRef cchReferencedDomainName As UInteger, ByRef peUse As SID_NAME_USE) As Boolean
    End Function
    ''--------------------------------------------------------
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function GetNamedSecurityInfo(ByVal pObjectName As String, _
        ByVal ObjectType As SE_OBJECT_TYPE, ByVal SecurityInfo As SECURITY_INFORMATION, _
        ByRef pSidOwner As IntPtr, ByRef pSidGroup As IntPtr, _
        ByRef pDacl As IntPtr, ByRef pSacl As IntPtr, ByRef pSecurityDescriptor As IntPtr) As UInteger
    End Function
    ''--------------------------------------------------------
    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function CreateFile(fileName As String, <MarshalAs(UnmanagedType.U4)> fileAccess As FileAccess, _
                                           <MarshalAs(UnmanagedType.U4)> fileShare As FileShare, securityAttributes As IntPtr, _
                                           <MarshalAs(UnmanagedType.U4)> creationDisposition As FileMode, flags As Integer, template As IntPtr) As IntPtr
    End Function
    ''--------------------------------------------------------
    <DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function CloseHandle(hObject As IntPtr) As Boolean
    End Function
    ''------------------------------------------------------
#End Region

    Private Const DELETE As Long = &H10000L
    Private Const READ_CONTROL As Long = &H20000L
    Private Const WRITE_DAC As Long = &H40000L
    Private Const WRITE_OWNER As Long = &H80000L
    Private Const SYNCHRONIZE As Long = &H100000L
    Private Const STANDARD_RIGHTS_REQUIRED As Long = &HF0000L
    Private Const STANDARD_RIGHTS_READ As Long = (READ_CONTROL)
    Private Const STANDARD_RIGHTS_WRITE As Long = (READ_CONTROL)
    Private Const STANDARD_RIGHTS_EXECUTE As Long = (READ_CONTROL)
    Private Const STANDARD_RIGHTS_ALL As Long = &H1F0000L
    Private Const FILE_READ_DATA As Integer = &H1
    ' file & pipe
    Private Const FILE_LIST_DIRECTORY As Integer = &H1
    ' directory
    Private Const FILE_WRITE_DATA As Integer = &H2
    ' file & pipe
    Private Const FILE_ADD_FILE As Integer = &H2
    ' directory
    Private Const FILE_APPEND_DATA As Integer = &H4
    ' file
    Private Const FILE_ADD_SUBDIRECTORY As Integer = &H4
    ' directory
    Private Const FILE_CREATE_PIPE_INSTANCE As Integer = &H4
    ' named pipe
    Private Const FILE_READ_EA As Integer = &H8
    ' file & directory
    Private Const FILE_WRITE_EA As Integer = &H10
    ' file & directory
    Private Const FILE_EXECUTE As Integer = &H20
    ' file
    Private Const FILE_TRAVERSE As Integer = &H20
    ' directory
    Private Const FILE_DELETE_CHILD As Integer = &H40
    ' directory
    Private Const FILE_READ_ATTRIBUTES As Integer = &H80
    ' all
    Private Const FILE_WRITE_ATTRIBUTES As Integer = &H100
    Private Const FILE_ALL_ACCESS As Long = &H1F01FFL
    Private Const FILE_GENERIC_READ As Long = &H120089L
    Private Const FILE_GENERIC_WRITE As Long = &H120116L
    Private Const FILE_GENERIC_EXECUTE As Long = &H1200A0L

    ''-----------------------------------------------------


    Friend Shared Function SmartIDWMI() As String

        ' Lists every logical-disk-to-partition association; the loop below picks out the system
        ' drive in code instead of filtering in the query.
        Dim Query As String = "SELECT * FROM Win32_LogicalDiskToPartition"
        ' Declared outside the Try so the Finally block can dispose whichever searchers were
        ' created before any failure.
        Dim Searcher1 As ManagementObjectSearcher = Nothing, Searcher2 As ManagementObjectSearcher = Nothing
        Dim SysDrive As String = ""
        Try

            ' Keeps only the drive letter of the system folder, e.g. "C:\Windows\system32" gives
            ' root "C:\" and then "C".
            SysDrive = System.IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System)).Substring(0, 1)
            Searcher1 = New ManagementObjectSearcher("root\CIMV2", Query)
            ' The Using block disposes the result collection even when a Return inside it leaves
            ' early.
            Using Results1 As ManagementObjectCollection = Searcher1.Get()
            For Each LogicaltoPartitionIfDriveLetter As ManagementObject In Results1
                ' Dependent holds the logical disk's WMI object path; after uppercasing it must
                ' contain DEVICEID="C:" (for letter C) to be the system drive's row.
                If LogicaltoPartitionIfDriveLetter("Dependent").ToString().ToUpper.IndexOf("DEVICEID=""" & SysDrive & ":""") >= 0 Then
                    ' Cuts the Antecedent path after the ten characters DEVICEID=" and strips the
                    ' quotes, so a path ending DeviceID="Disk #0, Partition #1" yields Disk #0,
                    ' Partition #1.
                    Dim tmp As String = LogicaltoPartitionIfDriveLetter("Antecedent").ToString.Substring(LogicaltoPartitionIfDriveLetter("Antecedent").ToString.ToUpper.IndexOf("DEVICEID=""") + 10).Replace("""", "")
                    ' Looks up that one partition by DeviceID so its related disk drive can be
                    ' reached through GetRelated.
                    Query = "SELECT * FROM Win32_DiskPartition WHERE DeviceID ='" & tmp & "'"
                    Searcher2 = New ManagementObjectSearcher("root\CIMV2", Query)
                    Using Results2 As ManagementObjectCollection = Searcher2.Get()
                    For Each PartitiontoHDisk As ManagementObject In Results2
                        ' GetRelated walks from the partition to Win32_DiskDrive and from there to
                        ' Win32_PhysicalMedia; the first media object reached ends the search.
                        For Each HDisktoPhysicalMedia As ManagementObject In PartitiontoHDisk.GetRelated("Win32_DiskDrive")
                            For Each PhysicalMedia As ManagementObject In HDisktoPhysicalMedia.GetRelated("Win32_PhysicalMedia")
                                ' Returns the first media serial with surrounding whitespace
                                ' trimmed; a missing SerialNumber makes ToString throw, which the
                                ' general catch turns into "".
                                Return PhysicalMedia("SerialNumber").ToString.Trim
                            Next
                        Next
                    Next
                    End Using
                    ' Only the first row matching the system drive is followed; if its chain
                    ' yields no media, the function returns "" without trying other rows.
                    Exit For
                End If
            Next
            End Using
            ' Reached when no association matches the system drive or the matched chain holds no
            ' physical media.
            Return ""

        Catch ex As ManagementException
            ' WMI errors and every other exception both collapse to "", so callers cannot tell a
            ' missing serial from a failed query.
            Return ""
        Catch ex2 As Exception
            Return ""
        Finally
            ' The Exit For means at most one Searcher2 is created, so disposing this single
            ' reference releases it.
            If Searcher2 IsNot Nothing Then Searcher2.Dispose()
            If Searcher1 IsNot Nothing Then Searcher1.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Gets the serial through direct drive commands on the system volume's device handle; the
    ''' first device whose identify command succeeds supplies the result.
    ''' </summary>
    Friend Shared Function SmartIDAPI() As String
        Dim byIndex As Integer
        Dim bytesreturned As UInteger = 0
        ''byte, which is the IDE command----------------'
        Dim byIDCmd As Byte = 0
        ' Filled by Identify through its ByRef parameter with the raw output bytes, header
        ' included, so indexes into it are output offsets.
        Dim m_pIDSector As [Byte]() = Nothing
        ''----------------------------------------------'
        ''Handle to the device read/write/control------'
        ''----------------------------------------------'
        Dim hSMARTIOCTL As IntPtr = IntPtr.Zero
        ' Unmanaged output buffer for the version IOCTL, freed in Finally whether or not the query
        ' succeeds.
        Dim hSMARTIOCTL_out As IntPtr = IntPtr.Zero

        ''Version and identify query structure----------'
        ''----------------------------------------------'
        Dim stVersionParams As GETVERSIONOUTPARAMS

        ''------------------------------------------------------------------------------------
        ''Byte index

        Dim byNumOfIDEDevice As Integer

        ''----------------------------------------------'

        ''----------------------------------------------'
        Dim imageStr As String = ""

        ' Accumulates the byte-swapped serial characters before trimming.
        Dim tempStrFinal As String = ""

        Try

            '    ////Open the main SMART control function to get the handle in order to send the i/o control signal.
            hSMARTIOCTL = OpenSMART(New DriveInfo(Environment.GetFolderPath(Environment.SpecialFolder.System)))
            If True Then

                ' The version query needs an output buffer the size of GETVERSIONOUTPARAMS, so the
                ' empty structure is copied into freshly allocated CoTaskMem of that size.
                stVersionParams = New GETVERSIONOUTPARAMS()
                hSMARTIOCTL_out = Marshal.AllocCoTaskMem(Marshal.SizeOf(stVersionParams))
                Marshal.StructureToPtr(stVersionParams, hSMARTIOCTL_out, True)

                ' If the version IOCTL fails, including when OpenSMART returned an unusable
                ' handle, the device loop is skipped and "" is returned.
                If False = DeviceIoControl(hSMARTIOCTL, _
                        DFP_GET_VERSION, _
                       IntPtr.Zero, _
                       CUInt(0), _
                       hSMARTIOCTL_out, _
                       CUInt(Marshal.SizeOf(stVersionParams)), _
                       bytesreturned, _
                       IntPtr.Zero) Then
                Else
                    ' Copies the driver's answer back into the managed structure so bIDEDeviceMap
                    ' can be tested.
                    stVersionParams = CType(Marshal.PtrToStructure(hSMARTIOCTL_out, stVersionParams.[GetType]()), GETVERSIONOUTPARAMS)
                    ' Device numbers 0 to 3 are unchanged by the And &H7 mask, so bit n of the map
                    ' is tested for device n; a map of &H03 selects devices 0 and 1.
                    For byNumOfIDEDevice = 0 To MAX_IDE_DRIVES - 1
                        ' The And result is converted implicitly to Boolean: a nonzero low bit
                        ' means the device is present.
                        If (stVersionParams.bIDEDeviceMap >> (byNumOfIDEDevice And &H7)) And CInt(&H1) Then
                            ' The result of enabling SMART is not checked; the identify command is
                            ' sent either way.
                            EnableSMART(hSMARTIOCTL, CByte(byNumOfIDEDevice))
                            ' Tests bit 4 of the same shifted map value to choose the ATAPI
                            ' identify command (&HA1) over the ATA one (&HEC).
                            If ((stVersionParams.bIDEDeviceMap >> (byNumOfIDEDevice And &H7)) And CInt(&H10)) <> 0 Then
                                ' IDE ATAPI identify command
                                byIDCmd = IDE_ATAPI_ID
                            Else
                                ' IDE ATA identify command
                                byIDCmd = IDE_ID_FUNCTION
                            End If


                            ' When Identify reports failure, this device is skipped and the loop
                            ' moves to the next one.
                            If False = Identify(hSMARTIOCTL, m_pIDSector, _
                                byIDCmd, _
                                CByte(byNumOfIDEDevice)) Then
                            Else

                                ' Offsets 36 to 55 are the 16-byte output header plus offset 20 of
                                ' the identify sector, covering exactly the 20 serial bytes.
                                For byIndex = 36 To 55
                                    ' Chr turns each byte into one character, so the string holds
                                    ' the 20 bytes in device order.
                                    imageStr &= Chr(m_pIDSector(byIndex))
                                Next

                                ' convert from unicoded into void string
                                Dim tempSingleChar As Char

                                ' ATA strings put the first character of each pair in the high
                                ' byte of a little-endian word, so each pair is swapped: raw
                                ' "badc" becomes "abcd". The length of 20 is even, so adjacentChar
                                ' + 1 stays in range.
                                For adjacentChar As Integer = 0 To imageStr.Length() - 1 Step 2
                                    tempSingleChar = imageStr.ToCharArray()(adjacentChar)
                                    tempStrFinal &= imageStr.ToCharArray()(adjacentChar + 1)
                                    tempStrFinal &= tempSingleChar
                                Next
                                ''-------------------------------------------------'

                                Return tempStrFinal.Trim()
                            End If
                        End If
                    Next
                End If
            End If
            ' Reached when the version query fails or no present device returns an identify
            ' sector.
            Return ""
        Catch ex As Exception
            ' Any exception, such as a failed allocation or marshalling error, ends in "" after
            ' the Finally cleanup runs.
            Return ""
        Finally
            ' The version buffer is freed only if the allocation happened before control left the
            ' Try.
            If Not hSMARTIOCTL_out.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(hSMARTIOCTL_out)
            End If

            ' OpenSMART yields zero when it fails before calling CreateFile, and CreateFile yields
            ' -1 (INVALID_HANDLE_VALUE) on failure; only a real handle is closed.
            If Not hSMARTIOCTL.Equals(IntPtr.Zero) AndAlso Not hSMARTIOCTL.Equals(New IntPtr(-1)) Then

                CloseHandle(hSMARTIOCTL)
            End If
            stVersionParams = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a volume device path from the drive root, "C:\" becoming "\\.\C:", and opens it with
    ''' read and write sharing so a volume already in use can still be opened; the caller owns and
    ''' must close the returned handle.
    ''' </summary>
    Private Shared Function OpenSMART(objDrive As DriveInfo) As IntPtr
        Dim drivePrefix As String = ""
        Try
            If objDrive Is Nothing Then
                Return IntPtr.Zero
            End If

            drivePrefix = "\\.\" + objDrive.RootDirectory.ToString().Replace("\", "")
            ' FileMode.Open marshalled as U4 gives 3, the same value as OPEN_EXISTING, so the call
            ' opens the existing device and never creates anything.
            Return CreateFile(drivePrefix, FileAccess.ReadWrite, FileShare.ReadWrite, IntPtr.Zero, FileMode.Open, 0, IntPtr.Zero)

        Catch ex As Exception
            ' Exceptions from DriveInfo or path building give zero, which SmartIDAPI's Finally
            ' recognises as no handle.
            Return IntPtr.Zero
        End Try
    End Function

    ''//-------------------------------------------------------------------
    Private Shared Function EnableSMART(hSMARTIOCTL As IntPtr, bDriveNum As Byte) As Boolean
        ' Sends the SMART ENABLE OPERATIONS subcommand to one device through
        ' DFP_SEND_DRIVE_COMMAND and returns only whether the IOCTL call succeeded; no data sector
        ' is expected, hence cBufferSize 0.
        Dim bRetValue As Boolean
        ''----------------------------------------------------------------------
        ''Important call by which the SMART can be enabled.
        ''----------------------------------------------------------------------
        ''----------------------------------------------
        Dim dwBytesReturned As UInt32 = 0
        Dim hParameters As IntPtr = IntPtr.Zero
        Dim hParametersOut As IntPtr = IntPtr.Zero
        ''----------------------------------------------
        ''SMART Enable Params structure
        Dim StSendParams As SENDCMDINPARAMS = New SENDCMDINPARAMS()

        ''----------------------------------------------'
        ''SMART Enable Params OutPut structure
        Dim stCmdOutParams As SENDCMDOUTPARAMS = New SENDCMDOUTPARAMS()
        ''----------------------------------------------'
        Try

            ''----------------------------------------------
            StSendParams = New SENDCMDINPARAMS()
            stCmdOutParams = New SENDCMDOUTPARAMS()
            ''----------------------------------------------'
            ''set the params --------------------------------
            StSendParams.cBufferSize = 0
            ''-----------------------------------------------
            StSendParams.irDriveRegs.bFeaturesReg = SMART_ENABLE_SMART_OPERATIONS
            StSendParams.irDriveRegs.bSectorCountReg = 1
            StSendParams.irDriveRegs.bSectorNumberReg = 1
            ' The SMART signature pair in the cylinder registers, without which the drive would
            ' reject the &HB0 command.
            StSendParams.irDriveRegs.bCylLowReg = SMART_CYL_LOW
            StSendParams.irDriveRegs.bCylHighReg = SMART_CYL_HI
            ' Drive/head register: &HA0 with bit 4 set for odd device numbers, so devices 0 and 2
            ' give &HA0 and devices 1 and 3 give &HB0.
            StSendParams.irDriveRegs.bDriveHeadReg = CByte(&HA0 Or ((bDriveNum And 1) << 4))
            StSendParams.irDriveRegs.bCommandReg = IDE_EXECUTE_SMART_FUNCTION
            ' The driver also receives the full device number here, separate from the one-bit
            ' selector in the register.
            StSendParams.bDriveNumber = bDriveNum
            '
            ' set up data structures for IOCTL call

            hParameters = Marshal.AllocCoTaskMem(Marshal.SizeOf(StSendParams))
            ' Both structures are copied into unmanaged memory; the output copy receives the
            ' driver status.
            hParametersOut = Marshal.AllocCoTaskMem(Marshal.SizeOf(stCmdOutParams))
            Marshal.StructureToPtr(StSendParams, hParameters, True)
            Marshal.StructureToPtr(stCmdOutParams, hParametersOut, True)

            ''-------------------------------------------------
            ''Calling the System I/O Interface DeviceIoControl
            bRetValue = _
             DeviceIoControl(hSMARTIOCTL, DFP_SEND_DRIVE_COMMAND, hParameters, CUInt(Marshal.SizeOf(StSendParams) - 1), hParametersOut, CUInt(Marshal.SizeOf(stCmdOutParams) - 1), dwBytesReturned, IntPtr.Zero)
            ' The driver status in the output buffer is not inspected, so a drive-level error with
            ' a successful IOCTL still returns True.
            Return bRetValue
        Catch ex As Exception
            Return False
        Finally
            ' Both buffers are freed on every path, including after an exception.
            If Not hParameters.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(hParameters)
            End If
            If Not hParametersOut.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(hParametersOut)
            End If
            StSendParams = New SENDCMDINPARAMS()
            stCmdOutParams = New SENDCMDOUTPARAMS()
        End Try
        ''----------------------------------------------
    End Function

    ''' <summary>
    ''' Sends the identify command chosen by the caller (ATA or ATAPI) and copies the raw output,
    ''' the SENDCMDOUTPARAMS header followed by the 512-byte sector, into pSCOP; the return value is
    ''' the IOCTL success flag.
    ''' </summary>
    Private Shared Function Identify(hSMARTIOCTL As IntPtr, ByRef pSCOP As [Byte](), bIDCmd As Byte, bDriveNum As Byte) As Boolean
        Dim tempout As Boolean
        Dim bRet1 As Boolean
        ''----------------------------------------------
        Dim dwBytesReturned As UInt32 = 0
        Dim hParameters As IntPtr = IntPtr.Zero
        Dim hParametersOut As IntPtr = IntPtr.Zero
        ''----------------------------------------------'
        ''An IDE identify command param structure
        Dim StSendParams As SENDCMDINPARAMS = New SENDCMDINPARAMS()


        tempout = False
        Try
            ''----------------------------------------------
            StSendParams = New SENDCMDINPARAMS()
            ''----------------------------------------------'
            ''serializing the params structure---------------
            StSendParams.cBufferSize = IDENTIFY_BUFFER_SIZE

            ' Unlike EnableSMART, no features value or cylinder signature is set; the command
            ' register alone selects the identify command.
            StSendParams.irDriveRegs.bFeaturesReg = 0
            StSendParams.irDriveRegs.bSectorCountReg = 1
            StSendParams.irDriveRegs.bSectorNumberReg = 1
            StSendParams.irDriveRegs.bCylLowReg = 0
            StSendParams.irDriveRegs.bCylHighReg = 0

            ' Compute the drive number.
            StSendParams.irDriveRegs.bDriveHeadReg = CByte(&HA0 Or ((bDriveNum And 1) << 4))
            StSendParams.irDriveRegs.bCommandReg = bIDCmd
            StSendParams.bDriveNumber = bDriveNum
            ''----------------------------------------------'
            StSendParams.cBufferSize = IDENTIFY_BUFFER_SIZE
            ' Set up data structures for IOCTL call.
            hParameters = Marshal.AllocCoTaskMem(Marshal.SizeOf(StSendParams))
            ' Output buffer of 512 + 19 = 531 bytes, matching the 531 passed as the output length
            ' in the IOCTL call.
            hParametersOut = Marshal.AllocCoTaskMem(IDENTIFY_BUFFER_SIZE + 19)
            Marshal.StructureToPtr(StSendParams, hParameters, True)


            ''-------------------------------------------------
            ''Calling the System I/O Interface DeviceIoControl
            tempout = _
             DeviceIoControl(hSMARTIOCTL, DFP_RECEIVE_DRIVE_DATA, hParameters, CUInt(Marshal.SizeOf(StSendParams) - 1), hParametersOut, 531, _
              dwBytesReturned, IntPtr.Zero)
            ''-------------------------------------------------'
            pSCOP = New Byte(IDENTIFY_BUFFER_SIZE + 19) {}
            ' Copies all 531 output bytes into the 532-element array so the caller can index by
            ' output offset; this runs even when the IOCTL fails, so callers must check the return
            ' value before reading the bytes.
            For i As Integer = 0 To 530
                pSCOP(i) = Marshal.ReadByte(hParametersOut, i)
            Next

            ' determine whether drive returned an error
            bRet1 = tempout
            ' A True result only means the driver accepted the request; the driver status bytes at
            ' offsets 4 and 5 are not checked.
            Return bRet1
        Catch ex As Exception
            Return False
        Finally
            If Not hParameters.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(hParameters)
            End If
            ' The output buffer can be freed here because its contents were already copied into
            ' pSCOP.
            If Not hParametersOut.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(hParametersOut)
            End If
            StSendParams = New SENDCMDINPARAMS()
        End Try
    End Function
    ''-------------------------------------------------------
End Class
