' Stands in for System.Diagnostics.Process.Start of a document or folder (Windows' ShellExecute:
' open it with the program associated with its type), which Mono 6.8 fails on Linux ("Access
' denied", "Cannot find the specified file"): it finds xdg-open but never runs it. A start that
' fails on an existing file or folder is handed to xdg-open (Debian's xdg-utils), which opens it
' with the associated program (applications/ beside this file). Compiled into the programs that
' open documents this way; their Process.Start binds here, the other overloads are Mono's.
Namespace PT
    Friend Class Process
        Inherits System.Diagnostics.Process

        Public Overloads Shared Function Start(ByVal fileName As String) As System.Diagnostics.Process
            Try
                Return System.Diagnostics.Process.Start(fileName)
            Catch ex As System.ComponentModel.Win32Exception When IO.File.Exists(fileName) OrElse IO.Directory.Exists(fileName)
                Return System.Diagnostics.Process.Start("xdg-open", """" & IO.Path.GetFullPath(fileName.Replace("\"c, "/"c)) & """")
            End Try
        End Function
    End Class
End Namespace
