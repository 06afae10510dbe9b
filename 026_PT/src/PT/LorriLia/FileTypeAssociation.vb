' Reads and writes a file extension's registration under HKEY_CLASSES_ROOT: the extension key's
' default value names a document type, and that type's key holds the open command and default
' icon. ShellOpenCommand and DefaultIcon look up DocumentType on each access, so the document type
' must be set before either is written. Getters return an empty string when a key or value is
' missing or any error occurs; setters create keys as needed and let exceptions reach the caller.
Imports Microsoft.Win32

Namespace PT.LorriLia
Friend Class FileTypeAssociation
    Private mstrExtension As String = ""
    '
    Public Sub New(ByVal Extension As String)
        Me.Extension = Extension
    End Sub
    '
    Public Property Extension() As String
        Get
            Return mstrExtension
        End Get
        Set(ByVal value As String)
            mstrExtension = value
            ' Adds a leading dot when missing, e.g. "txt" becomes ".txt", so the value matches an
            ' extension key name; Nothing is kept as is.
            If Not mstrExtension Is Nothing AndAlso mstrExtension.Substring(0, 1) <> "." Then mstrExtension = "." & mstrExtension
        End Set
    End Property
    '
    Public Property DocumentType() As String
        Get
            Try
                Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(mstrExtension)
                    ' A missing key makes OpenSubKey return Nothing, so the call throws and the
                    ' Catch returns an empty string.
                    Return key.GetValue("", "").ToString
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            ' CreateSubKey opens the key writable, creating it if needed, to set its default value.
            ' Writing under HKEY_CLASSES_ROOT needs rights to that hive.
            Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(mstrExtension)
                key.SetValue("", value)
            End Using
        End Set
    End Property
    '
    Public Property ShellOpenCommand() As String
        Get
            Try
                ' The command sits under the document type's key, not under the extension's.
                Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\shell\open\command")
                    Return key.GetValue("", "").ToString
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(Me.DocumentType & "\shell\open\command")
                key.SetValue("", value)
            End Using
        End Set
    End Property
    '
    Public Property DefaultIcon() As String
        Get
            Try
                Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\DefaultIcon")
                    Return key.GetValue("", "").ToString
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(Me.DocumentType & "\DefaultIcon")
                key.SetValue("", value)
            End Using
        End Set
    End Property
End Class
End Namespace
