/*
 * Declares the COM-facing types of the PTIncident control: the coclass interfaces PTIncident and
 * clsConditionCode, the __PTIncident_Event interface that exposes the control's connection-point
 * events as .NET events, a provider that backs those events, and ConditionCode, the in-memory code
 * object the control lists. Adding a handler finds the control's __PTIncident connection point on
 * first use, wraps just that delegate in a new sink helper and advises it. Removing a handler
 * unadvises its helper, and removing the last one, Dispose or finalization releases the point so
 * that a later Add starts over. The provider's state is guarded by locking on the provider itself.
 */
namespace PTIncidentOCX
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// The PTIncident coclass interface: the class interface and the control's events together.
    /// </summary>
    [ComImport]
    [Guid("BBC45A18-4329-47EC-B697-377E12508DCB")]
    [CoClass(typeof(PTIncidentClass))]
    public interface PTIncident : _PTIncident, __PTIncident_Event
    {
    }

    /// <summary>
    /// Coclass interface for condition codes, whose creatable class is clsConditionCodeClass;
    /// ConditionCode below implements it directly.
    /// </summary>
    [ComImport]
    [Guid("EDE69E84-3E37-4ED0-9560-AF8F08F2E4E6")]
    [CoClass(typeof(clsConditionCodeClass))]
    public interface clsConditionCode : _clsConditionCode
    {
    }

    /// <summary>
    /// The control's events as .NET events; __PTIncident_EventProvider connects them to the control's
    /// __PTIncident connection point. The Cancel event is CancelEvent here, as C# can't give a class a
    /// method and an event of one name (_PTIncident has the method Cancel).
    /// </summary>
    [ComEventInterface(typeof(__PTIncident), typeof(__PTIncident_EventProvider))]
    [ComVisible(false)]
    public interface __PTIncident_Event
    {
        /// <summary>
        /// The control passes BeforeSave a flag by reference, and Save stops when the flag is true
        /// after every sink has run.
        /// </summary>
        event __PTIncident_BeforeSaveEventHandler BeforeSave;
        event __PTIncident_AfterSaveEventHandler AfterSave;
        event __PTIncident_CancelEventHandler CancelEvent;
        event __PTIncident_MouseDownEventHandler MouseDown;
        event __PTIncident_MouseUpEventHandler MouseUp;
        event __PTIncident_LogIncidentEventHandler LogIncident;
        event __PTIncident_FieldFocusChangedEventHandler FieldFocusChanged;
    }

    /// <summary>
    /// Joins the .NET events of __PTIncident_Event to the control's connection point: each handler
    /// added gets its own __PTIncident_SinkHelper, advised on the point; the last one removed lets
    /// the point go.
    /// </summary>
    internal sealed class __PTIncident_EventProvider : __PTIncident_Event, IDisposable
    {
        /// <summary>
        /// The control object passed in; the cast throws InvalidCastException when that object is
        /// not a connection point container.
        /// </summary>
        private readonly IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one helper per handler added. It is null before the first Add and again after
        /// Release.
        /// </summary>
        private List<__PTIncident_SinkHelper> m_aEventSinkHelpers;
        /// <summary>
        /// Found on the first Add and cleared by Release.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        public __PTIncident_EventProvider(object connectionPointContainerObject)
        {
            m_ConnectionPointContainer = (IConnectionPointContainer)connectionPointContainerObject;
        }

        /// <summary>
        /// Runs under the provider's lock. On the first handler it asks the container for the point
        /// of __PTIncident's GUID, then gives each handler its own helper with set filling the one
        /// delegate field. Adding the same handler twice therefore advises two helpers, and the
        /// handler is called twice per event.
        /// </summary>
        private void Add(Action<__PTIncident_SinkHelper> set)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Guid iid = typeof(__PTIncident).GUID;
                    m_ConnectionPointContainer.FindConnectionPoint(ref iid, out m_ConnectionPoint);
                    m_aEventSinkHelpers = new List<__PTIncident_SinkHelper>();
                }
                __PTIncident_SinkHelper helper = new __PTIncident_SinkHelper();
                set(helper);
                // Advise returns the cookie that Unadvise needs later. If Advise throws, the
                // helper is never listed.
                m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
                m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Removes the first helper whose field holds the given delegate, one per call. Removing a
        /// handler that was never added, or removing after Release, does nothing.
        /// </summary>
        private void Remove(Func<__PTIncident_SinkHelper, bool> holds)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;
                __PTIncident_SinkHelper helper = m_aEventSinkHelpers.Find(h => holds(h));
                if (helper == null) return;
                m_aEventSinkHelpers.Remove(helper);
                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // When the last helper goes, the list is empty, so Release only drops the point.
                if (m_aEventSinkHelpers.Count == 0) Release();
            }
        }

        /// <summary>
        /// Unadvises any helpers still listed (on Dispose or finalization), releases the point and
        /// nulls both fields, so the next Add finds the point again. Callers hold the lock.
        /// </summary>
        private void Release()
        {
            if (m_ConnectionPoint == null) return;
            foreach (__PTIncident_SinkHelper helper in m_aEventSinkHelpers) m_ConnectionPoint.Unadvise(helper.m_dwCookie);
            // Marshal.ReleaseComObject throws on a managed object, so it is called only when the
            // point is a COM wrapper.
            if (Marshal.IsComObject(m_ConnectionPoint)) Marshal.ReleaseComObject(m_ConnectionPoint);
            m_ConnectionPoint = null;
            m_aEventSinkHelpers = null;
        }

        /// <summary>
        /// Each accessor pairs one delegate field: add sets it on a new helper and remove matches
        /// on it, so a BeforeSave handler never matches a helper made for another event.
        /// </summary>
        public event __PTIncident_BeforeSaveEventHandler BeforeSave { add { Add(h => h.m_BeforeSaveDelegate = value); } remove { Remove(h => Equals(h.m_BeforeSaveDelegate, value)); } }
        public event __PTIncident_AfterSaveEventHandler AfterSave { add { Add(h => h.m_AfterSaveDelegate = value); } remove { Remove(h => Equals(h.m_AfterSaveDelegate, value)); } }
        public event __PTIncident_CancelEventHandler CancelEvent { add { Add(h => h.m_CancelDelegate = value); } remove { Remove(h => Equals(h.m_CancelDelegate, value)); } }
        public event __PTIncident_MouseDownEventHandler MouseDown { add { Add(h => h.m_MouseDownDelegate = value); } remove { Remove(h => Equals(h.m_MouseDownDelegate, value)); } }
        public event __PTIncident_MouseUpEventHandler MouseUp { add { Add(h => h.m_MouseUpDelegate = value); } remove { Remove(h => Equals(h.m_MouseUpDelegate, value)); } }
        public event __PTIncident_LogIncidentEventHandler LogIncident { add { Add(h => h.m_LogIncidentDelegate = value); } remove { Remove(h => Equals(h.m_LogIncidentDelegate, value)); } }
        public event __PTIncident_FieldFocusChangedEventHandler FieldFocusChanged { add { Add(h => h.m_FieldFocusChangedDelegate = value); } remove { Remove(h => Equals(h.m_FieldFocusChangedDelegate, value)); } }

        /// <summary>
        /// Unadvises and lets the point go if the provider was never disposed.
        /// </summary>
        ~__PTIncident_EventProvider()
        {
            lock (this) Release();
        }

        public void Dispose()
        {
            lock (this) Release();
            // Release has already run, so the finalizer is not needed.
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>One code of the inspection's ConditionCodes table, as the control lists it.</summary>
    public class ConditionCode : clsConditionCode
    {
        /// <summary>
        /// The constructor turns null strings into "", so ToString and the control's code
        /// comparisons start from non-null text.
        /// </summary>
        private string code, description, category;
        private uint categoryColor;
        private int id;

        /// <summary>
        /// The control passes id as the code's 1-based position in its sorted list, not as a
        /// database key.
        /// </summary>
        public ConditionCode(int id, string code, string description, string category, uint categoryColor)
        {
            this.id = id;
            this.code = code ?? "";
            this.description = description ?? "";
            this.category = category ?? "";
            this.categoryColor = categoryColor;
        }

        /// <summary>
        /// These setters take ref parameters to fit the COM property shape; each one only stores
        /// the value passed in.
        /// </summary>
        public void set_ConditionCode(ref string p0) { code = p0; }
        public string get_ConditionCode() { return code; }
        public void set_ConditionCodeID(ref int p0) { id = p0; }
        public int get_ConditionCodeID() { return id; }
        public void set_CategoryColor(ref uint p0) { categoryColor = p0; }
        public uint get_CategoryColor() { return categoryColor; }
        public string get_Category() { return category; }
        public void set_Category(ref string p0) { category = p0; }
        public string get_Description() { return description; }
        public void set_Description(ref string p0) { description = p0; }

        /// <summary>
        /// Code "A1" with description "Root" gives "A1 - Root"; an empty description gives just
        /// "A1". The control's combo box shows this text and splits typed text on " - " to get the
        /// code back.
        /// </summary>
        public override string ToString() { return description.Length > 0 ? code + " - " + description : code; }
    }
}
