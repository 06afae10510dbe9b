Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    ''' <summary>How SearchControls folds the results of its calls into one (see CompareObjects).</summary>
    Public Enum Operation
        [And]
        [Or]
        Replace
    End Enum

    Public Enum InspectionLevel
        Level1
        Level2
    End Enum

    Public Enum ErrorType
        Database
    End Enum

    ''' <summary>The form of the per-control routines that SearchControls runs on every control.</summary>
    Private Delegate Function SearchControlDelegate(ByRef objControl As Control, ByVal Params() As Object) As Object

    Public Delegate Sub ClickEventHandler()
    Public Delegate Sub DblClickEventHandler()
    ''' <summary>VB mouse arguments: Button 1 left, 2 right, 4 middle; Shift 1 Shift, 2 Ctrl, 4 Alt; X and Y in pixels on the control.</summary>
    Public Delegate Sub MouseDownVBEventHandler(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Single, ByVal Y As Single)
    Public Delegate Sub MouseUpVBEventHandler(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Single, ByVal Y As Single)
    Public Delegate Sub KeyPressVBEventHandler(ByVal KeyAscii As Integer)
    Public Delegate Sub KeyDownVBEventHandler(ByVal KeyCode As Integer, ByVal Shift As Integer)
    Public Delegate Sub HeaderChangedEventEventHandler(ByVal FieldName As String, ByVal NewData As String, ByVal OldData As String)
    Public Delegate Sub FieldFocusChangedEventHandler(ByVal FieldName As String)
    Public Delegate Sub OnErrorEventHandler(ByVal Description As String, ByVal ErrType As ErrorType)

End Class
