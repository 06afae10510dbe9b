' A row of three option buttons in which the chosen button is shown in a bold font on a WhiteSmoke
' background. Load gives all buttons the same flat, borderless look and copies the first button's
' top and height to the others. Resize sets one shared width and places the visible buttons left
' to right with 5-pixel gaps. Paint draws a separator in each gap, so any visibility change must
' re-run the layout and repaint. Clicks and SelectOption share one path that restyles the buttons
' and raises OptionSelected, and CurrentOption reads the choice back from the back colour.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace PT.LorriLia
Partial Public Class PTToggleBar3

    ''' <summary>
    ''' Raised at the end of OptionClicked, after restyling and with the number as passed, for
    ''' SelectOption calls as well as clicks.
    ''' </summary>
    Public Event OptionSelected(ByVal choice As Integer)
    'This class forces paint so that borders of the two buttons are not lost due to zero sizing of one of the options


    Private mButtonWidth As Integer
    ''' <summary>
    ''' Both fonts are created once per control and handed to buttons by reference on each
    ''' selection.
    ''' </summary>
    Private ReadOnly mSelectedFont As New Font("Segoe UI Semibold", 10, FontStyle.Regular)
    Private ReadOnly mNormalFont As New Font("Segoe UI", 9, FontStyle.Regular)

    Public Property ButtonWidth() As Integer
        Get
            Return Me.mButtonWidth
        End Get
        Set(ByVal value As Integer)
            Me.mButtonWidth = value
        End Set
    End Property

    ''' <summary>
    ''' The choice is not stored. OptionClicked gives only the selected button the WhiteSmoke back
    ''' colour, so the first button found with it wins. The result is 0 when no button has that
    ''' colour, as before any selection.
    ''' </summary>
    Public ReadOnly Property CurrentOption() As Integer
        Get
            If Me.Button1.BackColor = Color.WhiteSmoke Then
                Return 1
            ElseIf Me.Button2.BackColor = Color.WhiteSmoke Then
                Return 2
            ElseIf Me.Button3.BackColor = Color.WhiteSmoke Then
                Return 3
            Else
                Return 0
            End If
        End Get
    End Property

    Private Sub ToggleBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Button1 is docked left so it fills the height at the left edge. The other two are
        ' undocked so Resize can place them by Left, which is why their Top and Height copy
        ' Button1's.
        Me.Button1.Dock = DockStyle.Left
        Me.Button3.Dock = DockStyle.None
        Me.Button2.Dock = DockStyle.None

        'Set the heights and top equal so they match
        Me.Button2.Top = Me.Button1.Top
        Me.Button2.Height = Me.Button1.Height

        Me.Button1.FlatStyle = FlatStyle.Flat
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatAppearance.BorderColor = SystemColors.ControlDark
        Me.Button2.FlatStyle = Me.Button1.FlatStyle
        Me.Button2.FlatAppearance.BorderSize = 0
        Me.Button2.FlatAppearance.BorderColor = Me.Button1.FlatAppearance.BorderColor

        Me.Button3.Height = Me.Button1.Height
        Me.Button3.Top = Me.Button1.Top
        Me.Button3.FlatStyle = Me.Button1.FlatStyle
        Me.Button3.FlatAppearance.BorderSize = 0
        Me.Button3.FlatAppearance.BorderColor = Me.Button1.FlatAppearance.BorderColor


    End Sub

    Private Sub PTToggleBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim itmStartPoint, itmEndPoint As Point

        ' The separator sits 2 pixels right of Button1, mid-gap, inset 4 pixels top and bottom. If
        ' Button2 is hidden, Button3 takes its slot, so this line still separates it from Button1.
        If Me.Button1.Visible AndAlso (Me.Button2.Visible Or Me.Button3.Visible) Then
            itmStartPoint.X = Me.Button1.Right + 2
            itmStartPoint.Y = 4
            itmEndPoint.X = itmStartPoint.X
            itmEndPoint.Y = Me.ClientRectangle.Height - 4

            e.Graphics.DrawLine(SystemPens.ControlDark, itmStartPoint, itmEndPoint)

        End If
        ' The second separator is drawn only when both later buttons show. With Button1 hidden,
        ' Button2 sits at Button1's position, so this line falls between Button2 and Button3.
        If Me.Button2.Visible And Me.Button3.Visible Then

            itmStartPoint.X = Me.Button2.Right + 2
            itmStartPoint.Y = 4
            itmEndPoint.X = itmStartPoint.X
            itmEndPoint.Y = Me.ClientRectangle.Height - 4

            e.Graphics.DrawLine(SystemPens.ControlDark, itmStartPoint, itmEndPoint)

        End If
    End Sub

    <DebuggerStepThrough()> _
    Private Sub ToggleBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Dim intCount As Integer

        If Me.Button1.Visible Then intCount += 1
        If Me.Button2.Visible Then intCount += 1
        If Me.Button3.Visible Then intCount += 1

        ' With nothing visible there is no layout to do, and this also keeps the division below
        ' from dividing by zero.
        If intCount <= 0 Then Exit Sub

        If Me.mButtonWidth = 0 Then
            ' The 10 pixels allow for two 5-pixel gaps and the rest is split evenly. For example,
            ' width 310 with three visible gives (310 - 10) / 3 = 100 each, and with two visible
            ' gives 150. CInt rounds the quotient to the nearest integer.
            Me.Button1.Width = CInt((Me.ClientRectangle.Width - 10) / intCount)
        Else
            Me.Button1.Width = Me.mButtonWidth
        End If

        Me.Button2.Width = Me.Button1.Width
        Me.Button3.Width = Me.Button1.Width


        ' Each button goes 5 pixels after the nearest visible button to its left, or at Button1's
        ' position when there is none, so hidden buttons leave no hole.
        If Me.Button1.Visible Then
            Me.Button2.Left = Me.Button1.Right + 5
        Else
            Me.Button2.Left = Me.Button1.Left
        End If

        If Me.Button2.Visible Then
            Me.Button3.Left = Me.Button2.Right + 5
        ElseIf Me.Button1.Visible Then
            Me.Button3.Left = Me.Button1.Right + 5
        Else
            Me.Button3.Left = Me.Button1.Left
        End If

    End Sub

    Public Property Option1Text() As String
        Get
            Return Me.Button1.Text
        End Get
        Set(ByVal value As String)
            Me.Button1.Text = value
        End Set
    End Property
    Public Property Option2Text() As String
        Get
            Return Me.Button2.Text
        End Get
        Set(ByVal value As String)
            Me.Button2.Text = value
        End Set
    End Property
    Public Property Option3Text() As String
        Get
            Return Me.Button3.Text
        End Get
        Set(ByVal value As String)
            Me.Button3.Text = value
        End Set
    End Property

    Public Property Option1Visible() As Boolean
        Get
            Return Me.Button1.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Work is done only on a real change. The resize handler, which ignores its arguments,
            ' is called directly to re-lay out the buttons, and Invalidate redraws the separators
            ' that depend on visibility.
            If Me.Button1.Visible <> value Then
                Me.Button1.Visible = value
                Me.ToggleBar_Resize(Nothing, Nothing)
                Me.Invalidate()
            End If
        End Set
    End Property
    Public Property Option2Visible() As Boolean
        Get
            Return Me.Button2.Visible
        End Get
        Set(ByVal value As Boolean)
            If Me.Button2.Visible <> value Then
                Me.Button2.Visible = value
                Me.ToggleBar_Resize(Nothing, Nothing)
                Me.Invalidate()
            End If
        End Set
    End Property
    Public Property Option3Visible() As Boolean
        Get
            Return Me.Button3.Visible
        End Get
        Set(ByVal value As Boolean)
            If Me.Button3.Visible <> value Then
                Me.Button3.Visible = value
                Me.ToggleBar_Resize(Nothing, Nothing)
                Me.Invalidate()
            End If
        End Set
    End Property

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.OptionClicked(1)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.OptionClicked(2)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.OptionClicked(3)
    End Sub

    Public Sub SelectOption(ByVal choice As Integer)
        Me.OptionClicked(choice)
    End Sub

    Private Sub OptionClicked(ByVal choice As Integer)
        Dim btnSelect As Button
        Dim btnDemoted1, btnDemoted2 As Button

        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button2.FlatAppearance.BorderSize = 0
        Me.Button3.FlatAppearance.BorderSize = 0

        ' Any value other than 1 or 2, such as 0 or 4, selects Button3, while the event still
        ' carries the value as passed.
        Select Case choice
            Case 1
                btnSelect = Me.Button1
                btnDemoted1 = Me.Button2
                btnDemoted2 = Me.Button3
            Case 2
                btnSelect = Me.Button2
                btnDemoted1 = Me.Button1
                btnDemoted2 = Me.Button3
            Case Else
                btnSelect = Me.Button3
                btnDemoted1 = Me.Button1
                btnDemoted2 = Me.Button2
        End Select

        btnSelect.BackColor = Color.WhiteSmoke
        btnDemoted1.BackColor = SystemColors.Window
        ' The same two fonts are reused on each call.
        btnSelect.Font = Me.mSelectedFont
        btnDemoted1.Font = Me.mNormalFont
        btnSelect.ForeColor = Color.Black
        btnDemoted1.ForeColor = SystemColors.ControlText
        ' The second demoted button copies the first's colours and font, so both unselected
        ' buttons look identical.
        btnDemoted2.ForeColor = btnDemoted1.ForeColor
        btnDemoted2.BackColor = btnDemoted1.BackColor
        btnDemoted2.Font = btnDemoted1.Font



        RaiseEvent OptionSelected(choice)


    End Sub

End Class
End Namespace
