namespace TorteNix {
	using System;
	using System.Runtime.InteropServices;


	/// <summary>
	/// Wrapped <c>TorteNix.IGradeEvents</c> component. 
	/// For internal use by the wrapper class - not to be used by user code.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IGradeEvents_SinkHelper: IGradeEvents
	{
		/// <summary>
		/// Delegate for event KeyStatus
		/// </summary>
		public IGradeEvents_KeyStatusEventHandler m_KeyStatusDelegate = null;

		/// <summary>
		/// Delegate for event KeyStatusSN
		/// </summary>
		public IGradeEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate = null;

		/// <summary>
		/// IConnectionPoint cookie for managing this sink.
		/// </summary>
		public int m_dwCookie = 0;

		/// <summary>
		/// Internal, so only providers in this assembly create sinks. The provider fills in the
		/// cookie and one delegate after Advise.
		/// </summary>
		internal IGradeEvents_SinkHelper()
		{
		}

		/// <summary>
		/// The source calls this on every advised sink. Sinks made for another event hold no
		/// delegate here and ignore the call.
		/// </summary>
		public void KeyStatus(string keyState, int number, string index)
		{
			if (m_KeyStatusDelegate != null)
			{
				m_KeyStatusDelegate(keyState, number, index);
				return;
			}
		}

		/// <summary>
		/// A handler exception propagates out of this method into the source's call.
		/// </summary>
		public void KeyStatusSN(string keyState, string keyNum, string indexNum, double timeTag)
		{
			if (m_KeyStatusSNDelegate != null)
			{
				m_KeyStatusSNDelegate(keyState, keyNum, indexNum, timeTag);
				return;
			}
		}

	}
}
