Imports Microsoft.Win32

' Global namespace: 025's RenviDexCtl (empty root namespace) calls it unqualified too.
Namespace Global

    ''' <summary>
    ''' The registry entries that mark a COM class as an ActiveX control (for hosts that list controls),
    ''' written when the assembly is registered for COM and removed when it is unregistered.
    ''' </summary>
    Public NotInheritable Class ComRegistration

        Private Sub New()
        End Sub

        Private Shared Function ClassKey(ByVal t As Type) As String
            Return "CLSID\" & t.GUID.ToString("B").ToUpperInvariant()
        End Function

        Public Shared Sub RegisterControl(ByVal t As Type)
            Using objKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClassKey(t))
                objKey.CreateSubKey("Control").Close()
                ' OLEMISC_RECOMPOSEONRESIZE | CANTLINKINSIDE | INSIDEOUT | ACTIVATEWHENVISIBLE | SETCLIENTSITEFIRST
                Using objMisc As RegistryKey = objKey.CreateSubKey("MiscStatus")
                    objMisc.SetValue("", "0")
                    Using objAspect As RegistryKey = objMisc.CreateSubKey("1")
                        objAspect.SetValue("", "131457")
                    End Using
                End Using
                Using objVersion As RegistryKey = objKey.CreateSubKey("Version")
                    Dim v As Version = t.Assembly.GetName().Version
                    objVersion.SetValue("", v.Major & "." & v.Minor)
                End Using
            End Using
        End Sub

        Public Shared Sub UnregisterControl(ByVal t As Type)
            Using objKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClassKey(t), True)
                If objKey Is Nothing Then Return
                objKey.DeleteSubKeyTree("Control", False)
                objKey.DeleteSubKeyTree("MiscStatus", False)
                objKey.DeleteSubKeyTree("Version", False)
            End Using
        End Sub

    End Class

End Namespace
