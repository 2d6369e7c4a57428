#Region "Imports"


Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Interop
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports CloudVoteMQTTMessaging
Imports CloudVotePathsLocator
Imports CSVLibrary
Imports ElectionData
Imports HardwarePollingManager
Imports LoggingLibrary
Imports Microsoft.Win32
Imports ElectionAppControlLibrary.My.Resources
Imports Newtonsoft.Json
Imports PollDataStore
Imports PollServiceLibrary
Imports System.Windows.Controls

#End Region

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

End Class
