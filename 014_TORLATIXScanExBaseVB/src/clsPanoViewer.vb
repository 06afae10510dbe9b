' Drives an external panorama viewer docked in a panel of the front view window. The constructor
' creates and docks the viewer, and Show sends a quoted parameter list built from the film file,
' the requested distance and the cached view fields, then keeps the window handle it returns.
' GetDistanceMM reads the viewer's current position back into those same cached fields, so the
' next Show sends that pose back. Public viewer calls return early, or with -1, False or 0, while
' IsCreated is false.
Option Explicit On
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports TORLATIX.Core

Public Class clsPanoViewer : Implements IDisposable
    Private m_oPanoViewer As TORLATIX.DrasaRia.PanoramoViewer_bi
    Private m_pHWndFrmFront As IntPtr
    Private m_pHWndPnlPano As IntPtr
    Private m_pHWnd As IntPtr
    Private m_sIPFFileName As String
    ''' <summary>
    ''' Cached view pose sent on each Show; GetDistanceMM overwrites all of these from the viewer,
    ''' and phi and BI can also be set through their properties. Zoom starts at 90.
    ''' </summary>
    Private m_iViewDistMM As Integer = 0
    Private m_iViewPhiDeg As Integer = 0
    Private m_iViewBIDeg As Integer = 0
    Private m_iViewPos1 As Integer = 0
    Private m_iViewZoomWDeg As Integer = 90
    Friend DECSEP As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

    Public ReadOnly Property IsCreated() As Boolean
        Get
            ' True only after CreateUse succeeded and before Dispose drops the viewer object; the
            ' handle alone is not enough, as Dispose leaves it set.
            Return (Not (m_pHWnd.Equals(IntPtr.Zero)) And Not (m_oPanoViewer Is Nothing))
        End Get
    End Property

    Public Property ViewPhiDeg() As Integer
        Get
            ViewPhiDeg = m_iViewPhiDeg
        End Get
        Set(ByVal iValue As Integer)
            m_iViewPhiDeg = iValue
        End Set
    End Property

    Public Property ViewBIDeg() As Integer
        Get
            ViewBIDeg = m_iViewBIDeg
        End Get
        Set(ByVal iValue As Integer)
            m_iViewBIDeg = iValue
        End Set
    End Property


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the viewer for the front view window, drawing in its panorama panel, on the film
    ''' sIPFFileName. The panel's handle stands for the viewer window until Show returns its own.
    ''' </summary>
    Public Sub New(ByVal hWndFrmFront As IntPtr, ByVal hWndPnlPano As IntPtr, ByVal sIPFFileName As String)
        m_pHWndFrmFront = hWndFrmFront
        m_pHWndPnlPano = hWndPnlPano
        m_sIPFFileName = sIPFFileName
        m_oPanoViewer = New TORLATIX.DrasaRia.PanoramoViewer_biInside()
        ' On failure m_pHWnd stays zero, so IsCreated is false and every later viewer call on this
        ' instance is skipped.
        If m_oPanoViewer.CreateUse(hWndFrmFront.ToInt32(), "") Then
            m_oPanoViewer.SetParent(hWndFrmFront.ToInt32(), hWndPnlPano.ToInt32())
            m_pHWnd = hWndPnlPano
        End If
    End Sub

    Public Sub Show(ByVal bDoShow As Boolean, ByVal iDistMM As Integer)
        Log("Show", ">")

        ' Static locals in an instance method live per instance and remember what was last handed
        ' to the viewer; Int32.MinValue marks nothing shown, so the first request is never
        ' skipped.
        Static iShownDistMM As Integer = Int32.MinValue
        Static iShownPhiDeg As Integer = Int32.MinValue
        Static iShownBIDeg As Integer = Int32.MinValue

        If Not IsCreated Then
            Exit Sub
        End If

        ' A repeated show request with unchanged distance, phi and BI is skipped. Hide requests
        ' always go through, and so does the next show request after one.
        If bDoShow And iShownDistMM = iDistMM And iShownPhiDeg = m_iViewPhiDeg And iShownBIDeg = m_iViewBIDeg Then
            Log("Show", "<")
            Exit Sub
        End If

        ' Seven quoted, comma-separated fields: an empty one, the file, distance in metres, pos1,
        ' phi, BI and zoom. For iDistMM 12345 and default fields this gives
        ' "","file","12.345","0","0","0","90", the metres formatted in the current culture.
        Dim sParams As String _
            = """" & "" & """,""" & m_sIPFFileName & """,""" & (CType(iDistMM / 1000, Single)).ToString & """,""" _
            & m_iViewPos1.ToString & """,""" _
            & m_iViewPhiDeg.ToString & """,""" & m_iViewBIDeg.ToString & """,""" & _
            m_iViewZoomWDeg.ToString & """"
        Try
            ' The viewer's return value replaces the panel handle kept by the constructor, on hide
            ' requests as well.
            m_pHWnd = New IntPtr(m_oPanoViewer.Show(m_pHWndFrmFront.ToInt32(), bDoShow, sParams))
            iShownDistMM = If(bDoShow, iDistMM, Int32.MinValue)
            iShownPhiDeg = m_iViewPhiDeg
            iShownBIDeg = m_iViewBIDeg
            Log("Show", "<Params: " & sParams)
        Catch ex As Exception
            clsLogging.WriteMsg(clsLogging.enmMsgTypes.ERR, clsCore.enmClassTypes.CD, _
                "clsPanoViewer", "Show", ex.ToString)
        End Try
    End Sub

    Public Sub Resize()
        If Not IsCreated = True Then Exit Sub
        Log("Resize", ">")
        m_oPanoViewer.ParentResized()
        Log("Resize", "<")
    End Sub

    Public Sub SetGammaCorr(fGamma As Single)
        If Not IsCreated Then Exit Sub
        m_oPanoViewer.SetGammaCorr(fGamma)
    End Sub

    Public Sub Settings()
        If Not IsCreated Then Exit Sub
        Log("Settings", ">")
        m_oPanoViewer.Settings()
        Log("Settings", "<")
    End Sub

    Public Function HasPointCloud() As Boolean
        HasPointCloud = False
        If Not IsCreated Then Exit Function

        HasPointCloud = m_oPanoViewer.HasPointCloud()
    End Function

    Public Sub Show3D(bDoShow As Boolean)
        If Not IsCreated Then Exit Sub
        If Not m_oPanoViewer.HasPointCloud() Then Exit Sub

        ' Show3D passes 1 to Measure3D to show and 0 to hide; nothing happens without a point
        ' cloud.
        If bDoShow Then
            m_oPanoViewer.Measure3D(1)
        Else
            m_oPanoViewer.Measure3D(0)
        End If
    End Sub

    Public Sub Edit3D(bDoEdit As Boolean)
        If Not IsCreated Then Exit Sub
        If Not m_oPanoViewer.HasPointCloud() Then Exit Sub

        Log("Edit3D", ">")
        ' Entering edit goes through 0 before 3, and leaving it goes through 0 before 1, the value
        ' Show3D uses for showing, so each switch starts from 0.
        If bDoEdit Then
            m_oPanoViewer.Measure3D(0)
            m_oPanoViewer.Measure3D(3)
        Else
            m_oPanoViewer.Measure3D(0)
            m_oPanoViewer.Measure3D(1)
        End If
        Log("Edit3D", "<")
    End Sub

    Public Function GetDistanceMM() As Integer
        ' Returns 0 when the viewer is missing or the position cannot be read.
        GetDistanceMM = Nothing
        If Not IsCreated Then Exit Function

        Log("GetPosition", ">")
        Dim s As String
        Dim sArr() As String
        Try
            s = m_oPanoViewer.GetPosition()
            ' Expects at least five ';'-separated fields, a first field of 12.345 metres becoming
            ' 12345 mm. If a later field is missing or not numeric, the exception is logged and
            ' fields parsed before it keep their new values.
            sArr = s.Split(";"c)
            '<DistM;Pos1;ViewDir;BI;ViewZoomW/deg
            m_iViewDistMM = CType(clsNum.ToSng(sArr(0)) * 1000, Int32)
            m_iViewPos1 = CInt(sArr(1))
            m_iViewPhiDeg = CInt(sArr(2))
            m_iViewBIDeg = CInt(sArr(3))
            m_iViewZoomWDeg = CInt(sArr(4))
            Log("GetPosition", "<DistMM:" & m_iViewDistMM & ", Phi:" & m_iViewPhiDeg.ToString _
                & ", BI:" & m_iViewBIDeg)
            GetDistanceMM = m_iViewDistMM
        Catch ex As Exception
            clsLogging.WriteMsg(clsLogging.enmMsgTypes.ERR, clsCore.enmClassTypes.CD, _
                "clsPanoViewer", "<GetDistanceMM", ex.ToString)
        End Try
    End Function

    Public Function GetServerMinMenuID() As Integer
        If Not IsCreated Then Return -1
        Log("GetServerMinMenuID", ">")
        GetServerMinMenuID = m_oPanoViewer.GetServerMinMenuID
    End Function

    Public Sub SendMenuCommand(mnuID As Integer)
        If Not IsCreated Then Exit Sub
        Log("SendMenuCommand", ">")
        m_oPanoViewer.SendMenuCommand(mnuID)
        Log("SendMenuCommand", "<")
    End Sub

    Public Function DigPicture(sBMPPathFilename As String) As Boolean
        If Not IsCreated Then Exit Function
        Log("DigPicture", ">")
        Return (m_oPanoViewer.DigPicture("", sBMPPathFilename, ""))
    End Function


#Region " Dispose "
    Public Sub Dispose() Implements IDisposable.Dispose
        Log("Dispose", "<")
        ' Cleanup runs only if a handle was ever set; the viewer is hidden first, and the menu
        ' restore and FreeUse each have their own Try so one failing does not stop the other.
        If Not m_pHWnd.Equals(IntPtr.Zero) Then
            Me.Show(False, 0)
            Try
                m_oPanoViewer.RestoreDefaultMenu()
            Catch ex1 As Exception
                Log("Dispose", ex1.ToString)
            End Try
            Try
                m_oPanoViewer.FreeUse(m_pHWndFrmFront.ToInt32())
            Catch ex2 As Exception
                Log("Dispose", ex2.ToString)
            End Try
            m_oPanoViewer = Nothing
        End If
        Log("Dispose", "<")
    End Sub
#End Region

    Private Sub Log(ByVal proc As String, ByVal msg As String)
        If clsLogging.IsMsgEnabled(clsLogging.enmMsgTypes.DETAIL, _
            clsCore.enmClassTypes.CD) Then
            clsLogging.WriteMsg(clsLogging.enmMsgTypes.DETAIL, _
                clsCore.enmClassTypes.CD, "clsPanoViewer", proc, msg)
        End If
    End Sub

End Class
