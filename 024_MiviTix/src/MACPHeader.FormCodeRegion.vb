Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports PTGPS
Imports ADODB
Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl


#Region "Form Code"

#End Region


End Class
