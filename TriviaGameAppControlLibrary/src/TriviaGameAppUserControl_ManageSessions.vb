' Handles session creation: rejects an empty name, shows the loading view while the session is
' created asynchronously, then either falls back to the question-loading view or clears the name
' and starts configuring the new session.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class TriviaGameAppUserControl
    Inherits UserControl

    Private Async Sub OnCreateSession()
        Try
            If NewSessionNameTextBox.Text = "" Then
                MsgBox("Please enter a name for the new session.")
            Else
                CreateGameStatusMessage.Text = "Please wait.  Importing slides..."
                SlideSettingsPanel.Visibility = Visibility.Hidden
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsSlideSettingsView)
                Me.MyTemplateSessionForEditing = Await CreateSession(NewSessionNameTextBox.Text)
                ' A Nothing result means no session was created, so the user returns to the
                ' load-questions view.
                If Me.MyTemplateSessionForEditing Is Nothing Then
                    ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsView)
                Else
                    NewSessionNameTextBox.Text = ""
                    ConfigureActiveSession_Begin()
                End If
            End If
        Catch ex As Exception
            ' An Async Sub has no caller to receive exceptions, so failures, including those from
            ' the awaited creation, are reported here.
            HandleException(ex, "CreateSession", False)
        End Try

    End Sub
End Class
