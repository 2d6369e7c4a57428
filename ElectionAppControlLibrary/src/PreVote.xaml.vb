' Code-behind for a pre-vote panel that forwards user edits to whatever object is the DataContext,
' calling its methods late-bound by name. The timer value is edited in place by swapping a text
' block for a text box and back. Typing in the two editable combo boxes refilters their items
' through the model. A canvas popup copies both combo texts into its own boxes, and saving it
' records them as recent members before hiding it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives

Partial Public Class PreVote
	Inherits UserControl

  Private Sub ShowTextBoxHandler(sender As Object, e As MouseButtonEventArgs)
    TimerTextBox.Text = TimerTextBlock.Text
    TimerTextBox.Visibility = Windows.Visibility.Visible
    TimerTextBlock.Visibility = Windows.Visibility.Hidden
  End Sub

  Private Sub TimerBoxKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
    ' DataContext is typed Object, so these calls resolve only at runtime and throw if the model
    ' lacks the named method.
    Dim _model As Object = DataContext
    If e.Key = Key.Enter Then
      If _model.validateTimmerValue(TimerTextBox.Text) Then
        TimerTextBlock.Text = TimerTextBox.Text
      End If
      ' The box is hidden on Enter whether or not validation passed, so rejected input is simply
      ' dropped and the old text stays.
      TimerTextBox.Visibility = Windows.Visibility.Hidden
      TimerTextBlock.Visibility = Windows.Visibility.Visible
    End If
  End Sub

  Private Sub motionKeyPressed(sender As Object, e As KeyEventArgs)
    Dim _model As Object = DataContext
    Dim str As String = ""
    ' Arrow keys are excluded so moving through the open dropdown does not refilter the list.
    If Not (e.Key = Key.Up Or e.Key = Key.Down Or e.Key = Key.Right Or e.Key = Key.Left) Then
      motionCombo.IsDropDownOpen = True
      ' The typed text is saved and written back after filtering, because changing the combo's
      ' items can overwrite its editable text.
      str = motionCombo.Text
      _model.FilterMotionItems(motionCombo.Text)
      motionCombo.Text = str
      ' Moves the caret in the template's editable text box to the end so typing continues after
      ' the restored text.
      CType(motionCombo.Template.FindName("PART_EditableTextBox", motionCombo), TextBox).CaretIndex = str.Length + 1
    End If
  End Sub

  Private Sub secondKeyPressed(sender As Object, e As KeyEventArgs)
    Dim _model As Object = DataContext
    Dim str As String = ""
    If Not (e.Key = Key.Up Or e.Key = Key.Down Or e.Key = Key.Right Or e.Key = Key.Left) Then
      str = secondCombo.Text
      secondCombo.IsDropDownOpen = True
      _model.FilterSecondItems(secondCombo.Text)
      secondCombo.Text = str
      CType(secondCombo.Template.FindName("PART_EditableTextBox", secondCombo), TextBox).CaretIndex = str.Length + 1
    End If
  End Sub

  Private Sub clickedOnGrid(sender As Object, e As MouseButtonEventArgs)
    Dim box As Grid = CType(sender, Grid)
    Dim _model As Object = DataContext
    ' The clicked grid's Tag is what tells the model which response to remove.
    _model.RemoveResponse(box.Tag)
  End Sub

  Private Sub StartTimerHandler(sender As Object, e As RoutedEventArgs)
    TimerTextBox.Visibility = Windows.Visibility.Hidden
    TimerTextBlock.Visibility = Windows.Visibility.Visible
    DataContext.StartTimerCommand_Handler()
  End Sub

  Private Sub selectionChangedMotionHandler(sender As Object, e As SelectionChangedEventArgs)
    ' Failures from the late-bound call are traced rather than allowed to escape the selection
    ' event.
    Try
      Dim _model As Object = DataContext
      Dim s As ComboBox = motionCombo
      _model.updateMotionMember(s.SelectedItem)
      StartTimmerButton.Focus()
    Catch ex As Exception
      System.Diagnostics.Trace.TraceError(ex.ToString())
    End Try
  End Sub

  Private Sub selectionChangedSecondHandler(sender As Object, e As SelectionChangedEventArgs)
    Try
      Dim _model As Object = DataContext
      Dim s As ComboBox = secondCombo
      _model.updateSecondMember(s.SelectedItem)
    Catch ex As Exception
      System.Diagnostics.Trace.TraceError(ex.ToString())
    End Try

  End Sub

  Private Sub showMotionSecondPopup(sender As Object, e As RoutedEventArgs)
    motionCanvas.Visibility = System.Windows.Visibility.Visible
    motionBoxText.Text = motionCombo.Text
    secondBoxText.Text = secondCombo.Text

  End Sub

  Public Sub hideMotionCanvas(sender As Object, e As RoutedEventArgs)
    motionCanvas.Visibility = System.Windows.Visibility.Hidden
  End Sub


  Private Sub saveSecondClick(sender As Object, e As RoutedEventArgs)
    Dim _model As Object = DataContext
    _model.AddRecentSecondMember(secondBoxText.Text)
    _model.AddRecentMotionMember(motionBoxText.Text)

    ' Passing Nothing works because hideMotionCanvas ignores both arguments.
    hideMotionCanvas(Nothing, Nothing)
  End Sub


End Class
