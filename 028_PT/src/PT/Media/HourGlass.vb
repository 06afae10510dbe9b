' Shows the application-wide wait cursor for as long as an instance lives: the constructor
' switches it on and disposal switches it off, so a Using block can bracket a long operation.
' Enabled reads and writes Application.UseWaitCursor directly rather than keeping its own flag, so
' every instance shares one state and disposing any of them clears it for all.
Imports System
Imports System.Windows.Forms

Namespace PT.Media
Public Class HourGlass
    Implements IDisposable

    '-----------------------------------------------------------------------
    Private disposedValue As Boolean = False  'To detect redundant calls


    Public Declare Function SendMessage Lib "user32" ( _
                                    ByVal hWnd As Int32, _
                                ByVal msg As UInt32, _
                                ByVal wp As Int32, _
                                ByVal lp As Int32 _
                                    ) As Int32

    '-----------------------------------------------------------------------
    <DebuggerStepThrough()> _
    Public Sub New()
        Enabled = True
    End Sub

    '-----------------------------------------------------------------------
    Public Property Enabled() As Boolean
        <DebuggerStepThrough()> _
        Get
            Return Application.UseWaitCursor
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal value As Boolean)
            ' Returning when the value is unchanged keeps repeated sets from messaging the form
            ' again.
            If value = Application.UseWaitCursor Then Exit Property
            Application.UseWaitCursor = value
            Dim frm As Form = Form.ActiveForm
            ' The form is messaged only when one is active and its handle is not 1.
            If (Not frm Is Nothing) AndAlso (frm.Handle <> CType(1, IntPtr)) Then
                SendMessage(CInt(frm.Handle), 32, CInt(frm.Handle), 1)
            End If
        End Set
    End Property
    '-----------------------------------------------------------------------

    ' IDisposable
    <DebuggerStepThrough()> _
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Only the first Dispose turns the cursor off; later calls just set the flag again and do
        ' nothing else.
        If Not Me.disposedValue Then
            Enabled = False
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    <DebuggerStepThrough()> _
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

End Class
End Namespace
