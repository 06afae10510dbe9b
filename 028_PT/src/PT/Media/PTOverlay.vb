Imports DirectShowLib

Namespace PT.Media
<ComClass(PTOverlay.ClassId, PTOverlay.InterfaceId, PTOverlay.EventsId)> _
Public Class PTOverlay
    Implements IDisposable

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "42875be9-331f-4c96-aece-4bf41af2ec9b"
    Public Const InterfaceId As String = "87441e54-4c13-4b23-8fb9-bca8992b3d38"
    Public Const EventsId As String = "72f1845f-4dac-499a-a5c9-2a8d929dbf00"
#End Region

    Private miOverlay As IBaseFilter             ' iMixer filter
    ''' <summary>
    ''' The setter overwrites the filter without releasing the previous one. After Dispose this
    ''' returns Nothing until it is set again.
    ''' </summary>
    Friend Property OverlayFilter As IBaseFilter
        Get
            Return miOverlay
        End Get
        Set(value As IBaseFilter)
            miOverlay = value
        End Set
    End Property

    Friend Sub New()
        miOverlay = Nothing
    End Sub

    ' the actual disposal code
    Private Sub FreeResources(ByVal Managed As Boolean)
        ' Any exception in either branch is swallowed here, so cleanup never throws.
        Try
            If Managed = True Then
                ' Clean up managed objects
            Else
                ' Clean up unmanaged objects
                miOverlay = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The unmanaged branch of FreeResources runs whether or not disposing is True, and it is the
    ''' one that drops the filter reference. The managed branch does nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' This guard makes repeated Dispose calls do nothing once disposedValue is set below.
        If Not Me.disposedValue Then
            If disposing Then
                ' Free any other managed objects here.
                FreeResources(True)
            End If

            ' Free any unmanaged objects here.
            FreeResources(False)
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
#Region " IDisposable Support "
    ' Dispose() is called by the user.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private disposedValue As Boolean ' To detect redundant calls


End Class
End Namespace
