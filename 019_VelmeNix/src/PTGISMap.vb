' Exposes one GISMap form to COM clients so they can show or hide it, read and write its file and
' header settings, and receive its LoadInfo notifications. The constructor creates the form, and
' every member then works through that one shared reference. Most accessors swallow exceptions and
' fall back to an empty string, False or no action, so once the form is gone callers get defaults
' instead of errors. Showing the form makes it topmost and starts a timer that clears TopMost on
' the form's own thread, so the map comes to the front only briefly. Disposing, or the form
' disposing itself, clears the reference, and FormLoaded then reports False.
Imports System

Imports System.Runtime.InteropServices

<ComClass( _
    PTGISMap.ClassId, PTGISMap.InterfaceId, _
    PTGISMap.EventsId)> _
Public Class PTGISMap
    Implements IDisposable

    ''' <summary>
    ''' These three GUIDs fix the COM identities of the class, its interface and its event
    ''' interface; changing any of them breaks clients registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "ADF1238A-3C6E-43B9-A522-C7C72EBC9378"
    Public Const InterfaceId As String = "39F4E47A-FAAD-47C5-AAE3-E707797A8844"
    Public Const EventsId As String = "7CC8352D-55BE-4CE9-AA3A-3115D75C9189"

    Public Event LoadInfo(ByVal Index As Integer)

    '--- GIS form
    Private WithEvents mfrmMap As GISMap = Nothing

    '--- Timer to Focus GIS form when called
    Private WithEvents mtmrFocus As System.Timers.Timer = New System.Timers.Timer(3000)

    ''' <summary>
    ''' Matches the Elapsed handler's signature so that handler can re-post itself to the form's UI
    ''' thread through BeginInvoke.
    ''' </summary>
    Private Delegate Sub ElapsedDelegate(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

    Public Sub New()

        '--- Initialize form
        mfrmMap = New GISMap

    End Sub

    Public Sub ShowGISMap()

        Try

            ' Restored first, because Show alone leaves a minimized window minimized.
            If mfrmMap.WindowState = FormWindowState.Minimized Then
                mfrmMap.WindowState = FormWindowState.Normal
            End If
            mfrmMap.Show()
            mfrmMap.TopMost = True
            ' After the timer's 3000 ms interval, mtmrFocus_Elapsed clears TopMost, so the form
            ' stays above other windows for about three seconds.
            mtmrFocus.Start()

        Catch ex As Exception

        End Try

    End Sub

    Public Sub HideGISMap()

        Try
            mfrmMap.Hide()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Maps the active ArcGIS runtime's product code to a label, and any other code to "None:
    ''' Initialize"; any exception, including one from reading the runtime, returns "Error".
    ''' </summary>
    Public ReadOnly Property LicenseAvailability(ByVal Options As Integer) As String
        Get


            Try
                Dim strLicenseAvailability As String
                strLicenseAvailability = "Product: "

                Select Case ESRI.ArcGIS.RuntimeManager.ActiveRuntime.Product
                    Case ESRI.ArcGIS.ProductCode.ArcView
                        strLicenseAvailability = strLicenseAvailability & "ArcView: Initalized"
                    Case ESRI.ArcGIS.ProductCode.EngineOrDesktop
                        strLicenseAvailability = strLicenseAvailability & "ArcGISEngine: Initalized"
                    Case Else
                        strLicenseAvailability = strLicenseAvailability & "None: Initialize"
                End Select

                Return strLicenseAvailability

            Catch ex As Exception
                Return "Error"
            End Try

        End Get
    End Property

    Public ReadOnly Property FormLoaded() As Boolean
        Get
            ' Becomes False after Dispose or after the form's own Disposed event, since both set
            ' the reference to Nothing.
            Return Not mfrmMap Is Nothing
        End Get
    End Property

    Public Property MXDFile() As String
        Get
            Try
                ' If the form has been released, the null reference throws here and the getter
                ' returns "" instead; the other wrapped properties follow the same pattern.
                Return mfrmMap.MXDFile
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                mfrmMap.MXDFile = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property Customer() As String
        Get
            Try
                Return mfrmMap.Customer
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                mfrmMap.Customer = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property PTFile() As String
        Get
            Try
                Return mfrmMap.PTFile
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                mfrmMap.PTFile = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property HeaderReady() As Boolean
        Get
            Try
                Return mfrmMap.HeaderReady
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                mfrmMap.HeaderReady = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public ReadOnly Property Info() As String()
        Get
            ' Builds a new array from the form's Info; unlike the other accessors it has no Try,
            ' so any exception reaches the caller.
            Return mfrmMap.Info.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread. The handler stops the timer and,
    ''' when it is off the UI thread, re-posts itself with BeginInvoke, so the second call finds
    ''' InvokeRequired False and clears TopMost on the form's thread.
    ''' </summary>
    Private Sub mtmrFocus_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mtmrFocus.Elapsed

        Try

            mtmrFocus.Stop()

            If Not mfrmMap Is Nothing Then
                If mfrmMap.InvokeRequired Then
                    mfrmMap.BeginInvoke(New ElapsedDelegate(AddressOf mtmrFocus_Elapsed), sender, e)
                Else
                    mfrmMap.TopMost = False

                End If
            End If

        Catch ex As Exception

        Finally
            ' Stopping again in Finally keeps the timer from firing repeatedly even when an
            ' exception skips the earlier Stop.
            mtmrFocus.Stop()
        End Try

    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' disposedValue turns repeated calls into no-ops; the form is disposed only when disposing is
    ''' True, that is, on an explicit Dispose.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                If Not mfrmMap Is Nothing Then
                    mfrmMap.Dispose()
                End If

                mfrmMap = Nothing
            End If

        End If
        Me.disposedValue = True
    End Sub
#End Region

    ''' <summary>
    ''' Lets the wrapper notice when the form is disposed on its own, so later accessors return
    ''' defaults.
    ''' </summary>
    Private Sub mfrmMap_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mfrmMap.Disposed

        mfrmMap = Nothing

    End Sub

    ''' <summary>
    ''' Passes the form's LoadInfo index on to COM subscribers unchanged.
    ''' </summary>
    Private Sub mfrmMap_LoadInfo(ByVal Index As Integer) Handles mfrmMap.LoadInfo

        RaiseEvent LoadInfo(Index)

    End Sub

End Class
