// Stands in for an ActiveX control's OLE connection point (IConnectionPoint): the sinks advised for one
// outgoing (event) interface, which the control calls to raise its events.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace AxHosting
{
    /// <summary>
    /// Holds the advised sinks under a lock, keyed by cookies that count up from 1. Sinks&lt;T&gt;
    /// lists them in the order they were advised so the control can raise its events, and Find does
    /// the search a container's FindConnectionPoint makes.
    /// </summary>
    public class ConnectionPoint : IConnectionPoint
    {
        private readonly IConnectionPointContainer container;
        private readonly Type eventInterface;
        private readonly Dictionary<int, object> sinks = new Dictionary<int, object>();
        private int nextCookie = 1;

        public ConnectionPoint(IConnectionPointContainer container, Type eventInterface)
        {
            this.container = container;
            this.eventInterface = eventInterface;
        }

        public Guid Iid { get { return eventInterface.GUID; } }

        /// <summary>The advised sinks, in the order they were advised.</summary>
        public List<T> Sinks<T>()
        {
            lock (sinks) return sinks.OrderBy(p => p.Key).Select(p => p.Value).OfType<T>().ToList();
        }

        /// <summary>The connection point among points for the interface riid (FindConnectionPoint's work).</summary>
        public static IConnectionPoint Find(Guid riid, params ConnectionPoint[] points)
        {
            foreach (ConnectionPoint p in points)
                if (p.Iid == riid) return p;
            throw new COMException("No such connection point.", unchecked((int)0x80040200));
        }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            if (pUnkSink == null || !eventInterface.IsInstanceOfType(pUnkSink))
                throw new COMException("The sink does not support the event interface.", unchecked((int)0x80040202));
            lock (sinks)
            {
                pdwCookie = nextCookie++;
                sinks.Add(pdwCookie, pUnkSink);
            }
        }

        public void Unadvise(int dwCookie)
        {
            lock (sinks)
            {
                if (!sinks.Remove(dwCookie)) throw new COMException("Not connected.", unchecked((int)0x80040200));
            }
        }

        public void GetConnectionInterface(out Guid pIID)
        {
            pIID = Iid;
        }

        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
        {
            ppCPC = container;
        }

        public void EnumConnections(out IEnumConnections ppEnum)
        {
            throw new NotImplementedException();
        }
    }
}
