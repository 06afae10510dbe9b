' A ToolStripMenuItem that also carries a path string, DBPath. Every constructor except the last
' one only forwards to the matching base constructor.
Imports System.Windows.Forms
Imports System.Drawing
Namespace PT.LorriLia
Public Class PTToolstripMenuItem
    Inherits ToolStripMenuItem

    ''' <summary>
    ''' Starts as an empty string, so items built by the forwarding constructors return that rather
    ''' than Nothing until the path is set.
    ''' </summary>
    Private mstrDBPath As String = ""
    Public Property DBPath() As String
        Get
            Return Me.mstrDBPath
        End Get
        Set(ByVal value As String)
            Me.mstrDBPath = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal text As String)
        MyBase.New(text)
    End Sub

    Public Sub New(ByVal image As Image)
        MyBase.New(image)
    End Sub

    Public Sub New(ByVal text As String, ByVal image As Image)
        MyBase.New(text, image)
    End Sub

    Public Sub New(ByVal text As String, ByVal image As Image, ByVal onClick As EventHandler)
        MyBase.New(text, image, onClick)
    End Sub

    Public Sub New(ByVal text As String, ByVal image As Image, ByVal onClick As EventHandler, ByVal name As String)
        MyBase.New(text, image, onClick, name)
    End Sub

    Public Sub New(ByVal text As String, ByVal image As Image, ByVal ParamArray dropDownItems() As ToolStripItem)
        MyBase.New(text, image, dropDownItems)
    End Sub

    Public Sub New(ByVal text As String, ByVal image As Image, ByVal onClick As EventHandler, ByVal shortcutKeys As Keys)
        MyBase.New(text, image, onClick, shortcutKeys)
    End Sub

    ''' <summary>
    ''' Builds an item with no image whose path is given directly, and passes the click handler on
    ''' to the base constructor.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal DBPath As String, ByVal onClick As EventHandler)
        MyBase.New(text, Nothing, onClick)
        Me.mstrDBPath = DBPath
    End Sub

End Class
End Namespace
