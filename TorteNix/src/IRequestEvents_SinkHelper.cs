namespace TorteNix {
	using System;
	using System.Runtime.InteropServices;


	/// <summary>
	/// Wrapped <c>TorteNix.IRequestEvents</c> component. 
	/// For internal use by the wrapper class - not to be used by user code.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IRequestEvents_SinkHelper: IRequestEvents
	{
		/// <summary>
		/// Delegate for event KeyStatus
		/// </summary>
		public IRequestEvents_KeyStatusEventHandler m_KeyStatusDelegate = null;

		/// <summary>
		/// Delegate for event ChairControl
		/// </summary>
		public IRequestEvents_ChairControlEventHandler m_ChairControlDelegate = null;

		/// <summary>
		/// IConnectionPoint cookie for managing this sink.
		/// </summary>
		public int m_dwCookie = 0;

		/// <summary>
		/// Internal: created only by the provider, which stores the Advise cookie and sets one
		/// delegate.
		/// </summary>
		internal IRequestEvents_SinkHelper()
		{
		}

		/// <summary>
		/// The source calls this on every advised sink. Only sinks holding a KeyStatus delegate
		/// forward it.
		/// </summary>
		public void KeyStatus(string keyState, int number, int studentNum, int remainNum)
		{
			if (m_KeyStatusDelegate != null)
			{
				m_KeyStatusDelegate(keyState, number, studentNum, remainNum);
				return;
			}
		}

		/// <summary>
		/// All arguments, nCanel included, are passed through unchanged. With no ChairControl
		/// delegate set, the call does nothing.
		/// </summary>
		public void ChairControl(string issueType, int nCanel, int nChairNum, string sDistribSerial)
		{
			if (m_ChairControlDelegate != null)
			{
				m_ChairControlDelegate(issueType, nCanel, nChairNum, sDistribSerial);
				return;
			}
		}

	}
}
