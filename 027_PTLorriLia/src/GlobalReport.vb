Option Strict Off
Option Explicit On

Imports C1.C1Pdf
Imports MiviTix.GPSDevice

Namespace Global.PT

    ''' <summary>
    ''' What the report classes share: the document being drawn, the open data file and what the
    ''' caller handed in (logo, letterhead, inspection row, observation grid), and the helpers that
    ''' turn stored header settings and GPS values into what is drawn.
    ''' </summary>
    Public Module GlobalReport

        Public gC1PDF As C1PdfDocument
        Public gCon As ADODB.Connection
        Public gCustomLogo As Image
        Public gLetterheadPath As String
        Public gInspectionRow As DataRow
        Public gDetailsGrid As DataGridView
        Public gstrDBPath As String
        Public gHeaderIsPrinting As Boolean
        Public gbAbort As Boolean

        Public Enum CoordType
            ctLatitude = 0
            ctLongitude = 1
            ctElevation = 2
        End Enum

        ''' <summary>
        ''' A stored colour is an OLE colour (&amp;H00BBGGRR, or a system colour with the high bit
        ''' set); a null or unreadable value is black.
        ''' </summary>
        Public Function ColorNormalize(ByVal OleColor As Object) As Color
            If IsDBNull(OleColor) OrElse OleColor Is Nothing OrElse Not IsNumeric(OleColor) Then Return Color.Black
            Return ColorTranslator.FromOle(CInt(CLng(OleColor) And &HFFFFFFFFL))
        End Function

        ''' <summary>
        ''' Alignment settings as stored for the header fields: 0/Left, 1/Right, 2/Center across, and
        ''' 0/Top, 1/Bottom, 2/Center (or Middle) down. Anything else is near.
        ''' </summary>
        Public Function AlignNormalize(ByVal AlignH As String, ByVal AlignV As String) As StringFormat
            Dim sf As New StringFormat
            sf.Alignment = AlignmentOf(AlignH)
            sf.LineAlignment = AlignmentOf(AlignV)
            Return sf
        End Function

        Private Function AlignmentOf(ByVal setting As String) As StringAlignment
            Select Case UCase(Trim(setting))
                Case "1", "RIGHT", "BOTTOM", "FAR"
                    Return StringAlignment.Far
                Case "2", "CENTER", "CENTRE", "MIDDLE"
                    Return StringAlignment.Center
                Case Else
                    Return StringAlignment.Near
            End Select
        End Function

        ''' <summary>
        ''' Formats a stored position (decimal degrees, elevation in metres) in the given units with
        ''' the given decimal places, e.g. 51.5125 as "+51.5125°", "51° 30' 45"" N" or "51° 30.75'",
        ''' and an elevation of 100 as "328.084" feet or "100" meters.
        ''' </summary>
        Public Function GPSFormat(ByVal CoordInDD As Double, ByVal Meas As CoordType, ByVal Angular As Angular_Units,
                                  ByVal Directional As Directional_Units, ByVal Linear As Linear_Units,
                                  ByVal DecimalPlaces As Integer) As String
            Dim mask As String = "0." & New String("#"c, Math.Max(DecimalPlaces, 0))
            Dim result As String
            If Meas = CoordType.ctElevation Then
                If Linear = Linear_Units.luFeet Then CoordInDD = CoordInDD * 3.2808399
                Return CoordInDD.ToString(mask).TrimEnd("."c)
            End If

            Dim dAbs As Double = Math.Abs(CoordInDD)
            Dim iDeg As Integer = CInt(Math.Truncate(dAbs))
            Dim dMin As Double = (dAbs - iDeg) * 60
            Select Case Angular
                Case Angular_Units.auDMS
                    Dim iMin As Integer = CInt(Math.Truncate(dMin))
                    result = iDeg & "° " & iMin & "' " & ((dMin - iMin) * 60).ToString(mask).TrimEnd("."c) & """"
                Case Angular_Units.auDDMM_MMMMM
                    result = iDeg & "° " & dMin.ToString(mask).TrimEnd("."c) & "'"
                Case Else
                    Return If(CoordInDD >= 0 AndAlso Directional = Directional_Units.duPlusMinus, "+", "") &
                        CoordInDD.ToString(mask).TrimEnd("."c) & "°" & Hemisphere(CoordInDD, Meas, Directional)
            End Select
            If Directional = Directional_Units.duPlusMinus Then
                Return If(CoordInDD >= 0, "+", "-") & result
            End If
            Return result & Hemisphere(CoordInDD, Meas, Directional)
        End Function

        Private Function Hemisphere(ByVal CoordInDD As Double, ByVal Meas As CoordType, ByVal Directional As Directional_Units) As String
            If Directional <> Directional_Units.duNSEW Then Return ""
            If Meas = CoordType.ctLatitude Then Return If(CoordInDD >= 0, " N", " S")
            Return If(CoordInDD >= 0, " E", " W")
        End Function

    End Module

End Namespace
