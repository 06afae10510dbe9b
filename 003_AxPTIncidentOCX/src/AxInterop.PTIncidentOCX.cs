/*
 * Forwards COM events from the incident control, received through the __PTIncident sink interface,
 * to the owning AxPTIncident wrapper as .NET events. Each handler wraps its arguments in an
 * event-args object, calls the parent's matching Raise method, then copies any by-ref values back
 * to the caller.
 */
#pragma warning disable 1591

namespace AxPTIncidentOCX
{
    using System;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
 

    /// <summary>
    /// ClassInterfaceType.None stops a class interface being generated, so COM sees only the
    /// implemented sink interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxPTIncidentEventMulticaster : PTIncidentOCX.__PTIncident
    {
        private AxPTIncident parent;

        /// <summary>
        /// Every handler dereferences parent, so it must be non-null.
        /// </summary>
        public AxPTIncidentEventMulticaster(AxPTIncident parent)
        {
            this.parent = parent;
        }

        public virtual void BeforeSave(ref bool bCancel)
        {
            __PTIncident_BeforeSaveEvent e = new __PTIncident_BeforeSaveEvent(bCancel);
            parent.RaiseOnBeforeSave(parent, e);
            // Writing e.bCancel back through the ref parameter returns to the control whatever
            // value a .NET handler set.
            bCancel = e.bCancel;
        }

        public virtual void AfterSave()
        {
            EventArgs e = new EventArgs();
            parent.RaiseOnAfterSave(parent, e);
        }

        public virtual void Cancel()
        {
            EventArgs e = new EventArgs();
            parent.RaiseOnCancelEvent(parent, e);
        }

        public virtual void MouseDown(ref short button, ref short shift, ref float x, ref float y)
        {
            __PTIncident_MouseDownEvent e = new __PTIncident_MouseDownEvent(button, shift, x, y);
            parent.RaiseOnMouseDownEvent(parent, e);
            // Copying the fields back lets handlers change the button, shift and coordinates the
            // control receives.
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }

        public virtual void MouseUp(ref short button, ref short shift, ref float x, ref float y)
        {
            __PTIncident_MouseUpEvent e = new __PTIncident_MouseUpEvent(button, shift, x, y);
            parent.RaiseOnMouseUpEvent(parent, e);
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }

        public virtual void LogIncident()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnLogIncident(parent, e);
        }

        public virtual void FieldFocusChanged(ref string fieldName)
        {
            __PTIncident_FieldFocusChangedEvent e = new __PTIncident_FieldFocusChangedEvent(fieldName);
            parent.RaiseOnFieldFocusChanged(parent, e);
            // The field name a handler leaves in e.fieldName replaces the original through the ref
            // parameter.
            fieldName = e.fieldName;
        }
    }
}
#pragma warning restore 1591
