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
            ' Adds a leading dot, so "pdf" becomes ".pdf". Nothing is kept as is, and an empty
            ' string throws from Substring.
            If Not mstrExtension Is Nothing AndAlso mstrExtension.Substring(0, 1) <> "." Then mstrExtension = "." & mstrExtension
        End Set
    End Property
    '
    Public Property DocumentType() As String
        Get
            Try
                ' A missing key makes OpenSubKey return Nothing. The resulting exception is caught
                ' and "" is returned.
                Return Registry.ClassesRoot.OpenSubKey(mstrExtension).GetValue("", "").ToString
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            ' The key is created if needed, then reopened writable to set its default value.
            ' Writing under HKEY_CLASSES_ROOT needs rights to that hive.
            If Registry.ClassesRoot.OpenSubKey(mstrExtension) Is Nothing Then Registry.ClassesRoot.CreateSubKey(mstrExtension)
            Registry.ClassesRoot.OpenSubKey(mstrExtension, True).SetValue("", value)
        End Set
    End Property
    '
    Public Property ShellOpenCommand() As String
        Get
            Try
                ' This is looked up under the name DocumentType returns, so set DocumentType
                ' before this property or DefaultIcon.
                Return Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\shell\open\command").GetValue("", "").ToString
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            If Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\shell\open\command") Is Nothing Then Registry.ClassesRoot.CreateSubKey(Me.DocumentType & "\shell\open\command")
            Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\shell\open\command", True).SetValue("", value)
        End Set
    End Property
    '
    Public Property DefaultIcon() As String
        Get
            Try
                Return Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\DefaultIcon").GetValue("", "").ToString
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            If Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\DefaultIcon") Is Nothing Then Registry.ClassesRoot.CreateSubKey(Me.DocumentType & "\DefaultIcon")
            Registry.ClassesRoot.OpenSubKey(Me.DocumentType & "\DefaultIcon", True).SetValue("", value)
        End Set
    End Property
End Class
End Namespace
