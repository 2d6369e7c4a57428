/*
 * Receives KeyStatus and KeyStatusSN calls from a COM connection point and forwards each one,
 * arguments unchanged, to its stored delegate, ignoring calls whose delegate is null; the provider
 * fills exactly one delegate and the cookie per instance.
 */
using TorteNix;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace TorteNix {
    /// <summary>
    /// With no class interface, COM sees only the implemented event interface; FHidden keeps the
    /// type out of type-library browsers.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class ITrueFalseEvents_SinkHelper : ITrueFalseEvents {
        public ITrueFalseEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        public ITrueFalseEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
        public int m_dwCookie;
        
        public void KeyStatus(string c, int v, string bstrUserRFID, double StatusTime) {
            if (m_KeyStatusDelegate != null) m_KeyStatusDelegate(c, v, bstrUserRFID, StatusTime);
        }
        
        public void KeyStatusSN(string c, string NetID, string bstrUserRFID, double StatusTime) {
            if (m_KeyStatusSNDelegate != null) m_KeyStatusSNDelegate(c, NetID, bstrUserRFID, StatusTime);
        }

        internal ITrueFalseEvents_SinkHelper() {
            m_dwCookie = 0;
            m_KeyStatusDelegate = null;
            m_KeyStatusSNDelegate = null;
        }
    }
}
