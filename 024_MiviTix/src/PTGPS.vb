' Formats GPS latitudes, longitudes and elevations as display strings, taking decimal places and
' units from the GPSDevice passed in or, when none is passed, from values under
' HKLM\SOFTWARE\Mirelia Technologies\PTGPS. GPSFormat writes angles as decimal degrees,
' degrees-minutes-seconds or degrees with decimal minutes, then adds a sign or a compass letter.
' For elevation, GPSFormat multiplies by 3.2808399 (feet per meter) when feet are chosen, and
' InvertGPSElevationFormat divides by it to go back. Both functions send runtime errors to a
' message box offering abort, retry or ignore.
Option Strict On
Option Explicit On

Imports Microsoft.Win32
Friend Class PTGPS

    Public Enum CoordType
        ctLatitude = 0
        ctLongitude = 1
        ctElevation = 2
    End Enum

    ''' <summary>
    ''' Truncates toward zero, e.g. 12.75 becomes 12. On error it shows the message
    ''' and returns 0.
    ''' </summary>
    Private Shared Function roundDown(ByVal dblValue As Double) As Double
        On Error GoTo Err_Handler

        roundDown = Math.Truncate(dblValue)

        Exit Function

Err_Handler:

        MsgBox(Err.Description, MsgBoxStyle.Information, "Round Down")
    End Function

    ''' <summary>
    ''' Takes a value in the configured linear unit and returns it in meters as text, e.g. 328.08399
    ''' with feet chosen becomes 100 before formatting; a unit that matches neither case returns an
    ''' empty string.
    ''' </summary>
    Friend Shared Function InvertGPSElevationFormat(ByVal CoordInDD As Double, _
           Optional ByVal Device As GPSDevice = Nothing) As String

        On Error GoTo Err_Handler

        Dim strReturnCoord As String

        Dim intPointPadding As Integer
        Dim intDirUnit As Integer
        Dim intLinUnit As Integer
        Dim intAngUnit As Integer
        Dim intPointPos As Integer

        Dim intDeg, intMin As Integer
        Dim intSec, intdd As Single

        Dim strPointPadding As String
        Dim strPadding As String

        Dim strPosValue As String

        strPosValue = ""
        strReturnCoord = ""

        intDeg = 0
        intMin = 0
        intSec = 0
        intdd = 0
        intAngUnit = 0

        strPadding = ""

        If Not Device Is Nothing Then
            strPosValue = Device.DecimalPlaces.ToString
        Else
            strPosValue = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS\", "GPSDecimalPlaces", 0))
        End If

        ' Registry.GetValue returns Nothing when the key is missing, which CStr turns into "",
        ' giving 5 places; a missing value name in an existing key gives the default 0 instead.
        If strPosValue = "" Then
            intPointPadding = 5
        Else
            intPointPadding = CInt(Val(strPosValue))
        End If

        ' Builds a pattern of optional digits, e.g. 3 places gives "#.###", so 12.5 prints as 12.5
        ' without trailing zeros.
        strPointPadding = New String("#"c, intPointPadding)
        strPadding = "#." & strPointPadding

        If Not Device Is Nothing Then
            intLinUnit = CInt(Device.LinearUnits)
        Else
            intLinUnit = CInt(Registry.GetValue( _
              "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS\", _
             "GPSAltitudeUnits", 0))
        End If

        Select Case intLinUnit

            Case GPSDevice.Linear_Units.luFeet
                strReturnCoord = Format$(CoordInDD / 3.2808399, strPadding)
            Case GPSDevice.Linear_Units.luMeters
                strReturnCoord = Format$(CoordInDD, strPadding)

        End Select

        InvertGPSElevationFormat = strReturnCoord

        Exit Function

Err_Handler:
        Select Case Err.Number
            ' Number 0 means no error is pending, so nothing is shown.
            Case 0

            Case Else
                Select Case MsgBox("Error " & Err.Number & ": " & Err.Description & _
                 vbCrLf & "in InvertGPSElevationFormat." & _
                 vbCrLf & "The error occured at line: " & CStr(Erl), _
                 MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical, "Error")

                    Case MsgBoxResult.Abort
                        Exit Function
                    ' Retry runs the failing statement again and Ignore carries on at the next
                    ' one; Abort leaves with whatever return value has been assigned so far.
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Ignore
                        Resume Next
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Meas picks the branch: latitude and longitude go through angular and directional units,
    ''' while any other value is treated as an elevation in meters.
    ''' </summary>
    Friend Shared Function GPSFormat(ByVal CoordInDD As Double, ByVal Meas As CoordType, _
          Optional ByVal Device As GPSDevice = Nothing) As String
        On Error GoTo Err_Handler
        Dim strReturnCoord As String
        Dim intPointPadding As Integer
        Dim intDirUnit As Integer
        Dim intLinUnit As Integer
        Dim intAngUnit As Integer
        Dim intPointPos As Integer
        Dim intDeg, intMin As Integer
        Dim intSec, intdd As Single
        Dim strPointPadding As String
        Dim strPadding As String
        Dim strPosValue As String

        strPosValue = ""
        strReturnCoord = ""
        intDeg = 0
        intMin = 0
        intSec = 0
        intdd = 0
        intAngUnit = 0
        strPadding = ""

        If Not Device Is Nothing Then
            strPosValue = Device.DecimalPlaces.ToString
        Else
103:        strPosValue = CStr(Registry.GetValue( _
              "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS\", _
              "GPSDecimalPlaces", 0))
        End If


104:    If strPosValue = "" Then
105:        intPointPadding = 5
        Else
106:        intPointPadding = CInt(Val(strPosValue))
        End If

107:    strPointPadding = New String("#"c, intPointPadding)
        strPadding = "#." & strPointPadding

108:    If Meas = CoordType.ctLatitude Or Meas = CoordType.ctLongitude Then
            If Not Device Is Nothing Then
                intAngUnit = CInt(Device.AngularUnits)
            Else
109:            intAngUnit = CInt(Registry.GetValue( _
                  "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS\", _
                 "GPSAngularUnits", 0))
            End If

110:        Select Case intAngUnit

                ' Decimal degrees keep the sign of CoordInDD inside the formatted number, so the
                ' directional step below adds no minus here.
                Case GPSDevice.Angular_Units.auDecimalDegrees
111:                strReturnCoord = Format$(CoordInDD, strPadding) & "°"
112:
                ' Works on the absolute value, e.g. 12.5125 gives 12 degrees, 0.5125*60 = 30.75 so
                ' 30 minutes, and 0.75*60 = 45 seconds, printed as 12° 30' 45".
                Case GPSDevice.Angular_Units.auDMS
113:                intDeg = CInt(roundDown(Math.Abs(CoordInDD)))
114:                intMin = CInt(roundDown((Math.Abs(CoordInDD) - intDeg) * 60))

                    ' Seconds are rounded by formatting with the pattern and parsing the text
                    ' back; a result that isn't numeric becomes 0 so that CSng does not fail.
                    If Not IsNumeric(Format$((((Math.Abs(CoordInDD) - intDeg) * 60) - intMin) * 60, strPadding)) Then
                        intSec = 0
                    Else
115:                    intSec = CSng(Format$((((Math.Abs(CoordInDD) - intDeg) * 60) - intMin) * 60, strPadding))
                    End If
116:                strReturnCoord = intDeg & "° " & intMin & "' " & intSec & """"
117:
                ' Same absolute split but keeps fractional minutes, e.g. 12.5125 gives 12° 30.75'.
                Case GPSDevice.Angular_Units.auDDMM_MMMMM
118:                intDeg = CInt(roundDown(Math.Abs(CoordInDD)))
119:                If Not IsNumeric(Format$((Math.Abs(CoordInDD) - intDeg) * 60, strPadding)) Then
                        intdd = 0
                    Else
                        intdd = CSng(Format$((Math.Abs(CoordInDD) - intDeg) * 60, strPadding))
                    End If
120:                strReturnCoord = intDeg & "° " & intdd & "'"
            End Select

            If Not Device Is Nothing Then
                intDirUnit = CInt(Device.DirectionalUnits)
            Else
121:            intDirUnit = CInt(Registry.GetValue( _
                      "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS\", _
                     "GPSDirectionalUnits", 0))
            End If

122:        Select Case intDirUnit
                ' Zero and positive values get "+" in every angular mode; negative ones get "-"
                ' only for the two modes built from the absolute value.
                Case GPSDevice.Directional_Units.duPlusMinus

123:                If CoordInDD >= 0 Then
124:                    strReturnCoord = "+" & strReturnCoord
                    ElseIf intAngUnit = GPSDevice.Angular_Units.auDMS Or intAngUnit = GPSDevice.Angular_Units.auDDMM_MMMMM Then
                        strReturnCoord = "-" & strReturnCoord
                    End If
125:
                ' The suffix depends on the sign and on Meas, so zero counts as N or E, while
                ' negative values get S or W.
                Case GPSDevice.Directional_Units.duNSEW
126:                If CoordInDD >= 0 Then
127:                    If Meas = CoordType.ctLatitude Then
128:                        strReturnCoord = strReturnCoord & " N"
                        Else
129:                        strReturnCoord = strReturnCoord & " E"
                        End If
                    Else
130:                    If Meas = CoordType.ctLatitude Then
131:                        strReturnCoord = strReturnCoord & " S"
                        Else
132:                        strReturnCoord = strReturnCoord & " W"
                        End If
                    End If
            End Select

        Else
            If Not Device Is Nothing Then
                intLinUnit = CInt(Device.LinearUnits)
            Else
133:            intLinUnit = CInt(Registry.GetValue( _
                  "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS\", _
                 "GPSAltitudeUnits", 0))
            End If

134:        Select Case intLinUnit
                ' Converts meters to feet, e.g. 100 m becomes 328.08399, and 2 places then give
                ' 328.08.
                Case GPSDevice.Linear_Units.luFeet
135:                strReturnCoord = Format$(CoordInDD * 3.2808399, strPadding)
136:
                Case GPSDevice.Linear_Units.luMeters
137:                strReturnCoord = Format$(CoordInDD, strPadding)
            End Select
        End If

138:    GPSFormat = strReturnCoord

        ' Leaves before the handler so that a normal run does not fall into it.
        Exit Function

Err_Handler:
        Select Case Err.Number
            Case 0

            Case Else
                ' Erl gives the last numeric label reached before the error, which helps locate
                ' the failing step.
                Select Case MsgBox("Error " & Err.Number & ": " & Err.Description & _
                 vbCrLf & "in GPSFormat." & _
                 vbCrLf & "The error occured at line: " & CStr(Erl), _
                 MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical, "Error")

                    Case MsgBoxResult.Abort
                        Exit Function
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Ignore
                        Resume Next
                End Select
        End Select
    End Function

End Class
