' Adds two events to the question view model: a focus request exposed only through its interface,
' and a toast notification that any holder of the view model can subscribe to.
Imports ElectionAppControlLibrary.Classes
Imports ElectionAppControlLibrary.Events
Imports ElectionAppControlLibrary.HelperClasses
Imports ElectionAppControlLibrary.Interfaces
Imports ElectionAppControlLibrary.Models
Imports ElectionAppControlLibrary.Services
Imports ElectionAppControlLibrary.UserControls
Imports ElectionAppControlLibrary.Views
Imports ElectionAppTesterForEditOperation.Classes
Imports HardwarePollingManager
Imports LoggingLibrary
Imports PollHubProxyForWPF.Client
Imports PollServiceLibrary
Imports System.ComponentModel
Imports System.Net.Http


Partial Public Class QuestionViewModel
    Implements INotifyPropertyChanged, IRequestFocus


    ''' <summary>
    ''' Because this event is Private, listeners can subscribe only through an IRequestFocus
    ''' reference, not through QuestionViewModel itself.
    ''' </summary>
    Private Event FocusreguestedQuestionText As EventHandler(Of FocusRequestEventArgs) Implements IRequestFocus.Focusreguested
    ''' <summary>
    ''' Unlike the focus event, this one is Public, so subscribers attach to the view model
    ''' directly.
    ''' </summary>
    Public Event ShowToastMessage As ShowToastMessageEventHandler

End Class
