' Lets a TextBox pass focus to a named TextBox when Left or Right is pressed at the edge of its
' text. Setting the LeftTarget or RightTarget attached property runs OnAttach, which hooks
' PreviewKeyDown. OnKeyDown reads the stored name on each key press and resolves it with FindName
' from the box's visual parent. It then focuses that box and selects all its text.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media
Public Class ArrowNavigationService
    Public Shared ReadOnly LeftTargetProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("LeftTarget", GetType(String), GetType(ArrowNavigationService), New PropertyMetadata(Nothing, AddressOf OnAttach))

    Public Shared ReadOnly RightTargetProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("RightTarget", GetType(String), GetType(ArrowNavigationService), New PropertyMetadata(Nothing, AddressOf OnAttach))

    Public Shared Sub SetLeftTarget(element As DependencyObject, value As String)
        element.SetValue(LeftTargetProperty, value)
    End Sub

    Public Shared Function GetLeftTarget(element As DependencyObject) As String
        Return CType(element.GetValue(LeftTargetProperty), String)
    End Function

    Public Shared Sub SetRightTarget(element As DependencyObject, value As String)
        element.SetValue(RightTargetProperty, value)
    End Sub

    Public Shared Function GetRightTarget(element As DependencyObject) As String
        Return CType(element.GetValue(RightTargetProperty), String)
    End Function

    ''' <summary>
    ''' Runs on each change of either property; removing before adding keeps a single PreviewKeyDown
    ''' subscription even when both targets are set on the same box.
    ''' </summary>
    Private Shared Sub OnAttach(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim tb As TextBox = TryCast(d, TextBox)
        If tb IsNot Nothing Then
            RemoveHandler tb.PreviewKeyDown, AddressOf OnKeyDown
            AddHandler tb.PreviewKeyDown, AddressOf OnKeyDown
        End If
    End Sub

    Private Shared Sub OnKeyDown(sender As Object, e As KeyEventArgs)
        Dim textBox As TextBox = TryCast(sender, TextBox)
        If textBox Is Nothing Then Exit Sub

        Dim fe As FrameworkElement = TryCast(VisualTreeHelper.GetParent(textBox), FrameworkElement)
        If fe Is Nothing Then Exit Sub


        ' The jump happens only at the matching edge: with Text "abc", Right moves on only at
        ' caret 3. An empty box has caret 0 and length 0, so both arrows qualify.
        If e.Key = Key.Left AndAlso textBox.CaretIndex = 0 Then
            Dim leftTarget As String = GetLeftTarget(textBox)
            If Not String.IsNullOrEmpty(leftTarget) Then
                Dim targetTextBox As TextBox = TryCast(fe.FindName(leftTarget), TextBox)
                If targetTextBox IsNot Nothing Then
                    targetTextBox.Focus()
                    targetTextBox.SelectAll()
                End If
                ' The key is marked handled whenever a target name is set, even if no TextBox of
                ' that name was found, so the arrow does not move the caret in that case.
                e.Handled = True
            End If
        ElseIf e.Key = Key.Right AndAlso textBox.CaretIndex = textBox.Text.Length Then
            Dim rightTarget As String = GetRightTarget(textBox)
            If Not String.IsNullOrEmpty(rightTarget) Then
                Dim targetTextBox As TextBox = TryCast(fe.FindName(rightTarget), TextBox)
                If targetTextBox IsNot Nothing Then
                    targetTextBox.Focus()
                    targetTextBox.SelectAll()
                End If
                e.Handled = True
            End If
        End If

    End Sub

End Class
