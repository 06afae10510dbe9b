Imports System.Windows.Forms

' Global namespace: 025's RenviDexCtl (empty root namespace) calls it unqualified too.
Namespace Global

    ''' <summary>
    ''' Helpers for user controls that are hosted as ActiveX controls (MACPHeader here, RenviDexCtl in
    ''' 025): OLE colours, and the focus and validation events a host expects from the contained controls.
    ''' </summary>
    Public NotInheritable Class ActiveXControlHelpers

        Private Sub New()
        End Sub

        ''' <summary>The OLE colour (0x00BBGGRR, or a system colour) of a .NET colour.</summary>
        Public Shared Function GetOleColorFromColor(ByVal inColor As System.Drawing.Color) As Integer
            Return System.Drawing.ColorTranslator.ToOle(inColor)
        End Function

        ''' <summary>The .NET colour of an OLE colour.</summary>
        Public Shared Function GetColorFromOleColor(ByVal oleColor As Integer) As System.Drawing.Color
            Return System.Drawing.ColorTranslator.FromOle(oleColor)
        End Function

        ''' <summary>
        ''' Called when the control loses the focus. An ActiveX host learns of it through the control's OLE
        ''' site; there is no COM here, and a Windows Forms host follows the focus by itself, so there is
        ''' nobody else to tell.
        ''' </summary>
        Public Shared Sub HandleFocus(ByVal f As UserControl)
        End Sub

        ''' <summary>
        ''' Hands the LostFocus of the control and of every control inside it (also those added later) to
        ''' the handler, which raises the user control's own Leave and Validating events.
        ''' </summary>
        Public Shared Sub WireUpHandlers(ByVal ctl As Control, ByVal ValidationHandler As EventHandler)
            If ctl Is Nothing Then Return
            AddHandler ctl.LostFocus, ValidationHandler
            AddHandler ctl.ControlAdded, Sub(sender As Object, e As ControlEventArgs) WireUpHandlers(e.Control, ValidationHandler)
            For Each child As Control In ctl.Controls
                WireUpHandlers(child, ValidationHandler)
            Next
        End Sub

    End Class

End Namespace
