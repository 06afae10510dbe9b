Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports PTGPS
Imports ADODB
Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl


#Region "Form Code"

    ' Added for MPSC 4308 
    ' Added for MPSC 4305

    ' Added for BMP 272

    ' Added for MPSC 4312

    ' Added for BMP 275

    ' Added GPS Info for MPSC 4311, 4476

#End Region


End Class
