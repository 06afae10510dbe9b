' Reads and writes string settings kept as named values under one fixed Prefs key in the
' local-machine registry, opening and closing that key within each call.
Option Strict On
Option Explicit On
Imports Microsoft.Win32

Public Class GenFuncs
    Public Shared Function GetRegValue(ByVal strValueName As String, Optional ByVal strDefaultValue As String = "") As String
        Dim objValue As Object = Nothing
        Dim objRegKeyPrefs As RegistryKey = Nothing

        Try
            objRegKeyPrefs = My.Computer.Registry.LocalMachine.OpenSubKey( _
                "SOFTWARE\Mirelia Technologies\LorriLia Scan\Prefs")
            ' An absent value name yields the default; if the key itself is absent, OpenSubKey
            ' returns Nothing, GetValue throws, and the Catch returns the default instead.
            objValue = objRegKeyPrefs.GetValue(strValueName, strDefaultValue)
            objRegKeyPrefs.Close()
            objRegKeyPrefs = Nothing
            Return CStr(objValue)

        Catch exRetrieve As Exception
            Return strDefaultValue

        Finally
            objRegKeyPrefs = Nothing
        End Try

    End Function

    Public Shared Sub SetRegValue(ByVal strValueName As String, ByVal strValueData As String)
        Dim objRegKeyPrefs As RegistryKey = Nothing

        Try
            ' The True argument opens the key writable; if opening or writing throws, the empty
            ' Catch discards it, so callers get no signal.
            objRegKeyPrefs = My.Computer.Registry.LocalMachine.OpenSubKey( _
                "SOFTWARE\Mirelia Technologies\LorriLia Scan\Prefs", True)
            objRegKeyPrefs.SetValue(strValueName, strValueData)
            objRegKeyPrefs.Close()
            objRegKeyPrefs = Nothing

        Catch exRetrieve As Exception

        Finally
            objRegKeyPrefs = Nothing
        End Try

    End Sub

End Class
