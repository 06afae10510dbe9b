' Describes a point on a cylindrical surface by distance along it, clock hour around it, unfolded
' arc length and radius. ClockH and UnfoldMM are kept in step, each setter recomputing the other
' from the shared startH and maxUnfoldMM, so those must be set before positions are built;
' changing them later does not update existing positions. Vec3D turns the pose into a 3D point via
' GetDegrees, and the string helpers format it for display.
Option Explicit On
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports TORLATIX.Core


Public Structure sSSPos
    Private _distMM As Int32
    Private _clockH As Single
    Private _unfoldMM As Int32
    Private _radiusMM As Int32

    ''' <summary>
    ''' Shared by every instance: startH is the hour at unfold 0, maxUnfoldMM the unfold length of a
    ''' full 12 hours, and maxRadiusMM the radius taken when a negative one is given.
    ''' </summary>
    Public Shared startH As Single
    Public Shared maxUnfoldMM As Int32
    Public Shared maxRadiusMM As Int32

    Public Sub New(ByVal fDistanceM As Single, ByVal fClockHour As Single, _
                   Optional iRadiusMM As Int32 = -1)
        _distMM = CType(fDistanceM * 1000, Int32)
        Me.ClockH = fClockHour
        Me.RadiusMM = iRadiusMM
        Exit Sub
    End Sub

    Public Sub New(ByVal iDistanceMM As Int32, ByVal iUnfoldMM As Int32, _
                   Optional iRadiusMM As Int32 = -1)
        _distMM = iDistanceMM
        Me.UnfoldMM = iUnfoldMM
        Me.RadiusMM = iRadiusMM
        Exit Sub
    End Sub

    Public Property DistMM() As Int32
        Get
            Return _distMM
        End Get
        Set(ByVal iValue As Int32)
            _distMM = iValue
        End Set
    End Property

    Public Property ClockH() As Single
        Get
            Return _clockH
        End Get
        Set(ByVal fValue As Single)
            _clockH = fValue
            ' Only one turn is added: -1 becomes 11 and 0 becomes 12, while values above 12 are
            ' kept.
            If (_clockH <= 0) Then _clockH = _clockH + 12
            ' With maxUnfoldMM 1000 and startH 6, hour 9 gives 250 and hour 3 gives -250, so hours
            ' before startH unfold negative.
            _unfoldMM = CType(maxUnfoldMM * ((_clockH - sSSPos.startH) / 12), Int32)
        End Set
    End Property

    Public ReadOnly Property AngleDEG() As Single
        Get
            Return CType(modGlobal.ClockH2AngleDEG(_clockH), Single)
        End Get
    End Property

    Public ReadOnly Property AngleRAD() As Single
        Get
            Return CType(modGlobal.ClockH2AngleRAD(_clockH), Single)
        End Get
    End Property

    Public Property RadiusMM() As Int32
        Get
            Return _radiusMM
        End Get
        Set(ByVal iValue As Int32)
            ' Negative radii, such as the default -1, take maxRadiusMM, and 0 becomes 1.
            If (iValue >= 0) Then
                If (iValue = 0) Then
                    iValue = 1
                End If
                _radiusMM = iValue
            Else
                _radiusMM = sSSPos.maxRadiusMM
            End If

        End Set
    End Property

    Public Property UnfoldMM() As Int32
        Get
            Return _unfoldMM
        End Get
        Set(ByVal iValue As Int32)
            _unfoldMM = iValue
            ' Inverse of the ClockH setter without wrapping: unfold 250 with maxUnfoldMM 1000 and
            ' startH 6 gives hour 9, and large unfolds give hours above 12, which the formatters
            ' reduce.
            _clockH = CType(_unfoldMM / maxUnfoldMM * 12, Single) + sSSPos.startH
        End Set
    End Property

    <CLSCompliant(False)> Public Property Vec3D() As clsVec3
        Get
            Dim vec3 As New clsVec3
            Dim fPCxy As Single
            ' Hour 6 gives 270 degrees, so x = 0 and y = -radius; hour 3 gives 0 degrees and x =
            ' radius.
            fPCxy = GetDegrees()
            vec3.x = _radiusMM * CSng(Math.Cos(fPCxy * (Math.PI / 180)))    'float X in mm
            vec3.y = _radiusMM * CSng(Math.Sin(fPCxy * (Math.PI / 180)))    'float Y in mm
            vec3.z = _distMM
            Return vec3
        End Get
        Set(ByVal value As clsVec3)
            Dim fRad As Single
            _distMM = CType(value.z, Int32)
            _radiusMM = CType(Math.Sqrt(value.x * value.x + value.y * value.y), Int32)
            If _radiusMM <= 0 Then _radiusMM = 1
            fRad = Math.Atan2(value.y, value.x)
            ' Inverse of GetDegrees: x = radius, y = 0 gives (21 - 6) Mod 12 = 3, and y = -radius
            ' gives 18 Mod 12 = 6; a result of 0 becomes 12 in the ClockH setter.
            Me.ClockH = CType((21 - (fRad + Math.PI) * 6 / Math.PI) Mod 12, Single)
        End Set
    End Property

    Public ReadOnly Property ToWinCanString() As String
        Get
            ' Rounds the hour to the nearest whole, .5 going to the even neighbour, and folds 13
            ' to 24 back to 1 to 12; the distance uses the current culture's separator.
            Dim iClockH As Integer = CType(ClockH, Integer)
            If iClockH > 12 Then
                iClockH -= 12
            End If
            Return (Me.DistMM / 1000.0).ToString("0.00") & ";" & iClockH.ToString
        End Get
    End Property

    Public Sub SetPos(ByVal iDistMM As Int32, ByVal fClockH As Single, _
                      ByVal iRadiusMM As Int32)
        _distMM = iDistMM
        Me.ClockH = fClockH
        Me.RadiusMM = iRadiusMM
    End Sub

    Public Sub SetPos(ByVal iDistMM As Int32, ByVal iUnfoldMM As Int32, _
                      ByVal iRadiusMM As Int32)
        _distMM = iDistMM
        Me.UnfoldMM = iUnfoldMM
        Me.RadiusMM = iRadiusMM
    End Sub

    Public Sub ClampDist(ByVal minDistMM As Int32, ByVal maxDistMM As Int32)
        If _distMM < minDistMM Then
            _distMM = minDistMM
        ElseIf _distMM > maxDistMM Then
            _distMM = maxDistMM
        End If
    End Sub

    Public Function GetString(ByVal unitIsMetric As Boolean, ByVal invertDistMM As Int32) As String
        Dim iClockH As Integer = CType(ClockH, Integer)
        If iClockH > 12 Then
            iClockH -= 12
        End If

        If unitIsMetric Then
            ' An invertDistMM of 0 shows the distance as stored; any other value shows it measured
            ' back from that length, e.g. 100000 and 12345 give 87.655 m.
            If invertDistMM = 0 Then
                Return (Me.DistMM / 1000.0).ToString("0.000").Replace(".", clsGbz.DECSEP) _
                   & " m, " & iClockH.ToString & " h"
            Else
                Return ((invertDistMM - Me.DistMM) / 1000.0).ToString("0.000").Replace(".", clsGbz.DECSEP) _
                   & " m, " & iClockH.ToString & "h"
            End If
        Else
            If invertDistMM = 0 Then
                Return (clsUC.mmToft(Me.DistMM)).ToString("0.00").Replace(".", clsGbz.DECSEP) _
                   & "', " & iClockH.ToString & " h"
            Else
                Return (clsUC.mmToft(invertDistMM - Me.DistMM)).ToString("0.00").Replace(".", clsGbz.DECSEP) _
                   & "', " & iClockH.ToString & " h"
            End If
        End If
    End Function

    Public Function GetDistString(ByVal unitIsMetric As Boolean, ByVal invertDistMM As Int32) As String
        If unitIsMetric Then
            ' Always subtracts, so invertDistMM 0 yields the negated distance, e.g. -12.34 m for
            ' 12340.
            Return ((invertDistMM - Me.DistMM) / 1000.0).ToString("0.00").Replace(".", clsGbz.DECSEP) _
               & " m"
        Else
            Return (clsUC.mmToft(invertDistMM - Me.DistMM)).ToString("0.00").Replace(".", clsGbz.DECSEP) _
               & "'"
        End If
    End Function


    Public Function GetDegrees() As Single
        'returns the position in degrees from the ClockH
        'remember: everything is counterclockwise

        Dim iDegrees As Int32
        Dim fClockH As Single

        fClockH = Me.ClockH
        If fClockH > 12 Then fClockH = fClockH - 12
        Dim fPart As Single
        Const iRotAngle As Int32 = 90 '-> Pano starts at 6 o'clock
        fPart = fClockH / 12
        ' Runs counterclockwise with 12 o'clock at 90: hour 3 gives 0, 6 gives 270, 9 gives 180,
        ' rounded to whole degrees.
        iDegrees = 360 - CType(fPart * 360, Int32) + iRotAngle
        Return CType(iDegrees Mod 360, Single)
    End Function

    Public Function Length2DToPos(ByVal pos As sSSPos) As Single
        Dim l1, l2 As Single
        l1 = _distMM - pos.DistMM
        l1 = l1 * l1
        l2 = _unfoldMM - pos.UnfoldMM
        l2 = l2 * l2
        Return CType(Math.Sqrt(l1 + l2), Single)
    End Function

    Public Function Length3DToPos(ByVal pos As sSSPos) As Single
        Dim v As clsVec3 = clsVec3.Subtract(Me.Vec3D, pos.Vec3D)
        Return CType(v.Length(), Single)
    End Function

    Public Overrides Function ToString() As String
        Return "DistMM:" & _distMM.ToString & _
           ", ClockH:" & _clockH.ToString("0.0") & _
           ", RadiusMM:" & _radiusMM.ToString
    End Function

End Structure
