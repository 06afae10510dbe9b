' Attaches to a child window of the given parent, chosen by its window class name, and raises
' events when that window gains or loses focus. The constructor walks the parent's child windows,
' and each match replaces any earlier one, so the last match wins. Once attached, WndProc lets the
' base class handle each message, then reports focus changes.
Imports System.Text
Imports System.Runtime.InteropServices

Namespace TORVOTEC.LorriLia
Public Class IPFWindow
    Inherits NativeWindow

    Public Event GotFocus()
    Public Event LostFocus()
    Private Property ClassName As String = ""
    Private Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
    <DllImport("user32.dll", EntryPoint:="EnumChildWindows", CharSet:=CharSet.Auto)> Private Shared Function EnumChildWindows(ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As Integer) As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="GetClassName", CharSet:=CharSet.Auto)> Private Shared Sub GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As System.Text.StringBuilder, ByVal nMaxCount As Integer)
    End Sub

    ''' <summary>
    ''' Returns True every time, so enumeration runs through all children.
    ''' </summary>
    Private Function EnumChildProc(ByVal hwnd As IntPtr, ByVal lparam As IntPtr) As Boolean
        If (Not hwnd.Equals(IntPtr.Zero)) Then
            Dim WindowClass As New StringBuilder(255)
            GetClassName(hwnd, WindowClass, WindowClass.Capacity)
            If (WindowClass.ToString() = ClassName) Then
                ' A NativeWindow holds one handle at a time, so an earlier match is released
                ' before the new one is assigned.
                If (Not Me.Handle.Equals(IntPtr.Zero)) Then
                    Me.ReleaseHandle()
                End If
                Me.AssignHandle(hwnd)
            End If
        End If
        Return True
    End Function

    Public Sub New(ByVal ParentHandle As IntPtr, ByVal ClassName As String)
        ' Set before enumerating, because EnumChildProc compares each child's class name against
        ' it.
        Me.ClassName = ClassName
        EnumChildWindows(ParentHandle, AddressOf EnumChildProc, IntPtr.Zero)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Base handling runs first, so the events fire after the window has processed the message.
        MyBase.WndProc(m)
        Select Case m.Msg
            Case 7  'WM_SETFOCUS
                RaiseEvent GotFocus()
            Case 8  ' WM_KILLFOCUS
                RaiseEvent LostFocus()
        End Select
    End Sub

End Class
End Namespace
