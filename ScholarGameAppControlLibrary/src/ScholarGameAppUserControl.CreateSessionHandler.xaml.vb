' Creates a session from the typed name, showing the slide-loading view while it is created, then
' starts configuring it or falls back to the play view.
Imports System.Windows
Imports System.Windows.Controls
Imports ARModels
Partial Public Class ScholarGameAppUserControl
    Inherits UserControl

#Region "Private Click Event Handlers, Buttons, etc"

    Private Async Sub OnCreateSession()
        Try

            ' An empty name stops here, before any view or status changes.
            If NewSessionNameTextBox.Text = "" Then
            MsgBox("Please enter a name for the new session.")
            Return
        End If
        CreateGameStatusMessage.Text = "Please wait.  Importing slides..."

        SlideSettingsPanel.Visibility = Visibility.Hidden
        ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsSlideSettingsView)

        Dim _NewSession As Session = Await CreateSession(NewSessionNameTextBox.Text)
            If _NewSession IsNot Nothing Then
                NewSessionNameTextBox.Text = ""
                ConfigureActiveSession_Begin()
            Else
                ' A Nothing result keeps the typed name.
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
            End If

        Catch ex As Exception
            ' Errors from an Async Sub cannot reach a caller, so they end here.
            HandleException(ex, "CreateSession", False)
        End Try

    End Sub

#End Region ' Private Click Event Handlers, Buttons, etc

End Class
