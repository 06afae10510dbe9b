namespace PTClockOCX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The PTClock coclass interface: the class interface and the control's events together.
    /// </summary>
    [ComImport]
    [Guid("E4C325FC-7326-4D20-A1B0-C4E0D699F367")]
    [CoClass(typeof(PTClockClass))]
    public interface PTClock : _PTClock, __PTClock_Event
    {
    }

    [ComImport]
    [Guid("82E188E6-411B-4540-AC1A-7E98CE16388C")]
    [CoClass(typeof(clsDataLineClass))]
    public interface clsDataLine : _clsDataLine
    {
    }

    /// <summary>
    /// The control's events as .NET events; __PTClock_EventProvider connects them to the control's
    /// __PTClock connection point.
    /// </summary>
    [ComEventInterface(typeof(__PTClock), typeof(__PTClock_EventProvider))]
    [ComVisible(false)]
    public interface __PTClock_Event
    {
        event __PTClock_SelectAllEventHandler SelectAll;
        event __PTClock_MouseUpEventHandler MouseUp;
        event __PTClock_MouseMoveEventHandler MouseMove;
        event __PTClock_MouseDownEventHandler MouseDown;
        event __PTClock_ChangeEventHandler Change;
        event __PTClock_KeyDownEventHandler KeyDown;
        event __PTClock_KeyUpEventHandler KeyUp;
    }

    /// <summary>
    /// The provider's add_/remove_ methods are the IL form of the events; C# joins them to
    /// __PTClock_Event through these accessors.
    /// </summary>
    internal sealed partial class __PTClock_EventProvider
    {
        event __PTClock_SelectAllEventHandler __PTClock_Event.SelectAll { add { add_SelectAll(value); } remove { remove_SelectAll(value); } }
        event __PTClock_MouseUpEventHandler __PTClock_Event.MouseUp { add { add_MouseUp(value); } remove { remove_MouseUp(value); } }
        event __PTClock_MouseMoveEventHandler __PTClock_Event.MouseMove { add { add_MouseMove(value); } remove { remove_MouseMove(value); } }
        event __PTClock_MouseDownEventHandler __PTClock_Event.MouseDown { add { add_MouseDown(value); } remove { remove_MouseDown(value); } }
        event __PTClock_ChangeEventHandler __PTClock_Event.Change { add { add_Change(value); } remove { remove_Change(value); } }
        event __PTClock_KeyDownEventHandler __PTClock_Event.KeyDown { add { add_KeyDown(value); } remove { remove_KeyDown(value); } }
        event __PTClock_KeyUpEventHandler __PTClock_Event.KeyUp { add { add_KeyUp(value); } remove { remove_KeyUp(value); } }
    }
}
