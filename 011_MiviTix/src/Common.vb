' Provides shared Windows helpers that COM clients can also reach: OS version tests, an
' administrator check and elevated process launch, conversion of paths to UNC or relative form,
' registry value reads and writes under HKLM, and granting full-control access entries on registry
' keys and folders. The public shared methods do all the work, and the instance methods in the COM
' region only forward to them. GetUNCPath first asks WNetGetUniversalName whether the path lies on
' a mapped network drive. Failing that, it matches the path against local disk shares collected
' from WMI by GetLocalShares. Many methods catch exceptions and return a fallback (False, the
' input path or the supplied default) instead of throwing.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Specialized
Imports System.Diagnostics
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security.Principal
Imports Microsoft.Win32
Imports System.Security.AccessControl

''' <summary>
''' The three GUID constants fix the COM identities of the class, its interface and its events, so
''' changing them breaks clients and registrations already bound to those values.
''' </summary>
<ComClass(Common.ClassId, Common.InterfaceId, Common.EventsId)> _
Public Class Common

    'The library GUIDs:
    Public Const ClassId As String = "b7000d65-d225-41cd-a7a8-b22a5ce40b82"
    Public Const InterfaceId As String = "935c3888-b4c5-471b-910d-327ff266dae9"
    Public Const EventsId As String = "0a684d61-244c-471f-87de-a6bde94fc520"

    'A creatable COM class must have a Public Sub New() with no parameters
    Public Sub New()
        MyBase.New()
    End Sub

#Region " Enums "
    ''' <summary>
    ''' Chooses the conversion GetRegValue applies to the stored value, and any value other than
    ''' Boolean, Integer or Long is read as String.
    ''' </summary>
    Public Enum ReturnTypes
        [Boolean]
        [String]
        [Integer]
        [Long]
    End Enum
    ''' <summary>
    ''' Picks the hive SetRegistryAccess opens, and a value outside these four makes it return False
    ''' before touching the registry.
    ''' </summary>
    Public Enum RegistryRoots
        HKLM
        HKCU
        HKU
        HKCR
    End Enum
    ''' <summary>
    ''' Reported through GetUNCPath's Status argument, and these numeric values are what COM callers
    ''' receive.
    ''' </summary>
    Public Enum ShareTypes
        LocalPath = 0
        LocalShare = 1
        RemoteShare = 2
        UNC = 4
    End Enum
#End Region

    ''' <summary>
    ''' Holds one local disk share from WMI: Path is the drive-letter folder being shared and Name
    ''' is the share name used to build \\machine\name paths.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure LocalShares
        Friend Path As String
        Friend Name As String
    End Structure

    ''' <summary>
    ''' With info level 1 the API fills the buffer with a structure whose first field points to the
    ''' UNC string. lpBufferSize is in/out, so a too-small buffer comes back holding the required
    ''' size, and a return of 0 means success.
    ''' </summary>
    <DllImport("mpr.dll")> _
    Private Shared Function WNetGetUniversalName(ByVal lpLocalPath As String, <MarshalAs(UnmanagedType.U4)> ByVal dwInfoLevel As Integer, ByVal lpBuffer As IntPtr, <MarshalAs(UnmanagedType.U4)> ByRef lpBufferSize As Integer) As <MarshalAs(UnmanagedType.U4)> Integer
    End Function

    Public Shared Function OSVersion() As String
        Return Environment.OSVersion.Version.ToString
    End Function

    ''' <summary>
    ''' Each version test compares only Major and Minor of Environment.OSVersion, e.g. 5.1 here and
    ''' 6.1 for Windows 7, so service packs and builds are ignored.
    ''' </summary>
    Public Shared Function IsWindowsXP() As Boolean
        Dim curOSVersion As Version = Environment.OSVersion.Version
        If curOSVersion.Major = 5 AndAlso curOSVersion.Minor = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Any system reporting 5.2 matches, not only 64-bit XP.
    ''' </summary>
    Public Shared Function IsWindowsXP64Bit() As Boolean
        Dim curOSVersion As Version = Environment.OSVersion.Version
        If curOSVersion.Major = 5 AndAlso curOSVersion.Minor = 2 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsWindowsVista() As Boolean
        Dim curOSVersion As Version = Environment.OSVersion.Version
        If curOSVersion.Major = 6 AndAlso curOSVersion.Minor = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsWindows7() As Boolean
        Dim curOSVersion As Version = Environment.OSVersion.Version
        If curOSVersion.Major = 6 AndAlso curOSVersion.Minor = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsWindows8() As Boolean
        Dim curOSVersion As Version = Environment.OSVersion.Version
        If curOSVersion.Major = 6 AndAlso curOSVersion.Minor = 2 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Under UAC an unelevated administrator's filtered token is not in the Administrators role, so
    ''' this returns False until the process runs elevated. Any failure getting the identity is also
    ''' reported as False.
    ''' </summary>
    Public Shared Function IsAdmin() As Boolean
        Try
            Dim id As WindowsIdentity = WindowsIdentity.GetCurrent()
            Dim p As New WindowsPrincipal(id)
            'Determine that if the user has administrative rights
            Return p.IsInRole(WindowsBuiltInRole.Administrator)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Starts Path through the shell and returns True once it has been launched, or False for an
    ''' empty path or a Win32Exception such as a declined elevation prompt. The "runas" verb is
    ''' added only when the caller is not already an administrator, so an elevated caller starts the
    ''' child without a second prompt. WaitTime is in milliseconds, and zero or negative values (the
    ''' default -1) return without waiting.
    ''' </summary>
    Public Shared Function ShellAsAdmin(ByVal Path As String, ByVal Arguments As String, Optional ByVal WaitTime As Integer = -1) As Boolean
        'Ensure that a Path was specified
        If String.IsNullOrEmpty(Path) Then Return False

        Dim psi As New ProcessStartInfo
        'Allow the shell to use it's default method
        'of starting the application.
        psi.UseShellExecute = True

        'Set the working directory (for our Admin app)
        'to the current working directory (of the
        'unElevated one)
        psi.WorkingDirectory = Environment.CurrentDirectory

        'Specify the path to be executed.
        psi.FileName = Path

        'If this is calling an Admin process, use the
        '"RunAs" Verb to invoke consent for elevation
        'and execution.
        If Not IsAdmin() Then psi.Verb = "runas"

        'If supplied, apply the arugments to the
        'process's CLI arguments.
        If Not String.IsNullOrEmpty(Arguments) Then psi.Arguments = Arguments


        Try
            Using psInstance As Process = System.Diagnostics.Process.Start(psi)
                ' WaitForExit returns when the timeout elapses whether or not the process has
                ' ended, and its result is ignored, so True does not mean the process finished.
                ' Disposing the Process object does not stop the process.
                If WaitTime > 0 Then psInstance.WaitForExit(WaitTime)
            End Using
            Return True
        Catch ex As System.ComponentModel.Win32Exception
            'The process requires elevation and the
            'end user chose to decline the consent
            'request.
            Return False
        End Try


    End Function
    Public Shared Function GetFullPath(ByVal Path As String) As String
        Return System.IO.Path.GetFullPath(Path)
    End Function
    Public Shared Function UserDomainName() As String
        Return Environment.UserDomainName
    End Function
    Public Shared Function UserName() As String
        Return Environment.UserName
    End Function
    Public Shared Function MachineName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' Tests whether the folder is writable first, then resolves the path with the two-argument
    ''' overload. If anything throws, the input path comes back unchanged with DirectoryWritable set
    ''' to False.
    ''' </summary>
    Public Shared Function GetUNCPath(ByVal FullPath As String, ByRef Status As ShareTypes, ByRef DirectoryWritable As Boolean) As String
        Dim ReturnPath As String
        Try
            Status = ShareTypes.LocalPath
            DirectoryWritable = IsWritable(FullPath)
            ReturnPath = GetUNCPath(FullPath, Status)
        Catch Ex As Exception
            DirectoryWritable = False
            ReturnPath = FullPath
        End Try
        Return ReturnPath
    End Function

    ''' <summary>
    ''' Resolves a path in a fixed order: an empty path is returned as is; a path beginning with \\
    ''' is already UNC; a mapped network drive is resolved through WNetGetUniversalName
    ''' (RemoteShare); a path under a local disk share becomes \\machine\share\... (LocalShare);
    ''' anything else stays as it is (LocalPath). Any exception, including Substring on a
    ''' one-character path, resets Status to LocalPath and returns the input.
    ''' </summary>
    Public Shared Function GetUNCPath(ByVal FullPath As String, ByRef Status As ShareTypes) As String

        Dim ReturnPath As String
        Dim BufPtr As IntPtr = IntPtr.Zero
        Dim BufSize As Integer = 0
        Dim WNetStatus As Integer = 0

        Try
            Status = ShareTypes.LocalPath

            'Make sure we were passed something
            If FullPath.Length <= 0 Then
                ReturnPath = FullPath
                Exit Try
            End If

            'If it's already a UNC path
            If FullPath.Substring(0, 2) = "\\" Then
                Status = ShareTypes.UNC
                'We can return it like this
                ReturnPath = FullPath
                Exit Try
            End If


            'Get the remote share for the path
            WNetStatus = WNetGetUniversalName(FullPath, 1, CType(IntPtr.Size, IntPtr), BufSize)

            'Check for an existing share name - should give an "insufficient buffer space" error
            If BufSize > 0 Then
                Status = ShareTypes.RemoteShare
                'Create the buffer
                BufPtr = Marshal.AllocCoTaskMem(BufSize)

                'Call the API
                WNetStatus = WNetGetUniversalName(FullPath, 1, BufPtr, BufSize)
                If WNetStatus <> 0 Then Throw New Win32Exception(WNetStatus)

                'Assign the API result to the return string
                Dim uname As New IntPtr(BufPtr.ToInt64 + IntPtr.Size)
                Dim UniversalName As String = Marshal.PtrToStringAnsi(uname)

                'Free the buffer
                Marshal.FreeCoTaskMem(BufPtr)
                ' Clearing the pointer keeps Finally from freeing the same block a second time.
                BufPtr = IntPtr.Zero

                'Send it to the calling routine
                ReturnPath = UniversalName
                Exit Try
            End If


            'See if it is a share on the local machine
            Dim share As LocalShares
            For Each share In GetLocalShares()
                ' The share path is matched as a case-insensitive prefix ending at a folder
                ' boundary, and the first matching share in WMI order wins.
                If FullPath.ToUpper.IndexOf(share.Path.ToUpper) = 0 AndAlso (FullPath.Length = share.Path.Length OrElse share.Path.EndsWith("\") OrElse FullPath.Substring(share.Path.Length).StartsWith("\")) Then
                    'This is a share
                    Status = ShareTypes.LocalShare

                    'Create the new UNC path
                    Dim SharePath As String = "\\" & Environment.MachineName
                    SharePath = System.IO.Path.Combine(SharePath, share.Name)
                    If FullPath.Substring(share.Path.Length).StartsWith("\") Then
                        SharePath = System.IO.Path.Combine(SharePath, FullPath.Substring(share.Path.Length + 1))
                    Else
                        ' Reached when the share path itself ends in a separator, e.g. share X at
                        ' D:\ with D:\Docs, where the remainder Docs gives \\PC1\X\Docs.
                        SharePath = System.IO.Path.Combine(SharePath, FullPath.Substring(share.Path.Length))
                    End If

                    'Set it up to be returned
                    ReturnPath = SharePath
                    Exit Try
                End If
            Next

            'It wasn't a share, thus return the drive-and-path for the file
            ReturnPath = FullPath

        Catch Ex As Exception
            'Don't throw an error if this method fails - just return whatever we have
            Status = ShareTypes.LocalPath
            ReturnPath = FullPath
        Finally
            ' Frees the buffer when the second API call failed and threw before the explicit free.
            If Not BufPtr.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(BufPtr)
                BufPtr = IntPtr.Zero
            End If
        End Try

        Return ReturnPath
    End Function
    ''' <summary>
    ''' Builds a path from fromDirectory to toPath by splitting both on the directory separator and
    ''' comparing segments case-insensitively from the left. It throws for an empty argument or a
    ''' toPath longer than 255 characters. It returns toPath unchanged when rooted paths have
    ''' different roots or when even the first segments differ. Only DirectorySeparatorChar is split
    ''' on, so forward slashes stay inside a segment.
    ''' </summary>
    Public Shared Function RelativePathTo(ByVal fromDirectory As String, ByVal toPath As String) As String

        If fromDirectory.Length <= 0 Then
            Throw New ArgumentNullException("fromDirectory")
        End If

        If toPath.Length <= 0 Then
            Throw New ArgumentNullException("toPath")
        End If

        If toPath.Length > 255 Then
            Throw New ArgumentException("toPath")
        End If

        Dim fromDirectories() As String
        Dim toDirectories() As String

        ' If the paths are rooted and the roots don't match, 
        ' just return the target.
        Dim bothPathsAreRooted As Boolean = System.IO.Path.IsPathRooted(fromDirectory) And System.IO.Path.IsPathRooted(toPath)
        If bothPathsAreRooted Then
            ' Roots are compared case-insensitively, so c:\ and C:\ count as the same root.
            Dim pathsHaveSameRoot As Boolean = String.Compare(System.IO.Path.GetPathRoot(fromDirectory), System.IO.Path.GetPathRoot(toPath), True) = 0
            If Not pathsHaveSameRoot Then
                Return toPath
            End If
        End If

        ' Split the paths.
        Dim relativePaths As New StringCollection()
        fromDirectories = fromDirectory.Split(System.IO.Path.DirectorySeparatorChar)
        toDirectories = toPath.Split(System.IO.Path.DirectorySeparatorChar)

        ' Set default matching length
        Dim length As Integer = Math.Min(fromDirectories.Length, toDirectories.Length)
        Dim lastCommonRoot As Integer = -1
        Dim index As Integer

        ' Find the last common root.
        For index = 0 To length - 1
            If String.Compare(fromDirectories(index), toDirectories(index), True) <> 0 Then
                Exit For
            End If
            lastCommonRoot = index
        Next index
        ' If we didn't find a common prefix then return the target.
        If lastCommonRoot = -1 Then
            Return toPath
        End If

        ' Build up the relative path. The last 'from' segment is the file (empty after a trailing
        ' separator), so it adds no step.
        For index = lastCommonRoot + 1 To (fromDirectories.Length) - 2
            ' Add a step back if there are more 'from' folders left to process.
            If fromDirectories(index).Length > 0 Then
                relativePaths.Add("..")
            End If
        Next index
        ' When no step back is needed the path starts with ".". For example, from C:\a\b\c to
        ' C:\a\x.txt gives ..\x.txt, from C:\a\b\c\ gives ..\..\x.txt, and from C:\a\b\f to
        ' C:\a\b\c\d gives .\c\d.
        If relativePaths.Count = 0 Then
            relativePaths.Add(".")
        End If
        ' Add folders.
        For index = lastCommonRoot + 1 To toDirectories.Length - 1
            relativePaths.Add(toDirectories(index))
        Next index

        ' Set up the string array.
        Dim relativeArray(relativePaths.Count - 1) As String
        relativePaths.CopyTo(relativeArray, 0)

        ' Join these together.
        Return String.Join(
            System.IO.Path.DirectorySeparatorChar.ToString(), relativeArray)
    End Function
    ''' <summary>
    ''' Reads a value from HKLM\SOFTWARE\&lt;CompanyName&gt;\&lt;Title&gt;, both names taken from
    ''' the assembly info, with the key opened read-only. DefaultValue is used when the value is
    ''' absent and is also returned unconverted when conversion fails or the key is missing
    ''' (objSubkey Nothing makes GetValue throw inside the inner Try). For example, Boolean with
    ''' stored "True" gives True, while stored "yes" gives DefaultValue, and Integer with the
    ''' default "" returns the string "".
    ''' </summary>
    Public Shared Function GetRegValue(ByVal strValueName As String, Optional ByVal DefaultValue As Object = "", Optional ByVal ReturnType As ReturnTypes = ReturnTypes.String) As Object

        Dim objSubkey As Microsoft.Win32.RegistryKey = Nothing
        Try
            Dim RegKey As String = "SOFTWARE\" & My.Application.Info.CompanyName
            RegKey &= "\" & My.Application.Info.Title
            'Open the key and return the value
            objSubkey = _
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKey)

            Select Case ReturnType
                Case ReturnTypes.Boolean
                    Try
                        Return CBool(objSubkey.GetValue(strValueName, DefaultValue))
                    Catch ex As Exception
                        Return DefaultValue
                    End Try
                Case ReturnTypes.Integer
                    Try
                        Return CInt(objSubkey.GetValue(strValueName, DefaultValue))
                    Catch e As Exception
                        Return DefaultValue
                    End Try
                Case ReturnTypes.Long
                    Try
                        Return CLng(objSubkey.GetValue(strValueName, DefaultValue))
                    Catch e As Exception
                        Return DefaultValue
                    End Try
                Case Else
                    Try
                        Return CStr(objSubkey.GetValue(strValueName, DefaultValue))
                    Catch e As Exception
                        Return DefaultValue
                    End Try
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return DefaultValue
        Finally
            If objSubkey IsNot Nothing Then objSubkey.Close()
            ' Flushing in Finally writes any trace output from a failure before the method
            ' returns.
            Trace.Flush()
        End Try
    End Function
    ''' <summary>
    ''' Opens a fixed key under HKLM for writing and creates it if absent, then stores the data as a
    ''' string value. Writing under HKLM normally needs administrative rights, and any failure is
    ''' only written to the trace, never thrown to the caller.
    ''' </summary>
    Public Shared Sub SetRegValue(ByVal strValueName As String, ByVal strValueData As String)

        Dim objSubkey As Microsoft.Win32.RegistryKey = Nothing
        Try
            'Open the key and write the requested value
            objSubkey = _
                    Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
                    "SOFTWARE\VelviRix\LorriLia Library Agent", True)
            If objSubkey Is Nothing Then
                objSubkey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(
                            "SOFTWARE\VelviRix\LorriLia Library Agent")
            End If
            objSubkey.SetValue(strValueName, strValueData)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            If objSubkey IsNot Nothing Then objSubkey.Close()
            Trace.Flush()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the key for writing in the chosen hive, resolves UserName to a SID, removes that
    ''' account's explicit rules, adds a single FullControl Allow rule and writes the security back.
    ''' A missing key (RegKey Nothing), an account name that cannot be resolved or denied access to
    ''' the key all end in an exception, and the method returns False.
    ''' </summary>
    Public Shared Function SetRegistryAccess(ByVal Root As RegistryRoots, ByVal RegPath As String, ByVal UserName As String) As Boolean
        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim RegSec As RegistrySecurity = Nothing
        Dim usr As SecurityIdentifier = Nothing
        Dim regRule As RegistryAccessRule = Nothing
        Try
            Select Case Root
                Case RegistryRoots.HKCU
                    RegKey = Registry.CurrentUser.OpenSubKey(RegPath, True)
                Case RegistryRoots.HKLM
                    RegKey = Registry.LocalMachine.OpenSubKey(RegPath, True)
                Case RegistryRoots.HKU
                    RegKey = Registry.Users.OpenSubKey(RegPath, True)
                Case RegistryRoots.HKCR
                    RegKey = Registry.ClassesRoot.OpenSubKey(RegPath, True)
                Case Else
                    Return False
            End Select

            RegSec = RegKey.GetAccessControl()
            usr = DirectCast(New NTAccount(UserName).Translate(GetType(SecurityIdentifier)), SecurityIdentifier)
            ' Rules are requested as SIDs, both explicit and inherited, so they can be compared
            ' with the SID of usr by value.
            For Each ACL As System.Security.AccessControl.AuthorizationRule In _
                RegSec.GetAccessRules(True, True, _
                GetType(SecurityIdentifier))
                If ACL.IdentityReference.Translate(GetType( _
                    SecurityIdentifier)).Value = usr.Value Then
                    ' Inherited rules belong to a parent key and cannot be removed here, so only
                    ' explicit ones are dropped, and the new rule then replaces rather than adds
                    ' to the account's explicit access.
                    If ACL.IsInherited = False Then
                        Dim blnModified As Boolean = False
                        RegSec.ModifyAccessRule(AccessControlModification.Remove, _
                             DirectCast(ACL, AccessRule), blnModified)
                    End If
                End If
            Next
            ' ContainerInherit alone carries the rule down to subkeys, since registry keys have no
            ' leaf objects.
            regRule = New RegistryAccessRule(usr, RegistryRights.FullControl, InheritanceFlags.ContainerInherit, PropagationFlags.None, AccessControlType.Allow)
            RegSec.AddAccessRule(regRule)
            RegKey.SetAccessControl(RegSec)

            Return True

        Catch ex As Exception
            Return False
        Finally
            regRule = Nothing
            usr = Nothing
            RegSec = Nothing
            If RegKey IsNot Nothing Then RegKey.Close()
            RegKey = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Applies the same remove-then-grant sequence to a folder and returns False when the folder
    ''' does not exist or any step fails. ContainerInherit with ObjectInherit passes full control to
    ''' both subfolders and files.
    ''' </summary>
    Public Shared Function SetDirectoryAccess(ByVal SitePath As String, ByVal UserName As String) As Boolean
        Dim dInfo As System.IO.DirectoryInfo = Nothing
        Dim usr As SecurityIdentifier = Nothing
        Dim dSec As System.Security.AccessControl.DirectorySecurity = Nothing
        Try
            If Not Directory.Exists(SitePath) Then
                Return False
            End If
            dInfo = New DirectoryInfo(SitePath)
            dSec = dInfo.GetAccessControl()

            usr = DirectCast(New NTAccount(UserName).Translate(GetType(SecurityIdentifier)), SecurityIdentifier)
            For Each ACL As System.Security.AccessControl.AuthorizationRule In _
                dSec.GetAccessRules(True, True, _
                GetType(SecurityIdentifier))
                If ACL.IdentityReference.Translate(GetType( _
                    SecurityIdentifier)).Value = usr.Value Then
                    If ACL.IsInherited = False Then
                        Dim blnModified As Boolean = False
                        dSec.ModifyAccessRule(AccessControlModification.Remove, _
                             DirectCast(ACL, AccessRule), blnModified)
                    End If
                End If
            Next
            dSec.AddAccessRule( _
                     New FileSystemAccessRule(usr, FileSystemRights.FullControl, _
                        InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
                        PropagationFlags.None, AccessControlType.Allow))
            dInfo.SetAccessControl(dSec)

            Return True

        Catch e As Exception
            Return False
        Finally
            usr = Nothing
            dSec = Nothing
            dInfo = Nothing
        End Try
    End Function
#Region " COM Interface for the class "
    ''' <summary>
    ''' COM clients cannot call Shared members, so each instance method here forwards to the shared
    ''' method of the same name without adding logic.
    ''' </summary>
    Public Function OSVersionCOM() As String
        OSVersionCOM = Common.OSVersion
    End Function
    Public Function IsWindowsXPCOM() As Boolean
        Return Common.IsWindowsXP
    End Function
    Public Function IsWindowsXP64BitCOM() As Boolean
        Return Common.IsWindowsXP64Bit
    End Function
    Public Function IsWindowsVistaCOM() As Boolean
        Return Common.IsWindowsVista
    End Function
    Public Function IsWindows7COM() As Boolean
        Return Common.IsWindows7
    End Function
    Public Function IsWindows8COM() As Boolean
        Return Common.IsWindows8
    End Function
    ''' <summary>
    ''' Passes -1 so the launch never waits for the process.
    ''' </summary>
    Public Function ShellAsAdminCOM(ByVal Path As String, ByVal Arguments As String) As Boolean
        Return Common.ShellAsAdmin(Path, Arguments, -1)
    End Function
    ''' <summary>
    ''' WaitTime is in milliseconds, and zero or a negative value skips waiting.
    ''' </summary>
    Public Function ShellAndWaitAsAdminCOM(ByVal Path As String, ByVal Arguments As String, ByVal WaitTime As Integer) As Boolean
        Return Common.ShellAsAdmin(Path, Arguments, WaitTime)
    End Function
    Public Function IsAdminCOM() As Boolean
        Return Common.IsAdmin
    End Function
    Public Function GetFullPathCOM(ByVal Path As String) As String
        Return Common.GetFullPath(Path)
    End Function
    Public Function UserDomainNameCOM() As String
        Return Common.UserDomainName
    End Function
    Public Function MachineNameCOM() As String
        Return Common.MachineName
    End Function
    Public Function UserNameCOM() As String
        Return Common.UserName
    End Function
    Public Function GetUNCPathCOM(ByVal FullPath As String, ByRef Status As ShareTypes, ByRef DirectoryWritable As Boolean) As String
        Return Common.GetUNCPath(FullPath, Status, DirectoryWritable)
    End Function
    Public Function GetUNCPathCOM(ByVal FullPath As String, ByRef Status As ShareTypes) As String
        Return Common.GetUNCPath(FullPath, Status)
    End Function
    Public Function RelativePathToCOM(ByVal fromDirectory As String, ByVal toPath As String) As String
        Return Common.RelativePathTo(fromDirectory, toPath)
    End Function
    Public Sub SetRegValueCom(ByVal strValueName As String, ByVal strValueData As String)
        Common.SetRegValue(strValueName, strValueData)
    End Sub
    Public Function GetRegValueCom(ByVal strValueName As String, Optional ByVal DefaultValue As Object = "", Optional ByVal ReturnType As Common.ReturnTypes = Common.ReturnTypes.String) As Object
        Return Common.GetRegValue(strValueName, DefaultValue, ReturnType)
    End Function
    Public Function SetRegistryAccessCOM(ByVal Root As RegistryRoots, ByVal RegPath As String, ByVal UserName As String) As Boolean
        Return Common.SetRegistryAccess(Root, RegPath, UserName)
    End Function
    Public Function SetDirectoryAccessCOM(ByVal SitePath As String, ByVal UserName As String) As Boolean
        Return Common.SetDirectoryAccess(SitePath, UserName)
    End Function
#End Region

    ''' <summary>
    ''' Probes write access by creating and deleting testfile.tmp in the folder, and any exception
    ''' gives False. A path with an extension is treated as a file and its parent folder is tested,
    ''' so C:\data.v2 tests C:\. File.Create truncates an existing testfile.tmp, which is then
    ''' deleted.
    ''' </summary>
    Private Shared Function IsWritable(ByVal Path As String) As Boolean
        Dim NewFile As FileStream
        Dim TempPath As String = ""
        Try
            'First check that the path is a real and zero length paths will hang for cirtain file hahndlers
            If Path.Length <= 0 Then
                Return False
            End If

            TempPath = Path

            'Then if we have a file name, get the drive-and-path portion
            If System.IO.Path.GetExtension(Path).Length > 0 Then
                TempPath = System.IO.Path.GetDirectoryName(Path)
            End If


            ' Create the test file
            NewFile = File.Create(System.IO.Path.Combine(TempPath, "testfile.tmp"))
            ' Check that the file was created
            If Not NewFile Is Nothing Then
                ' Close the file so we can delete it
                NewFile.Close()
                ' Get it out of the way
                File.Delete(System.IO.Path.Combine(TempPath, "testfile.tmp"))
            End If
            NewFile = Nothing
            Return True

        Catch Ex As Exception
            'Possibly we don't have read\write access.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Queries WMI Win32_Share and keeps only disk shares (Type 0) whose caption is not one of the
    ''' skipped system kinds and whose path has a drive colon at index 1. Results keep WMI's order,
    ''' which GetUNCPath relies on for first match. Any failure yields an empty array.
    ''' </summary>
    Private Shared Function GetLocalShares() As LocalShares()

        Dim Wmic As String = "SELECT * FROM Win32_Share"
        Dim searcher As ManagementObjectSearcher = Nothing
        Dim oneShare As LocalShares = Nothing
        Dim shares As List(Of LocalShares) = Nothing
        Dim oReturn As ManagementObjectCollection = Nothing

        Try
            shares = New List(Of LocalShares)
            searcher = New ManagementObjectSearcher("root\CIMV2", Wmic)
            oReturn = searcher.Get()
            Dim obj As ManagementObject
            For Each obj In oReturn
                ' Make sure this is a disk share
                If obj("Type").ToString = "0" Then
                    'Validate the type of share
                    Dim ShareType As String = obj("Caption").ToString.ToUpper
                    ' Captions are upper-cased before comparison, so these checks ignore case.
                    If ShareType = "DEFAULT SHARE" Then Continue For
                    If ShareType = "PRINTER DRIVERS" Then Continue For

                    If ShareType = "REMOTE IPC" Then Continue For
                    If ShareType = "REMOTE ADMIN" Then Continue For

                    'Don't return shares without a valid path
                    If obj("Path").ToString.Length >= 2 Then
                        If obj("Path").ToString.Substring(1, 1) = ":" Then
                            ' Assigning Nothing resets the structure's fields to their defaults,
                            ' and because Add stores a copy of the value, reusing oneShare for the
                            ' next share is harmless.
                            oneShare = Nothing
                            oneShare.Name = obj("Name").ToString
                            oneShare.Path = obj("Path").ToString
                            shares.Add(oneShare)
                            oneShare = Nothing
                        End If

                    End If
                End If
            Next obj
            Return shares.ToArray
        Catch ex As Exception
            Return New List(Of LocalShares)().ToArray
        Finally
            oneShare = Nothing
            shares = Nothing
            ' The collection and searcher hold WMI resources and are disposed whether the query
            ' succeeded or threw.
            If oReturn IsNot Nothing Then oReturn.Dispose()
            If searcher IsNot Nothing Then searcher.Dispose()
            searcher = Nothing
        End Try

    End Function

End Class
