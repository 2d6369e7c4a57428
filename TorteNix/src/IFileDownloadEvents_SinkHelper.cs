/*
 * Receives DataDownload calls from a COM connection point and forwards pData, lcData and
 * chFileToken unchanged to one stored delegate, ignoring calls while that delegate is null; the
 * provider sets the delegate and the advise cookie after creating it.
 */
using TorteNix;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace TorteNix {
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class IFileDownloadEvents_SinkHelper : IFileDownloadEvents {
        public IFileDownloadEvents_DataDownloadEventHandler m_DataDownloadDelegate;
        public int m_dwCookie;
        
        public void DataDownload(int pData, int lcData, string chFileToken) {
            if (m_DataDownloadDelegate != null) m_DataDownloadDelegate(pData, lcData, chFileToken);
        }

        internal IFileDownloadEvents_SinkHelper() {
            m_dwCookie = 0;
            m_DataDownloadDelegate = null;
        }
    }
}
