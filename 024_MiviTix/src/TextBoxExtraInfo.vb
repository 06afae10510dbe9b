' Adds a second tag, ExtraTag, to a TextBox; it holds any object and starts as an empty string.
Option Strict Off
<System.Runtime.InteropServices.ComVisible(False)> Friend Class TextBoxExtraInfo
    Inherits System.Windows.Forms.TextBox
    Private mstrExtraInfo As Object = ""
    Public Property ExtraTag() As Object
        Get
            ExtraTag = mstrExtraInfo
        End Get
        Set(ByVal Value As Object)
            mstrExtraInfo = Value
        End Set
    End Property

End Class
