Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives

Partial Public Class TxbPlaceholder
  ' Use DependencyProperty as the backing store for Hint. This enables animation, styling, binding, and so forth

  Public Shared ReadOnly HintProperty As DependencyProperty = DependencyProperty.Register(
          "Hint", GetType(String), GetType(TxbPlaceholder))

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Property Hint() As String
    Set(value As String)
      Me.SetValue(HintProperty, value)

    End Set
    Get
      Return CType(Me.GetValue(HintProperty), String)
    End Get
  End Property

  ' Use DependencyProperty as the backing store for Text. This enables animation, styling, binding, and so forth

	Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register(
			"Text", GetType(String), GetType(TxbPlaceholder))


	''' <summary>
	''' XAML bindings call SetValue directly and bypass this wrapper, so logic added here would not
	''' run for bound values.
	''' </summary>
	Public Property Text() As String
		Set(value As String)
			Me.SetValue(TextProperty, value)

		End Set
		Get
			Return CType(Me.GetValue(TextProperty), String)
		End Get
	End Property

	Private Sub TxtBox_TextChanged(sender As Object, e As TextChangedEventArgs)

		Text = TxtBox.Text

	End Sub

#Region "TextSize and TextPadding"
  ' Use DependencyProperty as the backing store for TextSize. This enables animation, styling, binding, and so forth

  Public Shared ReadOnly TextSizeProperty As DependencyProperty =
    DependencyProperty.Register("TextSize", GetType(Integer), GetType(TxbPlaceholder))

  Public Property TextSize() As Integer
    Get
      ' An unset TextSize reads 0, the Integer default from registration.
      Return CType(Me.GetValue(TextSizeProperty), Integer)
    End Get
    Set(value As Integer)
      Me.SetValue(TextSizeProperty, value)
    End Set
  End Property

  ' Use DependencyProperty as the backing store for TextPadding. This enables animation, styling, binding, and so forth
  Public Shared ReadOnly TextPaddingProperty As DependencyProperty =
    DependencyProperty.Register("TextPadding", GetType(Thickness),
                                GetType(TxbPlaceholder))

  Public Property TextPadding As Thickness
    Get
      Dim obj As Object = Me.GetValue(TextPaddingProperty)
      If obj Is Nothing Then
        Return New Thickness
      End If
      Return CType(obj, Thickness)
    End Get
    Set(value As Thickness)
      Me.SetValue(TextPaddingProperty, value)
    End Set
  End Property
#End Region


  Public Shared ReadOnly TextBoxStyleProperty As DependencyProperty =
    DependencyProperty.Register("TextBoxStyle", GetType(Style), GetType(TxbPlaceholder))

  Public Property TextBoxStyle() As Style
    Get
      Return DirectCast(GetValue(TextBoxStyleProperty), Style)

    End Get
    Set(value As Style)
      SetValue(TextBoxStyleProperty, value)
    End Set
  End Property

  Private Sub TxtBox_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    ' Plain Enter submits through EnterKeyCmd. DataContext must be a QuestionViewModel or this
    ' line throws. Setting Handled stops the TextBox from also acting on the key.
    If e.Key = Key.Enter AndAlso Not IsControlKeyPressed() AndAlso Not IsShiftKeyPressed() Then
      CType(DataContext, QuestionViewModel).EnterKeyCmd.Execute(e)
      e.Handled = True
    End If

    ' With Ctrl or Shift held, the newline is inserted at the caret by hand. Setting Text resets
    ' the caret, so it is moved past the insert: with the two-character Windows newline, caret 5
    ' becomes 7.
    If e.Key = Key.Enter AndAlso (IsControlKeyPressed() OrElse IsShiftKeyPressed()) Then
      Dim textbox As TextBox = TryCast(sender, TextBox)
      If textbox IsNot Nothing Then
        Dim selectionStart As Integer = textbox.CaretIndex
        textbox.Text = textbox.Text.Insert(selectionStart, Environment.NewLine)
        textbox.CaretIndex = selectionStart + Environment.NewLine.Length
      End If

    End If

  End Sub
  Private Function IsControlKeyPressed() As Boolean

    ' This is a mask test, so Enter still matches while other modifiers such as Alt are held too.
    Return (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

  End Function

  Private Function IsShiftKeyPressed() As Boolean
    Return (Keyboard.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift
  End Function

End Class
