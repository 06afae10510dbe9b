' Converts a local, mapped-drive or UNC path into a UNC path and reports which kind of path it
' was, with an optional check of whether the directory can be written to. The public overloads all
' lead into the two-argument GetUNCPath. It first keeps paths that already begin with a double
' backslash as they are. Next it asks the Windows networking API for the universal name of a
' mapped drive. Failing that, it matches the path against this machine's disk shares, which
' GetLocalShares reads through WMI. Every failure is swallowed, and the input path is returned
' with Status set to LocalPath.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Management

Namespace PT.LorriLia
Public Class UNCPath


    ''' <summary>
    ''' Declared by hand with an IntPtr buffer, because the result is a variable-length block: a
    ''' header of pointers followed by the string data they point into.
    ''' </summary>
    <DllImport("mpr.dll", EntryPoint:="WNetGetUniversalName")> _
    Private Shared Function WNetGetUniversalName(ByVal lpLocalPath As String, <MarshalAs(UnmanagedType.U4)> ByVal dwInfoLevel As Integer, _
        ByVal lpBuffer As IntPtr, <MarshalAs(UnmanagedType.U4)> ByRef lpBufferSize As Integer) _
    As <MarshalAs(UnmanagedType.U4)> Integer
    End Function

    ''' <summary>
    ''' Values are distinct bit flags, but this class only ever assigns one of them at a time.
    ''' </summary>
    Public Enum ShareTypes
        LocalPath = &H0
        LocalShare = &H1
        RemoteShare = &H2
        UNC = &H4
    End Enum
    Private Structure LocalShares
        Dim Path As String
        Dim Name As String
    End Structure

#Region " Public Methods "

    ''' <summary>
    ''' Gets the UNC path (the share type found is not returned)
    ''' </summary>
    Public Overloads Shared Function GetUNCPath(ByVal FullPath As String) As String
        ' The share type found is discarded; Status exists only to satisfy the ByRef parameter of
        ' the next overload.
        Dim Status As ShareTypes
        Return GetUNCPath(FullPath, Status)
    End Function

    ''' <summary>
    ''' Gets the UNC path
    ''' </summary>
    ''' <param name="FullPath">Full path, drive letter designation or network path</param>
    ''' <returns>Full UNC path</returns>
    Public Overloads Shared Function GetUNCPath(ByVal FullPath As String, ByRef Status As ShareTypes, _
                                                ByRef DirectoryWritable As Boolean) As String
        Try
            ' Default to false/unknown
            Status = ShareTypes.LocalPath
            ' IsWritable catches its own errors, so this reports False rather than throwing for a
            ' missing or read-only directory.
            DirectoryWritable = IsWritable(FullPath)
            Return GetUNCPath(FullPath, Status)
        Catch ex As Exception
            DirectoryWritable = False
            Return FullPath
        End Try
    End Function

    ''' <summary>
    ''' Gets the UNC path
    ''' </summary>
    ''' <param name="FullPath">Full path, drive letter designation or network path</param>
    ''' <returns>Full UNC path</returns>
    Public Overloads Shared Function GetUNCPath(ByVal FullPath As String, ByRef Status As ShareTypes) As String
        Dim ptrUniversalName As IntPtr = IntPtr.Zero
        Dim Buffer As Integer = 0
        Dim Result As Integer = 0
        Try
            ' Default to false/unknown
            Status = ShareTypes.LocalPath
            ' An empty path skips every check and is returned unchanged as LocalPath. A
            ' one-character path makes the Substring below throw, which the Catch turns into the
            ' same result.
            If FullPath.Length > 0 Then
                ' First see if this is a UNC path
                ' UNC already
                If FullPath.Substring(0, 2) = "\\" Then
                    Status = ShareTypes.UNC
                    GetUNCPath = FullPath
                    Return GetUNCPath
                End If

                ' See if we pass the buffer test
                Result = WNetGetUniversalName(FullPath, 1, CType(IntPtr.Size, IntPtr), Buffer)
                ' Is it a remote share?
                If Buffer > 0 Then
                    ' Yes it is
                    Status = ShareTypes.RemoteShare
                    ' Found it
                    ptrUniversalName = Marshal.AllocCoTaskMem(Buffer)
                    ' Second call: the buffer now has the size reported by the first call, and
                    ' info level 1 requests the universal-name structure whose only field points
                    ' to the UNC string.
                    Result = WNetGetUniversalName(FullPath, 1, ptrUniversalName, Buffer)
                    If Result <> 0 Then Throw New System.ComponentModel.Win32Exception(Result)
                    ' Calculate the offset
                    Dim NamePtr As New IntPtr(ptrUniversalName.ToInt64 + IntPtr.Size)
                    ' Extract UNC name from buffer and return 
                    Dim UNCName As String = Marshal.PtrToStringAnsi(NamePtr)
                    ' Freed and zeroed here so the Finally block does not free the same block
                    ' twice; the Finally only frees it when an exception occurs between allocation
                    ' and this line.
                    Marshal.FreeCoTaskMem(ptrUniversalName)
                    ptrUniversalName = IntPtr.Zero
                    GetUNCPath = UNCName
                Else
                    ' Not a remote share
                    Dim shr As LocalShares
                    ' Is it on a local share?
                    For Each shr In GetLocalShares()
                        ' Prefix match without regard to case, bounded to whole folder names. For
                        ' share path C:\Data, C:\Data\a.txt matches because the character at index
                        ' 7 is a backslash, while C:\Database fails that test. A share path ending
                        ' in a backslash, such as C:\, matches anything on that drive.
                        If FullPath.ToUpper.IndexOf(shr.Path.ToUpper()) = 0 AndAlso _
                            (FullPath.Length = shr.Path.Length OrElse shr.Path.EndsWith("\") OrElse _
                             FullPath.Substring(shr.Path.Length, 1) = "\") Then
                            ' It is on a local share
                            Status = ShareTypes.LocalShare
                            ' Turn it to a UNC path
                            Dim RetVal As String = "\\" & Environment.MachineName
                            RetVal = Path.Combine(RetVal, shr.Name)
                            ' Drops the separator after the share path before combining; otherwise
                            ' the remainder would start with a backslash, and Path.Combine would
                            ' treat it as rooted and discard the machine and share part. For
                            ' example, C:\Data\Sub\f.txt on share Data becomes
                            ' \\<machine>\Data\Sub\f.txt.
                            If FullPath.Substring(shr.Path.Length).StartsWith("\") Then
                                RetVal = Path.Combine(RetVal, FullPath.Substring(shr.Path.Length + 1))
                            Else
                                RetVal = Path.Combine(RetVal, FullPath.Substring(shr.Path.Length))
                            End If
                            Return RetVal
                        End If
                    Next
                    ' Must be a local path only
                    Status = ShareTypes.LocalPath
                    GetUNCPath = FullPath
                End If
            Else
                GetUNCPath = FullPath
            End If
        Catch ex As Exception
            ' Return default
            Status = ShareTypes.LocalPath
            GetUNCPath = FullPath
        Finally
            ' Cleans up the unmanaged buffer when an exception skipped the normal free.
            If Not ptrUniversalName.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(ptrUniversalName)
                ptrUniversalName = IntPtr.Zero
            End If
        End Try
    End Function

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Returns True only if a scratch file can be created and deleted in the directory. A path with
    ''' an extension is treated as a file, and its parent directory is tested instead. Empty input
    ''' or any I/O or permission error gives False.
    ''' </summary>
    Private Shared Function IsWritable(ByVal Path As String) As Boolean
        Dim Directory As String = ""
        Try
            If Path.Length > 0 Then
                Directory = Path
                If System.IO.Path.GetExtension(Path).Length > 0 Then
                    Directory = System.IO.Path.GetDirectoryName(Path)
                End If
                Dim TestFile As IO.FileStream = File.Create(IO.Path.Combine(Directory, "testfile.tmp"))
                If Not (TestFile Is Nothing) Then
                    TestFile.Close()
                    System.IO.File.Delete(IO.Path.Combine(Directory, "testfile.tmp"))
                End If
                TestFile = Nothing
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists disk shares on this machine as name/path pairs by querying WMI. Any WMI error yields
    ''' an empty array, so GetUNCPath then treats the path as local.
    ''' </summary>
    Private Shared Function GetLocalShares() As LocalShares()
        Dim str As String = "SELECT * FROM Win32_Share"
        Dim searcher As ManagementObjectSearcher = Nothing
        Dim results As ManagementObjectCollection = Nothing
        Dim shr As LocalShares = Nothing

        Dim list As List(Of LocalShares) = Nothing

        Try
            list = New List(Of LocalShares)
            searcher = New ManagementObjectSearcher("root\CIMV2", str)
            results = searcher.Get()
            For Each FoundObject As ManagementObject In results
                ' Type 0 in Win32_Share is a disk drive share; printer, IPC and administrative
                ' share types are skipped here.
                If FoundObject("Type").ToString() = "0" Then
                    Select Case FoundObject("Caption").ToString().ToUpper()
                        ' These captions belong to built-in shares, so they are ignored and only
                        ' user-created shares can produce a \\machine\share path.
                        Case "DEFAULT SHARE"
                        Case "PRINTER DRIVERS"
                        Case "REMOTE IPC"
                        Case "REMOTE ADMIN"
                        Case Else
                            ' Only shares whose path starts with a drive letter (second character
                            ' is a colon) are kept, matching the drive-letter paths GetUNCPath
                            ' compares against.
                            If FoundObject("Path").ToString().Length >= 2 AndAlso _
                                FoundObject("Path").ToString().Substring(1, 1) = ":" Then
                                shr = New LocalShares()
                                shr.Name = FoundObject("Name").ToString()
                                shr.Path = FoundObject("Path").ToString()
                                list.Add(shr)
                                shr = New LocalShares()
                            End If
                    End Select
                End If
            Next

            Return list.ToArray()
        Catch ex As Exception
            list = New List(Of LocalShares)
            Return list.ToArray()
        Finally
            shr = New LocalShares()
            list = Nothing
            If results IsNot Nothing Then
                results.Dispose()
                results = Nothing
            End If
            If searcher IsNot Nothing Then
                searcher.Dispose()
            End If
            searcher = Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
