Imports PollModels
Imports CloudVoteAPIClientLibrary
Imports CloudVotePathsLocator
Imports AzureMediaServicesLibrary
Imports CloudVoteAPIViewModels
Imports AzureBlobLibrary
Imports ProxyAwareComponents
Imports MelreTor.ViewModels
Imports LoggingLibrary
Imports System.Threading

Partial Public Class SessionsDataStore
    Inherits GenericDataStore
  ''' <summary>
  ''' Members take the values 0 to 3 in declaration order, so new kinds should go at the end;
  ''' inserting or reordering entries would change the numbers of the later ones.
  ''' </summary>
  Public Enum ResourceTypeEnumeration
    SessionBackgroundImage
    SlideBackgroundImage
    PollBackgroundImage
    PollingSummaryFile ' supports slides.json file
  End Enum

#Region " Logger support "
  ''' <summary>
  ''' send a message to the log; the application name is automatically pre-pended by the logging library
  ''' </summary>
  Private Async Sub LogInformation(ByVal methodName As String, message As String)

    'chuck this into the background and free up the executing thread
    Await Task.Run(Sub() _Loger.LogInformation(methodName, message))

  End Sub
#End Region

End Class
