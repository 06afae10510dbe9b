using System;
using System.Collections;
using System.Threading;

/// <summary>
/// the queue for communication between the C++ worker thread and the C#-thread
/// which is controlling the worker thread
/// </summary>
public class clsPPObjectQueue
{
    // lock to control the access to the queue
    private readonly Object listLock = new Object();

    // the queue where information on the scanlines is stored
    private Queue queue = new Queue();

    /// <summary>
    /// return the lenght of the queue
    /// </summary>
    public int Lenght
    {
        // Read without taking listLock, so the count can already be stale when the caller uses it.
        get { return queue.Count; }
    }

    public void Produce(Object o)
    {
        lock (listLock)
        {
            queue.Enqueue(o);
            // Pulses only when the queue goes from empty to one item, because a consumer can only
            // be waiting while the queue is empty.
            if (queue.Count == 1)
            {
                Monitor.Pulse(listLock);
            }
        }
    }

    public Object Consume()
    {
        Object o;
        lock (listLock)
        {
            // The loop re-checks the count after waking, so a consumer never dequeues from an
            // empty queue. Consume blocks until an item arrives.
            while (queue.Count == 0)
            {
                Monitor.Wait(listLock);
            }

            o = queue.Dequeue();
        }
        return o;
    }
}
