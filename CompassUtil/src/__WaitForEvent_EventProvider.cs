namespace CompassUtil
{
    // Event Support Class: C# event processing
    internal sealed class __WaitForEvent_EventProvider : __WaitForEvent_Event, System.IDisposable
    {
        // Private variables that are used by the routines to manage
        // the outgoing interface connection point.
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Initialize all local variables, in preparation for creating
        /// the connection point.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            System.Guid gEventGuid = new System.Guid(new byte[] { 0xb4, 0x2b, 0xa9, 0xeb,
                                                   0xb8, 0x3b, 0xd, 0x4c, 0x95, 0x3e, 0x91, 0x7c,
                                                   0x71, 0x96, 0x6a, 0x5f });

            // Connect to the connection point and then save the connection
            m_ConnectionPointContainer.FindConnectionPoint(ref gEventGuid, out pCP);
            m_ConnectionPoint = pCP;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Add a new event handler to receive an event from the sourceprogram.
        /// </summary>
        public void add_EventReceived(__WaitForEvent_EventReceivedEventHandler handler)
        {
            lock (this)
            {
                // The connection point is looked up on the first subscription, and again after the
                // last one has been released.
                if (m_ConnectionPoint == null)
                    Init();

                __WaitForEvent_SinkHelper SinkHelper = new __WaitForEvent_SinkHelper();

                int cookie = 0;

                // Insert a new helper object to wrap this event
                m_ConnectionPoint.Advise(SinkHelper, out cookie);
                // Remove passes this cookie to Unadvise to end exactly this sink's connection.
                SinkHelper.m_dwCookie = cookie;
                SinkHelper.m_EventReceivedDelegate = handler;

                m_aEventSinkHelpers.Add(SinkHelper);
            }
        }
        /// <summary>
        /// Remove an event handler.
        /// </summary>
        public void remove_EventReceived(__WaitForEvent_EventReceivedEventHandler handler)
        {
            lock (this)
            {
                // A null list means nothing is subscribed, so removing a handler does nothing.
                if (null != m_aEventSinkHelpers)
                {
                    int Index, Count;

                    Count = m_aEventSinkHelpers.Count;

                    for (Index = 0; Index < Count; Index++)
                    {
                        // Fetch this entry in the list and see if it is one we want to remove
                        __WaitForEvent_SinkHelper SinkHelper = (__WaitForEvent_SinkHelper)m_aEventSinkHelpers[Index];
                        // Delegate Equals compares target and method, so a separately created but
                        // equal delegate still finds its sink.
                        if ((SinkHelper.m_EventReceivedDelegate != null) && SinkHelper.m_EventReceivedDelegate.Equals(handler))
                        {
                            // Remove this sink from the array list and unadvise it from the connection point
                            m_aEventSinkHelpers.RemoveAt(Index);
                            m_ConnectionPoint.Unadvise(SinkHelper.m_dwCookie);

                            // Count was read before RemoveAt, so 1 means the sink just removed was
                            // the last one. Clearing the connection point and list makes the next
                            // add call Init again.
                            if (Count == 1)
                            {
                                // Release the connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Only the first matching sink is removed per call, and stopping here
                            // keeps the loop from indexing past the shortened list.
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Constructor for the event support class.
        /// </summary>
        public __WaitForEvent_EventProvider(object ConnectionPointContainer)
        {
            // The cast throws if the object does not implement IConnectionPointContainer.
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)ConnectionPointContainer;
        }

        event __WaitForEvent_EventReceivedEventHandler __WaitForEvent_Event.EventReceived
        {
            add { add_EventReceived(value); }
            remove { remove_EventReceived(value); }
        }

        /// <summary>
        /// Unadvises every sink still connected and releases the connection point.
        /// </summary>
        ~__WaitForEvent_EventProvider()
        {
            ReleaseConnection();
        }

        private void ReleaseConnection()
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    return;
                try
                {
                    foreach (__WaitForEvent_SinkHelper SinkHelper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(SinkHelper.m_dwCookie);
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                }
                catch (System.Exception)
                {
                }
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
            }
        }

        public void Dispose()
        {
            ReleaseConnection();
            System.GC.SuppressFinalize(this);
        }

    }
}
