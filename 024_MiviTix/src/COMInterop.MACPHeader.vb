Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Compatibility = Microsoft.VisualBasic.Compatibility
Imports REG = Microsoft.Win32.Registry
Imports System.Convert
Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

#Region "NO AUDIT TRAIL Controls"
#End Region

End Class
