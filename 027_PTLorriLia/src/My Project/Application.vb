Option Strict On
Option Explicit On

' My.Application of this library (MyType Empty keeps the compiler's My out of PT.LorriLia.My):
' Info tells of the program that loaded it, as the compiler's My.Application did.
Namespace Global.My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MyApplicationProperty
        Friend ReadOnly Property Application As New Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    End Module
End Namespace
