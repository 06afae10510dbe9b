Imports System.Reflection

''' <summary>
''' Answers the modal dialogs a handler opens (message boxes, the firmware file dialog, the wizard):
''' ShowDialog blocks the test's thread, so a Windows Forms timer running inside the dialog's loop
''' hands each new dialog to the test's answer (again on later ticks until it returns True, so a
''' dialog still loading is waited for) and closes message boxes, keeping their text.
''' </summary>
Friend Class DialogDriver
    Implements IDisposable

    Private WithEvents mTimer As New Timer With {.Interval = 150}
    Private ReadOnly mAnswer As Func(Of Form, Boolean)
    Private mbolAnswering As Boolean
    Private ReadOnly mSeen As New List(Of Form)
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The answer given to each message box (OK unless a test needs e.g. Yes).</summary>
    Public MessageResult As DialogResult = DialogResult.OK

    Public Sub New(Optional ByVal answer As Func(Of Form, Boolean) = Nothing)
        mAnswer = answer
        mTimer.Start()
    End Sub

    ''' <summary>A private field of a dialog, e.g. Mono's file dialog controls.</summary>
    Public Shared Function Field(ByVal target As Object, ByVal name As String) As Object
        Dim t As Type = target.GetType()
        Do While t IsNot Nothing
            Dim f = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If f IsNot Nothing Then Return f.GetValue(target)
            t = t.BaseType
        Loop
        Return Nothing
    End Function

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not frm.Modal OrElse Not frm.Visible OrElse mSeen.Contains(frm) Then Continue For
            Dim text = Field(frm, "msgbox_text")
            If text IsNot Nothing Then
                mSeen.Add(frm)
                Messages.Add(CStr(text))
                frm.DialogResult = MessageResult
                frm.Close()
            ElseIf mAnswer IsNot Nothing AndAlso Not mbolAnswering Then
                ' Answered from the message loop, not inside this tick: Mono raises no tick while one
                ' runs, and the answer may open a message box that needs the next tick.
                mbolAnswering = True
                Dim dlg = frm
                dlg.BeginInvoke(New Action(Sub()
                                               If mAnswer(dlg) Then mSeen.Add(dlg)
                                               mbolAnswering = False
                                           End Sub))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
        mTimer.Dispose()
    End Sub
End Class
