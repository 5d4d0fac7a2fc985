/*
 * Bridges COM connection-point progress events to .NET delegates. The event provider wraps the
 * event source as an IConnectionPointContainer and finds the connection point on the first
 * subscription. Each added handler gets its own sink, which is advised and whose cookie is kept in
 * a shared list. The sink forwards each progress value or message to the one delegate it holds.
 * Removal unadvises the first matching sink and, if it was the last, releases the connection point
 * so a later add starts over; all subscription changes run under a lock on the provider.
 */
namespace RAS400 {
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __HECRASController_SinkHelper : __HECRASController {
        /// <summary>
        /// Each sink holds only one handler; the other event's field stays null, so that callback
        /// does nothing on this sink.
        /// </summary>
        public __HECRASController_ComputeProgressBarEventHandler m_ComputeProgressBarDelegate;
        public __HECRASController_ComputeProgressMessageEventHandler m_ComputeProgressMessageDelegate;
        /// <summary>
        /// Cookie returned by Advise; removal passes it to Unadvise to disconnect exactly this
        /// sink.
        /// </summary>
        public int m_dwCookie;
        public void ComputeProgressBar(float progress) {
            if (m_ComputeProgressBarDelegate != null) m_ComputeProgressBarDelegate.Invoke(progress);
        }
        public void ComputeProgressMessage(string message) {
            if (m_ComputeProgressMessageDelegate != null) m_ComputeProgressMessageDelegate.Invoke(message);
        }
        /// <summary>
        /// Only the provider creates sinks; the cookie stays 0 until Advise returns one.
        /// </summary>
        internal __HECRASController_SinkHelper() {
            m_dwCookie = 0;
            m_ComputeProgressBarDelegate = null;
            m_ComputeProgressMessageDelegate = null;
        }
    }
}
namespace RAS400 {
    using System;
    using System.Collections;
    using System.Threading;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    internal sealed partial class __HECRASController_EventProvider : __HECRASController_Event, IDisposable {
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// One entry per added handler across both events; null before the first add and again
        /// after the last removal.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means not connected: the add methods call Init when it is null.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Runs only inside an add method's lock; it builds the event interface ID from the fixed
        /// bytes, finds that connection point and starts an empty sink list.
        /// </summary>
        private void Init() {
            IConnectionPoint connectionPoint = null;
            Guid eventIid;
            byte[] iidBytes = new byte[16];
            iidBytes[0] = 60;
            iidBytes[1] = 145;
            iidBytes[2] = 211;
            iidBytes[3] = 237;
            iidBytes[4] = 98;
            iidBytes[5] = 152;
            iidBytes[6] = 176;
            iidBytes[7] = 70;
            iidBytes[8] = 147;
            iidBytes[9] = 64;
            iidBytes[10] = 118;
            iidBytes[11] = 246;
            iidBytes[12] = 57;
            iidBytes[13] = 34;
            iidBytes[14] = 79;
            iidBytes[15] = 219;
            eventIid = new Guid(iidBytes);
            m_ConnectionPointContainer.FindConnectionPoint(ref eventIid, out connectionPoint);
            m_ConnectionPoint = connectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        /// <summary>
        /// Every call advises a new sink, so adding the same handler twice registers two sinks and
        /// both receive each callback.
        /// </summary>
        public void add_ComputeProgressBar(__HECRASController_ComputeProgressBarEventHandler handler) {
            Monitor.Enter(this);
            try {
                if (m_ConnectionPoint == null) Init();
                __HECRASController_SinkHelper sinkHelper = new __HECRASController_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_ComputeProgressBarDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally {
                Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes only the first sink whose bar delegate equals the handler, so a handler added
        /// twice needs two removals; an unknown handler changes nothing.
        /// </summary>
        public void remove_ComputeProgressBar(__HECRASController_ComputeProgressBarEventHandler handler) {
            Monitor.Enter(this);
            try {
                if (m_aEventSinkHelpers != null) {
                    int count = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count) {
                        do {
                            __HECRASController_SinkHelper sinkHelper = (__HECRASController_SinkHelper)m_aEventSinkHelpers[index];
                            if (sinkHelper.m_ComputeProgressBarDelegate != null && sinkHelper.m_ComputeProgressBarDelegate.Equals(handler)) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                // count is the size before removal, so 1 means the list is now
                                // empty. Example: with one bar and one message handler, count is
                                // 2, so removing the bar handler keeps the connection for the
                                // message sink.
                                if (count <= 1) {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;
                            }
                            index = index + 1;
                        } while (index < count);
                    }
                }
            }
            finally {
                Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Same pattern as the bar subscription, but only the message delegate is set.
        /// </summary>
        public void add_ComputeProgressMessage(__HECRASController_ComputeProgressMessageEventHandler handler) {
            Monitor.Enter(this);
            try {
                if (m_ConnectionPoint == null) Init();
                __HECRASController_SinkHelper sinkHelper = new __HECRASController_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_ComputeProgressMessageDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally {
                Monitor.Exit(this);
            }
        }
        public void remove_ComputeProgressMessage(__HECRASController_ComputeProgressMessageEventHandler handler) {
            Monitor.Enter(this);
            try {
                if (m_aEventSinkHelpers != null) {
                    int count = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count) {
                        do {
                            __HECRASController_SinkHelper sinkHelper = (__HECRASController_SinkHelper)m_aEventSinkHelpers[index];
                            if (sinkHelper.m_ComputeProgressMessageDelegate != null && sinkHelper.m_ComputeProgressMessageDelegate.Equals(handler)) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count <= 1) {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;
                            }
                            index = index + 1;
                        } while (index < count);
                    }
                }
            }
            finally {
                Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Only stores the container; no COM call happens until a handler is added.
        /// </summary>
        public __HECRASController_EventProvider(object eventSource) {
            m_ConnectionPointContainer = (IConnectionPointContainer)eventSource;
        }
        /// <summary>
        /// Runs the finalization cleanup now, then stops the GC from running the finalizer again.
        /// </summary>
        public void Dispose() {
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
