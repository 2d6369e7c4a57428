/*
 * Receives rush-answer key-status callbacks from a COM source and forwards each to its delegate
 * field when one is set; the cookie field holds the Advise cookie used to unadvise the sink.
 */
namespace TorteNix
{
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IRushAnswerEvents_SinkHelper : IRushAnswerEvents
    {
        public IRushAnswerEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        public IRushAnswerEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
        public int m_dwCookie;

        /// <summary>
        /// Both methods pass the key identifiers, the power charge string and the score through
        /// unchanged; a null slot makes the call return without effect.
        /// </summary>
        public void KeyStatus(string bsKeyID, int nClass, string bsPowerCharge, double dbScore)
        {
            if (m_KeyStatusDelegate != null)
            {
                m_KeyStatusDelegate(bsKeyID, nClass, bsPowerCharge, dbScore);
                return;
            }
        }

        public void KeyStatusSN(string bsSerialNumber, string bsKeyNumber, string bsPowerCharge, double pScore)
        {
            if (m_KeyStatusSNDelegate != null)
            {
                m_KeyStatusSNDelegate(bsSerialNumber, bsKeyNumber, bsPowerCharge, pScore);
                return;
            }
        }

        internal IRushAnswerEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_KeyStatusDelegate = null;
            m_KeyStatusSNDelegate = null;
        }
    }
}
