' Code-behind for a WPF control that lists election questions (topics), lets the user edit a
' question's text and a session name, and runs polling keys. Most handlers cast DataContext to
' QuestionViewModel and forward the event to it, so the control expects that view model as its
' DataContext. The view model's IsAgendaTextBoxFocused flag is set when the question text or
' session box gains focus and cleared on lost focus. QuestionsControl_KeyDown reads that flag to
' decide whether Space belongs to polling or to typing. Many handlers catch every exception and
' ignore it.
Imports CloudVotePathsLocator
Imports PollModels

Partial Public Class QuestionsControl

    Private Sub lvQuestion_PreviewGotKeyboardFocus(sender As Object, e As SelectionChangedEventArgs)

        Try

            ' Reads the first selected item's Tag as text, using an empty string when Tag is
            ' Nothing; any exception is swallowed.
            If lvQuestion.SelectedItems.Count > 0 Then
                Dim strText As String
                If lvQuestion.SelectedItems.Item(0).Tag IsNot Nothing Then
                    strText = lvQuestion.SelectedItems.Item(0).Tag.ToString
                Else
                    strText = String.Empty
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ElectionQuestionText.Focus()
        ElectionQuestionText.TxtBox.SelectAll()

        ' Not inside a Try, so a DataContext that does not implement IRequestFocus throws here.
        Dim ViewModel = DirectCast(DataContext, IRequestFocus)
        ' Removing before adding keeps one subscription when Loaded fires again; removing a
        ' handler that was never attached does nothing.
        RemoveHandler ViewModel.Focusreguested, AddressOf OnFocusRequestQuestionText
        AddHandler ViewModel.Focusreguested, AddressOf OnFocusRequestQuestionText

    End Sub
    ''' <summary>
    ''' Runs when the view model raises Focusreguested, putting the caret in the question text with
    ''' all of it selected.
    ''' </summary>
    Private Sub OnFocusRequestQuestionText()

        Try
            ElectionQuestionText.Focus()
            ElectionQuestionText.TxtBox.SelectAll()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ExecuteCommand_OnPreviewKeyDown(sender As Object, e As KeyEventArgs)
        Try


            ' Swallows every key press on the button, so the keyboard never activates it; the
            ' command runs from the mouse-down handler below instead.
            e.Handled = True

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ExecuteCommand_OnPreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        Try

            ' A sender that is not a Button, or a Button with no Command, throws, and the
            ' exception is swallowed.
            Dim button = CType(sender, Button)
            If button.CommandParameter IsNot Nothing Then
                button.Command.Execute(button.CommandParameter)
            Else
                button.Command.Execute(Nothing)
            End If
            ' Marking the press handled stops the button's own click from running the command a
            ' second time; any mouse button triggers it.
            e.Handled = True

        Catch ex As Exception
        End Try
    End Sub

    Private Sub RadioButton_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        Try

            Dim btn = CType(sender, RadioButton)
            ' Any mouse button checks the radio button, and handling the event skips its default
            ' toggle logic.
            btn.IsChecked = True
            e.Handled = True

        Catch ex As Exception
        End Try
    End Sub
    Private Sub MaxVotesCountTextBox_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        ' Handled = True rejects the typed text, so only input the helper accepts reaches the box.
        e.Handled = ElectionAppControlLibrary.NumericInputHelper.IsNonNumericText(e.Text)
    End Sub

#Region "Multi Select"
    Private Sub QuestionListSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        DirectCast(DataContext, QuestionViewModel).QuestionListSelectionChanged()
    End Sub


    Private Sub QuestionTextFocused_Handler(sender As Object, e As KeyboardFocusChangedEventArgs)

        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)

        vm.IsEditingSessionName = False
        vm.IsValidSessionName = True
        ' The question box grows to 600 while focused; the two handlers below shrink it back to
        ' 60.
        ElectionQuestionText.MaxHeight = 600


    End Sub
    Private Sub EnterTopicFocusRemoved(sender As Object, e As RoutedEventArgs)

        ElectionQuestionText.MaxHeight = 60

    End Sub

    Private Sub control_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ElectionQuestionText.MaxHeight = 60
    End Sub
    Private Sub QuestionOnDoubleClick(sender As Object, e As MouseButtonEventArgs)

        Try


            ' Only double clicks landing on a TextBlock count, and the question comes from that
            ' block's DataContext; a non-question DataContext fails the late-bound assignment and
            ' is swallowed.
            If TypeOf e.OriginalSource Is TextBlock Then
                Dim viewmodel As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)
                Dim Question As ElectionQuestion = e.OriginalSource.DataContext
                If Question IsNot Nothing Then
                    ' Questions cannot be opened for editing while polling is running.
                    If Not viewmodel.IsPolling Then
                        viewmodel.EditQuestion_Handler(Question)
                    End If


                End If


            End If

        Catch ex As Exception

        End Try

    End Sub
    Private Sub SelectAllTopicsChecked(sender As Object, e As RoutedEventArgs)
        DirectCast(DataContext, QuestionViewModel).SelectAllTopics()
    End Sub
    Private Sub SelectAllTopicsUnchecked(sender As Object, e As RoutedEventArgs)
        PerformUnselectAllTopics()
    End Sub

    Private Sub PerformUnselectAllTopics()
        DirectCast(DataContext, QuestionViewModel).UnSelectAllTopics()

    End Sub


    Private Sub DeleteSelectedTopics(sender As Object, e As RoutedEventArgs)
        DirectCast(DataContext, QuestionViewModel).DeleteSelectedTopics()
    End Sub

    Private Sub UpdateSelectedTopics(sender As Object, e As RoutedEventArgs)
        DirectCast(DataContext, QuestionViewModel).UpdateSelectedTopics()
    End Sub



    Private Sub EditCheckBoxCheck(sender As Object, e As RoutedEventArgs)
        DirectCast(DataContext, QuestionViewModel).CheckEditButtonSettings()
    End Sub
#End Region

#Region "Topics Edit"


    Private Sub ChangeSessionName_Handler(sender As Object, e As MouseButtonEventArgs)
        Try

            ' ClickCount 2 makes this a double click; focus moves to the session box after the
            ' view model enters rename mode.
            If e.ClickCount = 2 Then
                DirectCast(DataContext, QuestionViewModel).ChangeSessionName_Handler()
                SessionTextBox.Focus()
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub sessionBoxGotFocus(sender As Object, e As RoutedEventArgs)
        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)
        ' Puts the caret after the last character, for example index 5 for a five-letter name.
        SessionTextBox.CaretIndex = SessionTextBox.Text.Length
        PerformUnselectAllTopics()
        vm.IsAgendaTextBoxFocused = True
    End Sub

    ''' <summary>
    ''' Same steps as the double-click path, but it also sets the focus flag directly.
    ''' </summary>
    Private Sub ChangeSessionNameBtn_Handler()

        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)
        vm.ChangeSessionName_Handler()
        SessionTextBox.Focus()
        vm.IsAgendaTextBoxFocused = True

    End Sub
    Private Sub sessionName_keyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        If e.Key = Windows.Input.Key.Enter Then
            DirectCast(DataContext, QuestionViewModel).ConfirmChangeSessionName_Handler()
        End If

    End Sub

    Private Sub ElectionQuestionText_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)
        PerformUnselectAllTopics()
        vm.IsAgendaTextBoxFocused = True
    End Sub

    Private Sub QuestionsControl_KeyDown(sender As Object, e As KeyEventArgs)

        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)

        ' Space goes to the polling handler only while polling with no text box focused; marking
        ' it handled keeps it from reaching the focused control.
        If e.Key = Key.Space AndAlso vm.IsAgendaTextBoxFocused = False AndAlso vm.IsPolling Then

            vm.PreviewKeyDownEvent_Handler(e)
            vm.IsAgendaTextBoxFocused = False
            e.Handled = True
        End If
    End Sub

    Private Sub ElectionQuestionText_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)
        vm.IsAgendaTextBoxFocused = False
    End Sub

    Private Sub ElectionQuestionText_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' PreviewKeyDown tunnels before KeyDown bubbles, so setting the flag here makes
        ' QuestionsControl_KeyDown leave Space typed into the text.
        If e.Key = Key.Space Then
            Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)
            vm.IsAgendaTextBoxFocused = True
        End If
    End Sub


    Private Sub lvQuestion_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)

        ' The bit test only requires Control, so Ctrl+Shift+A also matches; handling it replaces
        ' the list's default select-all.
        If e.Key = Key.A AndAlso (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then

            vm.PreviewAKeyDownEvent_Handler(e)

            e.Handled = True

        End If
    End Sub

    Private Sub BtnStopPolling_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        Dim vm As QuestionViewModel = DirectCast(DataContext, QuestionViewModel)
        ' Enter stops polling directly; Space runs the command with the current question and is
        ' not marked handled, so it keeps routing.
        If e.Key = Key.Enter Then
            vm.StopPolling()
            e.Handled = True
        ElseIf e.Key = Key.Space Then
            vm.StopPollingCommand.Execute(vm.VotingQuestion)
        End If
    End Sub


#End Region


End Class
