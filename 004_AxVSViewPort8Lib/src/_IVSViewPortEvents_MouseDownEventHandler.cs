namespace AxVSViewPort8Lib
{
    /// <summary>Delegate event handler for event</summary>
    public delegate void _IVSViewPortEvents_MouseDownEventHandler(object sender, AxVSViewPort8Lib._IVSViewPortEvents_MouseDownEvent e);
}
