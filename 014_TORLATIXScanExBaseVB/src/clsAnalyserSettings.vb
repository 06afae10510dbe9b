' Holds the joint and lateral drawing options (insert flags, labels, codes, pens, graphic tools
' and a minimum lateral probability) and converts them to and from a ';'-separated line. Load
' fills every member from a 15-field string and falls back to fixed defaults when the count
' differs. ToString produces the text. Load changes the existing pens' width, colour and dash
' style instead of creating new pens.
Imports System.Drawing
Imports TORLATIX.Core

Public Class clsAnalyserSettings

    Public bInsertJoints As Boolean
    Public bInsertLaterals As Boolean
    Public sLabelJoint As String
    Public sLabelLateral As String
    ''' <summary>
    ''' These pens are the ones New(sInput) starts with. The parameterless constructor replaces both
    ''' with yellow and red pens, and Load sets their properties in place.
    ''' </summary>
    Public oPenJoints As New Pen(Drawing.Color.Green, 2)
    Public oPenLaterals As New Pen(Drawing.Color.Yellow, 2)
    Public sCodeJoint As String
    Public sCodeLateral As String
    Public eGraphicJoint As enmGraphicTool
    Public eGraphicLateral As enmGraphicTool
    Public iMinLateralProbabilty As Integer

    ''' <summary>
    ''' The field-initialized pens already exist before Load runs, so Load can set their properties
    ''' directly.
    ''' </summary>
    Public Sub New(ByVal sInput As String)
        Me.Load(sInput)
    End Sub
    ''' <summary>
    ''' These defaults differ from Load's fallbacks: joints are yellow and laterals red here, versus
    ''' green and yellow in Load. The new pens also keep the default Solid dash style instead of
    ''' DashDot.
    ''' </summary>
    Public Sub New()
        Me.bInsertJoints = True
        Me.bInsertLaterals = True
        Me.sLabelJoint = ""
        Me.sLabelLateral = ""
        Me.oPenJoints = New System.Drawing.Pen(Color.Yellow, 2)
        Me.oPenLaterals = New System.Drawing.Pen(Color.Red, 2)
        Me.sCodeJoint = ""
        Me.sCodeLateral = ""
        Me.eGraphicJoint = enmGraphicTool.Rectangle
        Me.eGraphicLateral = enmGraphicTool.Measure3D
        Me.iMinLateralProbabilty = 50
    End Sub

    Public Sub Load(ByVal sInput As String)
        ' Fields are split on ';' with no quoting, which is why ToString turns any ';' inside
        ' labels and codes into '_'.
        Dim sa() As String = sInput.Split(CChar(";"))
        Try
            ' A count other than 15 empties the array, so sa.Length is 0 and every check below
            ' takes its default branch. With exactly 15 fields, every check takes its parsed
            ' branch. For example, an 11-field line yields all defaults, not the first 11 values.
            If sa.Length <> 15 Then
                ReDim sa(-1)
            End If

            If sa.Length > 0 Then
                ' CBool accepts text such as 'True' or 'False'; anything else throws into the
                ' Catch. Members assigned before that point keep their new values, and this and
                ' later members keep their previous ones.
                Me.bInsertJoints = CBool(sa(0))
            Else
                Me.bInsertJoints = True
            End If

            If sa.Length > 1 Then
                Me.bInsertLaterals = CBool(sa(1))
            Else
                Me.bInsertLaterals = True
            End If

            If sa.Length > 2 Then
                Me.sLabelJoint = sa(2)
            Else
                Me.sLabelJoint = ""
            End If

            If sa.Length > 3 Then
                Me.sLabelLateral = sa(3)
            Else
                Me.sLabelLateral = ""
            End If

            ' Fields 4 to 6 describe the joint pen and 7 to 9 the lateral pen, each as width, ARGB
            ' colour and dash style. For the 15-field count to hold, Pen2String must supply these
            ' three fields per pen.
            If sa.Length > 4 Then
                Me.oPenJoints.Width = clsNum.ToSng(sa(4))
            Else
                Me.oPenJoints.Width = 2
            End If

            If sa.Length > 5 Then
                ' The colour is a signed ARGB integer. For example, -16744448 gives opaque
                ' Color.Green (0xFF008000).
                Me.oPenJoints.Color = System.Drawing.Color.FromArgb(clsNum.ToInt(sa(5)))
            Else
                Me.oPenJoints.Color = System.Drawing.Color.Green
            End If

            If sa.Length > 6 Then
                Me.oPenJoints.DashStyle = String2DashStyle(sa(6))
            Else
                Me.oPenJoints.DashStyle = Drawing2D.DashStyle.DashDot
            End If

            If sa.Length > 7 Then
                Me.oPenLaterals.Width = clsNum.ToSng(sa(7))
            Else
                Me.oPenLaterals.Width = 2
            End If

            If sa.Length > 8 Then
                Me.oPenLaterals.Color = System.Drawing.Color.FromArgb(clsNum.ToInt(sa(8)))
            Else
                Me.oPenLaterals.Color = System.Drawing.Color.Yellow
            End If


            If sa.Length > 9 Then
                Me.oPenLaterals.DashStyle = String2DashStyle(sa(9))
            Else
                Me.oPenLaterals.DashStyle = Drawing2D.DashStyle.DashDot
            End If

            If sa.Length > 10 Then
                Me.sCodeJoint = sa(10)
            Else
                Me.sCodeJoint = ""
            End If

            If sa.Length > 11 Then
                Me.sCodeLateral = sa(11)
            Else
                Me.sCodeLateral = ""
            End If

            If sa.Length > 12 Then
                Me.eGraphicJoint = String2GraphicTool(sa(12))
            Else
                Me.eGraphicJoint = enmGraphicTool.Rectangle
            End If

            If sa.Length > 13 Then
                Me.eGraphicLateral = String2GraphicTool(sa(13))
            Else
                Me.eGraphicLateral = enmGraphicTool.Measure3D
            End If

            If sa.Length > 14 Then
                Me.iMinLateralProbabilty = clsNum.ToInt(sa(14))
            Else
                Me.iMinLateralProbabilty = 50
            End If
        Catch oEX As Exception
            clsMB.ErrMsg(oEX.ToString & vbNewLine & sInput)
        End Try

    End Sub

    ''' <summary>
    ''' Writes eleven values alternating with ';' in a 21-slot array. Labels and codes have ';'
    ''' replaced by '_' so they cannot add fields; for example, label 'A;B' is written as 'A_B'.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sa(20) As String

        sa(0) = bInsertJoints.ToString()
        sa(1) = ";"
        sa(2) = bInsertLaterals.ToString()
        sa(3) = ";"
        sa(4) = Replace(sLabelJoint, ";", "_")
        sa(5) = ";"
        sa(6) = Replace(sLabelLateral, ";", "_")
        sa(7) = ";"
        sa(8) = Pen2String(oPenJoints)
        sa(9) = ";"
        sa(10) = Pen2String(oPenLaterals)
        sa(11) = ";"
        sa(12) = Replace(sCodeJoint, ";", "_")
        sa(13) = ";"
        sa(14) = Replace(sCodeLateral, ";", "_")
        sa(15) = ";"
        sa(16) = GraphicTool2String(eGraphicJoint)
        sa(17) = ";"
        sa(18) = GraphicTool2String(eGraphicLateral)
        sa(19) = ";"
        sa(20) = iMinLateralProbabilty.ToString()

        Return String.Concat(sa)
    End Function
End Class
