' A control that hosts a text box, exposed through the TextBox property, and replaces its own
' border, set to none in the constructor, with a one-pixel ControlDark frame drawn on Paint, while
' Resize keeps the box vertically centred.
Option Explicit On
Option Strict On
Imports System.Windows.Forms

Namespace TORVOTEC.NASSCO
Public Class PTTextVA

    Public ReadOnly Property TextBox() As TextBox
        Get
            Return Me.TextBox1
        End Get
    End Property


    Private Sub PTTextVA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub PTTextVA_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim p As Pen = New Pen(Color.FromKnownColor(KnownColor.ControlDark))

        Dim r As Rectangle
        r = Nothing
        r.Location = Me.ClientRectangle.Location
        ' DrawRectangle covers Width+1 pixels, so for a 100-pixel client the frame spans x 0 to 99
        ' and stays visible.
        r.Width = Me.ClientRectangle.Width - 1
        r.Height = Me.ClientRectangle.Height - 1

        e.Graphics.DrawRectangle(p, r)
        ' A new pen is created on every paint, so it is released here.
        p.Dispose()
    End Sub

    Private Sub PTTextVA_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' For client height 30 and box height 20, Top becomes 5.
        Me.TextBox1.Top = CInt(Me.ClientRectangle.Height / 2 - Me.TextBox1.Height / 2)

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BorderStyle = BorderStyle.None
    End Sub
End Class
End Namespace
