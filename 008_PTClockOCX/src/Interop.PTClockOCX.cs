/*
 * Bridges COM connection-point events of a PTClock source to managed delegates for seven events:
 * SelectAll, MouseUp, MouseMove, MouseDown, Change, KeyDown and KeyUp. The constructor only stores
 * the container. The first add_ call runs Init, which finds the connection point and creates the
 * helper list. Each add_ advises one new sink helper that carries one delegate. Each remove_
 * unadvises the matching helper, and when the last helper of any kind goes, it releases the
 * connection point and clears the list so a later add_ starts over. All of this shared state is
 * changed only under lock (this).
 */
namespace PTClockOCX
{
    internal sealed partial class __PTClock_EventProvider : __PTClock_Event, System.IDisposable
    {
        
        /// <summary>
        /// Runs lazily from the first add_ call, or from the next add_ after the last remove_
        /// cleared the state, so no connection point is looked up for an object nobody listens to.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp = null;
            // The event interface ID is built from a fixed 16-byte array with the Guid(byte[])
            // constructor; FindConnectionPoint takes it by ref, so it has to sit in a local
            // variable.
            System.Guid tmp2 = new System.Guid(new byte[] {252, 7, 176, 204, 6, 22, 46, 69, 170, 255, 67, 253, 86, 14, 219, 30});
            // If the container does not expose this interface, tmp stays null or the call throws,
            // and the Advise in the calling add_ method then fails.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmp2, out tmp);
            this.m_ConnectionPoint = tmp;
            // A fresh list is safe here because Init only runs when m_ConnectionPoint is null, and
            // at that point the list is either still unset or was set to null together with it.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        #region ConnectionPoint Methods
        
        /// <summary>
        /// Every subscription gets its own sink helper and advise cookie, so adding the same
        /// delegate twice advises twice and needs two removals.
        /// </summary>
        public void add_SelectAll(__PTClock_SelectAllEventHandler handler)
        {lock (this){
            // The null check runs inside the lock, so two threads adding at the same moment cannot
            // both run Init.
            if ((this.m_ConnectionPoint == null))
            {
                this.Init();
            }
            __PTClock_SinkHelper oSinkHelper = new __PTClock_SinkHelper();
            int dwCookie = 0;
            // If Advise throws, the helper is never added to the list, and the list and connection
            // point stay as they were.
            this.m_ConnectionPoint.Advise(oSinkHelper, out dwCookie);
            // The cookie is the only handle Unadvise accepts, so it has to be stored with the
            // helper for remove_SelectAll to find it later.
            oSinkHelper.m_dwCookie = dwCookie;
            oSinkHelper.m_SelectAllDelegate = handler;
            // One list holds the helpers for all seven event kinds, and each helper has exactly
            // one of its delegate fields set by its add_ method.
            this.m_aEventSinkHelpers.Add(oSinkHelper);
        }
        }
        
        /// <summary>
        /// Removes at most one subscription, the first helper whose SelectAll delegate equals the
        /// handler; a handler that was never added leaves everything unchanged.
        /// </summary>
        public void remove_SelectAll(__PTClock_SelectAllEventHandler handler)
        {lock (this){
            // A null list means nothing is subscribed, either because nothing was ever added or
            // because the last helper was already removed, so the call does nothing.
            if ((this.m_aEventSinkHelpers == null))
            {
                return;
            }
            // eventCount is the size of the list before removal, counting helpers of every event
            // kind, not only SelectAll ones.
            int eventCount = this.m_aEventSinkHelpers.Count;
            for (int index = 0; (index < eventCount); index = (index + 1))
            {
                __PTClock_SinkHelper oSinkHelper = ((__PTClock_SinkHelper)(this.m_aEventSinkHelpers[index]));
                // Delegate.Equals compares both the target and the method, so a new delegate that
                // wraps the same method on the same object still matches.
                if (((oSinkHelper.m_SelectAllDelegate != null) 
                            && oSinkHelper.m_SelectAllDelegate.Equals(handler)))
                {
                    this.m_aEventSinkHelpers.RemoveAt(index);
                    // The helper is taken out of the list first and then unadvised with its stored
                    // cookie, so the source stops calling it.
                    this.m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                    // For example, with two MouseUp helpers eventCount is 2, the first removal
                    // only unadvises, and the second removal sees 1 and releases the connection
                    // point; nulling both fields makes the next add_ call Init again.
                    if ((eventCount == 1))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                        break;
                    }
                    
                    break;
                }
                
            }
        }
        }
        
        /// <summary>
        /// Works the same way as add_SelectAll, but the delegate is stored in m_MouseUpDelegate on
        /// the new helper.
        /// </summary>
        public void add_MouseUp(__PTClock_MouseUpEventHandler handler)
        {lock (this){
            if ((this.m_ConnectionPoint == null))
            {
                this.Init();
            }
            __PTClock_SinkHelper oSinkHelper = new __PTClock_SinkHelper();
            int dwCookie = 0;
            this.m_ConnectionPoint.Advise(oSinkHelper, out dwCookie);
            oSinkHelper.m_dwCookie = dwCookie;
            oSinkHelper.m_MouseUpDelegate = handler;
            this.m_aEventSinkHelpers.Add(oSinkHelper);
        }
        }
        
        /// <summary>
        /// Matches only on m_MouseUpDelegate, so helpers added for other events are skipped even
        /// when they wrap the same method.
        /// </summary>
        public void remove_MouseUp(__PTClock_MouseUpEventHandler handler)
        {lock (this){
            if ((this.m_aEventSinkHelpers == null))
            {
                return;
            }
            int eventCount = this.m_aEventSinkHelpers.Count;
            for (int index = 0; (index < eventCount); index = (index + 1))
            {
                __PTClock_SinkHelper oSinkHelper = ((__PTClock_SinkHelper)(this.m_aEventSinkHelpers[index]));
                if (((oSinkHelper.m_MouseUpDelegate != null) 
                            && oSinkHelper.m_MouseUpDelegate.Equals(handler)))
                {
                    this.m_aEventSinkHelpers.RemoveAt(index);
                    this.m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                    if ((eventCount == 1))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                        break;
                    }
                    
                    break;
                }
                
            }
        }
        }
        
        /// <summary>
        /// Each MouseMove subscription advises its own helper, so one event raised by the source
        /// reaches every subscribed MouseMove handler through its own helper.
        /// </summary>
        public void add_MouseMove(__PTClock_MouseMoveEventHandler handler)
        {lock (this){
            if ((this.m_ConnectionPoint == null))
            {
                this.Init();
            }
            __PTClock_SinkHelper oSinkHelper = new __PTClock_SinkHelper();
            int dwCookie = 0;
            this.m_ConnectionPoint.Advise(oSinkHelper, out dwCookie);
            oSinkHelper.m_dwCookie = dwCookie;
            oSinkHelper.m_MouseMoveDelegate = handler;
            this.m_aEventSinkHelpers.Add(oSinkHelper);
        }
        }
        
        /// <summary>
        /// The loop stops right after the first match, so a handler added twice for MouseMove keeps
        /// one live subscription after one removal.
        /// </summary>
        public void remove_MouseMove(__PTClock_MouseMoveEventHandler handler)
        {lock (this){
            if ((this.m_aEventSinkHelpers == null))
            {
                return;
            }
            int eventCount = this.m_aEventSinkHelpers.Count;
            for (int index = 0; (index < eventCount); index = (index + 1))
            {
                __PTClock_SinkHelper oSinkHelper = ((__PTClock_SinkHelper)(this.m_aEventSinkHelpers[index]));
                if (((oSinkHelper.m_MouseMoveDelegate != null) 
                            && oSinkHelper.m_MouseMoveDelegate.Equals(handler)))
                {
                    this.m_aEventSinkHelpers.RemoveAt(index);
                    this.m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                    if ((eventCount == 1))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                        break;
                    }
                    
                    break;
                }
                
            }
        }
        }
        
        /// <summary>
        /// Initialises the connection point on demand like the other add_ methods and advises a
        /// helper whose MouseDown delegate is set.
        /// </summary>
        public void add_MouseDown(__PTClock_MouseDownEventHandler handler)
        {lock (this){
            if ((this.m_ConnectionPoint == null))
            {
                this.Init();
            }
            __PTClock_SinkHelper oSinkHelper = new __PTClock_SinkHelper();
            int dwCookie = 0;
            this.m_ConnectionPoint.Advise(oSinkHelper, out dwCookie);
            oSinkHelper.m_dwCookie = dwCookie;
            oSinkHelper.m_MouseDownDelegate = handler;
            this.m_aEventSinkHelpers.Add(oSinkHelper);
        }
        }
        
        /// <summary>
        /// Releasing the connection point here depends on the combined count of all event kinds, so
        /// it only happens when this MouseDown helper was the last one in the list.
        /// </summary>
        public void remove_MouseDown(__PTClock_MouseDownEventHandler handler)
        {lock (this){
            if ((this.m_aEventSinkHelpers == null))
            {
                return;
            }
            int eventCount = this.m_aEventSinkHelpers.Count;
            for (int index = 0; (index < eventCount); index = (index + 1))
            {
                __PTClock_SinkHelper oSinkHelper = ((__PTClock_SinkHelper)(this.m_aEventSinkHelpers[index]));
                if (((oSinkHelper.m_MouseDownDelegate != null) 
                            && oSinkHelper.m_MouseDownDelegate.Equals(handler)))
                {
                    this.m_aEventSinkHelpers.RemoveAt(index);
                    this.m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                    if ((eventCount == 1))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                        break;
                    }
                    
                    break;
                }
                
            }
        }
        }
        
        /// <summary>
        /// Subscribes a Change handler through its own advised helper.
        /// </summary>
        public void add_Change(__PTClock_ChangeEventHandler handler)
        {lock (this){
            if ((this.m_ConnectionPoint == null))
            {
                this.Init();
            }
            __PTClock_SinkHelper oSinkHelper = new __PTClock_SinkHelper();
            int dwCookie = 0;
            this.m_ConnectionPoint.Advise(oSinkHelper, out dwCookie);
            oSinkHelper.m_dwCookie = dwCookie;
            oSinkHelper.m_ChangeDelegate = handler;
            this.m_aEventSinkHelpers.Add(oSinkHelper);
        }
        }
        
        /// <summary>
        /// Unadvises and drops the first helper whose Change delegate equals the handler, releasing
        /// the connection point if that empties the list.
        /// </summary>
        public void remove_Change(__PTClock_ChangeEventHandler handler)
        {lock (this){
            if ((this.m_aEventSinkHelpers == null))
            {
                return;
            }
            int eventCount = this.m_aEventSinkHelpers.Count;
            for (int index = 0; (index < eventCount); index = (index + 1))
            {
                __PTClock_SinkHelper oSinkHelper = ((__PTClock_SinkHelper)(this.m_aEventSinkHelpers[index]));
                if (((oSinkHelper.m_ChangeDelegate != null) 
                            && oSinkHelper.m_ChangeDelegate.Equals(handler)))
                {
                    this.m_aEventSinkHelpers.RemoveAt(index);
                    this.m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                    if ((eventCount == 1))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                        break;
                    }
                    
                    break;
                }
                
            }
        }
        }
        
        /// <summary>
        /// Subscribes a KeyDown handler through its own advised helper.
        /// </summary>
        public void add_KeyDown(__PTClock_KeyDownEventHandler handler)
        {lock (this){
            if ((this.m_ConnectionPoint == null))
            {
                this.Init();
            }
            __PTClock_SinkHelper oSinkHelper = new __PTClock_SinkHelper();
            int dwCookie = 0;
            this.m_ConnectionPoint.Advise(oSinkHelper, out dwCookie);
            oSinkHelper.m_dwCookie = dwCookie;
            oSinkHelper.m_KeyDownDelegate = handler;
            this.m_aEventSinkHelpers.Add(oSinkHelper);
        }
        }
        
        /// <summary>
        /// Unadvises and drops the first helper whose KeyDown delegate equals the handler, and
        /// returns quietly if the list is null.
        /// </summary>
        public void remove_KeyDown(__PTClock_KeyDownEventHandler handler)
        {lock (this){
            if ((this.m_aEventSinkHelpers == null))
            {
                return;
            }
            int eventCount = this.m_aEventSinkHelpers.Count;
            for (int index = 0; (index < eventCount); index = (index + 1))
            {
                __PTClock_SinkHelper oSinkHelper = ((__PTClock_SinkHelper)(this.m_aEventSinkHelpers[index]));
                if (((oSinkHelper.m_KeyDownDelegate != null) 
                            && oSinkHelper.m_KeyDownDelegate.Equals(handler)))
                {
                    this.m_aEventSinkHelpers.RemoveAt(index);
                    this.m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                    if ((eventCount == 1))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                        break;
                    }
                    
                    break;
                }
                
            }
        }
        }
        
        /// <summary>
        /// Subscribes a KeyUp handler through its own advised helper.
        /// </summary>
        public void add_KeyUp(__PTClock_KeyUpEventHandler handler)
        {lock (this){
            if ((this.m_ConnectionPoint == null))
            {
                this.Init();
            }
            __PTClock_SinkHelper oSinkHelper = new __PTClock_SinkHelper();
            int dwCookie = 0;
            this.m_ConnectionPoint.Advise(oSinkHelper, out dwCookie);
            oSinkHelper.m_dwCookie = dwCookie;
            oSinkHelper.m_KeyUpDelegate = handler;
            this.m_aEventSinkHelpers.Add(oSinkHelper);
        }
        }
        
        /// <summary>
        /// Unadvises and drops the first helper whose KeyUp delegate equals the handler, releasing
        /// the connection point when it was the only helper left.
        /// </summary>
        public void remove_KeyUp(__PTClock_KeyUpEventHandler handler)
        {lock (this){
            if ((this.m_aEventSinkHelpers == null))
            {
                return;
            }
            int eventCount = this.m_aEventSinkHelpers.Count;
            for (int index = 0; (index < eventCount); index = (index + 1))
            {
                __PTClock_SinkHelper oSinkHelper = ((__PTClock_SinkHelper)(this.m_aEventSinkHelpers[index]));
                if (((oSinkHelper.m_KeyUpDelegate != null) 
                            && oSinkHelper.m_KeyUpDelegate.Equals(handler)))
                {
                    this.m_aEventSinkHelpers.RemoveAt(index);
                    this.m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                    if ((eventCount == 1))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                        break;
                    }
                    
                    break;
                }
                
            }
        }
        }
        #endregion
        
        /// <summary>
        /// Set once by the constructor and kept for the whole life of the object, so Init can be
        /// called again after a full release.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Is null both before the first subscription and after the last one is removed, and the
        /// remove_ methods check for this.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// A null value is the signal every add_ method uses to run Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// The cast runs a QueryInterface on a COM object and throws InvalidCastException if the
        /// object does not implement IConnectionPointContainer; nothing is advised yet at this
        /// point.
        /// </summary>
        public __PTClock_EventProvider(object connectionPointContainerObject)
        {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(connectionPointContainerObject));
        }
        
        /// <summary>
        /// Does not unadvise any live helpers itself.
        /// </summary>
        public void Dispose()
        {
            // Calls Finalize on this instance through reflection, and because Invoke dispatches
            // virtually, any Finalize override in this partial class runs.
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            // Stops the garbage collector from running the finalizer a second time after it was
            // already called above.
            System.GC.SuppressFinalize(this);
        }
    }
}
