namespace TorteNix {
	using System;
	using System.Runtime.InteropServices;


	/// <summary>
	/// Wrapped <c>TorteNix.ISequenceEvents</c> component. 
	/// For internal use by the wrapper class - not to be used by user code.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class ISequenceEvents_SinkHelper: ISequenceEvents
	{
		/// <summary>
		/// Delegate for event KeyStatus
		/// </summary>
		public ISequenceEvents_KeyStatusEventHandler m_KeyStatusDelegate = null;

		/// <summary>
		/// Delegate for event KeyStatusSN
		/// </summary>
		public ISequenceEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate = null;

		/// <summary>
		/// IConnectionPoint cookie for managing this sink.
		/// </summary>
		public int m_dwCookie = 0;

		internal ISequenceEvents_SinkHelper()
		{
		}

		public void KeyStatus(string keyState, int number, string index, double timeTag)
		{
			if (m_KeyStatusDelegate != null)
			{
				m_KeyStatusDelegate(keyState, number, index, timeTag);
				return;
			}
		}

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
