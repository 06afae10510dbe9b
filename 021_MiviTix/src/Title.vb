Imports System.Runtime.InteropServices

''' <summary>
''' The title shown by the overlay (TitleInfo); a device prints it where Position says.
''' TitleChanged is raised when the text or the position changes.
''' </summary>
<Guid("3F0C7A51-2B8E-4C61-9E0D-6A4B2E1C7D31"), ComVisible(True)> _
Public Class Title
    Implements ITitle

    Public Event TitleChanged()

    <ComVisible(False)> Private mstrText As String = ""
    <ComVisible(False)> Private menuPosition As ITitle.TextPosition = ITitle.TextPosition.Top Or ITitle.TextPosition.Left

    Public Property Text() As String Implements ITitle.Text
        Get
            Return mstrText
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            If mstrText = value Then Exit Property
            mstrText = value
            RaiseEvent TitleChanged()
        End Set
    End Property

    Public Property Position() As ITitle.TextPosition Implements ITitle.Position
        Get
            Return menuPosition
        End Get
        Set(ByVal value As ITitle.TextPosition)
            If menuPosition = value Then Exit Property
            menuPosition = value
            RaiseEvent TitleChanged()
        End Set
    End Property

End Class
