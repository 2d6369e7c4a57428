Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports LoggingLibrary.AppLogging
Imports PollHubProxyForWPF

Public Class CountdownControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Shows the button's "Saved" state for 500 ms, then returns it to "SaveText"; the button's
    ''' template must define both states.
    ''' </summary>
    Private Async Function SaveButton_Click(sender As Object, e As RoutedEventArgs) As Task
        Dim myButton = TryCast(sender, Button)

        If myButton IsNot Nothing Then
            VisualStateManager.GoToState(myButton, "Saved", True)

            ' Wait for half a second (500 milliseconds)
            Await Task.Delay(500)

            ' Go back to the "SaveText" state
            VisualStateManager.GoToState(myButton, "SaveText", True)
        End If
    End Function

End Class
