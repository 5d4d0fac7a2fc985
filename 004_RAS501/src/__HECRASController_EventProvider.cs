/*
 * Connects .NET event subscriptions to a COM connection point, so handlers for three compute
 * events get callbacks from the COM object passed to the constructor. Each add method finds the
 * connection point on first use. It then advises a new sink helper that holds the handler and
 * stores that helper, with its cookie, in a shared list. Each remove method finds the first helper
 * holding an equal handler and unadvises it by cookie. When the last helper goes, the remove
 * method releases the connection point. Every add and remove locks on the instance, so
 * subscriptions from several threads run one at a time.
 */
using System;
using System.Threading;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;

namespace RAS501{
	#pragma warning disable 108


	internal sealed class __HECRASController_EventProvider : __HECRASController_Event,IDisposable
	{
		/// <summary>
		/// Set only by the constructor, whose cast throws if the object passed in does not support
		/// IConnectionPointContainer.
		/// </summary>
		private IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Holds one sink helper per subscription across all three events; it is null before the
		/// first add and again after the last remove.
		/// </summary>
		private ArrayList  m_aEventSinkHelpers;
		/// <summary>
		/// A null value means no subscription is active, and the add methods test it to decide
		/// whether Init must run.
		/// </summary>
		private IConnectionPoint m_ConnectionPoint;
	
		private void Init()
		{
			IConnectionPoint connectionPoint = null;
			// Identifies the outgoing event interface whose connection point is looked up.
			Guid eventIid = new Guid(new byte[] { 0x59, 0xe3, 0xbf, 0x31, 0xb, 0x62, 0x8, 0x40, 0x97, 0xa0, 0x28, 0x7d, 0x48, 0xc6, 0x3a, 0x4c });
			m_ConnectionPointContainer.FindConnectionPoint(ref eventIid, out connectionPoint);
			m_ConnectionPoint = connectionPoint;
			// Init replaces the list, which is why it runs only while the connection point is
			// null; a final remove clears both fields together.
			m_aEventSinkHelpers = new ArrayList();
		}

		public void add_ComputeProgressEvent(__HECRASController_ComputeProgressEventEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
					Init();
				// Each add makes its own sink and Advise call, so adding one handler twice gives
				// two sinks and two callbacks, and each remove undoes only one of them.
				__HECRASController_SinkHelper helper = new __HECRASController_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_ComputeProgressEventDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_ComputeProgressEvent(__HECRASController_ComputeProgressEventEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					// This is the size before removal, so a count of 1 below means the list has
					// just become empty.
					int count = m_aEventSinkHelpers.Count;
					for (int i = 0; i < count; i++)
					{
						__HECRASController_SinkHelper helper = (__HECRASController_SinkHelper) m_aEventSinkHelpers[i];
						// Delegate Equals compares target and method, so a new delegate for the
						// same method on the same object matches; a handler that was never added
						// leaves everything unchanged.
						if ((helper.m_ComputeProgressEventDelegate != null) && 
							helper.m_ComputeProgressEventDelegate.Equals(handler))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(helper.m_dwCookie);
							// Once the last sink is gone, the connection point is released and
							// both fields are cleared, so the next add runs Init again.
							if (count == 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_ComputeMessageEvent(__HECRASController_ComputeMessageEventEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
					Init();
				__HECRASController_SinkHelper helper = new __HECRASController_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_ComputeMessageEventDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_ComputeMessageEvent(__HECRASController_ComputeMessageEventEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					for (int i = 0; i < count; i++)
					{
						__HECRASController_SinkHelper helper = (__HECRASController_SinkHelper) m_aEventSinkHelpers[i];
						// Only sinks carrying a message handler can match here, because each
						// helper has just the one delegate set by its add method.
						if ((helper.m_ComputeMessageEventDelegate != null) && 
							helper.m_ComputeMessageEventDelegate.Equals(handler))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(helper.m_dwCookie);
							if (count == 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_ComputeComplete(__HECRASController_ComputeCompleteEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
					Init();
				__HECRASController_SinkHelper helper = new __HECRASController_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_ComputeCompleteDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_ComputeComplete(__HECRASController_ComputeCompleteEventHandler handler)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					for (int i = 0; i < count; i++)
					{
						__HECRASController_SinkHelper helper = (__HECRASController_SinkHelper) m_aEventSinkHelpers[i];
						if ((helper.m_ComputeCompleteDelegate != null) && 
							helper.m_ComputeCompleteDelegate.Equals(handler))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(helper.m_dwCookie);
							if (count == 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}


		// Constructors
		public __HECRASController_EventProvider(Object provider)
		{
			m_ConnectionPointContainer = (IConnectionPointContainer) provider;
		}

		// Dispose
		public void Dispose()
		{
			// Invokes the object Finalize method through reflection on this instance, then
			// suppresses any later finalization.
			typeof(object).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
			GC.SuppressFinalize(this);
		}
	}
}
