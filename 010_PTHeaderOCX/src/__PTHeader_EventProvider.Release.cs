/*
 * Finalising the PTHeader event provider runs Release, which takes the object's lock, unadvises
 * each sink helper by its cookie and then drops the connection point and the helper list. Because
 * it clears both, any later call finds the connection point null and returns at once.
 */
namespace PTHeaderOCX
{
    internal sealed partial class __PTHeader_EventProvider
    {
        /// <summary>
        /// Only the finaliser calls Release in this file, so cleanup here happens when the garbage
        /// collector finalises the provider.
        /// </summary>
        ~__PTHeader_EventProvider()
        {
            this.Release();
        }

        /// <summary>
        /// The finalization cleanup: unadvises every sink still connected and lets the connection
        /// point go.
        /// </summary>
        private void Release()
        {
            lock (this)
            {
                // A null connection point means nothing was connected or Release has already run;
                // returning here keeps the loop off the helper list, which is null by then.
                if (this.m_ConnectionPoint == null) return;
                foreach (global::PTHeaderOCX.__PTHeader_SinkHelper eventSinkHelper in this.m_aEventSinkHelpers)
                {
                    // Each helper's cookie is the value that identifies its connection, so
                    // Unadvise needs the matching cookie to break that link.
                    this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                }
                if (System.Runtime.InteropServices.Marshal.IsComObject(this.m_ConnectionPoint))
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                }
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
            }
        }
    }
}
