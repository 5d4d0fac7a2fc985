/*
 * Bridges events raised by a COM object to .NET delegates. The event provider wraps the object's
 * connection point container. On the first handler added, it looks up a connection point. For each
 * handler it then creates a sink helper, registers it with Advise, and keeps it in a list along
 * with its cookie. When the COM side calls a sink method, the helper forwards the call to its
 * stored delegate. Removing a handler unadvises its helper, and removing the last one releases the
 * connection point, so the next add starts over.
 */
namespace RAS503
{
    using System;
    using System.Reflection;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Each instance is the callback target for a single Advise registration. The provider sets
    /// only one of the three delegates on each helper, so the other two callbacks on that instance
    /// do nothing.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __HECRASController_SinkHelper : __HECRASController
    {
        public __HECRASController_ComputeProgressEventEventHandler m_ComputeProgressEventDelegate;

        public __HECRASController_ComputeMessageEventEventHandler m_ComputeMessageEventDelegate;

        public __HECRASController_ComputeCompleteEventHandler m_ComputeCompleteDelegate;

        /// <summary>
        /// Cookie returned by Advise for this helper; the provider passes it to Unadvise when the
        /// matching handler is removed. It stays 0 until Advise succeeds.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// The null check makes any callback that arrives without a delegate assigned a no-op.
        /// </summary>
        public void ComputeProgressEvent(float progress)
        {
            if (this.m_ComputeProgressEventDelegate != null)
            {
                this.m_ComputeProgressEventDelegate(progress);
            }
        }

        public void ComputeMessageEvent(string message)
        {
            if (this.m_ComputeMessageEventDelegate != null)
            {
                this.m_ComputeMessageEventDelegate(message);
            }
        }

        public void ComputeComplete()
        {
            if (this.m_ComputeCompleteDelegate != null)
            {
                this.m_ComputeCompleteDelegate();
            }
        }

        internal __HECRASController_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_ComputeProgressEventDelegate = null;
            this.m_ComputeMessageEventDelegate = null;
            this.m_ComputeCompleteDelegate = null;
        }
    }

    internal sealed partial class __HECRASController_EventProvider : __HECRASController_Event, IDisposable
    {
        /// <summary>
        /// Set once by the constructor and used by Init each time a connection point is needed.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;

        /// <summary>
        /// Holds one helper per added handler, with all three event kinds mixed together. It is
        /// null before the first add and again after the last removal.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;

        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Called from the add methods under the lock whenever no connection point is held. It sets
        /// the connection point and a fresh list together, so both are null or both are set.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint ppCP = null;
            System.Guid riid;
            riid = new System.Guid(new byte[] { 36, 0x12, 0, 0xb6, 0xd8, 0x9d, 7, 0x4c, 0x92, 0xde, 0xc7, 0x3d, 0x81, 0xf1, 0x77, 0x2b });
            // Looks up the connection point for the fixed interface ID built on the previous line.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref riid, out ppCP);
            this.m_ConnectionPoint = ppCP;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        public void add_ComputeProgressEvent(__HECRASController_ComputeProgressEventEventHandler handler)
        {
            // Locking the provider serializes adds and removes, so the list and the connection
            // point always change together.
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __HECRASController_SinkHelper wrapper = new __HECRASController_SinkHelper();
                int pdwCookie = 0;
                // If Advise throws, the helper is never added to the list, so no helper is stored
                // without a valid cookie.
                this.m_ConnectionPoint.Advise(wrapper, out pdwCookie);
                
                wrapper.m_dwCookie = pdwCookie;
                wrapper.m_ComputeProgressEventDelegate = handler;
                this.m_aEventSinkHelpers.Add(wrapper);
            }
        }

        public void remove_ComputeProgressEvent(__HECRASController_ComputeProgressEventEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __HECRASController_SinkHelper helper = (__HECRASController_SinkHelper) this.m_aEventSinkHelpers[i];
                        // Delegate equality compares target and method, so passing an equal
                        // delegate to the remove method finds the helper. Because of the break
                        // below, only the first match is removed.
                        if ((helper.m_ComputeProgressEventDelegate != null) && helper.m_ComputeProgressEventDelegate.Equals(handler))
                        {
                            // The helper leaves the list before Unadvise. If Unadvise throws, the
                            // handler is still gone on the .NET side.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // The count was read before RemoveAt, so 1 here means the list is now
                            // empty. Example: with two progress handlers, the first removal sees
                            // count 2 and keeps the connection point; the second sees count 1,
                            // releases it, and clears both fields.
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_ComputeProgressEvent, but the handler is stored in the helper's
        /// message delegate.
        /// </summary>
        public void add_ComputeMessageEvent(__HECRASController_ComputeMessageEventEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __HECRASController_SinkHelper wrapper = new __HECRASController_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(wrapper, out pdwCookie);
               
                wrapper.m_dwCookie = pdwCookie;
                wrapper.m_ComputeMessageEventDelegate = handler;
                this.m_aEventSinkHelpers.Add(wrapper);
            }
        }

        /// <summary>
        /// Same matching and cleanup as remove_ComputeProgressEvent, but it compares only the
        /// message delegates.
        /// </summary>
        public void remove_ComputeMessageEvent(__HECRASController_ComputeMessageEventEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __HECRASController_SinkHelper helper = (__HECRASController_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ComputeMessageEventDelegate != null) && helper.m_ComputeMessageEventDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as the other add methods, but the handler is stored in the helper's
        /// completion delegate.
        /// </summary>
        public void add_ComputeComplete(__HECRASController_ComputeCompleteEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __HECRASController_SinkHelper wrapper = new __HECRASController_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(wrapper, out pdwCookie);
               
                wrapper.m_dwCookie = pdwCookie;
                wrapper.m_ComputeCompleteDelegate = handler;
                this.m_aEventSinkHelpers.Add(wrapper);
            }
        }

        /// <summary>
        /// Matches only completion delegates. Since all kinds share one list, removing the last
        /// handler of any kind releases the connection point.
        /// </summary>
        public void remove_ComputeComplete(__HECRASController_ComputeCompleteEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __HECRASController_SinkHelper helper = (__HECRASController_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ComputeCompleteDelegate != null) && helper.m_ComputeCompleteDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The cast throws InvalidCastException if the object does not implement
        /// IConnectionPointContainer. No connection point is sought until the first handler is
        /// added.
        /// </summary>
        public __HECRASController_EventProvider(object pointContainerObj)
        {
            this.m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer) pointContainerObj;
        }

        /// <summary>
        /// Runs this instance's Finalize through reflection, then calls GC.SuppressFinalize so the
        /// runtime does not run it again.
        /// </summary>
        public void Dispose()
        {
            typeof(object).GetMethod("Finalize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }
}
