Namespace TORVOTEC.Media
Partial Public Interface IRenviDex

    ''' <summary>
    ''' Represents a method that handles the MouseDown event on a large panormorphic display.
    ''' </summary>
    ''' <param name="X">The X coordinate of the click relative to the screen.</param>
    ''' <param name="Y">The Y coordinate of the click relative to the screen.</param>
    ''' <param name="Buttons">The mouse button(s) pressed during the click.</param>
    ''' <param name="Location">The location of the cylinder or ring where the mouse was pressed.</param>
    ''' <param name="Clock">The clock position of the point where the mouse was clicked.</param>
    Delegate Sub LargeUnfoldedMouseDownEventHandler(ByVal X As Integer, ByVal Y As Integer, ByVal Buttons As UnfoldedView.MouseButtons, ByVal Location As Single, ByVal Clock As Integer)

    ''' <summary>
    ''' Represents a method that handles the MouseMove event on a large panormorphic display.
    ''' </summary>
    ''' <param name="X">The X coordinate of the click relative to the screen.</param>
    ''' <param name="Y">The Y coordinate of the click relative to the screen.</param>
    ''' <param name="Buttons">The mouse button(s) pressed during the click.</param>
    ''' <param name="Location">The location of the cylinder or ring where the mouse was pressed.</param>
    ''' <param name="Clock">The clock position of the point where the mouse was clicked.</param>
    Delegate Sub LargeUnfoldedMouseMoveEventHandler(ByVal X As Integer, ByVal Y As Integer, ByVal Buttons As UnfoldedView.MouseButtons, ByVal Location As Single, ByVal Clock As Integer)

    ''' <summary>
    ''' Represents a method that handles the MouseUp event on a large panormorphic display.
    ''' </summary>
    ''' <param name="X">The X coordinate of the click relative to the screen.</param>
    ''' <param name="Y">The Y coordinate of the click relative to the screen.</param>
    ''' <param name="Buttons">The mouse button(s) pressed during the click.</param>
    ''' <param name="Location">The location of the cylinder or ring where the mouse was pressed.</param>
    ''' <param name="Clock">The clock position of the point where the mouse was clicked.</param>
    Delegate Sub LargeUnfoldedMouseUpEventHandler(ByVal X As Integer, ByVal Y As Integer, ByVal Buttons As UnfoldedView.MouseButtons, ByVal Location As Single, ByVal Clock As Integer)

End Interface
End Namespace
