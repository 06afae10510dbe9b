Imports System.IO

Namespace PT.LorriLia
Friend Class GenFuncs
    'Version 2.2 of LorriLia software requires a license numbers that are either 4 or more digits. Earlier versions allowed 3 digits.
    'However, older version of LorriLia don't work with the 4-digit license numbers. So we need to be able to tell which version of LorriLia is
    'calling us in order to register the correct license.
    '
    'Return TRUE if we are running a version 6 or later of LorriLia software
    Friend Shared Function Version6OrLaterLicensing() As Boolean
        ' Only the major version from My.Application.Info is checked. A major version of 2 or
        ' higher returns True, so 2.0 qualifies.
        If My.Application.Info.Version.Major >= 2 Then Return True
        Return False
    End Function
    '
    Friend Shared Sub DirectoryCopy(ByVal sourceDirName As String, ByVal destDirName As String, ByVal copySubDirs As Boolean)
        Dim dir As DirectoryInfo = New DirectoryInfo(sourceDirName)
        ' A missing source already throws DirectoryNotFoundException here, when its subfolders are
        ' listed.
        Dim dirs As DirectoryInfo() = dir.GetDirectories()
        If Not dir.Exists Then Throw New DirectoryNotFoundException("Source directory does not exist or could not be found: " + sourceDirName)
        If Not Directory.Exists(destDirName) Then Directory.CreateDirectory(destDirName)
        For Each fileItem As FileInfo In dir.GetFiles()
            Dim FilePath As String = Path.Combine(destDirName, fileItem.Name)
            ' Overwrite is off, so a file already present at the destination throws and the copy
            ' stops part way, leaving the files copied so far.
            fileItem.CopyTo(FilePath, False)
        Next fileItem
        If copySubDirs Then
            For Each subdir As DirectoryInfo In dirs
                Dim DirPath As String = Path.Combine(destDirName, subdir.Name)
                ' copySubDirs is passed on, so True copies the whole tree.
                DirectoryCopy(subdir.FullName, DirPath, copySubDirs)
            Next subdir
        End If
    End Sub
End Class
End Namespace
