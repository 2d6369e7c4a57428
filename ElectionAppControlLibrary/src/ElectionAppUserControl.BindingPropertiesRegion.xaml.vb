#Region "Imports statements"

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Threading.Thread
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports CloudVotePathsLocator
Imports CSVLibrary
Imports HardwarePollingManager
Imports LoggingLibrary
Imports Newtonsoft.Json
Imports PollHubProxyForWPF
Imports PollModels
Imports PollServiceLibrary
Imports Xceed.Wpf.Toolkit.Core.Input

#End Region

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Designer to Code Binding properties"

#End Region

End Class
