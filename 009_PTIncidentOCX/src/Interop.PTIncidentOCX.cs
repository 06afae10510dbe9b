/*
 * Connects COM events from the incident control to .NET code, and defines the enums that the
 * control's interface uses. The sink class implements __PTIncident. Each event method reads its
 * own public delegate field. It returns without doing anything when that field is null, and
 * otherwise invokes the delegate with the event's arguments. Arguments passed by reference go
 * straight through, so a handler can change the values the caller sees afterward.
 */
namespace PTIncidentOCX
{
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// ClassInterfaceType.None stops COM from generating a class interface, so COM clients reach
    /// this object only through the __PTIncident interface it implements. FHidden marks the type as
    /// hidden in the type library.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class __PTIncident_SinkHelper : __PTIncident
    {
        // Methods
        internal __PTIncident_SinkHelper()
        {
            // Every delegate field starts null, so each event is ignored until a handler is
            // assigned to its field. The cookie starts at zero.
            this.m_dwCookie = 0;
            this.m_BeforeSaveDelegate = null;
            this.m_AfterSaveDelegate = null;
            this.m_CancelDelegate = null;
            this.m_MouseDownDelegate = null;
            this.m_MouseUpDelegate = null;
            this.m_LogIncidentDelegate = null;
            this.m_FieldFocusChangedDelegate = null;
            return;
        }
        
        public void AfterSave()
        {
            if (this.m_AfterSaveDelegate == null)
            {
                return;
            }
            this.m_AfterSaveDelegate.Invoke();
            return;
        }
        
        public void BeforeSave(ref bool cancel)
        {
            if (this.m_BeforeSaveDelegate == null)
            {
                return;
            }
            // A handler that sets cancel to true hands that value back to the code raising
            // BeforeSave. With no handler, cancel keeps whatever value the caller passed in.
            this.m_BeforeSaveDelegate.Invoke(ref cancel);
            return;
        }
        
        public void Cancel()
        {
            if (this.m_CancelDelegate == null)
            {
                return;
            }
            this.m_CancelDelegate.Invoke();
            return;
        }
        
        public void FieldFocusChanged(ref string fieldName)
        {
            if (this.m_FieldFocusChangedDelegate == null)
            {
                return;
            }
            // The handler receives the caller's string by reference and can replace it.
            this.m_FieldFocusChangedDelegate.Invoke(ref fieldName);
            return;
        }
        
        public void LogIncident()
        {
            if (this.m_LogIncidentDelegate == null)
            {
                return;
            }
            this.m_LogIncidentDelegate.Invoke();
            return;
        }
        
        public void MouseDown(ref short button, ref short shift, ref float x, ref float y)
        {
            if (this.m_MouseDownDelegate == null)
            {
                return;
            }
            // Button, shift and both coordinates pass by reference, so the handler can read and
            // change the caller's values. MouseUp works the same way.
            this.m_MouseDownDelegate.Invoke(ref button, ref shift, ref x, ref y);
            return;
        }
        
        public void MouseUp(ref short button, ref short shift, ref float x, ref float y)
        {
            if (this.m_MouseUpDelegate == null)
            {
                return;
            }
            this.m_MouseUpDelegate.Invoke(ref button, ref shift, ref x, ref y);
            return;
        }
        
        
        // Fields
        public __PTIncident_AfterSaveEventHandler m_AfterSaveDelegate;
        public __PTIncident_BeforeSaveEventHandler m_BeforeSaveDelegate;
        public __PTIncident_CancelEventHandler m_CancelDelegate;
        public int m_dwCookie;
        public __PTIncident_FieldFocusChangedEventHandler m_FieldFocusChangedDelegate;
        public __PTIncident_LogIncidentEventHandler m_LogIncidentDelegate;
        public __PTIncident_MouseDownEventHandler m_MouseDownDelegate;
        public __PTIncident_MouseUpEventHandler m_MouseUpDelegate;
    }
    
    /// <summary>
    /// A fixed Guid gives the enum a stable identity in the COM type library.
    /// </summary>
    [Guid("AA9493A2-C1DB-4D87-97B7-640296B9519D")]
    public enum CameraDirStyles
    {
        MeasuredFromCheckbox = 0,
        DirOptionButtons = 1,
        DirTextToggle = 2,
        DirWithAgainstCombo = 3,
        OwnerManaged = 4,
    }
    
    [Guid("29CC9C7A-31EC-4963-A30C-13D5D12C2DD8")]
    public enum ContinuousMode
    {
        StartFinish = 0,
        DistanceTo = 1,
    }
    
    [Guid("D4F3966E-7549-4435-B3EF-4E3EE68286BE")]
    public enum InspectionType
    {
        None = 0,
        Manhole = 1,
        Mainline = 2,
        /// <summary>
        /// These values are 0, 1, 2 and 4, each a single bit, unlike the sequential values in the
        /// other enums. Combined as integers, Manhole and Lateral give 5.
        /// </summary>
        Lateral = 4,
    }
    
    [Guid("4C70CCF7-A509-4B98-B092-5CE29BA24597")]
    public enum MenuType
    {
        Category = 0,
        code = 1,
        Modifier = 2,
    }
}
