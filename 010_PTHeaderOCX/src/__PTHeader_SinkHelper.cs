/*
 * Forwards each call of the __PTHeader interface to a matching public delegate field, so this
 * object can stand in for that interface and route every call to whatever handler was stored. Each
 * method checks only its own field: if it is set, the method invokes it with the same arguments,
 * and if it is null, the call is ignored. Parameters declared ref are passed on by reference, so a
 * handler's changes reach the caller.
 */
using System.Runtime.InteropServices;

namespace PTHeaderOCX {
    /// <summary>
    /// ClassInterfaceType.None gives COM no class interface, so callers reach the object only
    /// through __PTHeader; FHidden hides the type in type library browsers.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class __PTHeader_SinkHelper : __PTHeader {
        public __PTHeader_MouseDownEventHandler m_MouseDownDelegate;
        public __PTHeader_MouseUpEventHandler m_MouseUpDelegate;
        public __PTHeader_MouseMoveEventHandler m_MouseMoveDelegate;
        public __PTHeader_KeyDownEventHandler m_KeyDownDelegate;
        public __PTHeader_KeyPressEventHandler m_KeyPressDelegate;
        public __PTHeader_KeyUpEventHandler m_KeyUpDelegate;
        public __PTHeader_HeaderChangedEventEventHandler m_HeaderChangedEventDelegate;
        public __PTHeader_FieldFocusChangedEventHandler m_FieldFocusChangedDelegate;
        /// <summary>
        /// The constructor sets m_dwCookie to zero, and nothing in this class reads or changes it.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// For example, if the handler sets x to 0, the caller sees x as 0 after this returns.
        /// </summary>
        public void MouseDown(ref short button, ref short shift, ref float x, ref float y) {
            if (m_MouseDownDelegate != null) {
                m_MouseDownDelegate.Invoke(ref button, ref shift, ref x, ref y);
                return;
            }
        }

        public void MouseUp(ref short button, ref short shift, ref float x, ref float y) {
            if (m_MouseUpDelegate != null) {
                m_MouseUpDelegate.Invoke(ref button, ref shift, ref x, ref y);
                return;
            }
        }

        public void MouseMove(ref short button, ref short shift, ref float x, ref float y) {
            if (m_MouseMoveDelegate != null) {
                m_MouseMoveDelegate.Invoke(ref button, ref shift, ref x, ref y);
                return;
            }
        }

        public void KeyDown(ref short keyCode, ref short shift) {
            if (m_KeyDownDelegate != null) {
                m_KeyDownDelegate.Invoke(ref keyCode, ref shift);
                return;
            }
        }

        /// <summary>
        /// A handler can change keyAscii, such as setting it to 0, and the caller receives that
        /// value.
        /// </summary>
        public void KeyPress(ref short keyAscii) {
            if (m_KeyPressDelegate != null) {
                m_KeyPressDelegate.Invoke(ref keyAscii);
                return;
            }
        }

        public void KeyUp(ref short keyCode, ref short shift) {
            if (m_KeyUpDelegate != null) {
                m_KeyUpDelegate.Invoke(ref keyCode, ref shift);
                return;
            }
        }

        /// <summary>
        /// Unlike the other methods, these arguments are passed by value, so a handler's changes
        /// never reach the caller.
        /// </summary>
        public void HeaderChangedEvent(bool changed, string first, string second, string third) {
            if (m_HeaderChangedEventDelegate != null) {
                m_HeaderChangedEventDelegate.Invoke(changed, first, second, third);
                return;
            }
        }

        public void FieldFocusChanged(ref string fieldName) {
            if (m_FieldFocusChangedDelegate != null) {
                m_FieldFocusChangedDelegate.Invoke(ref fieldName);
                return;
            }
        }

        /// <summary>
        /// Only code in the same assembly can create instances, and every event is ignored until
        /// its delegate field is assigned.
        /// </summary>
        internal __PTHeader_SinkHelper() {
            m_dwCookie = 0;
            m_MouseDownDelegate = null;
            m_MouseUpDelegate = null;
            m_MouseMoveDelegate = null;
            m_KeyDownDelegate = null;
            m_KeyPressDelegate = null;
            m_KeyUpDelegate = null;
            m_HeaderChangedEventDelegate = null;
            m_FieldFocusChangedDelegate = null;
        }
    }
}
