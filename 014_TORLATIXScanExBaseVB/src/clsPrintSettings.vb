' Keeps print options (filter range and label, paper format, a scale index, a graphics flag and
' four margins) and converts them to and from a line of ten ';'-separated fields. The string and
' array constructors parse the same ten fields in the order ToString writes them. WriteToFile puts
' that line into an open StreamWriter.
Imports System.Drawing.Printing
Imports System.IO
Imports TORLATIX.Core.clsUC
Public Class clsPrintSettings
    Public filterFrom As String = ""
    Public filterTo As String = ""
    Public filterLabel As String = ""
    Public format As String = "A4"
    Public scaleIndex As Integer = 3
    Public drawGraphics As Boolean = True
    ''' <summary>
    ''' Margins takes left, right, top and bottom, so the defaults are 25, 15, 10 and 10 passed
    ''' through mmToInch100. The constructors fall back to the same values.
    ''' </summary>
    Public margins As New Printing.Margins(mmToInch100(25), mmToInch100(15), mmToInch100(10), mmToInch100(10))

    Public Sub New(ByVal input As String)
        Dim tmp() As String
        tmp = input.Split(CChar(";"))
        ' Any count but 10 keeps every default (ToString writes a ';' inside a filter or label as
        ' '_'). Non-numeric or non-boolean fields make CInt or CBool throw out of the constructor.
        If tmp.Length <> 10 Then
            Exit Sub
        End If

        filterFrom = tmp(0)
        filterTo = tmp(1)
        filterLabel = tmp(2)
        format = tmp(3)
        ' Any format text other than exactly 'A4' or 'Letter' becomes 'A4'.
        If format <> "A4" And format <> "Letter" Then format = "A4"
        scaleIndex = CInt(tmp(4))
        drawGraphics = CBool(tmp(5))
        margins.Left = mmToInch100(CInt(tmp(6)))
        margins.Right = mmToInch100(CInt(tmp(7)))
        margins.Top = mmToInch100(CInt(tmp(8)))
        margins.Bottom = mmToInch100(CInt(tmp(9)))
        ' A margin that comes out 0, for example from a '0' field, returns to its default instead
        ' of staying zero.
        If margins.Left = 0 Then margins.Left = mmToInch100(25)
        If margins.Right = 0 Then margins.Right = mmToInch100(15)
        If margins.Top = 0 Then margins.Top = mmToInch100(10)
        If margins.Bottom = 0 Then margins.Bottom = mmToInch100(10)
    End Sub

    ''' <summary>
    ''' Parses an already split array exactly like New(input). Any length but 10 keeps all defaults,
    ''' and bad numeric or boolean fields throw from CInt or CBool.
    ''' </summary>
    Public Sub New(ByVal sa As String())
        If sa.Length <> 10 Then
            Exit Sub
        End If

        filterFrom = sa(0)
        filterTo = sa(1)
        filterLabel = sa(2)
        format = sa(3)
        If format <> "A4" And format <> "Letter" Then format = "A4"
        scaleIndex = CInt(sa(4))
        drawGraphics = CBool(sa(5))
        margins.Left = mmToInch100(CInt(sa(6)))
        margins.Right = mmToInch100(CInt(sa(7)))
        margins.Top = mmToInch100(CInt(sa(8)))
        margins.Bottom = mmToInch100(CInt(sa(9)))
        If margins.Left = 0 Then margins.Left = mmToInch100(25)
        If margins.Right = 0 Then margins.Right = mmToInch100(15)
        If margins.Top = 0 Then margins.Top = mmToInch100(10)
        If margins.Bottom = 0 Then margins.Bottom = mmToInch100(10)
    End Sub

    ''' <summary>
    ''' Keeps every default from the field initializers.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Writes the ToString line plus a line break; the caller owns and closes sw.
    ''' </summary>
    Public Sub WriteToFile(ByVal sw As StreamWriter)
        sw.WriteLine(ToString)
    End Sub


    ''' <summary>
    ''' Fields 0 to 2 get ';' replaced by '_' so they cannot add fields. Margins are written through
    ''' inch100Tomm, the counterpart of the mmToInch100 call the constructors apply when reading
    ''' them back.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim out(18) As String
        out(0) = filterFrom.Replace(";", "_")
        out(1) = ";"
        out(2) = filterTo.Replace(";", "_")
        out(3) = ";"
        out(4) = filterLabel.Replace(";", "_")
        out(5) = ";"
        out(6) = format
        out(7) = ";"
        out(8) = scaleIndex.ToString
        out(9) = ";"
        out(10) = drawGraphics.ToString
        out(11) = ";"
        out(12) = inch100Tomm(margins.Left).ToString
        out(13) = ";"
        out(14) = inch100Tomm(margins.Right).ToString
        out(15) = ";"
        out(16) = inch100Tomm(margins.Top).ToString
        out(17) = ";"
        out(18) = inch100Tomm(margins.Bottom).ToString

        Return String.Concat(out)
    End Function

End Class
