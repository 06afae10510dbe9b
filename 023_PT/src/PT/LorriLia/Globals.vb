Namespace PT.LorriLia
''' <summary>
''' Values shared by the forms: the kind of library (the value is kept in My.Settings.LibraryType).
''' </summary>
Public Module Globals
    Public Enum DatabaseType
        AccessFileType = 0
        SQLServerType = 1
        MySQLServerType = 2
        OracleServerType = 3
        SDFFileType = 4
        SQLiteFileType = 5
    End Enum
End Module

''' <summary>Text encryption with a seed (implemented by StringEncrypt).</summary>
Public Interface IStringEncrypt
    Function Encrypt(ByVal PlainText As String, ByVal Seed As String) As String
    Function Decrypt(ByVal EncryptedText As String, ByVal Seed As String) As String
End Interface
End Namespace
