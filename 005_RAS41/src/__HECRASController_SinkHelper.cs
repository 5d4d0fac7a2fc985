/*
 * Receives the calls the controller's connection point makes and passes each to the delegate the
 * provider stored, one instance per advised subscription.
 */
using System.Runtime.InteropServices;

namespace RAS41
{
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class __HECRASController_SinkHelper : __HECRASController
	{
		/// <summary>
		/// Set by the provider from Advise and passed back to Unadvise on removal.
		/// </summary>
		public int m_dwCookie;
		public __HECRASController_ComputeProgressBarEventHandler m_ComputeProgressBarDelegate;

		public __HECRASController_ComputeProgressMessageEventHandler m_ComputeProgressMessageDelegate;

		internal __HECRASController_SinkHelper()
		{
			m_dwCookie = 0;
			m_ComputeProgressBarDelegate = null;
			m_ComputeProgressMessageDelegate = null;
		}

		public void ComputeProgressBar(float progress)
		{
			// A sink advised for message events has this delegate null, so progress calls reaching
			// it are dropped.
			if (m_ComputeProgressBarDelegate != null)
			{
				m_ComputeProgressBarDelegate(progress);
			}
		}

		public void ComputeProgressMessage(string messageText)
		{
			if (m_ComputeProgressMessageDelegate != null)
			{
				m_ComputeProgressMessageDelegate(messageText);
			}
		}
	}
}
