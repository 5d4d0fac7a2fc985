/*
 * Connects a COM controller's events to .NET delegates. The constructor keeps the controller as a
 * connection point container, and the first handler added finds the event connection point and
 * creates the list of sinks. Each add advises a new sink that holds one delegate. Each remove
 * unadvises the matching sink, and removing the last one releases the connection point. Adds and
 * removes lock on this instance, so the list and the connection point change together.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;

namespace RAS41
{
	sealed internal partial class __HECRASController_EventProvider : __HECRASController_Event, IDisposable
	{
		private IConnectionPointContainer m_ConnectionPointContainer;
		private ArrayList m_aEventSinkHelpers;
		private IConnectionPoint m_ConnectionPoint;
		/// <summary>
		/// Needs the container set by the constructor; the list is created here so the calling add
		/// can append its sink straight away.
		/// </summary>
		private void Init()
		{
			IConnectionPoint cPoint = null;
			Guid eventsGuid = Guid.Empty;
			eventsGuid = new Guid((new byte[]
			{
				103,
				89,
				174,
				83,
				77,
				185,
				159,
				74,
				168,
				125,
				46,
				97,
				53,
				124,
				20,
				57
			}));
			m_ConnectionPointContainer.FindConnectionPoint(ref eventsGuid, out cPoint);
			m_ConnectionPoint = cPoint;
			m_aEventSinkHelpers = new ArrayList();
		}

		public void add_ComputeProgressBar(__HECRASController_ComputeProgressBarEventHandler value)
		{
			bool lockTaken = false;
			// The lock is held across Init and Advise so a concurrent remove cannot release the
			// connection point between them.
			Monitor.Enter(this, ref lockTaken);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__HECRASController_SinkHelper sinkHelper = new __HECRASController_SinkHelper();
				int cookie = 0;
				// From here the connection point calls this sink's methods for controller events;
				// the cookie identifies this one subscription.
				m_ConnectionPoint.Advise(sinkHelper, out cookie);
				sinkHelper.m_dwCookie = cookie;
				sinkHelper.m_ComputeProgressBarDelegate = value;
				m_aEventSinkHelpers.Add(sinkHelper);
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this);
				}
			}
		}

		public void remove_ComputeProgressBar(__HECRASController_ComputeProgressBarEventHandler value)
		{
			bool lockTaken = false;
			Monitor.Enter(this, ref lockTaken);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					// Count is read before RemoveAt, so a count of 1 means this sink was the last;
					// with two handlers, the first remove keeps the connection open and the second
					// releases it.
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (0 < count)
					{
						do
						{
							__HECRASController_SinkHelper sinkHelper = (__HECRASController_SinkHelper)m_aEventSinkHelpers[index];
							// Only the first sink whose delegate equals the handler is removed: a
							// handler added twice needs two removes, and an unknown handler is
							// ignored.
							if (sinkHelper.m_ComputeProgressBarDelegate != null && sinkHelper.m_ComputeProgressBarDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									// With both fields null, the next add runs Init again and a
									// remove before then does nothing.
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index++;
						}
						while (index < count);
					}
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this);
				}
			}
		}

		public void add_ComputeProgressMessage(__HECRASController_ComputeProgressMessageEventHandler value)
		{
			bool lockTaken = false;
			Monitor.Enter(this, ref lockTaken);
			try
			{
				if (m_ConnectionPoint == null)
				{
					// Same steps as the progress-bar add, but the new sink carries the message
					// delegate instead.
					Init();
				}
				__HECRASController_SinkHelper sinkHelper = new __HECRASController_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkHelper, out cookie);
				sinkHelper.m_dwCookie = cookie;
				sinkHelper.m_ComputeProgressMessageDelegate = value;
				m_aEventSinkHelpers.Add(sinkHelper);
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this);
				}
			}
		}

		public void remove_ComputeProgressMessage(__HECRASController_ComputeProgressMessageEventHandler value)
		{
			bool lockTaken = false;
			Monitor.Enter(this, ref lockTaken);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (0 < count)
					{
						do
						{
							__HECRASController_SinkHelper sinkHelper = (__HECRASController_SinkHelper)m_aEventSinkHelpers[index];
							if (sinkHelper.m_ComputeProgressMessageDelegate != null && sinkHelper.m_ComputeProgressMessageDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index++;
						}
						while (index < count);
					}
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this);
				}
			}
		}

		public __HECRASController_EventProvider(object hecrascontrol)
		{
			m_ConnectionPointContainer = (IConnectionPointContainer)hecrascontrol;
		}

		public void Dispose()
		{
			// Finalization is suppressed afterwards so the garbage collector does not run that
			// cleanup again.
			Finalize();
			GC.SuppressFinalize(this);
		}
	}
}
