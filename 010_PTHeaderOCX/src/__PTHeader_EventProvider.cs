/*
 * Exposes a COM object's outgoing events as .NET events through its connection point. The first
 * handler added to any event looks up the connection point; each add advises a new sink helper
 * holding that one handler and its cookie, and records it in a list shared by all events. Each
 * remove unadvises the first helper holding an equal delegate for that event. When that helper was
 * the last of any kind, the connection point is released and the state resets, so the next add
 * looks it up anew. Every accessor locks the instance because all events share the list and the
 * connection point.
 */
namespace PTHeaderOCX
{
    internal sealed partial class __PTHeader_EventProvider : global::PTHeaderOCX.__PTHeader_Event, System.IDisposable
    {
        
        /// <summary>
        /// Set by the constructor from the source object and read only by Init to find the
        /// connection point, so it must be non-null before the first handler is added.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Holds one sink helper per added handler, for all events together, in the order they were
        /// added. It is null until the first add and becomes null again when remove takes out the
        /// only remaining helper, at the same moment m_ConnectionPoint is cleared.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means there is no live subscription, and every add checks it to decide whether Init
        /// must run first. Remove releases it and resets it to null only when it takes out the
        /// single remaining helper.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the connection point for the event interface named by the GUID below and starts
        /// a new, empty helper list. It is called only from an add accessor, with the lock held and
        /// m_ConnectionPoint null. If FindConnectionPoint throws, neither field is assigned, so the
        /// next add calls Init again.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tempConnectionPoint = null;
            // Built with the byte-array Guid constructor, which reads the first three groups in
            // little-endian order, so the bytes are in Guid layout rather than in the order of the
            // printed form.
            System.Guid tempGuid = new System.Guid(new byte[] {
                        131,
                        122,
                        174,
                        177,
                        124,
                        57,
                        99,
                        73,
                        169,
                        168,
                        107,
                        38,
                        25,
                        83,
                        201,
                        248});
            // The ref and out parameters follow the ComTypes signature. The connection point is
            // kept in the field only after this call returns without an exception.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tempGuid, out tempConnectionPoint);
            this.m_ConnectionPoint = tempConnectionPoint;
            // Any earlier list object is replaced rather than reused, so helpers always start from
            // an empty list after a lookup.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// This event and every one after it share one pattern: only the delegate field written
        /// into the helper and compared on removal differs.
        /// </summary>
        public event __PTHeader_MouseDownEventHandler MouseDown
        {
            add
            {
                // The lock on the provider itself is shared by every event's accessors, so no add
                // can run Init or append a helper while another accessor scans or clears the same
                // list.
                lock (this)
                {
                    // Lazy setup runs for the first handler of any event, and again for the first
                    // handler after removal has torn everything down.
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    // Each handler gets its own helper and its own Advise, even when the same
                    // handler is added twice. The helper carries only this one delegate, and its
                    // fields for the other events stay null.
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    // The cookie names this single advise on the connection point and is the value
                    // Unadvise needs later, so it is stored on the helper. If Advise throws, the
                    // helper is never added to the list.
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_MouseDownDelegate = value;
                    // Remove finds helpers only through this list, so an advised helper must be
                    // listed to be unadvised later.
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    // A null list means no handler was ever added, or the last one was already
                    // removed. Removal is then a silent no-op, as it also is when no helper
                    // matches.
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        // Counts the helpers of all events, not just this one. The teardown
                        // decision below depends on this total, taken before anything is removed.
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                // Delegate.Equals compares target and method, so a separately
                                // created delegate for the same method and target still matches.
                                // Helpers that belong to other events have a null MouseDown field
                                // and are skipped by the null check.
                                if (((eventSinkHelper.m_MouseDownDelegate != null) 
                                            && eventSinkHelper.m_MouseDownDelegate.Equals(value)))
                                {
                                    // Only the first match, the earliest added, is removed, so a
                                    // handler added twice needs two removes. The list entry is
                                    // dropped before Unadvise is called with its cookie.
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    // eventCount is the total before removal, so a value above 1
                                    // means other helpers remain and the connection point must
                                    // stay. Example: with helpers for MouseDown, KeyUp and KeyUp,
                                    // eventCount is 3, and removing a KeyUp handler unadvises it
                                    // and stops here, leaving two helpers.
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    // Reached only when eventCount was 1, meaning the removed
                                    // helper was the single entry. The reference is released and
                                    // both fields are nulled, so the next add calls Init for a new
                                    // lookup and a new list.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                // Moves to the next helper. If no helper matches, the loop ends
                                // after eventCount entries with nothing changed.
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the MouseDown scheme, keyed on m_MouseUpDelegate. A MouseUp add can be the one
        /// that runs Init, and a MouseUp remove can be the one that releases the shared connection
        /// point.
        /// </summary>
        public event __PTHeader_MouseUpEventHandler MouseUp
        {
            add
            {
                lock (this)
                {
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_MouseUpDelegate = value;
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((eventSinkHelper.m_MouseUpDelegate != null) 
                                            && eventSinkHelper.m_MouseUpDelegate.Equals(value)))
                                {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    // As in every remove here, the count spans all events, so
                                    // removing the last MouseUp handler keeps the connection point
                                    // while any other event still has a helper.
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the same scheme, keyed on m_MouseMoveDelegate. Removal scans past helpers of
        /// other events, whose MouseMove field is null.
        /// </summary>
        public event __PTHeader_MouseMoveEventHandler MouseMove
        {
            add
            {
                lock (this)
                {
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_MouseMoveDelegate = value;
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                // Only helpers created by a MouseMove add have this field set, so
                                // a delegate also subscribed to another event is never matched
                                // against that event's helper.
                                if (((eventSinkHelper.m_MouseMoveDelegate != null) 
                                            && eventSinkHelper.m_MouseMoveDelegate.Equals(value)))
                                {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the same scheme, keyed on m_KeyDownDelegate and sharing the list and cookie
        /// handling with every other event.
        /// </summary>
        public event __PTHeader_KeyDownEventHandler KeyDown
        {
            add
            {
                lock (this)
                {
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_KeyDownDelegate = value;
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((eventSinkHelper.m_KeyDownDelegate != null) 
                                            && eventSinkHelper.m_KeyDownDelegate.Equals(value)))
                                {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    // A count above 1 can come entirely from other events'
                                    // helpers, and in that case the connection point stays alive
                                    // after this KeyDown handler is gone.
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the same scheme, keyed on m_KeyPressDelegate. Each KeyPress handler is a
        /// separate advise with its own cookie.
        /// </summary>
        public event __PTHeader_KeyPressEventHandler KeyPress
        {
            add
            {
                lock (this)
                {
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_KeyPressDelegate = value;
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((eventSinkHelper.m_KeyPressDelegate != null) 
                                            && eventSinkHelper.m_KeyPressDelegate.Equals(value)))
                                {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the same scheme, keyed on m_KeyUpDelegate.
        /// </summary>
        public event __PTHeader_KeyUpEventHandler KeyUp
        {
            add
            {
                lock (this)
                {
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_KeyUpDelegate = value;
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((eventSinkHelper.m_KeyUpDelegate != null) 
                                            && eventSinkHelper.m_KeyUpDelegate.Equals(value)))
                                {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    // The cookie comes from the matched helper, so only the advise
                                    // made for this exact handler is undone.
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the same scheme, keyed on m_HeaderChangedEventDelegate.
        /// </summary>
        public event __PTHeader_HeaderChangedEventEventHandler HeaderChangedEvent
        {
            add
            {
                lock (this)
                {
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_HeaderChangedEventDelegate = value;
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((eventSinkHelper.m_HeaderChangedEventDelegate != null) 
                                            && eventSinkHelper.m_HeaderChangedEventDelegate.Equals(value)))
                                {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    // When this is the only remaining helper, removing it also
                                    // releases the connection point and clears the list for every
                                    // event.
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the same scheme, keyed on m_FieldFocusChangedDelegate.
        /// </summary>
        public event __PTHeader_FieldFocusChangedEventHandler FieldFocusChanged
        {
            add
            {
                lock (this)
                {
                    if ((this.m_ConnectionPoint == null))
                    {
                        this.Init();
                    }
                    global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = new global::PTHeaderOCX.__PTHeader_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_FieldFocusChangedDelegate = value;
                    this.m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove
            {
                lock (this)
                {
                    if ((this.m_aEventSinkHelpers != null))
                    {
                        int eventCount = this.m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < eventCount))
                        {
                            do
                            {
                                global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper = ((global::PTHeaderOCX.__PTHeader_SinkHelper)(this.m_aEventSinkHelpers[index]));
                                if (((eventSinkHelper.m_FieldFocusChangedDelegate != null) 
                                            && eventSinkHelper.m_FieldFocusChangedDelegate.Equals(value)))
                                {
                                    this.m_aEventSinkHelpers.RemoveAt(index);
                                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    if ((eventCount > 1))
                                    {
                                        break;
                                    }
                                    // After this release, m_ConnectionPoint is null again, so any
                                    // later add on any event starts with Init.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < eventCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Only stores the container; no COM call happens until a handler is added. The cast throws
        /// InvalidCastException if sourceObject does not provide IConnectionPointContainer.
        /// </summary>
        public __PTHeader_EventProvider(object sourceObject)
        {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(sourceObject));
        }
        
        public void Dispose()
        {
            // Release runs first. If it throws, SuppressFinalize is not reached.
            this.Release();
            // Keeps the runtime from finalizing this object once Release has already run.
            System.GC.SuppressFinalize(this);
        }
    }
}
