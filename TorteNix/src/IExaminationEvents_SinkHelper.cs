namespace TorteNix {
	using System;
	using System.Runtime.InteropServices;


	/// <summary>
	/// Wrapped <c>TorteNix.IExaminationEvents</c> component. 
	/// For internal use by the wrapper class - not to be used by user code.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IExaminationEvents_SinkHelper: IExaminationEvents
	{
		/// <summary>
		/// Delegate for event ExamProgress
		/// </summary>
		public IExaminationEvents_ExamProgressEventHandler m_ExamProgressDelegate = null;

		/// <summary>
		/// Delegate for event ExamResult
		/// </summary>
		public IExaminationEvents_ExamResultEventHandler m_ExamResultDelegate = null;

		/// <summary>
		/// Delegate for event ClearCounter
		/// </summary>
		public IExaminationEvents_ClearCounterEventHandler m_ClearCounterDelegate = null;

		/// <summary>
		/// Delegate for event SubmittedAdvance
		/// </summary>
		public IExaminationEvents_SubmittedAdvanceEventHandler m_SubmittedAdvanceDelegate = null;

		/// <summary>
		/// Delegate for event SubmittedDataSN
		/// </summary>
		public IExaminationEvents_SubmittedDataSNEventHandler m_SubmittedDataSNDelegate = null;

		/// <summary>
		/// IConnectionPoint cookie for managing this sink.
		/// </summary>
		public int m_dwCookie = 0;

		/// <summary>
		/// Internal constructor, so only this assembly's providers create sinks. They store the
		/// Advise cookie and set exactly one delegate.
		/// </summary>
		internal IExaminationEvents_SinkHelper()
		{
		}

		/// <summary>
		/// Every advised sink receives every event. Only sinks whose matching delegate is set
		/// forward it; the rest return with no effect.
		/// </summary>
		public void ExamProgress(string strCourseNum, int nUnit, int nExam, int nExamProcess, int nTotalProcess, int nClassNum)
		{
			if (m_ExamProgressDelegate != null)
			{
				m_ExamProgressDelegate(strCourseNum, nUnit, nExam, nExamProcess, nTotalProcess, nClassNum);
				return;
			}
		}

		/// <summary>
		/// strCheckResult arrives as an object and is passed on as is, so the handler must cast it
		/// itself.
		/// </summary>
		public void ExamResult(int nExamProcess, int nTotalProcess, string strExamSerial, object strCheckResult)
		{
			if (m_ExamResultDelegate != null)
			{
				m_ExamResultDelegate(nExamProcess, nTotalProcess, strExamSerial, strCheckResult);
				return;
			}
		}

		public void ClearCounter(int RemainNum)
		{
			if (m_ClearCounterDelegate != null)
			{
				m_ClearCounterDelegate(RemainNum);
				return;
			}
		}

		public void SubmittedAdvance(int SeatNum, bool Result)
		{
			if (m_SubmittedAdvanceDelegate != null)
			{
				m_SubmittedAdvanceDelegate(SeatNum, Result);
				return;
			}
		}

		/// <summary>
		/// An exception thrown by a handler leaves through this method into the source's call.
		/// </summary>
		public void SubmittedDataSN(string strCourseNum, string strSetNum, int SeatNum, string strIndexNum, double TimeTag)
		{
			if (m_SubmittedDataSNDelegate != null)
			{
				m_SubmittedDataSNDelegate(strCourseNum, strSetNum, SeatNum, strIndexNum, TimeTag);
				return;
			}
		}

	}
}
