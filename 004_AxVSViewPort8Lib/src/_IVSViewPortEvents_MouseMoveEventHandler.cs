namespace AxVSViewPort8Lib
{
    /// <summary>Delegate event handler for event</summary>
    public delegate void _IVSViewPortEvents_MouseMoveEventHandler(object sender, AxVSViewPort8Lib._IVSViewPortEvents_MouseMoveEvent e);
}
