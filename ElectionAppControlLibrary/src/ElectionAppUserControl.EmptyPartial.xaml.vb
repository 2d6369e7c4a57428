Imports System.ComponentModel
Imports System.Windows.Controls
Imports CloudVoteAPIClientLibrary
Imports PollModels
Imports PollModels.CloudVoteProperties
Imports CloudVoteAPIViewModels
Imports LoggingLibrary
Imports PollDataStore
Imports PollServiceLibrary
Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged


End Class
